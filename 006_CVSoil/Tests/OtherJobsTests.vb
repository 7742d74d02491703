Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports CVSoil

''' <summary>
''' The other jobs of the main window (options, tip, update check, registration and about, help,
''' language, status-bar box), each started as the window starts it: its ribbon item is pressed
''' and the windows it opens are answered.
''' </summary>
Public Class OtherJobsTests
    Implements IDisposable

    Private ReadOnly f As MDIParent1
    Private ReadOnly contesto As SynchronizationContext = SynchronizationContext.Current

    Public Sub New()
        ' As in the program: awaits in the click handlers come back to the window's thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        f = New MDIParent1()
        Using New Risposte()
            f.Show()
            Application.DoEvents()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMainForm(f)
        Application.DoEvents()
        SynchronizationContext.SetSynchronizationContext(contesto)
    End Sub

    ''' <summary>
    ''' Options: the decimals typed in the dialog become the project's and the open stratigraphy
    ''' editor is written again with them (its results with two decimals more); Cancel keeps them.
    ''' </summary>
    <Fact>
    Public Sub OptionsChangeTheDecimalsOfTheOpenEditor()
        Dim s As New ClassSondaggio("S1")
        s.Stratigrafia(0) = New ClassStrato()
        s.Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.NSPT) With {.Selected = True})
        Progetto.Zone(0).Sondaggi.Add(s)
        Progetto.ToTreeView(f.TreeView1)
        f.TreeView1.SelectedNode = f.TreeView1.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "STRATIGRAFIA")
        Dim editor = CType(Module_PreClickOnce.OpenedControl, ControlSondaggio)
        Dim risultati = CType(editor.SplitContainer1.Panel2.Controls(0), ControlParametro).C1FlexGridRisultati
        Assert.Equal("0.0000", risultati.Cols(1).Format)

        Using r As New Risposte(Sub(d As DialogOpzioni)
                                    Assert.Equal("2", d.C1TextBox1.Text)
                                    d.C1TextBox1.Value = "4"
                                    d.C1ButtonOk.PerformClick()
                                End Sub,
                                Sub(d As DialogOpzioni)
                                    d.C1TextBox1.Value = "1"
                                    d.C1ButtonAnnulla.PerformClick()
                                End Sub)
            Finestre.Premi(f, "RibbonButton4")
            Assert.Equal(4, ClassOpzioniProgetto.Istanza.CifreDecimali)
            Assert.Equal("0.000000", risultati.Cols(1).Format)
            Finestre.Premi(f, "RibbonButtonOpzioni2")
            Assert.Equal(4, ClassOpzioniProgetto.Istanza.CifreDecimali)
            Assert.Equal({"Opzioni", "Opzioni"}, r.Titoli)
        End Using
        ClassOpzioniProgetto.Istanza.CifreDecimali = 2
    End Sub

    ''' <summary>
    ''' Tip: the suggestion form opens until the user ticks "don't show it again" and closes it
    ''' with OK; then the button opens nothing.
    ''' </summary>
    <Fact>
    Public Sub TipFormOpensUntilTheUserTurnsItOff()
        Dim chiave = Dormeto.Localizer.PromptResources.Formsuggeriemtofinestra
        SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, chiave, "False")
        Using r As New Risposte(Sub(t As FormSuggerimento)
                                    t.CheckBoxNonMostrare.Checked = True
                                    t.C1ButtonOK.PerformClick()
                                End Sub)
            Finestre.Premi(f, "RibbonButtonTip")
            Assert.Single(r.Titoli)
        End Using
        Assert.False(FormSuggerimento.MostaFinestra())
        Using r As New Risposte()
            Finestre.Premi(f, "RibbonButtonTip")
            Assert.Empty(r.Titoli)
        End Using
        SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, chiave, "False")
    End Sub

    ''' <summary>
    ''' Update check of an unlicensed copy: the licence answers no result, so the user is told that
    ''' the check could not be made, and the wait cursor is gone.
    ''' </summary>
    <Fact>
    Public Sub UpdateCheckOfAnUnlicensedCopyEndsWithItsMessage()
        Using r As New Risposte()
            Finestre.Premi(f, "RibbonButtonVersioneEControllo")
            Finestre.Attendi(Function() r.Titoli.Count > 0)
            Assert.Equal({"Aggiornamento"}, r.Titoli)
        End Using
        Assert.False(Application.UseWaitCursor)
    End Sub

    ''' <summary>
    ''' Registration is refused and the copy stays DEMO; the version label opens the about box.
    ''' </summary>
    <Fact>
    Public Sub RegistrationIsRefusedAndTheVersionLabelOpensAbout()
        Using r As New Risposte()
            Finestre.Premi(f, "RibbonButtonReg")
            Assert.Equal(ClassRegistrazione.EVersion.DEMO, ClassRegistrazione.VersioneGPA_WP())
            Finestre.Premi(f, "RibbonLabelVersione")
            Assert.Equal(2, r.Titoli.Count)
            Assert.Contains("DEMO", r.Testi.Single())
        End Using
    End Sub

    ''' <summary>
    ''' Help opens the program's .chm (Mono has no viewer for it and says so in a message box).
    ''' </summary>
    <Fact>
    Public Sub HelpAsksForTheChm()
        Using r As New Risposte()
            Finestre.Premi(f, "RibbonButton2")
            Finestre.Attendi(Function() r.Testi.Count > 0)
            Assert.Contains(ClassPub.HelpFile.Replace("\", "/"), r.Testi(0))
        End Using
    End Sub

    ''' <summary>
    ''' Language: the choice of the language, then the main window closes.
    ''' </summary>
    <Fact>
    Public Sub LanguageChoiceClosesTheWindow()
        Using r As New Risposte()
            Finestre.Premi(f, "RibbonButtonSelezionaLingua")
            Assert.Single(r.Titoli)
        End Using
        Assert.False(f.Visible)
    End Sub

    ''' <summary>
    ''' A double click on the application button (the mouse messages that X sends for one: down, up,
    ''' double click, up) does what its handler does: the window closes.
    ''' </summary>
    <Fact>
    Public Sub DoubleClickOnTheApplicationButtonClosesTheWindow()
        Dim b = CType(Campo(f.RibbonApplicationMenu1, "Views"), IEnumerable).Cast(Of Control)().Single()
        Dim wndProc = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        For Each m In {&H201, &H202, &H203, &H202}
            wndProc.Invoke(b, {Message.Create(b.Handle, m, New IntPtr(If(m = &H202, 0, 1)), New IntPtr(&H50005))})
        Next
        Application.DoEvents()
        Assert.True(f.IsDisposed)
    End Sub

    ''' <summary>
    ''' Status-bar box: a unit typed in it is named; Enter on an expression shows its value; the
    ''' secret command brings the AI promo bar back.
    ''' </summary>
    <Fact>
    Public Sub StatusBarBoxNamesUnitsComputesAndTakesTheSecretCommand()
        Dim box = CType(Membro(f, "RibbonTextBox1"), C1.Win.Ribbon.RibbonTextBox)
        box.Text = "kPa"
        Assert.Equal("Pressure, stress", box.Text)

        box.Text = "2+3*4"
        Using r As New Risposte()
            Finestre.Invio(box)
            Assert.Equal({"2+3*4 = 14"}, r.Testi)
        End Using

        DormetoAI.Promo.MarkShown(KEY_AI_ASSISTANT)
        For Each c In f.Controls.OfType(Of DormetoAI.AIPromoInfoBar)().ToArray()
            c.Dispose()
        Next
        box.Text = "testmito"
        Using r As New Risposte()
            Finestre.Invio(box)
            Assert.Empty(r.Titoli)
        End Using
        Assert.Equal("", box.Text)
        Assert.Single(f.Controls.OfType(Of DormetoAI.AIPromoInfoBar)())
    End Sub

End Class

''' <summary>
''' Support e-mail: the dialog sends its message, with the project attached, to the SMTP server
''' that the GEOSTRU_* variables name (here one on this machine).
''' </summary>
Public Class SupportEmailTests
    Implements IDisposable

    Private ReadOnly variabili As String() = {"GEOSTRU_USER", "GEOSTRU_PASS", "GEOSTRU_SMTP", "GEOSTRU_PORT"}
    Private ReadOnly server As New ServerSmtp()

    Public Sub New()
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        Environment.SetEnvironmentVariable("GEOSTRU_USER", "user")
        Environment.SetEnvironmentVariable("GEOSTRU_PASS", "pass")
        Environment.SetEnvironmentVariable("GEOSTRU_SMTP", "127.0.0.1")
        Environment.SetEnvironmentVariable("GEOSTRU_PORT", server.Porta.ToString())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each v In variabili
            Environment.SetEnvironmentVariable(v, Nothing)
        Next
        server.Dispose()
    End Sub

    <Fact>
    Public Sub SupportEmailReachesTheSmtpServer()
        Dim progetto = Path.Combine(Path.GetTempPath(), "vbmisc-prova.CVSoil")
        File.WriteAllText(progetto, "progetto")
        Using d As New DialogSendEmail()
            d.Show()
            d.C1TextBoxDa.Value = "user@cvsoil.example"
            d.C1TextBoxA.Value = "support@cvsoil.example"
            d.C1TextBoxOggetto.Value = "CVSoil 1.0"
            d.C1TextBoxCorpo.Value = "corpo del messaggio"
            d.C1TextBoxFile.Value = Path.GetFileName(progetto)
            d.FileName = progetto
            Using r As New Risposte()
                d.C1ButtonInvia.PerformClick()
                Assert.Equal({"Message sent succesfuly"}, r.Testi)
            End Using
        End Using
        File.Delete(progetto)
        Assert.True(server.Ricevuto.Wait(10000))
        Assert.Contains("Subject: CVSoil 1.0", server.Dati)
        Assert.Contains("corpo del messaggio", server.Dati)
        Assert.Contains("vbmisc-prova.CVSoil", server.Dati)
    End Sub

    ''' <summary>
    ''' A fresh start: the activation window asks for the e-mail and refuses the key, the copy stays
    ''' DEMO; the support e-mail of the main window then goes out from that address.
    ''' </summary>
    <Fact>
    Public Sub FreshStartTakesTheSenderOfTheSupportEmail()
        SaveSetting("CVSoil", "Settings", "Email", "")
        Dim f = StartMainForm(Sub(w As Form)
                                  Assert.Equal("", w.Controls.Find("Email", True)(0).Text)
                                  w.Controls.Find("Email", True)(0).Text = "user@cvsoil.example"
                                  w.Controls.Find("Key", True)(0).Text = "AAAA-BBBB-CCCC"
                                  CType(w.Controls.Find("Activate", True)(0), Button).PerformClick()
                                  Assert.Contains("refused", w.Controls.Find("Result", True)(0).Text)
                                  w.Close()
                              End Sub)
        Try
            Assert.Equal(ClassRegistrazione.EVersion.DEMO, ClassRegistrazione.VersioneGPA_WP())
            Using r As New Risposte("No", Sub(d As DialogSendEmail) d.BeginInvoke(Sub()
                                                                                  d.C1ButtonInvia.PerformClick()
                                                                                  d.Close()
                                                                              End Sub))
                Finestre.Premi(f, "RibbonButtonInviaEmail")
                Assert.Equal("Message sent succesfuly", r.Testi.Last())
            End Using
        Finally
            CloseMainForm(f)
        End Try
        Assert.True(server.Ricevuto.Wait(10000))
        Assert.Matches("(?m)^From: .*user@cvsoil\.example", server.Dati)
    End Sub

    ''' <summary>
    ''' Without both credential variables, or with a sender that is no address, nothing is sent.
    ''' </summary>
    <Fact>
    Public Sub NothingIsSentWithoutCredentialsOrSender()
        Assert.False(ClassPub.SenEmail("", "support@cvsoil.example", "s", "b", ""))
        Environment.SetEnvironmentVariable("GEOSTRU_PASS", Nothing)
        Assert.False(ClassPub.SenEmail("user@cvsoil.example", "support@cvsoil.example", "s", "b", ""))
        Assert.False(server.Ricevuto.Wait(200))
    End Sub

End Class

''' <summary>
''' The update itself, behind the licence: the version the licence allows is fetched over HTTP
''' from the update server (one on this machine), staged, and handed to the outside updater.
''' </summary>
Public Class UpdaterTests

    Private Class LicenzaConAggiornamento
        Public ReadOnly Property UpdateVersionForUser As String = "2.4.1.0"
    End Class

    <Fact>
    Public Sub UpdateIsDownloadedStagedAndHandedOn()
        Dim pacchetto = Encoding.ASCII.GetBytes("zip del pacchetto")
        Dim installazione = Path.Combine(Path.GetTempPath(), "vbmisc-installazione")
        Directory.CreateDirectory(installazione)
        Using http As New ServerHttp()
            http.Risorse("/cvsoil/2.4.1/manifest.txt") = Encoding.ASCII.GetBytes("Version=2.4.1" & vbLf & "PackageUrl=" & http.Radice & "pacchetto.zip")
            http.Risorse("/pacchetto.zip") = pacchetto
            Dim u As New CVSoilUpdater(http.Radice, "1.0.0.0", installazione)
            Using r As New Risposte()
                Dim t = UpdaterFlow.RunUpdateAsync(u, "2.4.1", New LicenzaConAggiornamento())
                Finestre.Attendi(Function() t.IsCompleted AndAlso r.Titoli.Count > 0)
                ' There is no outside updater in the install folder, so the hand-on fails and says so.
                Assert.Equal({"CVSoil 1.0.0.0 -> 2.4.1"}, r.Titoli)
                Assert.Contains("Geostru.Updater.exe", r.Testi(0))
            End Using
            Assert.Equal(pacchetto, File.ReadAllBytes(u.StagingPathFor("2.4.1")))
            File.Delete(u.StagingPathFor("2.4.1"))
        End Using
    End Sub

    ''' <summary>
    ''' Versions compare segment by segment as numbers; blank or broken versions are never newer.
    ''' </summary>
    <Fact>
    Public Sub VersionsCompareByNumbers()
        Dim u As New CVSoilUpdater("http://localhost/", "1.9.5.0", Path.GetTempPath())
        Assert.True(u.IsNewer("1.10.0"))
        Assert.False(u.IsNewer("1.9.5"))
        Assert.False(u.IsNewer(""))
        Assert.False(u.IsNewer("1.x"))
        Assert.True(u.IsMajorUpdate("1.9.6.0"))
        Assert.False(u.IsMajorUpdate("1.9.5.7"))
        Assert.Equal(1, CVSoilUpdater.CompareVersions("2.0.0.1", "2.0.0"))
        Assert.Equal(0, CVSoilUpdater.CompareVersions("", "2.0"))
        Assert.Equal("2.4.1", CVSoilUpdater.ThreeSegmentOf("2.4.1.740"))
        Assert.Equal("1.2", CVSoilUpdater.ThreeSegmentOf("1.2"))
    End Sub

End Class

''' <summary>
''' The rules under the jobs: the status-bar calculator, the licence's answers as the program
''' reads them, the maintenance bar's tiers, the promo bar's flag.
''' </summary>
Public Class OtherRulesTests

    Private Shared Function Valuta(formula As String) As Double
        Dim m = GetType(ClassBarraNavigazione).GetMethod("Evaluate", BindingFlags.Instance Or BindingFlags.NonPublic)
        Try
            Return CDbl(m.Invoke(New ClassBarraNavigazione(), {formula}))
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub CalculatorFollowsPrecedenceAndLeftToRight()
        Assert.Equal(14, Valuta("2 + 3 * 4"))
        Assert.Equal(5, Valuta("8-2-1"))
        Assert.Equal(64, Valuta("2^3^2"))
        Assert.Equal(-6, Valuta("-2*3"))
        Assert.Equal(4, Valuta("7.6\2"))
        Assert.Equal(1.5, Valuta("7.5%2"))
        Assert.Equal(5, Valuta("5+"))
        Assert.Throws(Of FormatException)(Function() Valuta("abc"))
    End Sub

    <Fact>
    Public Sub CalculatorWorksOutParenthesesFirst()
        Assert.Equal(20, Valuta("(2+3)*4"))
    End Sub

    <Fact>
    Public Sub UnitHintsTakeTheFirstMatch()
        Dim b As New ClassBarraNavigazione()
        Assert.Equal("Specific gravity", b.BarraStato_TxtInfo_Change("1.8 T/M3"))
        Assert.Equal("Stress", b.BarraStato_TxtInfo_Change("kN/mm2"))
        Assert.Equal("", b.BarraStato_TxtInfo_Change("12"))
    End Sub

    ''' <summary>
    ''' The licence refuses: status 0 is DEMO, and after the activation window the program reads it
    ''' as a demo whose time is over.
    ''' </summary>
    <Fact>
    Public Sub TheLicenceAnswerReadsAsARefusal()
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        ClassPub.Aggiornamenti = New Class_Aggiornamenti_SenzaClickOnce("CVSoil", "Settings", 0)
        ClassRegistrazione.DEMO = False
        Assert.Equal(ClassRegistrazione.EVersion.DEMO, ClassRegistrazione.VersioneGPA_WP())
        Using r As New Risposte()
            ClassRegistrazione.MostraFinestraAttivazioneGPA_WP("en")
            Assert.Equal(2, r.Titoli.Count)
            Assert.StartsWith("Demo Period Ended", r.Testi.Single())
        End Using
        Assert.True(ClassRegistrazione.DEMO)
        Assert.Equal(ClassRegistrazione.EVersion.DEMO, ClassRegistrazione.VersioneGPA_WP())
    End Sub

    ''' <summary>
    ''' A DEMO copy is told, with a desktop notification that closes by itself, that it cannot
    ''' save.
    ''' </summary>
    <Fact>
    Public Sub DemoCopyIsToldByADesktopNotification()
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        Dim avviso = Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(w) w.GetType().Name = "CustomNotification")
        Assert.True(ClassRegistrazione.VersioneDiprovaGPA_WP(""))
        Finestre.Attendi(Function() avviso() IsNot Nothing)
        Dim testi = avviso().Controls(0).Controls.Cast(Of Control)().Select(Function(c) c.Text)
        Assert.Contains("Non é possibile salvare, questa versione è una demo!", testi)
        Finestre.Attendi(Function() avviso() Is Nothing)
        Assert.Null(avviso())
    End Sub

    ''' <summary>
    ''' The maintenance bar shows from 30 days before the expiry, not again in a tier the user
    ''' dismissed, and never without an expiry date.
    ''' </summary>
    <Fact>
    Public Sub MaintenanceBarFollowsItsTiers()
        Dim k = "vbmisc" & Guid.NewGuid().ToString("N")
        Assert.False(DormetoMaintenance.Maintenance.ShouldShow(k, Date.MinValue))
        Assert.False(DormetoMaintenance.Maintenance.ShouldShow(k, Date.Today.AddDays(31)))
        Assert.True(DormetoMaintenance.Maintenance.ShouldShow(k, Date.Today.AddDays(10)))
        DormetoMaintenance.Maintenance.MarkDismissed(k, Date.Today.AddDays(10))
        Assert.False(DormetoMaintenance.Maintenance.ShouldShow(k, Date.Today.AddDays(10)))
        Assert.True(DormetoMaintenance.Maintenance.ShouldShow(k, Date.Today.AddDays(-10)))
        Assert.True(DormetoMaintenance.Maintenance.IsExpired(k, Date.Today.AddDays(-10)))
        DormetoMaintenance.Maintenance.ResetFlag(k)
    End Sub

End Class

''' <summary>
''' A one-message SMTP server on this machine (loopback, a free port) that takes any login.
''' </summary>
Friend NotInheritable Class ServerSmtp
    Implements IDisposable

    Private ReadOnly _l As New TcpListener(IPAddress.Loopback, 0)
    Public ReadOnly Ricevuto As New ManualResetEventSlim()
    Public Property Dati As String = ""
    Public ReadOnly Property Porta As Integer

    Public Sub New()
        _l.Start()
        Porta = CType(_l.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(AddressOf Servi) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Servi()
        Try
            Using c = _l.AcceptTcpClient(), s = c.GetStream(), r As New StreamReader(s, Encoding.ASCII), w As New StreamWriter(s, Encoding.ASCII)
                w.AutoFlush = True
                w.NewLine = vbCrLf
                w.WriteLine("220 localhost")
                Dim attese As Integer = 0 ' righe di login ancora attese
                Do
                    Dim riga = r.ReadLine()
                    If riga Is Nothing Then Exit Do
                    Dim parti = riga.Trim().Split(" "c)
                    Dim cmd = parti(0).ToUpperInvariant()
                    If attese > 0 Then
                        attese -= 1
                        w.WriteLine(If(attese > 0, "334 UGFzc3dvcmQ6", "235 ok"))
                    ElseIf cmd = "EHLO" Then
                        w.WriteLine("250-localhost")
                        w.WriteLine("250 AUTH LOGIN PLAIN")
                    ElseIf cmd = "AUTH" Then
                        attese = If(parti(1).ToUpperInvariant() = "LOGIN", 2, 1) - If(parti.Length > 2, 1, 0)
                        w.WriteLine(If(attese = 0, "235 ok", "334 "))
                    ElseIf cmd = "DATA" Then
                        w.WriteLine("354 go")
                        Dim sb As New StringBuilder()
                        Dim l = r.ReadLine()
                        While l IsNot Nothing AndAlso l <> "."
                            sb.AppendLine(l)
                            l = r.ReadLine()
                        End While
                        Dati = sb.ToString()
                        w.WriteLine("250 ok")
                        Ricevuto.Set()
                    ElseIf cmd = "QUIT" Then
                        w.WriteLine("221 bye")
                        Exit Do
                    Else
                        w.WriteLine("250 ok")
                    End If
                Loop
            End Using
        Catch
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _l.Stop()
    End Sub

End Class

''' <summary>
''' An HTTP server on this machine (loopback, a free port) that serves the given paths.
''' </summary>
Friend NotInheritable Class ServerHttp
    Implements IDisposable

    Private ReadOnly _h As New HttpListener()
    Public ReadOnly Risorse As New Dictionary(Of String, Byte())
    Public ReadOnly Radice As String

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Radice = "http://127.0.0.1:" & CType(l.LocalEndpoint, IPEndPoint).Port & "/"
        l.Stop()
        _h.Prefixes.Add(Radice)
        _h.Start()
        Dim t As New Thread(AddressOf Servi) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Servi()
        Try
            Do
                Dim c = _h.GetContext()
                Dim dati As Byte() = Nothing
                If Risorse.TryGetValue(c.Request.Url.AbsolutePath, dati) Then
                    c.Response.ContentLength64 = dati.Length
                    c.Response.OutputStream.Write(dati, 0, dati.Length)
                Else
                    c.Response.StatusCode = 404
                End If
                c.Response.Close()
            Loop
        Catch
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _h.Close()
    End Sub

End Class

Friend Module Finestre

    ''' <summary>Presses a ribbon item of the window, as a click of the user does.</summary>
    Friend Sub Premi(f As Form, nome As String)
        CType(Membro(f, nome), C1.Win.Ribbon.RibbonItem).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Enter in a ribbon text box, as the user presses it.</summary>
    Friend Sub Invio(box As C1.Win.Ribbon.RibbonTextBox)
        Dim evento = CType(Campo(box, "KeyPress"), [Delegate])
        evento.DynamicInvoke(box, New KeyPressEventArgs(ChrW(13)))
        Application.DoEvents()
    End Sub

    ''' <summary>Lets the window's thread run until the condition holds (at most 20 s).</summary>
    Friend Sub Attendi(condizione As Func(Of Boolean))
        Dim sw = Stopwatch.StartNew()
        While Not condizione() AndAlso sw.ElapsedMilliseconds < 20000
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

End Module
