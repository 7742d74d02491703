''' <summary>
''' A dialog where the user picks a bmp, jpg or png image into a picture box or clears it, then
''' saves the form's data or closes. The constructor attaches the Load handler after
''' InitializeComponent. One button calls SalvaDati before closing, and another closes without
''' calling it.
''' </summary>
Public Class DialogDatiStudioTecnico

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf DialogDatiStudioTecnico_Load
    End Sub

    Private Sub Per_OK(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Per_ANNUL(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub C1Button3_Click(sender As Object, e As EventArgs) Handles C1Button3.Click
        SalvaDati()
        Me.Close()
    End Sub

    Private Sub C1Button1_Click(sender As Object, e As EventArgs) Handles C1Button1.Click
        PictureBox1.Image = Nothing
    End Sub

    Private Sub C1Button2_Click(sender As Object, e As EventArgs) Handles C1Button2.Click
        Dim Path As String
        Dim FileDialog As New OpenFileDialog
        Dim Myimage As Image
        FileDialog.Filter = "Formato *.bmp *.jpg *.png|*.BMP;*.JPG;*.PNG"
        If FileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The extension is upper-cased, so "photo.Jpg" yields ".JPG" and matches the case
            ' below. Any other extension falls through and changes nothing.
            Path = System.IO.Path.GetExtension(FileDialog.FileName).ToUpper
            Select Case Path
                Case ".BMP", ".JPG", ".PNG"
                    Myimage = New Bitmap(FileDialog.FileName)
                    ' The picture box gets a clone, so disposing the loaded bitmap on the next
                    ' line leaves the displayed copy usable.
                    PictureBox1.Image = CType(Myimage.Clone, Bitmap)
                    Myimage.Dispose()
                Case Else
            End Select
        End If
    End Sub

    Private Sub C1Button4_Click(sender As Object, e As EventArgs) Handles C1Button4.Click
        ' Closes without calling SalvaDati.
        Me.Close()
    End Sub
End Class
