' Checks for program updates and launches them. Inizializza binds three status objects and the
' main form, picks a localized message set and, once a background connectivity probe succeeds,
' posts CheckUpdater onto the form's thread. CheckUpdater starts an asynchronous version check
' whose complete event leads to ImpostaInfoNews, which fills the warning pane, the update button
' and WarningText. EseguiAggiornamentoGPA_WP is the user-driven entry point: it needs that check
' to have been started, asks for confirmation and runs CheckCandidate, then
' CreaScriptaggiornamento, which starts an external setup program and closes the main form. All
' licence and version data comes from the shared ClassRegistrazione.LicenzaGPA_WP object.
Imports System.IO
Imports System.Net.Http

Public Class Class_Aggiornamenti_SenzaClickOnce
    Private mdiForm1 As Form
    ''' <summary>
    ''' Localized messages keyed 1 to 21, built by Inizializza; every lookup elsewhere assumes
    ''' Inizializza has already run.
    ''' </summary>
    Private testi As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Set only by CheckUpdater; EseguiAggiornamentoGPA_WP does nothing while it is Nothing or not
    ''' yet initialized.
    ''' </summary>
    Private checkUpd As ICheckVersion
    ''' <summary>
    ''' Typed as Object, so the Text, Visible, StatusGlyph, ToolTipText and Enabled members used on
    ''' these three are resolved by late binding at run time; an object lacking one raises an error
    ''' only when that member is reached.
    ''' </summary>
    Private paneInfoVersione As Object
    Private paneInfoWarning As Object
    Private updateButton As Object

    Private ClickOnceTry As Boolean
    Private Revisione As Boolean
    Public Property ProductID As Integer
    Public Property KeyReg As String
    Public Property KeySectionSettings As String
    Private Property Language As String
    Private _warningText As String = ""
    ''' <summary>
    ''' Empty until ImpostaInfoNews completes, then the multi-line text built there; if that method
    ''' throws part-way, the previous value stays.
    ''' </summary>
    Public ReadOnly Property WarningText As String
        Get
            Return _warningText
        End Get
    End Property
    ''' <summary>
    ''' Rejects a null or empty KeyReg or KeySectionSettings with ArgumentException; ProductID is
    ''' stored without checks.
    ''' </summary>
    Public Sub New(KeyReg As String, KeySectionSettings As String, ProductID As Integer)
        If String.IsNullOrEmpty(KeyReg) Then _
                Throw New ArgumentException(String.Format(StringTable.Read(12219), StringTable.Read(8596)), StringTable.Read(8596))
        If String.IsNullOrEmpty(KeySectionSettings) Then _
                Throw New ArgumentException(String.Format(StringTable.Read(12219), StringTable.Read(8590)), StringTable.Read(8590))

        Me.KeyReg = KeyReg
        Me.KeySectionSettings = KeySectionSettings
        Me.ProductID = ProductID
    End Sub
    ''' <summary>
    ''' Must run before any member that reads testi or the bound objects. mdiPari is upper-cased and
    ''' selects one of four message sets, the last being the fallback for any unrecognized code; a
    ''' Nothing mdiPari throws at ToUpper.
    ''' </summary>
    Friend Sub Inizializza(paneInfoVersione As Object, paneInfoWarning As Object, updateButton As Object, mdiPari As String, f0 As Form)
        If paneInfoVersione Is Nothing Then Throw New ArgumentNullException(StringTable.Read(8613))
        If paneInfoWarning Is Nothing Then Throw New ArgumentNullException(StringTable.Read(15611))
        If updateButton Is Nothing Then Throw New ArgumentNullException(StringTable.Read(12807))
        If f0 Is Nothing Then Throw New ArgumentNullException(StringTable.Read(12848))
        Me.paneInfoVersione = paneInfoVersione
        Me.paneInfoWarning = paneInfoWarning
        Me.updateButton = updateButton
        mdiForm1 = f0
        Language = mdiPari.ToUpper()
        testi = New Dictionary(Of Integer, String)
        Select Case Language
            Case StringTable.Read(12857)
                testi.Add(1, StringTable.Read(12917))
                testi.Add(2, StringTable.Read(2313))
                testi.Add(3, StringTable.Read(2113))
                testi.Add(4, StringTable.Read(14140))
                testi.Add(5, StringTable.Read(2152))
                testi.Add(6, StringTable.Read(13877))
                testi.Add(7, StringTable.Read(2249))
                testi.Add(8, StringTable.Read(13793))
                testi.Add(9, StringTable.Read(2189))
                testi.Add(10, StringTable.Read(13396))
                testi.Add(11, StringTable.Read(13334))
                testi.Add(12, StringTable.Read(13484))
                testi.Add(13, StringTable.Read(13418))
                testi.Add(14, StringTable.Read(2320))
                testi.Add(15, StringTable.Read(14071))
                testi.Add(16, StringTable.Read(13497))
                testi.Add(17, StringTable.Read(2596))
                testi.Add(18, StringTable.Read(2491))
                testi.Add(19, StringTable.Read(14197))
                testi.Add(20, StringTable.Read(2382))
                testi.Add(21, StringTable.Read(13539))
            Case StringTable.Read(12860)
                testi.Add(1, StringTable.Read(2833))
                testi.Add(2, StringTable.Read(1356))
                testi.Add(3, StringTable.Read(3225))
                testi.Add(4, StringTable.Read(1337))
                testi.Add(5, StringTable.Read(2849))
                testi.Add(6, StringTable.Read(2909))
                testi.Add(7, StringTable.Read(1458))
                testi.Add(8, StringTable.Read(3344))
                testi.Add(9, StringTable.Read(1524))
                testi.Add(10, StringTable.Read(1040))
                testi.Add(11, StringTable.Read(3415))
                testi.Add(12, StringTable.Read(1842))
                testi.Add(13, StringTable.Read(1272))
                testi.Add(14, StringTable.Read(1367))
                testi.Add(15, StringTable.Read(1495))
                testi.Add(16, StringTable.Read(3325))
                testi.Add(17, StringTable.Read(1588))
                testi.Add(18, StringTable.Read(1739))
                testi.Add(19, StringTable.Read(1076))
                testi.Add(20, StringTable.Read(3204))
                testi.Add(21, StringTable.Read(2966))
            Case StringTable.Read(12838)
                testi.Add(1, StringTable.Read(8104))
                testi.Add(2, StringTable.Read(8187))
                testi.Add(3, StringTable.Read(4108))
                testi.Add(4, StringTable.Read(4130))
                testi.Add(5, StringTable.Read(4184))
                testi.Add(6, StringTable.Read(4219))
                testi.Add(7, StringTable.Read(4279))
                testi.Add(8, StringTable.Read(4310))
                testi.Add(9, StringTable.Read(4332))
                testi.Add(10, StringTable.Read(4393))
                testi.Add(11, StringTable.Read(4428))
                testi.Add(12, StringTable.Read(4505))
                testi.Add(13, StringTable.Read(4517))
                testi.Add(14, StringTable.Read(4593))
                testi.Add(15, StringTable.Read(4584))
                testi.Add(16, StringTable.Read(4650))
                testi.Add(17, StringTable.Read(4678))
                testi.Add(18, StringTable.Read(4882))
                testi.Add(19, StringTable.Read(4902))
                testi.Add(20, StringTable.Read(5138))
                testi.Add(21, StringTable.Read(5189))
            Case Else
                testi.Add(1, StringTable.Read(5488))
                testi.Add(2, StringTable.Read(5532))
                testi.Add(3, StringTable.Read(5594))
                testi.Add(4, StringTable.Read(5569))
                testi.Add(5, StringTable.Read(5606))
                testi.Add(6, StringTable.Read(5634))
                testi.Add(7, StringTable.Read(5719))
                testi.Add(8, StringTable.Read(5755))
                testi.Add(9, StringTable.Read(5814))
                testi.Add(10, StringTable.Read(5826))
                testi.Add(11, StringTable.Read(5887))
                testi.Add(12, StringTable.Read(5938))
                testi.Add(13, StringTable.Read(5979))
                testi.Add(14, StringTable.Read(6048))
                testi.Add(15, StringTable.Read(59546))
                testi.Add(16, StringTable.Read(59754))
                testi.Add(17, StringTable.Read(59800))
                testi.Add(18, StringTable.Read(60083))
                testi.Add(19, StringTable.Read(60185))
                testi.Add(20, StringTable.Read(60334))
                testi.Add(21, StringTable.Read(60434))
        End Select

        ' The probe runs on the thread pool and its continuation off the UI thread, so
        ' CheckUpdater is posted with BeginInvoke only when the probe ran to completion, returned
        ' True and the form still has a live handle; any other outcome or exception just skips the
        ' update check.
        Task.Run(Function() ClassRegistrazione.LicenzaGPA_WP.IsWebConnected("")).ContinueWith(Sub(t)
                                                                                                  Try
                                                                                                      If t.Status <> TaskStatus.RanToCompletion Then Exit Sub
                                                                                                      If Not t.Result Then Exit Sub
                                                                                                      If f0.IsDisposed Then Exit Sub
                                                                                                      If Not f0.IsHandleCreated Then Exit Sub
                                                                                                      f0.BeginInvoke(New MethodInvoker(Sub() CheckUpdater()))
                                                                                                  Catch ex As Exception
                                                                                                  End Try
                                                                                              End Sub)


        ' The user name is optional: a failing or blank read leaves it out of the label.
        Dim nUser As String = ""
        Try
            nUser = ClassRegistrazione.LicenzaGPA_WP.NameUser
        Catch
        End Try
        If nUser Is Nothing Then nUser = "" ' Previene situazione impossibile
        nUser = nUser.Trim
        ' Only the part of ProductVersion before '+' is kept, so 1.4.2+abc shows as 1.4.2; the
        ' user name is appended with the same separator only when non-blank, and the whole label
        ' is upper-cased.
        paneInfoVersione.Text = (Application.ProductName & StringTable.Read(60647) & Application.ProductVersion.Split("+"c)(0) & If(nUser.Length > 0, StringTable.Read(60647) & nUser, "")).ToUpper
    End Sub
    ''' <summary>
    ''' Runs on the UI thread through the BeginInvoke in Inizializza; the handler is attached before
    ''' the check starts, so it is in place when complete is raised.
    ''' </summary>
    Private Sub CheckUpdater()
        checkUpd = New ClassCheckVersion(ClassRegistrazione.LicenzaGPA_WP, Application.ProductVersion)
        AddHandler checkUpd.complete, AddressOf Me.SoftwareCheckUpdate_complete
        checkUpd.CheckAsyncUpdates()
    End Sub

    ''' <summary>
    ''' CheckUpdateUserCor is called on every completion, but only an updatable result changes the
    ''' UI; otherwise pane, button and WarningText stay as they were.
    ''' </summary>
    Private Sub SoftwareCheckUpdate_complete(sender As Object, e As CheckVersionEventArgs)
        Dim level As Short
        Dim canUpdate As Boolean
        Dim isMaintenanceExpired As Boolean
        ClassRegistrazione.LicenzaGPA_WP.CheckUpdateUserCor("", level, canUpdate, isMaintenanceExpired)

        If e.Aggiornabile Then
            ImpostaInfoNews(False)
            Return
        End If
    End Sub
    ''' <summary>
    ''' The parameter shadows the Revisione field, so the caller picks the text set. The outer Try
    ''' swallows any failure, which can leave the UI partly updated and WarningText unchanged.
    ''' </summary>
    Private Sub ImpostaInfoNews(Optional revisione As Boolean = False)
        Dim mess As String
        Try
            If revisione Then
                paneInfoWarning.Text = StringTable.Read(60826).ToUpper
            Else
                paneInfoWarning.Text = (StringTable.Read(60867) & ClassRegistrazione.LicenzaGPA_WP.UpdateVersion).ToUpper
            End If
            paneInfoWarning.Visible = True
            Try
                ' The glyph follows UserCanUpdate, one resource when the user may update and
                ' another otherwise; a missing resource is ignored and the old glyph stays.
                paneInfoWarning.StatusGlyph = If(ClassRegistrazione.LicenzaGPA_WP.UserCanUpdate,
                                         My.Resources.ResourceManager.GetObject(StringTable.Read(61047)),
                                         My.Resources.ResourceManager.GetObject(StringTable.Read(60995)))
            Catch ex As Exception
            End Try
            Dim serialmezzo As String
            If revisione Then
                serialmezzo = StringTable.Read(61075) + Environment.NewLine + StringTable.Read(61063)
            Else
                serialmezzo = StringTable.Read(61118) + Environment.NewLine + ClassRegistrazione.LicenzaGPA_WP.UpdateVersion + Environment.NewLine + StringTable.Read(61100)
            End If
            ' If the button rejects a tooltip, its label falls back to a fixed text before being
            ' assigned below.
            Try
                updateButton.ToolTipText = serialmezzo.ToUpper
            Catch ex As Exception
                serialmezzo = StringTable.Read(61132)
            End Try
            updateButton.Enabled = True
            updateButton.Text = serialmezzo.ToUpper
            ' testi(1) serves both as the pop-up notification and as the first line of the stored
            ' message.
            GeostruNotification.Notifica(testi(1), 2500)

            If Not revisione Then

                mess = testi(1) + Environment.NewLine
                mess += StringTable.Read(61157) + ClassRegistrazione.LicenzaGPA_WP.version + Environment.NewLine
                mess += StringTable.Read(61207) + ClassRegistrazione.LicenzaGPA_WP.UpdateVersion + Environment.NewLine

                ' When the licence does not allow updating, the message adds testi(2) and the
                ' expiration value; otherwise it ends with testi(6).
                If Not ClassRegistrazione.LicenzaGPA_WP.UserCanUpdate Then
                    mess += testi(2) + Environment.NewLine + StringTable.Read(61185) + CStr(ClassRegistrazione.LicenzaGPA_WP.ExpirationForuser)
                Else
                    mess += testi(6)
                End If
            Else

                ' For a revision the stored message is the same two-line text used for the button.
                mess = StringTable.Read(61075) + Environment.NewLine + StringTable.Read(61063)
            End If
            _warningText = mess
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Caption shared by every message box in this class.
    ''' </summary>
    Private Shared Function TitoloMessaggi() As String
        Return StringTable.Read(61310)
    End Function
    ''' <summary>
    ''' Esegue l'aggiornamento del programma dopo la conferma dell'utente
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EseguiAggiornamentoGPA_WP()

        ' Guards run in order: the version check must be started and initialized, an update must
        ' be available unless Revisione is set, and the licence must allow updating; each failing
        ' guard returns after at most one message.
        If checkUpd Is Nothing Then Return
        If Not checkUpd.IsInizialized Then Return

        If Revisione = False Then
            If ClassRegistrazione.LicenzaGPA_WP.UpdateAvailable = False Then
                MessageBox.Show(testi(18), TitoloMessaggi(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
        End If
        If Not ClassRegistrazione.LicenzaGPA_WP.UserCanUpdate Then
            MessageBox.Show(testi(2), TitoloMessaggi(), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim mess As String = testi(1) & Environment.NewLine & Environment.NewLine
        If Revisione Then
            mess += StringTable.Read(61286) & Environment.NewLine
        Else
            mess += StringTable.Read(61295) & ClassRegistrazione.LicenzaGPA_WP.version & Environment.NewLine
            mess += StringTable.Read(61337) & ClassRegistrazione.LicenzaGPA_WP.UpdateVersion & Environment.NewLine
        End If
        mess += Environment.NewLine
        ' IsMajorUpdate throws when either version has fewer than two components or is Nothing;
        ' that aborts the whole update with testi(20) before any question is asked.
        Try
            If IsMajorUpdate(ClassRegistrazione.LicenzaGPA_WP.UpdateVersion, ClassRegistrazione.LicenzaGPA_WP.version) Then
                mess += testi(19) & Environment.NewLine
            End If
        Catch ex As Exception
            MessageBox.Show(testi(20), TitoloMessaggi(), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        mess += testi(5) & StringTable.Read(61323) & testi(17)
        ' No does nothing; Yes continues only if CheckCandidate approves, and then
        ' CreaScriptaggiornamento starts the setup and closes the main form.
        Select Case MessageBox.Show(mess, TitoloMessaggi(), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            Case DialogResult.No
            Case DialogResult.Yes
                If Not CheckCandidate() Then Return
                CreaScriptaggiornamento()
        End Select
    End Sub

    ''' <summary>
    ''' Controlli prima dell'aggiornamento
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckCandidate() As Boolean
        ' A version not judged higher passes directly. For a higher one the licence must be
        ' deactivated first; if DeActivate returns False the update is refused with testi(18).
        If Not IsMajorUpdate(ClassRegistrazione.LicenzaGPA_WP.UpdateVersion, ClassRegistrazione.LicenzaGPA_WP.version) Then Return True
        ' Abbiamo aggiornamento maggiore
        If ClassRegistrazione.LicenzaGPA_WP.DeActivate() Then Return True
        MessageBox.Show(testi(18), TitoloMessaggi(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    ''' <summary>
    ''' Turns a version component into a number: after the Replace, Val reads the leading numeric
    ''' part and stops at the first non-numeric character, so 12b gives 12 and an empty string gives
    ''' 0; any exception also yields 0.
    ''' </summary>
    Public Shared Function Valr(value As String) As Double
        Try
            If value Is DBNull.Value Then Return 0.0
            Return Val(Replace(value, StringTable.Read(57765), StringTable.Read(57771)))
        Catch ex As Exception
            Return 0.0
        End Try
    End Function
    ''' <summary>
    ''' Splits both strings on the same separator and compares component by component, returning
    ''' True as soon as the first string's major, then minor, then third component is larger. For
    ''' example components (5, 2) against (5, 1) give True, while (5, 1, 3) against (5, 1, 3) give
    ''' False.
    ''' </summary>
    Private Shared Function IsMajorUpdate(versione As String, versionePiuRecente As String) As Boolean
        Dim ver0() As String = versione.Split(StringTable.Read(57899))
        Dim ver1() As String = versionePiuRecente.Split(StringTable.Read(57899))
        If Valr(ver0(0)) > Valr(ver1(0)) Then
            ' AggiornamentoMaggiore
            Return True
        End If

        If Valr(ver0(1)) > Valr(ver1(1)) Then
            'aggiornamento minore
            Return True
        End If

        ' A third component is compared only when both versions have one; otherwise versions equal
        ' in the first two parts count as not higher.
        If ver0.Length > 2 AndAlso ver1.Length > 2 Then
            ' Aggiornamento di bugfix
            If Valr(ver0(2)) > Valr(ver1(2)) Then Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' restituisce se l'indirizzo è disponibile
    ''' </summary>
    ''' <param name="url"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function IsValidLink(url As String) As Boolean
        ' Blocks its caller for up to 8 seconds. Only the headers are awaited, so the body is not
        ' downloaded; any 2xx status gives True, and any exception, including the timeout, gives
        ' False.
        Try
            Using client As HttpClient = New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(8)

                Using response = client.SendAsync(New HttpRequestMessage(HttpMethod.[Get], url), HttpCompletionOption.ResponseHeadersRead).GetAwaiter().GetResult()
                    Return response.IsSuccessStatusCode
                End Using
            End Using
        Catch ex As Exception
            Return False 'situazioni eccezionali (dominio non raggiungibile, ...)
        End Try
    End Function


    Private Sub ScaricaAggiornamento(fileAggiornamento As String)
        Dim argomenti As String
        Dim lingua As Integer
        ' Language was upper-cased in Inizializza; one language code maps to 1 and every other
        ' value to 2 for the setup program.
        If Language = StringTable.Read(57932) Then
            lingua = 1
        Else
            lingua = 2
        End If
        ' The setup program must be in the application's startup folder; if it is absent the user
        ' sees testi(7) and nothing is started.
        Dim setupload As String = Application.StartupPath & StringTable.Read(57979)

        If File.Exists(setupload) = True Then
            ' The arguments are the running executable's path, the update address and the language
            ' number, joined by the same separator.
            argomenti = Application.ExecutablePath & StringTable.Read(58007) & fileAggiornamento & StringTable.Read(58007) & lingua.ToString()
            ' UseShellExecute must be True for the Verb to be applied when the process starts.
            Dim processo As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(setupload, argomenti) With {.UseShellExecute = True, .Verb = StringTable.Read(57965)}
            Process.Start(processo)
        Else
            MessageBox.Show(testi(7) + StringTable.Read(58005), TitoloMessaggi(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub


    Private Sub CreaScriptaggiornamento()
        Dim updateAddress As String = ClassRegistrazione.LicenzaGPA_WP.UpdateLinkExe
        ' For a minor update a reworked address is tried: the text after the last occurrence of
        ' one marker is edited by a Replace, the part before it gets another fragment appended,
        ' and the result is lower-cased. It replaces the original address only if IsValidLink
        ' reaches it.
        If ClassRegistrazione.LicenzaGPA_WP.UpdateMinor Then
            Dim ind As Integer = InStrRev(updateAddress, StringTable.Read(58040))
            Dim clau As String = Replace(Mid(updateAddress, ind + 1, Len(updateAddress)), StringTable.Read(58100), StringTable.Read(58104))
            Dim alternativo As String = String.Concat(Mid(updateAddress, 1, ind - 1) & StringTable.Read(58066), clau).ToLower
            If IsValidLink(alternativo) Then
                updateAddress = alternativo
            End If
        End If
        ' The main form is closed right after ScaricaAggiornamento returns, whether or not the
        ' setup was started; TopMost is set just before Close.
        ScaricaAggiornamento(updateAddress)
        Me.mdiForm1.TopMost = True
        Me.mdiForm1.Close()
    End Sub


    Private Shared Sub Pulizia()
    End Sub

End Class
