Imports Geostru.Translation

''' <summary>
''' Chiede se salvare le modifiche dell'editor: Yes, No o Cancel come risultato di ShowDialog.
''' </summary>
Public Class DialogConfirm
    Inherits Form

    Public Sub New()
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ' The client area is fixed at 340 by 100 and every control is placed by absolute
        ' coordinates; with the default button width of 75, the Cancel button at x 252 ends at
        ' 327, inside the 340 width.
        ClientSize = New Size(340, 100)
        Dim Messaggio As New Label With {.Text = ClassTranslate.Translate().Lr(5093, "File non salvato, salvare queste modifiche?"), .Location = New Point(12, 12), .Size = New Size(316, 40)}
        ' Because each button carries a DialogResult, clicking it closes the modal dialog and
        ' ShowDialog returns that value; the caller only reads Yes, No or Cancel.
        Dim Si As New Button With {.Text = "Yes", .DialogResult = DialogResult.Yes, .Location = New Point(90, 64)}
        Dim No As New Button With {.Text = "No", .DialogResult = DialogResult.No, .Location = New Point(171, 64)}
        Dim Annulla As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(252, 64)}
        Controls.AddRange(New Control() {Messaggio, Si, No, Annulla})
        ' Enter answers Yes and Esc answers Cancel; closing from the title bar also makes
        ' ShowDialog return Cancel.
        AcceptButton = Si
        CancelButton = Annulla
    End Sub

End Class
