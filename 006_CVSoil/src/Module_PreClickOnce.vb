Option Strict Off
Option Explicit On

Imports System.Collections.Specialized
Imports System.Net.Mail

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports Geostru.Translation


Module Module_PreClickOnce

    ''' <summary>
    ''' Holds the control that is open in the workspace; SalvaProgetto checks whether it is a
    ''' ControlSondaggio and, if so, calls ChiediSalvataggio(False) on it before the project is
    ''' written.
    ''' </summary>
    Public OpenedControl As Object

    Public recentDocuments As RecentDocument
    ''' <summary>
    ''' Filled by RiempiRecentFile from the settings keys RecentDoc_0, RecentDoc_1 and so on, and
    ''' written back under the same keys by SaveRecentFile.
    ''' </summary>
    Public RecentFile As StringCollection

    Private Const DELTA_MINUTI_SESSIONE As Integer = 15

    ''' <summary>
    ''' On return, lpdwFlags holds a combination of the bits in Flags; for example, a LAN connection
    ''' through a proxy gives 2 Or 4 = 6. The Boolean result is True when a connection is reported.
    ''' </summary>
    Public Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpdwFlags As Integer, ByVal dwReserved As Integer) As Boolean
    Private Declare Function GetTickCount Lib "kernel32" () As Long

    Public AccettaModificheAutomatiche As Boolean = False

    ''' <summary>
    ''' Each member is a single bit, so a value from InternetGetConnectedState is tested with And
    ''' against one member at a time.
    ''' </summary>
    Public Enum Flags
        INTERNET_CONNECTION_MODEM = 1
        INTERNET_CONNECTION_LAN = 2
        INTERNET_CONNECTION_PROXY = 4
        INTERNET_RAS_INSTALLED = 16
        ' OR value as needed.
    End Enum

    Public Enum EVersion
        DEMO = 64
        BASIC = 128
        FULL = 256
        TRIAL = 512
        LITE = 1024
    End Enum

    Function VersioneSoftware() As EVersion
    End Function

    Private Function StringaRandom() As String

        Dim chars() As Byte

        chars = System.Text.Encoding.ASCII.GetBytes("<CHIAVE_SEGRETA>")

        Return System.Text.ASCIIEncoding.ASCII.GetString(chars)

    End Function
    ''' <summary>
    ''' Picks Length characters at random from a fixed digit string. CStr(143742) gives "143742",
    ''' and UCase leaves digits unchanged, so chars becomes "143742143742144742" with 18 characters.
    ''' Each character is therefore a digit drawn from that pool.
    ''' </summary>
    Private Function ValoreRandom(ByVal Length As Integer) As String
        Dim chars As String
        Dim randFrom As Long
        Dim i As Long
        Dim sRand As String
        'Generate each character in the password.
        chars = CStr(143742)
        chars = chars & UCase(chars) & CStr(144742)
        sRand = ""

        randFrom = Length

        ' Add Length random characters to the password string.

        For i = 1 To randFrom
            ' Rnd() is in [0, 1), so Int(Rnd() * 18) runs from 0 to 17 and the +1 turns it into a
            ' valid Mid position from 1 to 18. A Length of 0 or less skips the loop and returns
            ' "".
            sRand = sRand & Mid(chars, CInt(Int(Rnd() * Len(chars))) + 1, 1)
        Next i
        ValoreRandom = sRand
    End Function
#Disable Warning CA1822 ' Contrassegnare i membri come statici
    Private Function optionGestione1(ByVal sender As Object, ByVal e As EventArgs)
