' Runs the user-facing update check. It asks the license object to check for updates off the UI
' thread, then reads its result and version fields to decide between three outcomes: offer an
' in-app update, open an external link, or show an information message only. CheckAndOfferAsync is
' the entry point and uses the _controlloInCorso flag so that only one check runs at a time.
' CheckAndOfferCoreAsync holds the decision logic and probes candidate manifest bases with HTTP
' HEAD requests through GetLinkAggiornamentoCliente. It hands an accepted update to
' RunUpdateAsync, which wires a progress form to the updater's events before starting it. The
' message builders pick their text by the first letter of the language code, and GetActivedForm
' chooses the window that owns the progress form.
Imports System.Net.Http
Imports System.Threading
Imports Geostru.Updater

Public Module UpdaterFlow
    ''' <summary>
    ''' Busy flag for CheckAndOfferAsync: 0 when idle, 1 while a check runs. It is an Integer rather
    ''' than a Boolean so Interlocked.Exchange can swap it atomically and return the old value.
    ''' </summary>
    Private _controlloInCorso As Integer

    ''' <summary>
    ''' Restituisce la Form da usare come proprietaria (quella in primo piano).
    ''' </summary>
    Private Function GetActivedForm() As Form
        ' Prima cerchiamo un contenitore MDI visibile
        For Each obj As Object In Application.OpenForms
            Dim frm As Form = TryCast(obj, Form)
            If frm Is Nothing Then
                Continue For
            End If
            ' The first visible MDI container wins over every other form, so in an MDI layout the
            ' progress window is owned by the main frame even when a child or dialog has focus.
            If Not frm.IsMdiContainer Then
                Continue For
            End If
            If frm.Visible Then
                Return frm
            End If
        Next

        ' Altrimenti la Form attiva oppure la prima Form visibile senza proprietario
        If Form.ActiveForm IsNot Nothing Then
            ' Form.ActiveForm is Nothing when none of the application's windows has focus, e.g.
            ' while the user works in another program; the loop below then becomes the fallback.
            Return Form.ActiveForm ' Form attiva dal sistema
        Else
            For Each obj As Object In Application.OpenForms
                Dim frm As Form = TryCast(obj, Form)
                ' Forms with an Owner are skipped so the result is a top-level window, not a
                ' dialog hanging off another form.
                If frm IsNot Nothing AndAlso frm.Visible AndAlso frm.Owner Is Nothing Then
                    Return frm ' Restituisce la prima finestra visibile senza proprietario
                End If
            Next
        End If
        ' Callers treat Nothing as "show without owner".
        Return Nothing ' Se non trova nessuna form
    End Function

#Region "UpdaterStrings methods"

    Private Function GetMessageNewVersionExistQuestion(LangCode As String, Version As String) As String

        'Messaggio di chiusura
        Dim msg As String

        Dim lng As String = (If(LangCode, "EN")).ToUpper()

        Select Case True
            Case lng.StartsWith("I")
                ' Chr(13) alone is the line break inside the message box text; the whole first
                ' sentence, version included, is wrapped in literal double quotes.
                msg = """È disponibile una nuova versione " & Version & " del software!""" & Chr(13) & "Desideri avviare il programma di aggiornamento?"
            Case lng.StartsWith("D")
                msg = """A new software version " & Version & " is available!""" & Chr(13) & "Do you want to start the program update?"
            Case lng.StartsWith("E")
                msg = """A new software version " & Version & " is available!""" & Chr(13) & "Do you want to start the program update?"
            Case Else
                msg = """A new software version " & Version & " is available!""" & Chr(13) & "Do you want to start the program update?"
        End Select

        Return msg

    End Function

    Private Function GetMessageNuovaVersioneMajor(LangCode As String, VersioneNuova As String, VersionePerLicenza As String, lic As Object) As String
        Dim msg As String
        Dim lng As String = (If(LangCode, "EN")).ToUpper()
        Dim dataCopertura As String = ""
        Try
            ' lic is Object, so VersionExpire is resolved at run time. A missing member, a Nothing
            ' value or an unconvertible value throws, and the empty Catch swallows it, leaving
            ' dataCopertura empty.
            Dim scadenza As Date = CDate(lic.VersionExpire)
            ' Dates not after the cutoff count as unset, so the coverage clause is left out rather
            ' than showing a placeholder date.
            If scadenza > New Date(2000, 1, 1) Then
                ' The "/" in a custom format is the current culture's date separator, so on a
                ' culture using "." the text reads dd.MM.yyyy.
                dataCopertura = scadenza.ToString("dd/MM/yyyy")
            End If
        Catch
        End Try

        Select Case True
            Case lng.StartsWith("I")
                Dim testo As String = "È disponibile la nuova versione " & VersioneNuova & " del software"
                If dataCopertura <> "" Then
                    testo = testo & " (copertura aggiornamenti fino al " & dataCopertura & ")"
                End If
                msg = testo & "." & Environment.NewLine & "La tua licenza consente l'aggiornamento alla versione " & VersionePerLicenza & "."
            Case lng.StartsWith("D")
                Dim testo As String = "The new software version " & VersioneNuova & " is available"
                If dataCopertura <> "" Then
                    testo = testo & " (update coverage until " & dataCopertura & ")"
                End If
                ' Example: new version 3.0, allowed 2.5, no coverage date gives "The new software
                ' version 3.0 is available." then a new line and "Your license allows the update
                ' to version 2.5.". Environment.NewLine is used because the caller prepends this
                ' text to a prompt built with NewLine.
                msg = testo & "." & Environment.NewLine & "Your license allows the update to version " & VersionePerLicenza & "."
            Case lng.StartsWith("E")
                Dim testo As String = "The new software version " & VersioneNuova & " is available"
                If dataCopertura <> "" Then
                    testo = testo & " (update coverage until " & dataCopertura & ")"
                End If
                msg = testo & "." & Environment.NewLine & "Your license allows the update to version " & VersionePerLicenza & "."
            Case Else
                Dim testo As String = "The new software version " & VersioneNuova & " is available"
                If dataCopertura <> "" Then
                    testo = testo & " (update coverage until " & dataCopertura & ")"
                End If
                msg = testo & "." & Environment.NewLine & "Your license allows the update to version " & VersionePerLicenza & "."
        End Select

        Return msg
    End Function

    Private Function GetMessageVerificaNonRiuscita(LangCode As String) As String
        Dim msg As String
        Dim lng As String = (If(LangCode, "EN")).ToUpper()

        Select Case True
            Case lng.StartsWith("I")
                msg = "Impossibile verificare la disponibilità di aggiornamenti."
            Case lng.StartsWith("D")
                msg = "Unable to check for updates."
            Case lng.StartsWith("E")
                msg = "Unable to check for updates."
            Case Else
                msg = "Unable to check for updates."
        End Select

        Return msg
    End Function

    Private Function GetDialogSupportoSicurezzaScadutoClient(LangCode As String) As String
        Dim msg As String
        Dim lng As String = (If(LangCode, "EN")).ToUpper()

        Select Case True
            Case lng.StartsWith("I")
                msg = "Data copertura licenza permanente scaduta."
            Case lng.StartsWith("D")
                msg = "Data copertura licenza permanente scaduta."
            Case lng.StartsWith("E")
                msg = "Data copertura licenza permanente scaduta."
            Case Else
                msg = "Data copertura licenza permanente scaduta."
        End Select

        Return msg
    End Function

    Private Function GetLanguage() As String
        Try
            ' Any failure reading the current language falls back to Italian, not to the English
            ' default the message builders use for a null code.
            Return Geostru.Translation.ClassTranslate.Translate().CurrentLanguage
        Catch
            Return "IT"
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Indica se il link di aggiornamento puo' essere gestito dall'aggiornatore interno.
    ''' </summary>
    Private Function IsLinkAggiornabile(link As String) As Boolean
        ' Blank or Nothing links are never treated as installable.
        If String.IsNullOrWhiteSpace(link) Then
            Return False
        End If
        Dim linkPulito As String = link.Trim().ToLowerInvariant()
        ' Only the suffix is checked: " Setup.EXE " passes after trimming and lowercasing, while
        ' "setup.exe?x=1" fails and is opened by ApriLink instead.
        Return linkPulito.EndsWith(".exe") OrElse linkPulito.EndsWith(".msi") OrElse linkPulito.EndsWith(".zip")
    End Function

    ''' <summary>
    ''' Apre il link con l'applicazione predefinita del sistema.
    ''' </summary>
    Private Sub ApriLink(link As String)
        If Not String.IsNullOrWhiteSpace(link) Then
            Try
                ' UseShellExecute = True lets the shell pick the handler, so a web address opens
                ' in the default browser. Any launch error is swallowed and the user gets no
                ' message.
                Process.Start(New ProcessStartInfo(link) With {.UseShellExecute = True})
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Elimina eventuali cartelle di backup lasciate dagli aggiornamenti precedenti.
    ''' </summary>
    Public Sub CleanupPreviousBackups()
        CVSoilUpdater.CleanupPreviousBackups()
    End Sub

    ''' <summary>
    ''' Ricava la base del manifest dall'urn della licenza:
    ''' <c>"cloud/1.2.3.740.zip"</c> -> <c>"cloud/RELEASE"</c>.
    ''' </summary>
    Private Function GetManifestUrl(urn As Object) As String
        Try
            ' urn is late-bound, so Nothing or an object without an Urn member throws, which the
            ' Catch turns into the plain "RELEASE" result.
            Dim s As String = TryCast(urn.Urn, String)
            If Not String.IsNullOrWhiteSpace(s) Then
                Dim idx As Integer = s.LastIndexOf("/"c)
                ' The test is idx > 0 rather than >= 0, so a value with no slash, or whose only
                ' slash is the first character, also falls through to "RELEASE".
                If idx > 0 Then
                    Return s.Substring(0, idx) & "/RELEASE"
                End If
            End If
        Catch
        End Try
        Return "RELEASE"
    End Function

    ''' <summary>
    ''' Punto d'ingresso unificato dell'aggiornamento: mostra Form_UpdateProgress
    ''' e avvia l'aggiornatore.
    ''' </summary>
    Public Async Function RunUpdateAsync(updater As CVSoilUpdater, targetVersionThreeSeg As String, Optional lic As Object = Nothing, Optional isMajor As Boolean = False) As Task
        Dim owner As Form = GetActivedForm()
        ' GetManifestUrl(Nothing) always returns "RELEASE", since the late-bound read on Nothing
        ' fails inside its Try.
        Dim frm As New Form_UpdateProgress(targetVersionThreeSeg, GetManifestUrl(Nothing), updater.InstallDir, updater.CurrentVersion, isMajor)

        ' The form subscribes to all four updater events before Show and before RunAsync, so no
        ' phase, progress, end or failure notification raised by the run can be missed.
        AddHandler updater.PhaseChangedAsync, AddressOf frm.PhaseChangedAsync
        AddHandler updater.ProgressChanged, AddressOf frm.ProgressNotify
        AddHandler updater.Terminated, AddressOf frm.TerminatedNotify
        AddHandler updater.Failed, AddressOf frm.FailedNotify

        If owner IsNot Nothing Then
            ' Setting Owner keeps the progress form above its owner and minimised with it; with no
            ' owner it is shown as an independent top-level window.
            frm.Owner = owner
        End If
        frm.Show()

        ' The returned task completes when RunAsync does, and the handlers stay attached to this
        ' updater instance.
        Await CVSoilUpdater.RunAsync(updater, lic)
    End Function

    ''' <summary>
    ''' Controlla se è disponibile una nuova versione e, se sì, propone
    ''' all'utente l'aggiornamento. Un solo controllo alla volta.
    ''' </summary>
    Public Async Function CheckAndOfferAsync() As Task
        ' Exchange stores 1 and returns the previous value. A previous 1 means another check is
        ' still running, so this call returns at once without any message; overlapping calls are
        ' dropped, not queued.
        If Interlocked.Exchange(_controlloInCorso, 1) = 1 Then
            Exit Function
        End If

        Try
            Await CheckAndOfferCoreAsync()
        Finally
            ' The Finally block resets the cursor and the flag even if the core throws, so a
            ' failed check never blocks later checks or leaves the wait cursor on.
            Application.UseWaitCursor = False
            Interlocked.Exchange(_controlloInCorso, 0)
        End Try
    End Function

    Private Async Function CheckAndOfferCoreAsync() As Task
        Dim lic As GeostruLicenseWP.Class_WPActivation = ClassRegistrazione.LicenzaGPA_WP
        ' No license object ends the check silently, before any cursor change or message.
        If lic Is Nothing Then Exit Function

        Dim lang As String = GetLanguage()
        Dim title As String = UpdaterStrings.Tr("Aggiornamento", lang)

        Application.UseWaitCursor = True

        Try
            ' CheckUpdates runs on a thread-pool thread so the UI stays responsive while the wait
            ' cursor shows. The Await resumes on the UI thread, which the MessageBox calls below
            ' need.
            Await Task.Run(Sub() lic.CheckUpdates())
        Catch
            ' errore ignorato: l'esito viene letto da LastCheckResult
        Finally
            Application.UseWaitCursor = False
        End Try

        Dim dbOk As String = "ERROR"
        Try
            ' Reading the property may itself throw, and that case also counts as "ERROR".
            dbOk = lic.LastCheckResult
        Catch
            dbOk = "ERROR"
        End Try

        ' A null, empty or "ERROR" result counts as a failed check here. Any other value goes on
        ' to the version comparison.
        If String.IsNullOrEmpty(dbOk) OrElse String.Equals(dbOk, "ERROR", StringComparison.OrdinalIgnoreCase) Then
            MessageBox.Show(GetMessageVerificaNonRiuscita(lang), title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        ' This specific result ends the flow with a warning before any version is compared.
        If String.Equals(dbOk, "OK_GoldenSupportRenewed", StringComparison.OrdinalIgnoreCase) Then
            MessageBox.Show(GetDialogSupportoSicurezzaScadutoClient(lang), title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        Dim rawVer As String = lic.UpdateVersion
        Dim pfVer As String = lic.UpdateVersionForUser

        Dim vcorr As String = lic.version
        ' If(vcorr, …) falls back to the detected version only when lic.version is Nothing; an
        ' empty string is passed on as the current version.
        Dim targetUpdater As New CVSoilUpdater(GetManifestUrl(lic), If(vcorr, CVSoilUpdater.DetectCurrentVersion()), CVSoilUpdater.DetectInstallDir())

        ' hasNew covers the latest release and needs UpdateAvailable. known2R_GO, on the next
        ' line, covers the version the user's license allows and does not look at UpdateAvailable.
        Dim hasNew As Boolean = lic.UpdateAvailable AndAlso Not String.IsNullOrWhiteSpace(rawVer) AndAlso targetUpdater.IsNewer(rawVer)
        Dim known2R_GO As Boolean = Not String.IsNullOrWhiteSpace(pfVer) AndAlso targetUpdater.IsNewer(pfVer)
        ' Major se l'ultima versione rilasciata supera quella consentita all'utente
        Dim isMajor As Boolean = hasNew AndAlso Not String.IsNullOrWhiteSpace(pfVer) AndAlso CVSoilUpdater.CompareVersions(rawVer, pfVer) > 0

        ' Case trace: if IsNewer accepts both versions and CompareVersions(rawVer, pfVer) > 0,
        ' known2R_GO and isMajor are set, so the allowed version is offered with the newer release
        ' mentioned first. If pfVer is not newer but rawVer is, only the hasNew branch runs: an
        ' information box with no install. If neither is newer, the "already up to date" box is
        ' shown.
        If known2R_GO Then
            Dim clientLink As String = lic.UpdateLinkExe
            Dim legacyLink As String = Nothing

            ' Only direct .exe, .msi or .zip links go through the internal updater. Any other link
            ' is opened with the system handler by ApriLink.
            If IsLinkAggiornabile(clientLink) Then
                ' The probing below may wait up to 20 seconds per candidate base, hence the wait
                ' cursor around it.
                Application.UseWaitCursor = True
                Try
                    legacyLink = Await GetLinkAggiornamentoCliente(lic, CVSoilUpdater.ThreeSegmentOf(pfVer))
                Finally
                    Application.UseWaitCursor = False
                End Try
                ' No candidate base answered, so the user only gets an information message (major
                ' wording if isMajor) and no install is offered.
                If legacyLink Is Nothing Then
                    If isMajor Then
                        MessageBox.Show(GetMessageNewVersionExistMajorQuestion(lang, rawVer, targetUpdater.CurrentVersion, lic), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                    MessageBox.Show(GetMessageNewVersionExistQuestion(lang, pfVer), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Function
                End If
                ' The updater is rebuilt on the base that answered, keeping the current version
                ' and install folder from the first instance.
                targetUpdater = New CVSoilUpdater(legacyLink, targetUpdater.CurrentVersion, targetUpdater.InstallDir)
            End If

            ' isMajorUpdate comes from the updater and drives the "intermediate updates" line and
            ' the flag passed to RunUpdateAsync; isMajor only adds the license-limit text.
            Dim isMajorUpdate As Boolean = targetUpdater.IsMajorUpdate(pfVer)
            Dim msg As String = ""
            If isMajor Then
                ' Two NewLines leave a blank line between paragraphs of the prompt.
                msg = GetMessageNuovaVersioneMajor(lang, rawVer, pfVer, lic) & Environment.NewLine & Environment.NewLine
            End If
            msg += String.Format(UpdaterStrings.Tr("Nuova versione {0} disponibile. Versione attuale: {1}", lang), pfVer, targetUpdater.CurrentVersion) & Environment.NewLine & Environment.NewLine
            If isMajorUpdate Then
                msg += UpdaterStrings.Tr("Saranno installati tutti gli aggiornamenti intermedi.", lang) & Environment.NewLine & Environment.NewLine
            End If
            msg += UpdaterStrings.Tr("Eseguire l'aggiornamento ora?", lang)
            If MessageBox.Show(msg, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ' clientLink is unchanged since the earlier test, so this choice matches it:
                ' installable links run the internal updater built on the probed base, and other
                ' links are opened in the shell.
                If IsLinkAggiornabile(clientLink) Then
                    Await RunUpdateAsync(targetUpdater, CVSoilUpdater.ThreeSegmentOf(pfVer), lic, isMajorUpdate)
                Else
                    ApriLink(clientLink)
                End If
            End If

        ElseIf hasNew Then
            ' A newer release exists but the license allows nothing newer than what is installed,
            ' so only information is shown.
            MessageBox.Show(GetMessageNewVersionExistMajorQuestion(lang, rawVer, targetUpdater.CurrentVersion, lic), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' installato gia alla versione piu nuova disponibile
            MessageBox.Show(GetMessageAggiornamentoEseguito(lang, targetUpdater.CurrentVersion), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Function

    ''' <summary>
    ''' Cerca, tra le basi candidate, quella il cui manifest per la versione richiesta risponde.
    ''' Errore di rete o nessuna risposta valida -> Nothing.
    ''' </summary>
    Private Async Function GetLinkAggiornamentoCliente(lic As Object, targetVersionThreeSeg As String) As Task(Of String)
        ' The license-derived base, e.g. "cloud/RELEASE", is tried first.
        Dim candidati As New List(Of String) From {GetManifestUrl(lic)}
        ' The first dot-separated segment picks the fallback base, e.g. "12.3.1" -> "12" ->
        ' "cloud/12/". The caller passes a non-blank version.
        Dim tagLungo As String = targetVersionThreeSeg.Split("."c)(0)
        Dim baseLungo As String = "cloud/" & tagLungo & "/"
        ' The Contains check, ignoring case, keeps the list free of a duplicate when the license
        ' base already equals the fallback.
        If Not candidati.Contains(baseLungo, StringComparer.OrdinalIgnoreCase) Then
            candidati.Add(baseLungo)
        End If

        Using client As New HttpClient()
            ' The 20-second timeout applies to each request, so with two candidates the worst case
            ' is about 40 seconds.
            client.Timeout = TimeSpan.FromSeconds(20)
            For Each baseUrl As String In candidati
                ' Any error for one base, such as a timeout, a name resolution failure or an
                ' invalid URL, is swallowed and the loop moves on to the next base.
                Try
                    ' UpdaterClient only builds the manifest URL here. The request itself is a
                    ' HEAD, so only headers are fetched.
                    Dim url As String = New UpdaterClient(client, baseUrl, "CVSoil").ManifestUrl(targetVersionThreeSeg)
                    Using req As New HttpRequestMessage(HttpMethod.Head, url)
                        Using resp As HttpResponseMessage = Await client.SendAsync(req)
                            ' The first base whose manifest answers with a 2xx status wins, and
                            ' later candidates are not tried.
                            If resp.IsSuccessStatusCode Then
                                Return baseUrl
                            End If
                        End Using
                    End Using
                Catch
                End Try
            Next
        End Using

        ' Reached when every candidate failed or answered with a non-success status.
        Return Nothing
    End Function

    Private Function GetMessageNewVersionExistMajorQuestion(LangCode As String, VersioneNuova As String, VersioneAttuale As String, lic As Object) As String
        Dim msg As String
        Dim lng As String = (If(LangCode, "EN")).ToUpper()
        Dim dataCopertura As String = ""
        Try
            ' Same coverage-date handling as GetMessageNuovaVersioneMajor: unset, unparsable or
            ' too-early dates drop the coverage line.
            Dim scadenza As Date = CDate(lic.VersionExpire)
            If scadenza > New Date(2000, 1, 1) Then
                dataCopertura = scadenza.ToString("dd/MM/yyyy")
            End If
        Catch
        End Try
        ' With a blank current version the text cannot name it, so a generic wording about
        ' intermediate versions is used instead.
        Dim haVersioneAttuale As Boolean = Not String.IsNullOrWhiteSpace(VersioneAttuale)

        Select Case True
            Case lng.StartsWith("I")
                If haVersioneAttuale Then
                    ' The pair of Chr(13) characters puts a blank line before the closing
                    ' sentence.
                    Dim testo As String = "La versione attualmente installata " & VersioneAttuale & " è molto vecchia. È disponibile una nuova versione " & VersioneNuova & " del software!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Copertura aggiornamenti fino al " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "È necessario installare tutte le versioni tra quella attuale e quella nuova."
                Else
                    Dim testo As String = "È disponibile una nuova versione del software!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Copertura aggiornamenti fino al " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "È necessario installare tutte le versioni intermedie."
                End If
            Case lng.StartsWith("D")
                If haVersioneAttuale Then
                    Dim testo As String = "The installed version " & VersioneAttuale & " is very old. A new software version " & VersioneNuova & " is available!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Update coverage until " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "All versions between the current one and the new one must be installed."
                Else
                    Dim testo As String = "A new software version is available!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Update coverage until " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "All intermediate versions must be installed."
                End If
            Case lng.StartsWith("E")
                If haVersioneAttuale Then
                    Dim testo As String = "The installed version " & VersioneAttuale & " is very old. A new software version " & VersioneNuova & " is available!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Update coverage until " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "All versions between the current one and the new one must be installed."
                Else
                    Dim testo As String = "A new software version is available!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Update coverage until " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "All intermediate versions must be installed."
                End If
            Case Else
                If haVersioneAttuale Then
                    Dim testo As String = "The installed version " & VersioneAttuale & " is very old. A new software version " & VersioneNuova & " is available!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Update coverage until " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "All versions between the current one and the new one must be installed."
                Else
                    Dim testo As String = "A new software version is available!"
                    If dataCopertura <> "" Then
                        testo = testo & Chr(13) & "Update coverage until " & dataCopertura & "."
                    End If
                    msg = testo & Chr(13) & Chr(13) & "All intermediate versions must be installed."
                End If
        End Select

        Return msg
    End Function

    Private Function GetMessageAggiornamentoEseguito(LangCode As String, VersioneAttuale As String) As String
        Dim lng As String = (If(LangCode, "EN")).ToUpper()
        Dim msg As String
        Select Case True
            Case lng.StartsWith("I")
                ' Shown when neither the latest release nor the allowed version is newer than the
                ' installed one; it reports the current version passed in by the caller.
                msg = "Aggiornamento eseguito." & Chr(13) & "Il software e' alla sua versione piu' recente " & VersioneAttuale & "."
            Case lng.StartsWith("D")
                msg = "Update executed." & Chr(13) & "The software is at its most recent version " & VersioneAttuale & "."
            Case lng.StartsWith("E")
                msg = "Update executed." & Chr(13) & "The software is at its most recent version " & VersioneAttuale & "."
            Case Else
                msg = "Update executed." & Chr(13) & "The software is at its most recent version " & VersioneAttuale & "."
        End Select
        Return msg
    End Function

End Module
