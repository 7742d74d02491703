Imports System.Threading
Imports Geostru.Updater

Partial Public Class CVSoilUpdater

    ''' <summary>
    ''' Raised with "download" before the fetch and "handoff" before the staged files go to the
    ''' external updater.
    ''' </summary>
    Public Event PhaseChangedAsync(ByVal sender As Object, ByVal Fase As String)
    Public Event ProgressChanged(ByVal sender As Object, ByVal e As DownloadProgress)
    Public Event Terminated(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Failed(ByVal sender As Object, ByVal ex As Exception)

    ''' <summary>
    ''' Scarica la versione che la licenza consente (UpdateVersionForUser), la prepara e passa
    ''' all'aggiornatore esterno; fasi, avanzamento, fine ed errori arrivano agli ascoltatori.
    ''' </summary>
    Public Shared Async Function RunAsync(updater As CVSoilUpdater, lic As Object) As Task
        Try
            ' lic is read late-bound, so a licence object without UpdateVersionForUser throws here
            ' and is reported through Failed.
            Dim target As String = ThreeSegmentOf(CStr(lic.UpdateVersionForUser))
            updater.Fase("download")
            ' Progress(Of T) posts each report to the context captured here, so when started on
            ' the UI thread, ProgressChanged handlers run there.
            Dim progress As New Progress(Of DownloadProgress)(Sub(p) updater.Avanzamento(p))
            ' CancellationToken.None makes the download uncancellable once started.
            Dim staging As String = Await updater.DownloadAndStageAsync(target, progress, CancellationToken.None)
            updater.Fase("handoff")
            updater.HandoffToUpdater(target, staging, Application.ExecutablePath)
            ' Reached only when every step succeeded, so each run raises either Terminated or
            ' Failed, never both.
            updater.Fine()
        Catch ex As Exception
            updater.Errore(ex)
        End Try
    End Function

    Private Sub Fase(f As String)
        RaiseEvent PhaseChangedAsync(Me, f)
    End Sub

    Private Sub Avanzamento(p As DownloadProgress)
        RaiseEvent ProgressChanged(Me, p)
    End Sub

    Private Sub Fine()
        RaiseEvent Terminated(Me, EventArgs.Empty)
    End Sub

    Private Sub Errore(ex As Exception)
        RaiseEvent Failed(Me, ex)
    End Sub

End Class
