' Shows an image in a picture box and lets the user replace it with one loaded from a file. The
' constructor displays the image it is given. The OK and Cancel buttons set the dialog result and
' close the dialog. Afterwards the caller reads the Image property and GetFileName.
Imports Geostru.Translation

Public Class DialogImmagineCopertina
    Enum EnumScelta
        Ecol = 0
        Texture = 1
    End Enum
    Private Scelta As EnumScelta
    Private ColScelto As Long
    Private BinaryFile As Byte()
    Private FileName As String
    Public ReadOnly Property Image As Image
        Get
            ' Returns a clone, so the caller's copy stays valid after the dialog disposes its own
            ' images.
            Return CType(PictureBox1.Image.Clone, Image)
        End Get
    End Property
    Public Function GetFileName() As String
        ' Returns Nothing until the user has picked a file.
        Return FileName
    End Function
    Public Sub New(Img As Image)
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        Geostru.Translation.ClassTranslate.Translate.translateControls(Controls)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        Scelta = EnumScelta.Texture
        Text = Geostru.Translation.ClassTranslate.Translate.Lr(370, "Add") & " " & Geostru.Translation.ClassTranslate.Translate.Lr(5095, "Image")
        PictureBox1.Image = Img
    End Sub
    Private Sub C1Button2_Click(sender As Object, e As EventArgs) Handles C1Button2.Click
        DialogResult = DialogResult.OK
        [Close]()
    End Sub

    Private Sub C1Button3_Click(sender As Object, e As EventArgs) Handles C1Button3.Click
        DialogResult = DialogResult.Cancel
        [Close]()
    End Sub
    Private Sub C1Button1_Click(sender As Object, e As EventArgs) Handles C1Button1.Click
        Scelta = EnumScelta.Texture

        Dim dialog As New OpenFileDialog
        dialog.Filter = "Immage Files|*.jpg;*.ecw;*.tiff"
        dialog.FileName = ""
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim img As Bitmap = Nothing
            Try
                ' An unreadable file raises ArgumentException; the message is shown and the
                ' current image and FileName stay unchanged.
                img = New Bitmap(dialog.FileName)
            Catch ex As ArgumentException
                MessageBox.Show(ex.Message)
                Return
            End Try
            ' Only images this dialog loaded itself are disposed, so the image passed to the
            ' constructor remains the caller's.
            Dim previous As Image = If(FileName IsNot Nothing, PictureBox1.Image, Nothing)
            FileName = dialog.FileName
            PictureBox1.Image = img
            If previous IsNot Nothing Then previous.Dispose()
            PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        End If


    End Sub
End Class
