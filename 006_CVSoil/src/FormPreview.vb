' Shows one image in a print preview and prints it, letting the user shift it in steps of 5 from
' menu items and scale it by a percentage typed in TextBox1. The margin fields are shared state:
' the move handlers change them and reassign PrintDocument1 to the preview pane, and PrintPage
' reads them, along with the zoom text, each time the page is drawn.
Imports Geostru.Translation

Public Partial Class FormPreview
    Dim MarginLeft As Integer
    Dim MArginRight As Integer
    Dim MarginTop As Integer
    Dim MarginBottom As Integer
    ''' <summary>
    ''' Image drawn on the page; when it is Nothing, PrintPage draws nothing.
    ''' </summary>
    Dim Imm As System.Drawing.Image

    Public Sub New(ByVal Image As System.Drawing.Image)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ClassTranslate.Translate.translateForm(Me)
        C1Print.ToolTipText = ClassTranslate.Translate.Lr(212, "Stampa Relazione")
        MnuSinistra.Text = ClassTranslate.Translate.Lr(5157, "Sposta Sinistra")
        MnuDestra.Text = ClassTranslate.Translate.Lr(5158, "Sposta Destra")
        MnuSopra.Text = ClassTranslate.Translate.Lr(5159, "Sposta Sopra")
        MnuSotto.Text = ClassTranslate.Translate.Lr(212, "Sposta Sotto")
        Label1.Text = ClassTranslate.Translate.Lr(5160, "Zoom:")
        Me.Imm = Image
        ' The image starts 10 units from the top-left corner, and the move menus shift it from
        ' there.
        MarginLeft = 10
        MarginTop = 10
        Label1.BackColor = Color.Transparent
    End Sub
    Private Sub PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        If Not Me.Imm Is Nothing Then
            Dim lar As Single = Imm.Width
            Dim alt As Single = Imm.Height
            Dim dd As Single = Valr(TextBox1.Text)

            ' The zoom is a percentage, so an 800 by 600 image with 50 typed becomes 400 by 300.
            lar = lar * dd / 100

            alt = alt * dd / 100

            e.Graphics.DrawImage(Imm, MarginLeft, MarginTop, lar, alt)
            ' The whole image goes on one page, so printing stops after this one.
            e.HasMorePages = False
        End If

    End Sub

    Private Sub preview_doc(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        C1PreviewPane1.Document = PrintDocument1
    End Sub

    Public Sub MoveLeft() Handles MnuSinistra.Click
        ' Each move changes a margin by 5 and reassigns the document so the preview shows the new
        ' position.
        MarginLeft -= 5
        C1PreviewPane1.Document = PrintDocument1
    End Sub
    Public Sub MoveRight() Handles MnuDestra.Click
        MarginLeft += 5
        C1PreviewPane1.Document = PrintDocument1


    End Sub
    Public Sub Moveup() Handles MnuSopra.Click

    MarginTop -= 5
    C1PreviewPane1.Document = PrintDocument1

    End Sub
    Public Sub MoveDown() Handles MnuSotto.Click
        MarginTop += 5
        C1PreviewPane1.Document = PrintDocument1

    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

        ' New zoom text is applied on Enter or when the box is validated, since typing alone does
        ' not reassign the document.
        If e.KeyCode = Keys.Enter Then

            C1PreviewPane1.Document = PrintDocument1
        End If

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Public Sub Print() Handles mnuPrint.Click
        Dim pd As New PrintDialog
        ' Printing runs PrintPage with the current margins and zoom, and happens only if the user
        ' confirms the dialog.
        If pd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Set the printer
            PrintDocument1.PrinterSettings = pd.PrinterSettings
            ' Print
            PrintDocument1.Print()
        End If
    End Sub

    Private Sub TextBox1_Validated(sender As Object, e As System.EventArgs) Handles TextBox1.Validated
        C1PreviewPane1.Document = PrintDocument1
    End Sub
End Class
