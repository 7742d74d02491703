Imports Geostru.Translation

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Testi della barra di stato (1: descrizione del lavoro in corso).
    ''' </summary>
    Friend WriteOnly Property StatusCVSoil(ByVal Indice As Integer) As String
        Set(value As String)
            If Indice = 1 Then RibbonStatusDescription.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Dopo la registrazione: la barra di stato mostra la versione ora in uso.
    ''' </summary>
    Private Sub AggiornaLicenza()
        AggiornaTextStatus()
    End Sub

    Private Sub ShowHtml(ByVal Percorso As String, ByVal Modale As Boolean)
        If Not IO.File.Exists(Percorso) Then Exit Sub
        Try
            Process.Start(New ProcessStartInfo(Percorso) With {.UseShellExecute = True})
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Chiude l'editor aperto prima di caricare un altro progetto.
    ''' </summary>
    Private Sub CloseOpenFiles()
        If OpenedControl IsNot Nothing Then OpenedControl.Dispose()
        OpenedControl = Nothing
        SplitContainer1.Panel2.Controls.Clear()
        TreeView1.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Il progetto non è registrato altrove: non c'è nulla da togliere prima della chiusura.
    ''' </summary>
    Private Sub RemoveProgetto()
    End Sub

    ''' <summary>
    ''' The tray icon goes with the window: on Mono an icon left to the finalizer after a balloon
    ''' fails once the display is closed.
    ''' </summary>
    Private Sub MDIParent1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        NotifyIcon1.Dispose()
    End Sub

    Private Sub MDIParent1_Resize(sender As Object, e As EventArgs)
        If OpenedControl IsNot Nothing Then CType(OpenedControl, Control).Refresh()
    End Sub

End Class
