Imports Geostru.Translation

Partial Module Module_PreClickOnce

    ''' <summary>
    ''' Avvio del programma, chiamato dal costruttore della finestra principale: impostazioni,
    ''' licenza, progetto vuoto e splash.
    ''' </summary>
    Public Sub InizializzaClickOnce()
        ClassPub.Aggiornamenti = New Class_Aggiornamenti_SenzaClickOnce(Application.ProductName, "Settings", 0)
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        AddHandler Application.ThreadException, AddressOf ClassPub.ErrorHandler
        Progetto = New ClassProgetto()
        ClassPub.showSplash()
    End Sub

    ''' <summary>
    ''' Legge le impostazioni salvate; a caricamento finito la splash si chiude e una versione DEMO
    ''' o TRIAL apre la finestra di attivazione (benvenuto, giorni di prova, fine demo), che salva
    ''' l'e-mail dell'utente.
    ''' </summary>
    Public Sub CaricaImpostazioni()
        ClassRegistrazione.LicenzaGPA_WP.Email = GetSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "Email", "")
        ChiudiSplash()
        Dim Versione As ClassRegistrazione.EVersion = ClassRegistrazione.VersioneGPA_WP()
        If Versione = ClassRegistrazione.EVersion.DEMO Or Versione = ClassRegistrazione.EVersion.TRIAL Then
            ClassRegistrazione.MostraFinestraAttivazioneGPA_WP("")
        End If
    End Sub

    Public Sub CaricaDocumentiRecenti()
        MDIParent1.InizializzaDocumentiRecenti()
    End Sub

    ''' <summary>
    ''' Controlli di licenza prima di un lavoro: False (con avviso) se la versione non lo consente.
    ''' </summary>
    Public Function VerificaLicenza(ByVal Notifica As NotifyIcon, ByVal NascondiTrial As Boolean, ByVal NascondiDemo As Boolean) As Boolean
        Return AvvisoVersione(Notifica, NascondiTrial, NascondiDemo)
    End Function

    Public Function VedoModuloClickOnce(ByVal Notifica As NotifyIcon, ByVal NascondiTrial As Boolean, ByVal NascondiDemo As Boolean) As Boolean
        Return AvvisoVersione(Notifica, NascondiTrial, NascondiDemo)
    End Function

    Public Function VerificaVersioneRuntime(ByVal Notifica As NotifyIcon, ByVal NascondiTrial As Boolean, ByVal NascondiDemo As Boolean) As Boolean
        Return AvvisoVersione(Notifica, NascondiTrial, NascondiDemo)
    End Function

    ''' <summary>
    ''' Connessione a Internet presente; altrimenti un avviso nella barra di notifica e False.
    ''' </summary>
    Public Function VerificaConnessione(ByVal Notifica As NotifyIcon, ByVal NascondiTrial As Boolean, ByVal NascondiDemo As Boolean) As Boolean
        Dim connesso As Boolean
        Try
            connesso = InternetGetConnectedState(0, 0)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Fuori da Windows non c'è wininet.dll
            connesso = Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        End Try
        If connesso Then Return True
        Notifica.BalloonTipTitle = Application.ProductName
        Notifica.BalloonTipText = If(ClassTranslate.Translate().CurrentLanguage = "Eng", "No internet connection", "Nessuna connessione a Internet")
        Notifica.ShowBalloonTip(3000)
        Return False
    End Function

    ''' <summary>
    ''' Blocco &gt; 0 se la versione non consente di aprire il documento.
    ''' </summary>
    Public Sub CheckLicense(ByRef Blocco As Integer)
        Blocco = If(AvvisoVersione(MDIParent1.NotifyIcon1, True, True), 0, 1)
    End Sub

End Module