#Enable Warning CA1822 ' Contrassegnare i membri come statici

    End Function
    ''' <summary>
    ''' Rebuilds the list from scratch, so earlier contents are discarded. Reading stops at the
    ''' first empty entry or once key index 10 has been read, which means at most eleven keys are
    ''' read.
    ''' </summary>
    Public Sub RiempiRecentFile()

        RecentFile = New System.Collections.Specialized.StringCollection
        Dim Stringa As String
        Dim i As Integer
        i = 0
        Stringa = GetSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "RecentDoc_" & i, "")
        ' A file that no longer exists is skipped, but the scan goes on. For example, if
        ' RecentDoc_0 exists, RecentDoc_1 points to a deleted file and RecentDoc_2 is empty, the
        ' list ends with one entry.
        Do While Stringa.Trim.Length > 0 And i <= 10
            If File.Exists(Stringa) Then
                RecentFile.Add(Stringa)
            End If
            i += 1
            Stringa = GetSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "RecentDoc_" & i, "")
        Loop
    End Sub
    ''' <summary>
    ''' Writes each entry under the key of its position, so the next RiempiRecentFile call reads the
    ''' list back in the same order. If the list was never filled, nothing is written.
    ''' </summary>
    Public Sub SaveRecentFile()

        If Not RecentFile Is Nothing Then
            Dim i As Integer
            For i = 0 To RecentFile.Count - 1
                SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "RecentDoc_" & i, RecentFile(i))
            Next
        End If

    End Sub
    'FUNZIONE RITORNA LA PATH DOVE E' CONTENUTO IL PROGRAMMA
    Public Function PathEseguibile() As String

        Return AppDomain.CurrentDomain.BaseDirectory

    End Function
    ''' <summary>
    ''' Writes the global Progetto to disk as a Hashtable through BinaryFormatter. The file name
    ''' comes from a dialog or from the project's stored name.
    ''' </summary>
    Public Sub SalvaProgetto(Optional ByVal SaveAs As Boolean = False)

        Dim name As String
        Dim Salvataggio As SaveFileDialog = New SaveFileDialog()
        Salvataggio.FileName = ClassTranslate.Translate().Lr(5092, "")
        Salvataggio.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\"
        Salvataggio.Filter = "CVSoil file (*.CVSoil)|*.CVSoil"
        name = ""
        ' Runs before the file name is chosen and before serialization, so anything
        ' ChiediSalvataggio does to the project ends up in the saved file.
        If Not OpenedControl Is Nothing Then
            If OpenedControl.GetType Is GetType(ControlSondaggio) Then
                CType(OpenedControl, ControlSondaggio).ChiediSalvataggio(False)
            End If
        End If

        ' The dialog appears only when the project has never been saved or when SaveAs is
        ' requested. On Cancel the method exits with FileModificato still True, and
        ' VerificaModifiche relies on this to detect that nothing was saved.
        If Progetto.FileName.Length = 0 Or SaveAs Then

            If Not Salvataggio.ShowDialog = DialogResult.Cancel Then
                name = Salvataggio.FileName

            Else
                Exit Sub
            End If

        Else
            name = Progetto.FileName
        End If
        Progetto.FileName = name

        ' The file layout is a Hashtable with "Version" holding the product version and "6852"
        ' holding the project. CaricaProgetto reads back only the "6852" key, so the two methods
        ' must agree on it.
        Dim oHashTableSerialize As New Hashtable()
        oHashTableSerialize.Add("Version", Application.ProductVersion)
        oHashTableSerialize.Add("6852", Progetto)
        Dim objStreamWriter As FileStream
        ' FileMode.Create overwrites an existing file of the same name, or creates a new one.
        objStreamWriter = New FileStream(name, FileMode.Create)
        Dim oBinarySerialize As BinaryFormatter = New BinaryFormatter()
        Try
            oBinarySerialize.Serialize(objStreamWriter, oHashTableSerialize)
            ' Cleared only after Serialize returns, so a failed write leaves the project marked as
            ' modified.
            Progetto.FileModificato = False
        Catch e As System.Runtime.Serialization.SerializationException
            Console.WriteLine("Failed to serialize. Reason: " & e.Message)
            ' The exception is rethrown after logging so the caller sees the failure. The Finally
            ' block still closes the stream, whichever exception is raised.
            Throw
        Finally
            objStreamWriter.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Lets a project file build only what a project holds: the program's own classes, the drawing
    ''' objects of the map library, the lists and arrays they are kept in, strings, primitives,
    ''' pictures and colours; any other type name in the stream throws SerializationException.
    ''' </summary>
    Friend NotInheritable Class BinderProgetto : Inherits Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' String, Date and Decimal are listed because they are not primitive types. List(Of) and
        ''' Collection(Of) are open generic definitions, matched against GetGenericTypeDefinition in
        ''' Consentito.
        ''' </summary>
        Private Shared ReadOnly Consentiti As Type() = {GetType(String), GetType(Date), GetType(Decimal),
            GetType(Hashtable), GetType(ArrayList), GetType(List(Of)), GetType(ObjectModel.Collection(Of)),
            GetType(Bitmap), GetType(Imaging.Metafile), GetType(Color)}
        ''' <summary>
        ''' Called by the formatter for each type name in the stream. A name that cannot be resolved
        ''' gives Nothing from Type.GetType and ends in the same exception as a rejected type.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
            If t IsNot Nothing AndAlso Consentito(t) Then Return t
            Throw New Runtime.Serialization.SerializationException(typeName)
        End Function
        ''' <summary>
        ''' Checks a type recursively. For example, List(Of ClassX()) passes when List(Of) is listed
        ''' and ClassX comes from the program's assembly. Dictionary(Of String, Integer) fails
        ''' because its definition is not in Consentiti.
        ''' </summary>
        Private Shared Function Consentito(ByVal t As Type) As Boolean
            If t.IsArray Then Return Consentito(t.GetElementType)
            If t.IsConstructedGenericType Then Return Consentito(t.GetGenericTypeDefinition) AndAlso t.GetGenericArguments.All(AddressOf Consentito)
            Return t.IsPrimitive OrElse Array.IndexOf(Consentiti, t) >= 0 OrElse
                t.Assembly Is GetType(ClassProgetto).Assembly OrElse
                t.Assembly Is GetType(Geostru.WebBrowser.GSControlWebBrowser).Assembly
        End Function
    End Class

    ''' <summary>
    ''' Loads a project file into the global Progetto. With no Nome, a dialog opens in path if one
    ''' is given, otherwise in the startup folder; Cancel leaves the current project untouched.
    ''' </summary>
    Public Sub CaricaProgetto(Optional ByVal Nome As String = "", Optional path As String = "")

        If Nome.Length = 0 Then
            Dim apri As OpenFileDialog = New OpenFileDialog()
            apri.Filter = "CVSoil file (*.CVSoil)|*.CVSoil"
            If path.Length > 0 Then
                apri.InitialDirectory = path
            Else
                apri.InitialDirectory = Application.StartupPath & "\"
            End If

            If Not apri.ShowDialog = DialogResult.Cancel Then
                Nome = apri.FileName
            Else
                Exit Sub
            End If
        End If
        Dim objStreamReader As FileStream
        ' Opened before the Try block, so a missing file throws before any Finally runs, and no
        ' stream is left to close.
        objStreamReader = New FileStream(Nome, FileMode.Open)
        Try

            Dim oBinarySerialize As BinaryFormatter = New BinaryFormatter()
            ' The binder must be set before Deserialize so that every type name in the stream goes
            ' through BinderProgetto's check.
            oBinarySerialize.Binder = New BinderProgetto
            Dim oHashTableSerialize As Hashtable = CType(oBinarySerialize.Deserialize(objStreamReader), Hashtable)
            Progetto = New ClassProgetto()
            Progetto = CType(oHashTableSerialize("6852"), ClassProgetto)
            ' The stored FileName is replaced with the path actually opened, so a file that has
            ' been moved saves back to where it was loaded from.
            Progetto.FileName = Nome
            Progetto.RiassegnaID()
            ' Cleared last, so the freshly loaded project counts as unchanged whatever RiassegnaID
            ' or the earlier steps set.
            Progetto.FileModificato = False
        Catch e As System.Runtime.Serialization.SerializationException
            Console.WriteLine("Failed to serialize. Reason: " & e.Message)
            Throw

        Finally
            objStreamReader.Close()
        End Try

        Exit Sub
    End Sub
    ''' <summary>
    ''' Result ends as 1, telling the caller to stop, when the user cancels, the licence check
    ''' refuses, or the save leaves the project modified. Otherwise it ends as 0, including when
    ''' there is nothing to save or the user answers No.
    ''' </summary>
    Public Sub VerificaModifiche(ByRef Result As Integer)
        ' Reset first, so an unmodified project returns 0 without any prompt.
        Result = 0
        If Progetto.FileModificato Then
            Dim CR As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show(ClassTranslate.Translate().Lr(5093, "File non salvato, salvare queste modifiche?"), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Select Case CR
                Case System.Windows.Forms.DialogResult.Yes
                    ' The same licence gate as the Save command: refused, the project stays open.
                    If Not VerificaLicenza(MDIParent1.NotifyIcon1, True, False) Then
                        Result = 1
                        Exit Sub
                    End If
                    SalvaProgetto()
                    ' Its file dialog cancelled, nothing was saved: the project stays open.
                    If Progetto.FileModificato Then
                        Result = 1
                        Exit Sub
                    End If
                    ' Reached only after a save that cleared FileModificato, so the recent list
                    ' receives the name the file was actually written under.
                    recentDocuments.Update(Progetto.FileName)

                Case System.Windows.Forms.DialogResult.Cancel
                    Result = 1


                Case System.Windows.Forms.DialogResult.No
                    Exit Sub

                Case Else

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Crea bitmap di un WebBrowser
    ''' </summary>
    ''' <param name="ctl">Controllo di partenza</param>
    ''' <param name="X">Origine x</param>
    ''' <param name="Y">Origine y</param>
    ''' <param name="ReturnedBitmap">Variabile per BitMap</param>
    ''' <returns>
    ''' True: Immagine riuscita
    ''' False: Errore cattura immagine
    ''' </returns>
    ''' <remarks></remarks>
    Function CaptureBitmap(ByVal ctl As System.Windows.Forms.WebBrowser, ByRef X As Integer, ByRef Y As Integer, ByRef ReturnedBitmap As System.Drawing.Bitmap) As Boolean
        ' The pixels are copied from the screen, so anything drawn over the control at that moment
        ' is captured too. The method returns True unless an exception propagates.
        Dim rect As Rectangle = ctl.ClientRectangle

        Dim Stampato As Bitmap

        Dim g As Graphics
        Dim rect2 As Rectangle

        rect2 = ctl.ClientRectangle
        Stampato = New Bitmap(rect2.Width, rect2.Height)
        g = System.Drawing.Graphics.FromImage(Stampato)
        g.CopyFromScreen(ctl.PointToScreen(New Point(0, 0)), New Point(0, 0), New Size(ctl.Width, ctl.Height))
        ' A clone is handed back so the local bitmap and Graphics can be disposed here; the caller
        ' owns the returned copy.
        ReturnedBitmap = CType(Stampato.Clone(), Bitmap)
        g.Dispose()
        Stampato.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Salva un bitmap generico
    ''' </summary>
    ''' <param name="Stampato">Bitmap</param>
    ''' <remarks></remarks>
    Sub SaveBitmap(ByVal Stampato As System.Drawing.Image)

        Dim soluzione As SaveFileDialog = New SaveFileDialog()
        Dim Nomefile As String
        Dim TipoIndex As Integer
        Dim TipoFile As Imaging.ImageFormat
        soluzione.FileName = ""
        soluzione.Filter = ClassTranslate.Translate().Lr(5094, "File") & " Bmp (*.bmp)|*.bmp|" & ClassTranslate.Translate().Lr(5094, "File") & " Jpeg (*.jpeg)|*.jpeg|" & ClassTranslate.Translate().Lr(5094, "File") & " Png (*.png)|*.png|" & ClassTranslate.Translate().Lr(5094, "File") & " Gif (*.gif)|*.gif|" & ClassTranslate.Translate().Lr(5094, "File") & " Emf (*.emf)|*.emf"
        If soluzione.ShowDialog = DialogResult.OK Then
            Nomefile = soluzione.FileName()
            ' Default format, used when FilterIndex matches none of the cases below.
            TipoFile = Imaging.ImageFormat.Bmp
            TipoIndex = soluzione.FilterIndex()
            ' FilterIndex counts the filter's entries from 1, in their order.
            Select Case TipoIndex
                Case 2
                    TipoFile = Imaging.ImageFormat.Jpeg

                Case 1
                    TipoFile = Imaging.ImageFormat.Bmp

                Case 3
                    TipoFile = Imaging.ImageFormat.Png

                Case 4
                    TipoFile = Imaging.ImageFormat.Gif

                Case 5
                    TipoFile = Imaging.ImageFormat.Emf
            End Select
            ' The format follows the chosen filter entry, not the extension typed into the name.
            ' For example, "a.jpeg" saved with the Png entry (index 3) is written as PNG.
            Stampato.Save(Nomefile, TipoFile)
        End If
    End Sub

    ''' <summary>
    ''' Preview immagine bitmap
    ''' </summary>
    ''' <param name="NewImageOutput">Bitmap immagine da aprire</param>
    ''' <remarks></remarks>
    Sub PreviewBitmap(ByVal NewImageOutput As System.Drawing.Image)

        Dim NewPreviewStampa As FormPreview = New FormPreview(NewImageOutput)
        NewPreviewStampa.WindowState = FormWindowState.Maximized
        ' Show is modeless, so this method returns while the preview form is still open.
        NewPreviewStampa.Show()
    End Sub

    ''' <summary>
    ''' Salva in appunti immagine bitmap
    ''' </summary>
    ''' <param name="NewImageOutput"></param>
    ''' <remarks></remarks>
    Sub AppuntiBitmap(ByVal NewImageOutput As System.Drawing.Image)

        ' Any failure to reach the clipboard is caught and ignored, so the caller gets no signal
        ' of it.
        Try
            ' As a bitmap: Mono's clipboard keeps no format for a bare image object.
            Clipboard.SetImage(NewImageOutput)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Mostra la guida dell'applicazione
    ''' </summary>
    ''' <param name="HomeName">Form di partenza</param>
    ''' <remarks></remarks>
    Public Sub ShowHelp(ByRef HomeName As Form)

        System.Windows.Forms.Help.ShowHelp(HomeName, ClassPub.HelpFile)
    End Sub


    ''' <summary>
    ''' Starts Geoapps.exe from the program folder, passing one argument string made of this
    ''' executable's path, Modulo and a language index. For Modulo "Tabelle" with language "Eng",
    ''' that string ends in ",Tabelle,1". Every other language gives 2. If Geoapps.exe is absent,
    ''' nothing happens.
    ''' </summary>
    Public Sub LinkForm(ByVal Modulo As String)
        Dim Lingua As String
        Dim IndiceLingua As Integer
        Dim exe As String
        If ClassTranslate.Translate().CurrentLanguage = "Eng" Then
            IndiceLingua = 1
        Else
            IndiceLingua = 2
        End If
        If System.IO.File.Exists(Application.StartupPath() & "\Geoapps.exe") Then
            exe = Application.ExecutablePath & "," & Modulo & "," & IndiceLingua.ToString

            Lingua = Application.StartupPath() & "\Geoapps.exe"

            System.Diagnostics.Process.Start(Lingua, exe)

        End If
    End Sub


    ''' <summary>
    ''' Apre la home page per l'upgrade
    ''' </summary>
    Public Sub SitoWeb()
        ' UseShellExecute = True hands the URL to the shell, which opens it in the default
        ' browser. A URL is not an executable, and on .NET Core and later the default is False.
        System.Diagnostics.Process.Start(New ProcessStartInfo("http://www.produttore.example") With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Chiude la finestra con la Splash
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ChiudiSplash()
        FormSplsh.Close()
    End Sub


    ''' <summary>
    ''' Se la versione è DEMO o TRIAL mostra la finestra di attivazione, poi salva lo stato della chiave
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreaRegistry()


        Try

            If ClassRegistrazione.VersioneGPA_WP = ClassRegistrazione.EVersion.DEMO Or ClassRegistrazione.VersioneGPA_WP = ClassRegistrazione.EVersion.TRIAL Then

                ClassRegistrazione.LicenzaGPA_WP.ShowWindowActivation(Application.ProductName, ClassRegistrazione.LicenzaGPA_WP)

            End If


            ' VersioneGPA_WP is read again after the activation window, so the CKK3 value reflects
            ' the version as it stands once the window has closed.
            If ClassRegistrazione.VersioneGPA_WP = ClassRegistrazione.EVersion.FULL Then
                SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "CKK3", "")

            Else
                SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "CKK3", "<CKK3_VALUE>")

            End If


        Catch ex As Exception
            ' Any exception in the activation or the settings write is shown to the user and not
            ' passed on.
            MessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Mostra un avviso nella barra di notifica se la versione non è completa
    ''' </summary>
    ''' <param name="Notifica">Icona di notifica</param>
    ''' <param name="NascondiTrial">Nessun avviso per la versione TRIAL</param>
    ''' <param name="NascondiDemo">Nessun avviso per la versione DEMO</param>
    ''' <returns>True se non è stato mostrato alcun avviso</returns>
    Public Function AvvisoVersione(ByVal Notifica As NotifyIcon, ByVal NascondiTrial As Boolean, ByVal NascondiDemo As Boolean) As Boolean
        Dim Testo As String
        Dim Titolo As String
        Select Case ClassRegistrazione.VersioneGPA_WP
            Case ClassRegistrazione.EVersion.DEMO
                If NascondiDemo Then
                    Return True
                End If
                If ClassTranslate.Translate().CurrentLanguage = "Eng" Then
                    Testo = "Demo version"
                Else
                    Testo = "Versione dimostrativa"
                End If
                Titolo = "DEMO"
            Case ClassRegistrazione.EVersion.TRIAL
                If NascondiTrial Then
                    Return True
                End If
                If ClassTranslate.Translate().CurrentLanguage = "Eng" Then
                    Testo = "Trial version"
                Else
                    Testo = "Versione di prova"
                End If
                Titolo = "TRIAL"
            Case ClassRegistrazione.EVersion.FULL
                Return True
        End Select
        Notifica.BalloonTipTitle = Titolo
        Notifica.BalloonTipText = Testo
        Notifica.ShowBalloonTip(3000)
        Return False
    End Function

    ''' <summary>
    ''' Invio del messaggio all'amministratore
    ''' </summary>
    ''' <param name="SoggExmil ">Oggetto della mail</param>
    ''' <param name="text">Testo della mail</param>
    ''' <param name="path">File da allegare diviso ;</param>
    ''' <remarks></remarks>
    Public Function InvioMessaggioAdmin(ByVal SoggExmil As String, ByVal text As String, ByVal path As String)
#Disable Warning CA1031 ' Non intercettare tipi di eccezioni generali

        ' Returns True once Send completes. Any exception is shown in a message box and gives
        ' False.
        Try
            Dim MailSmtp As New SmtpClient
            Dim EMail As New MailMessage
            MailSmtp.UseDefaultCredentials = False
            MailSmtp.Credentials = New System.Net.NetworkCredential("", "")
            ' Port 587 together with EnableSsl upgrades the connection with STARTTLS. Timeout is
            ' in milliseconds, so Send gives up after 10 seconds.
            MailSmtp.Port = 587
            MailSmtp.EnableSsl = True
            MailSmtp.Host = "smtp.gmail.com"
            MailSmtp.Timeout = 10000

            EMail = New System.Net.Mail.MailMessage
            EMail.From = New System.Net.Mail.MailAddress("assistenza@produttore.example")
            EMail.To.Add("assistenza@produttore.example")
            EMail.Subject = SoggExmil
            EMail.IsBodyHtml = False
            EMail.Body = text
            If path.Length > 0 Then
            End If
            MailSmtp.Send(EMail)

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False

        End Try
#Enable Warning CA1031 ' Non intercettare tipi di eccezioni generali
    End Function

    ''' <summary>
    ''' Sends a plain-text message from Mittente to a fixed recipient, attaching the single file at
    ''' path when path is not empty. It returns True on success; any exception, including a missing
    ''' attachment file, gives False without a message.
    ''' </summary>
    Public Function InvioMessaggio(ByVal Mittente As String, ByVal Destinatario As String, ByVal SoggExmil As String, ByVal text As String, ByVal path As String) As Boolean

        Dim MailSmtp As New SmtpClient
        Dim EMail As New MailMessage
        Try

            MailSmtp.UseDefaultCredentials = False
            MailSmtp.Credentials = New System.Net.NetworkCredential("<USERNAME>", "<PASSWORD>")
            MailSmtp.Port = 25 'first try with 25
            MailSmtp.EnableSsl = True

            EMail = New MailMessage
            EMail.From = New System.Net.Mail.MailAddress(Mittente)
            EMail.To.Add("info@produttore.example")

            EMail.Subject = SoggExmil
            EMail.IsBodyHtml = False
            EMail.Body = text
            If path.Length > 0 Then
                EMail.Attachments.Add(New System.Net.Mail.Attachment(path))
            End If

            MailSmtp.Host = "smtp.gmail.com"

            MailSmtp.Send(EMail)
            ' Pauses only when a debugger is attached; in normal runs the line has no effect.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Module
