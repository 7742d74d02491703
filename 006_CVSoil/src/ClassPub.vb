' Shared helpers for a Windows Forms program: showing help and web pages, lenient number parsing,
' bitmap cropping and scaling, filling in the splash form, GZip file compression, error collection
' and trace logging, and emailing exception reports over SMTP. The updater object in Aggiornamenti
' must be assigned before showSplash or CreateTraceListener runs, because both read its ProductID.
' ErrorHandler only stores exceptions in ElencoErrori; MandaErroreGeoStru formats one exception
' and passes it to SenEmail. CompressFile delegates to ConvertToByteArray, and DecompressFile
' reverses the result.
Imports System.Diagnostics.FileVersionInfo
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Net
Imports System.Net.Mail
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D
Imports Geostru.Updater


Public NotInheritable Class ClassPub

    ''' <summary>
    ''' showSplash and CreateTraceListener dereference this object's ProductID, so it must be set
    ''' before either is called.
    ''' </summary>
    Public Shared Aggiornamenti As Class_Aggiornamenti_SenzaClickOnce
    ''' <summary>
    ''' Built from the startup folder and the product name with spaces removed, so a product "My
    ''' App" gives "...\Help\MyApp.chm"; ShowHelp also accepts an http value if this is reassigned.
    ''' </summary>
    Public Shared HelpFile As String = Application.StartupPath & "\Help\" & Application.ProductName.Replace(" ", "") & ".chm"
    Public Shared BarraNavigazione As New ClassBarraNavigazione

    ''' <summary>
    ''' Section and key names for the VB per-user settings store used by GetSetting and SaveSetting.
    ''' </summary>
    Const KEY_APP = "Geostru"
    Const KEY_SEC = "Settings"
    Const KEY_USE_SW_START = "GEOSTRU_USE_START"
    Const KEY_USE_SW_END = "GEOSTRU_USE_END"

    ''' <summary>
    ''' Only ErrorHandler adds to this list and nothing here removes entries, so it keeps every
    ''' error for the life of the process.
    ''' </summary>
    Public Shared ElencoErrori As New List(Of System.Threading.ThreadExceptionEventArgs)
    Public Shared FileModificato As Boolean = False
    Public Shared LicenseNumber As String = ""

    ''' <summary>
    ''' Returns the stored text, or Nothing when the key was never saved, because vbNullString is
    ''' the default.
    ''' </summary>
    Private Shared Function GetUseStartValue() As String
        Return GetSetting(KEY_APP, KEY_SEC, KEY_USE_SW_START, vbNullString)
    End Function

    Private Shared Function GetUseEndValue() As String
        Return GetSetting(KEY_APP, KEY_SEC, KEY_USE_SW_END, vbNullString)
    End Function

    Shared Sub RegisterUseEnd()
        ' Stores the current moment as day-first text under the end-of-use key.
        SaveSetting(KEY_APP, KEY_SEC, KEY_USE_SW_END, Format(Now, "dd/MM/yyyy hh:mm:ss"))
    End Sub

    Public Shared Sub ShowHelp(ByRef Frm As Form)
        Dim helpFilePath As String = HelpFile

        ' Values starting with http open in the default browser through shell execute, and launch
        ' failures are swallowed so help never throws; any other value is passed to Help.ShowHelp
        ' as a help file with the form as parent.
        If helpFilePath IsNot Nothing AndAlso helpFilePath.StartsWith("http", StringComparison.OrdinalIgnoreCase) Then
            Try
                Process.Start(New ProcessStartInfo(helpFilePath) With {
                    .UseShellExecute = True
                })
            Catch
            End Try
            Return
        End If

        Help.ShowHelp(Frm, helpFilePath)
    End Sub

    Public Shared Sub ShowContattiWeb()
        Dim address As String = "https://www.support.example/contact/"
        Dim psi As New ProcessStartInfo(address) With {
            .UseShellExecute = True
        }
        Process.Start(psi)
    End Sub

    Public Shared Sub ShowGeoApp()
        Dim address As String = "https://dashboard.apps.example/#/apps/verticalsoil/"
        Dim psi As New ProcessStartInfo(address) With {
            .UseShellExecute = True
        }
        Process.Start(psi)
    End Sub

    ''' <summary>
    ''' DBNull gives 0, and commas become dots so both decimal separators parse; Val reads only the
    ''' leading number, so "3,5 m" becomes "3.5 m" and gives 3.5, while "abc" gives 0.
    ''' </summary>
    Public Shared Function Valr(value As Object) As Double
        Try
            If value Is DBNull.Value Then Return 0.0
            Return Val(Replace(CStr(value), ",", "."))
        Catch ex As Exception
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Crops to clip and replaces the caller's bitmap through ByRef; the old bitmap is disposed, so
    ''' other references to it become unusable, and any part of clip outside the source stays white.
    ''' </summary>
    Public Shared Sub ImgClip(ByRef bmpSource As Bitmap, clip As Rectangle)
        Dim bmpDest As New Bitmap(clip.Width, clip.Height, bmpSource.PixelFormat)
        bmpDest.SetResolution(bmpSource.HorizontalResolution, bmpSource.VerticalResolution)

        Dim g As Graphics = Graphics.FromImage(bmpDest)
        g.Clear(Color.White)
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.SmoothingMode = SmoothingMode.HighQuality
        g.PixelOffsetMode = PixelOffsetMode.HighQuality
        g.CompositingQuality = CompositingQuality.HighQuality
        ' Copies the clip region of the source onto the destination at the same pixel size,
        ' starting at the origin.
        g.DrawImage(bmpSource, New Rectangle(0, 0, clip.Width, clip.Height), clip, GraphicsUnit.Pixel)
        g.Dispose()
        bmpSource.Dispose()
        ' The clone is taken before bmpDest is disposed, so the returned bitmap does not depend on
        ' it.
        bmpSource = CType(bmpDest.Clone, Bitmap)
        bmpDest.Dispose()
    End Sub


    ''' <summary>
    ''' ZoomValue is a percentage: a 640x480 image at 150 gives 960x720, with CInt rounding
    ''' fractional sizes; the scaling itself happens in the Bitmap constructor.
    ''' </summary>
    Public Shared Function ZoomImage(img As Image, ZoomValue As Integer) As Image
        Dim dst_w As Integer = CInt((img.Width * ZoomValue / 100))
        Dim dst_h As Integer = CInt((img.Height * ZoomValue / 100))
        Dim scaled_bmp As New Bitmap(img, dst_w, dst_h)
        Dim gr As Graphics = Graphics.FromImage(scaled_bmp)
        gr.InterpolationMode = InterpolationMode.HighQualityBicubic
        Dim result As Bitmap = CType(scaled_bmp.Clone(), Bitmap)
        gr.Dispose()
        scaled_bmp.Dispose()
        Return result
    End Function

    ''' <summary>
    ''' Configures the default FormSplsh instance; a non-empty argument replaces the product name
    ''' shown in the label.
    ''' </summary>
    Public Shared Sub showSplash(Optional Application_ProductName As String = "")
        FormSplsh.ShowInTaskbar = False
        FormSplsh.TopMost = True
        FormSplsh.StartPosition = FormStartPosition.CenterScreen 'la ridefiniamo in quanto sembra che il FormStartPosition manuale verrebbe sovrascritto dal framework
        Dim Messaggio As String = Environment.NewLine & Environment.NewLine
        Messaggio = Messaggio & "Software: " & Application.ProductName & " " & Application.ProductVersion & Environment.NewLine
        FormSplsh.LabelInfoGen.Text = Messaggio
        If Application_ProductName.Length <= 0 Then
            FormSplsh.LabelProductName.Text = Application.ProductName
        Else
            FormSplsh.LabelProductName.Text = Application_ProductName
        End If
        FormSplsh.LabelCodeArt.Text = "Art." & ClassPub.Aggiornamenti.ProductID & " " & Application.ProductVersion
        FormSplsh.LabelVMaior.Text = Application.ProductVersion.Substring(0, 4)
        FormSplsh.Show()
    End Sub


    ''' <summary>
    ''' Replaces the file's contents in place with their GZip form, and returns False when the file
    ''' is missing or any read or write fails.
    ''' </summary>
    Public Shared Function CompressFile(ByRef file As String) As Boolean

        If Not System.IO.File.Exists(file) Then
            Return False
        End If

        Dim byteArray() As Byte
        Try
            Dim fileName As String = Path.GetFileName(file)
            byteArray = ConvertToByteArray(IO.File.ReadAllBytes(file))
            ' NOTE: this overwrites the original and no backup is created...
            IO.File.WriteAllBytes(file, byteArray)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Despite its name, this GZip-compresses source into a new array; leaveOpen True keeps
    ''' outStream usable after zipStream is disposed, and that disposal must come first because it
    ''' flushes the final compressed block and footer.
    ''' </summary>
    Public Shared Function ConvertToByteArray(source() As Byte) As Byte()

        Dim byteArray() As Byte
        Dim outStream As New IO.MemoryStream
        Dim zipStream As New GZipStream(outStream, CompressionMode.Compress, True)
        zipStream.Write(source, 0, source.Length)
        zipStream.Dispose()

        ' Rewinds and copies the whole buffer, and a single Read on a MemoryStream returns all of
        ' the requested bytes.
        outStream.Position = 0
        ReDim byteArray(CInt(outStream.Length) - 1)
        outStream.Read(byteArray, 0, byteArray.Length)
        outStream.Dispose()
        Return byteArray
    End Function

    ''' <summary>
    ''' Reverses CompressFile into a separate file, overwriting destFileName; input that is not GZip
    ''' data or an IO error makes it return False.
    ''' </summary>
    Public Shared Function DecompressFile(ByRef inputFileName As String, ByRef destFileName As String) As Boolean
        ' Reads a compressed file and saves the contents to another file
        Try

            Using outStream As New MemoryStream(File.ReadAllBytes(inputFileName))
                Using innerStream = New GZipStream(outStream, CompressionMode.Decompress)
                    Using fs = New MemoryStream
                        innerStream.CopyTo(fs)
                        File.WriteAllBytes(destFileName, fs.ToArray)
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Creates a per-product folder under My Documents if needed; CreateText truncates the previous
    ''' log, so each run starts the error file empty.
    ''' </summary>
    Public Shared Sub CreateTraceListener()

        Dim tl As TextWriterTraceListener
        Dim TraceErroreDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Geostru\" & ClassPub.Aggiornamenti.ProductID.ToString
        If Not System.IO.Directory.Exists(TraceErroreDir) Then
            System.IO.Directory.CreateDirectory(TraceErroreDir)
        End If
        Dim TraceErroreFile As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Geostru\" & ClassPub.Aggiornamenti.ProductID.ToString & "\" & Application.ProductName & "_Errore.txt"

        tl = New TextWriterTraceListener(System.IO.File.CreateText(TraceErroreFile))
        Trace.Listeners.Add(tl)
    End Sub


    ''' <summary>
    ''' Its signature matches Application.ThreadException; it only records the error and clears the
    ''' wait cursor so the UI does not stay busy, without showing or sending anything.
    ''' </summary>
    Public Shared Sub ErrorHandler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)

        ElencoErrori.Add(e)

        Application.UseWaitCursor = False
    End Sub


    ''' <summary>
    ''' Uses the licence email as sender and puts the product name and version in the subject; the
    ''' body is the message, a blank line, then the stack trace, and the result is SenEmail's.
    ''' </summary>
    Public Shared Function MandaErroreGeoStru(e As ThreadExceptionEventArgs) As Boolean
        Dim emailMittente As String = ClassRegistrazione.LicenzaGPA_WP.Email
        Dim mailTo As String = "forms@support.example"
        Dim MySubject As String = "Warning " & Application.ProductName & " " & Application.ProductVersion
        Dim InfoAggiuntive As String = ""
        Dim mailbody As String = e.Exception.Message & Environment.NewLine & Environment.NewLine & e.Exception.StackTrace _
                                         & Environment.NewLine & Environment.NewLine & InfoAggiuntive

        Return SenEmail(emailMittente, mailTo, MySubject, mailbody, "")
    End Function

    ''' <summary>
    ''' Returns False without connecting when the user or password variable is unset; server, port
    ''' and BCC fall back to defaults when their variables are missing.
    ''' </summary>
    Public Shared Function SenEmail(mailFrom As String, mailTo As String, mailSubject As String, mailBody As String, FileName As String) As Boolean

        Dim userName As String = System.Environment.GetEnvironmentVariable("GEOSTRU_USER")
        Dim passWord As String = System.Environment.GetEnvironmentVariable("GEOSTRU_PASS")

        Dim serverAddress As String = System.Environment.GetEnvironmentVariable("GEOSTRU_SMTP")
        If serverAddress Is Nothing Then
            serverAddress = "smtps.aruba.it"
        End If

        Dim port As String = System.Environment.GetEnvironmentVariable("GEOSTRU_PORT")
        If port Is Nothing Then
            port = "465"
        End If

        Dim bcc As String = System.Environment.GetEnvironmentVariable("GEOSTRU_BCC")
        If bcc Is Nothing Then
            bcc = ""
        End If

        If String.IsNullOrEmpty(userName) OrElse String.IsNullOrEmpty(passWord) Then
            Return False
        Else
            Dim client As SmtpClient = Nothing
            Dim message As MailMessage = Nothing
            Try
                client = New SmtpClient()
                message = New MailMessage()
                client.Credentials = New Net.NetworkCredential(userName, passWord)
                ' A non-numeric port variable throws here and ends in the False branch.
                client.Port = CInt(port)
                client.Host = serverAddress
                client.Timeout = 60000

                message = New MailMessage()
                Dim fromAddress As New MailAddress(mailFrom)
                message.From = fromAddress
                message.To.Add(mailTo)

                ' Aggiunta del BCC (nascosto)
                If Not String.IsNullOrEmpty(bcc) Then
                    message.Bcc.Add(bcc) ' Aggiungiamo direttamente il BCC
                End If

                message.Subject = mailSubject
                message.Body = mailBody

                ' An empty FileName means no attachment; any attachment is released when the
                ' message is disposed.
                If FileName.Length > 0 Then
                    Dim messaggioAttachment As New System.Net.Mail.Attachment(FileName)
                    message.Attachments.Add(messaggioAttachment)
                End If

                client.Send(message)
                Return True
            Catch ex As Exception
                ' Any failure, such as a malformed address, a timeout after 60 seconds or a
                ' rejected send, is reported only as False.
                Return False
            Finally
                ' Runs whether sending succeeded or failed, so the connection and the message
                ' resources are always released.
                If message IsNot Nothing Then message.Dispose()
                If client IsNot Nothing Then client.Dispose()
            End Try
        End If

    End Function

End Class
