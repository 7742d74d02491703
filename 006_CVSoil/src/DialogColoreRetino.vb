' Dialog that lets the user pick either a solid fill colour or a texture image file, and previews
' the choice in PictureBox1. The constructor picks the starting mode: it uses texture mode when
' the given file exists and colour mode otherwise. The pick button then opens a colour picker or a
' file picker, depending on the checked radio button. Callers read TipoScelta first, then
' ColoreSelezionato, GetFileName or GetImage.
Imports System.Drawing.Imaging
Imports System.IO
Imports Geostru.Translation

Public Class DialogColoreRetino

    ''' <summary>
    ''' Current mode. It is set by the constructor and by each successful pick.
    ''' </summary>
    Private Scelta As EnumScelta
    ''' <summary>
    ''' Colour as a value from Color.ToArgb, held in a Long. It must stay within Integer range,
    ''' because the constructor passes it through CInt.
    ''' </summary>
    Private ColScelto As Long
    Private BinaryFile() As Byte
    ''' <summary>
    ''' Texture path. Picking a colour later does not clear it, so it is only meaningful when Scelta
    ''' is Texture.
    ''' </summary>
    Private FileName As String

    ''' <summary>
    ''' Returns a clone, so the caller's bitmap stays usable after the dialog disposes or replaces
    ''' its preview image.
    ''' </summary>
    Public Function GetImage() As Bitmap
        Return DirectCast(PictureBox1.Image.Clone, Bitmap)
    End Function

    ''' <summary>
    ''' Ecol marks a solid colour and Texture marks an image file.
    ''' </summary>
    Enum EnumScelta
        Ecol = 0
        Texture = 1
    End Enum

    Public Property TipoScelta As EnumScelta
        Get
            Return Scelta
        End Get

        Set(value As EnumScelta)
            Scelta = value
        End Set
    End Property

    Public Property ColoreSelezionato As Long
        Get
            Return ColScelto
        End Get

        Set(value As Long)
            ColScelto = value
        End Set
    End Property

    Public Function GetBinaryFile(ByRef BinaryOut() As Byte) As Object

    End Function

    Public Function GetFileName() As String
        Return Me.FileName
    End Function

    Public Sub New(ColoreSelezionato As Long, FileName As String)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        Me.ColScelto = ColoreSelezionato
        ' A missing file, including an empty name, falls back to colour mode.
        If Not File.Exists(FileName) Then
            Me.Scelta = EnumScelta.Ecol
            Me.BinaryFile = New Byte(0) {}
            Dim MyOldBmp As New Bitmap(Me.PictureBox1.Width, Me.PictureBox1.Height)
            Me.FileName = ""
            Me.ColoreSelezionato = ColoreSelezionato
            Dim g As Graphics = Graphics.FromImage(MyOldBmp)
            Dim MyBrush As New SolidBrush(Color.FromArgb(CInt(ColoreSelezionato)))
            ' Zero converts to ARGB 0, a fully transparent black, so the preview shows white
            ' instead.
            If ColoreSelezionato = 0 Then
                MyBrush = New SolidBrush(Color.White)
            End If
            g.FillRectangle(MyBrush, 0, 0, Me.PictureBox1.Width, Me.PictureBox1.Height)
            Me.RadioButtonColore.Checked = True
            Me.PictureBox1.Image = MyOldBmp
        Else
            Me.Scelta = EnumScelta.Texture
            Me.FileName = FileName
            Me.RadioButtonTexture.Checked = True
            Me.PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
            ' The Bitmap(String) constructor keeps the file open for as long as the image lives.
            Dim MyOldBmp As New Bitmap(FileName)
            Me.PictureBox1.Image = MyOldBmp

        End If


    End Sub
    Private Sub Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button2.Click
        ' Setting DialogResult before Close lets ShowDialog return OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button3.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub C1Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button1.Click
        ' The checked radio button, not Scelta, decides which picker opens.
        If Me.RadioButtonColore.Checked Then
            Dim colorDialog As New ColorDialog()

            If colorDialog.ShowDialog() = DialogResult.OK Then
                TipoScelta = EnumScelta.Ecol
                Dim MyOldBmp As New Bitmap(Me.PictureBox1.Width, Me.PictureBox1.Height)
                Dim g As Graphics = Graphics.FromImage(MyOldBmp)
                Dim MyBrush As New SolidBrush(colorDialog.Color)
                g.FillRectangle(MyBrush, 0, 0, Me.PictureBox1.Width, Me.PictureBox1.Height)
                MyBrush.Dispose()
                g.Dispose()
                ' The new image is assigned first and the old one disposed afterwards, so the
                ' PictureBox never shows a disposed image.
                Dim OldImage As Image = PictureBox1.Image
                PictureBox1.Image = MyOldBmp
                If OldImage IsNot Nothing Then OldImage.Dispose()
                ' ToArgb returns an Integer, so the stored value always fits the CInt call in the
                ' constructor.
                ColoreSelezionato = colorDialog.Color.ToArgb()

            End If
            colorDialog.Dispose()
        Else
            Dim FileDlg As New OpenFileDialog
            FileDlg.Filter = "Images (*.bmp;*.jpg;*.gif;*.png)|*.bmp;*.jpg;*.gif;*.png"
            FileDlg.FileName = ""
            If FileDlg.ShowDialog = DialogResult.OK Then
                ' Cancelling either picker leaves the mode, colour and file unchanged.
                Scelta = EnumScelta.Texture
                Me.FileName = FileDlg.FileName
                Dim MyOldBmp As New Bitmap(Me.FileName)
                Dim OldImage As Image = PictureBox1.Image
                PictureBox1.Image = MyOldBmp
                If OldImage IsNot Nothing Then OldImage.Dispose()
                Me.PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
            End If
        End If
    End Sub

    Private Sub DialogColoreRetino_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The title is built from two translated entries with Italian fallbacks, joined by a
        ' space.
        ClassTranslate.Translate().translateControls(Me.Controls)
        Me.Text = ClassTranslate.Translate().Lr(370, "Scelta") + " " + ClassTranslate.Translate().Lr(5095, "Colori")

    End Sub
End Class
