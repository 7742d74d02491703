Imports Geostru.Updater

''' <summary>
''' Avanzamento dell'aggiornamento: versione di destinazione, fase e byte scaricati.
''' </summary>
Public Class Form_UpdateProgress
    Inherits Form

    Private ReadOnly LabelFase As New Label With {.Dock = DockStyle.Top, .Height = 40}
    Private ReadOnly Barra As New ProgressBar With {.Dock = DockStyle.Top}

    Public Sub New(targetVersion As String, manifestUrl As String, installDir As String, currentVersion As String, isMajor As Boolean)
        Text = Application.ProductName & " " & currentVersion & " -> " & targetVersion
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 80)
        ' Both controls dock to the top, and the control added last docks first, so the label sits
        ' at the top with the bar below it.
        Controls.Add(Barra)
        Controls.Add(LabelFase)
    End Sub

    ''' <summary>
    ''' These four handlers may be called from a worker thread, so each one passes its UI work to
    ''' NelThreadDelForm.
    ''' </summary>
    Public Sub PhaseChangedAsync(sender As Object, Fase As String)
        NelThreadDelForm(Sub() LabelFase.Text = Fase)
    End Sub

    Public Sub ProgressNotify(sender As Object, e As DownloadProgress)
        NelThreadDelForm(Sub()
                             ' Percent by integer division: 512 of 2048 bytes gives 51200 \ 2048 =
                             ' 25. Math.Min holds the value within the bar's 0 to 100 range, and
                             ' an unknown total (0) leaves the bar unchanged.
                             If e.TotalBytes > 0 Then Barra.Value = CInt(Math.Min(100, e.BytesReceived * 100 \ e.TotalBytes))
                         End Sub)
    End Sub

    Public Sub TerminatedNotify(sender As Object, e As EventArgs)
        NelThreadDelForm(Sub() Close())
    End Sub

    Public Sub FailedNotify(sender As Object, ex As Exception)
        NelThreadDelForm(Sub()
                             MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                             Close()
                         End Sub)
    End Sub

    ''' <summary>
    ''' Notifications that arrive after disposal are dropped, because BeginInvoke on a disposed form
    ''' throws. BeginInvoke queues the work without blocking the caller, and a call already on the
    ''' UI thread runs directly.
    ''' </summary>
    Private Sub NelThreadDelForm(a As MethodInvoker)
        If IsDisposed Then Exit Sub
        If InvokeRequired Then BeginInvoke(a) Else a()
    End Sub

End Class
