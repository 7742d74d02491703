Imports System.IO
Imports System.Net.Http
Imports System.Threading
Imports Geostru.Updater

''' <summary>
''' Bridge between CVSoil's host process and the <c>Geostru.Updater</c>
''' package.
'''  · <see cref="IsNewer(String)"/> compares the full 4-segment version
'''    segment by segment as integers. 3-segment values are read as
'''    4-segment with a trailing 0.
'''  · <see cref="IsMajorUpdate(String)"/> returns true only when the
'''    remote differs in the first 3 segments.
'''  · <see cref="CompareVersions"/> compares with full 4-segment
'''    granularity.
'''  · <see cref="ThreeSegmentOf(String)"/> returns the 3-segment prefix
'''    of an input with at least 3 segments, otherwise the input verbatim.
'''  · <see cref="DetectCurrentVersion"/> returns the 4-segment file
'''    version of the executable.
''' The host calls <see cref="DownloadAndStageAsync"/> to obtain a local
''' staging path for the requested version, and <see cref="HandoffToUpdater"/>
''' to delegate the swap-and-relaunch sequence to <c>Geostru.Updater.exe</c>
''' in the install folder.
''' </summary>
Public Class CVSoilUpdater
    ''' <summary>Product slug used on the update server for CV Soil.</summary>
    Public Const ProductFtpName As String = "cvsoil"

    ''' <summary>
    ''' Subfolder name used under <c>%LOCALAPPDATA%\Geostru\</c> for
    ''' staging downloads.
    ''' </summary>
    Public Const ProductSubdirName As String = "CV Soil"

    Private _ProductName As String
    Private _ProductSubdir As String
    Private _BaseUrl As String
    Private _CurrentVersion As String
    Private _InstallDir As String

    Public ReadOnly Property ProductName As String
        Get
            Return _ProductName
        End Get
    End Property

    Public ReadOnly Property ProductSubdir As String
        Get
            Return _ProductSubdir
        End Get
    End Property

    Public ReadOnly Property BaseUrl As String
        Get
            Return _BaseUrl
        End Get
    End Property

    Public ReadOnly Property CurrentVersion As String
        Get
            Return _CurrentVersion
        End Get
    End Property

    Public ReadOnly Property InstallDir As String
        Get
            Return _InstallDir
        End Get
    End Property

    ''' <param name="baseUrl">Root URL of the update tree, trailing slash optional.</param>
    ''' <param name="currentVersionFourSeg">Installed app version in 4 segments, typically from <see cref="DetectCurrentVersion"/>.</param>
    ''' <param name="installDir">Currently-installed directory of CVSoil.exe.</param>
    Public Sub New(baseUrl As String, currentVersionFourSeg As String, installDir As String)
        ' Only trailing slashes are removed, so "host/updates//" becomes "host/updates"; the rest
        ' of the URL is kept as given.
        _BaseUrl = baseUrl.TrimEnd("/"c)
        _ProductName = ProductFtpName
        _ProductSubdir = ProductSubdirName
        _CurrentVersion = currentVersionFourSeg
        ' Both separator kinds are stripped, so InstallDir never ends with a separator. This is
        ' the form passed to the updater as the product folder.
        _InstallDir = installDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Sub


    ''' <summary>
    ''' Compares two version strings segment-by-segment as integers.
    ''' Both inputs may be 3-segment or 4-segment; missing segments
    ''' default to 0. Returns the sign of the first differing segment,
    ''' or 0 when equal, when either input is blank or on a parse error.
    ''' </summary>
    Public Shared Function CompareVersions(a As String, b As String) As Integer
        ' Blank input compares as equal (0), so a caller cannot tell it apart from two matching
        ' versions.
        If String.IsNullOrWhiteSpace(a) Then Return 0
        If String.IsNullOrWhiteSpace(b) Then Return 0
        ' A non-numeric segment or one outside Int32 range is swallowed here and also yields 0.
        Try
            Dim pa() As Integer = ParseFourSegments(a)
            Dim pb() As Integer = ParseFourSegments(b)
            For i As Integer = 0 To 3
                If pa(i) <> pb(i) Then Return pa(i).CompareTo(pb(i))
            Next
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' True when <paramref name="remoteVersion"/> is greater than the
    ''' currently-installed version, compared segment by segment as
    ''' integers (a 3-segment remote is read with a trailing 0).
    ''' Returns False on blank input or on any error.
    ''' </summary>
    Public Function IsNewer(remoteVersion As String) As Boolean
        If String.IsNullOrWhiteSpace(remoteVersion) Then Return False
        Try
            Dim remoteSegs() As Integer = ParseFourSegments(remoteVersion)
            ' If CurrentVersion does not parse, the Catch returns False, so no update is ever
            ' reported.
            Dim installedSegs() As Integer = ParseFourSegments(CurrentVersion)
            For i As Integer = 0 To 3
                ' Segments compare as numbers, so "1.10.0" is newer than "1.9.5" even though it
                ' sorts lower as text.
                If remoteSegs(i) > installedSegs(i) Then Return True
                If remoteSegs(i) < installedSegs(i) Then Return False
            Next
            Return False ' segment-by-segment equal → nothing newer
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True iff the remote differs from the installed version in the
    ''' first 3 segments. Differences in the fourth segment alone
    ''' return False.
    ''' </summary>
    Public Function IsMajorUpdate(remoteVersion As String) As Boolean
        If String.IsNullOrWhiteSpace(remoteVersion) Then Return False
        Try
            Return ThreeSegmentOf(remoteVersion) <> ThreeSegmentOf(CurrentVersion)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Extracts the 3-segment prefix from an input with at least three
    ''' dotted segments; any other input is returned unchanged.
    ''' </summary>
    Public Shared Function ThreeSegmentOf(fourSegment As String) As String
        ' Null, empty or whitespace input is returned as is.
        If String.IsNullOrWhiteSpace(fourSegment) Then Return fourSegment
        ' Segments are not checked as numbers, and an input with fewer than three parts, such as
        ' "1.2", comes back unchanged.
        Dim parts() As String = fourSegment.Split("."c)
        If parts.Length >= 3 Then
            Return $"{parts(0)}.{parts(1)}.{parts(2)}"
        End If
        Return fourSegment
    End Function

    ''' <summary>
    ''' Launches <c>Geostru.Updater.exe</c> from <c>InstallDir</c>
    ''' elevated, with the <c>handoff</c> argument block: host process
    ''' id, product folder, <paramref name="stagingDir"/>, the
    ''' 3-segment target version and <paramref name="hostExePath"/>.
    ''' </summary>
    Public Sub HandoffToUpdater(targetVersionThreeSeg As String, stagingDir As String, hostExePath As String)
        ' The updater is looked for only in the install folder itself.
        Dim updaterExe As String = Path.Combine(InstallDir, "Geostru.Updater.exe")
        If Not File.Exists(updaterExe) Then
            Throw New System.IO.FileNotFoundException("Geostru.Updater.exe not found in install dir.", updaterExe)
        End If
        ' The "runas" verb needs UseShellExecute to request elevation. If the user declines the
        ' prompt, Process.Start throws a Win32Exception.
        Dim psi As New ProcessStartInfo(updaterExe) With {
            .UseShellExecute = True,
            .Verb = "runas",
            .WorkingDirectory = InstallDir
        }
        ' The verb comes first and the options follow. Each entry is passed quoted as one
        ' argument.
        Dim argomenti As New List(Of String)
        argomenti.Add("handoff")
        argomenti.Add("--host-pid" & System.Diagnostics.Process.GetCurrentProcess().Id.ToString())
        argomenti.Add("--product-dir" & InstallDir)
        argomenti.Add("--staging-dir" & stagingDir)
        ' The target is cut to three segments again, so a four-segment value passed in is sent as
        ' "x.y.z".
        argomenti.Add("--target-version" & ThreeSegmentOf(targetVersionThreeSeg))
        argomenti.Add("--host-exe" & hostExePath)
        psi.Arguments = String.Join(" ", argomenti.Select(Function(a) """" & a & """"))
        ' The returned Process is not kept, and nothing waits for the updater to exit.
        Process.Start(psi)
    End Sub

    ''' <summary>
    ''' Returns the staging file path for the requested three-segment
    ''' version. Creates the containing folder if it doesn't exist.
    ''' </summary>
    Public Function StagingPathFor(targetVersionThreeSeg As String) As String
        ' The folder is per-user, for example %LOCALAPPDATA%\Geostru\CV Soil\CV Soil.2.4.1.zip for
        ' "2.4.1".
        Dim localAppDataGeostru As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Geostru", ProductSubdir)
        ' This is a no-op when the folder already exists, so repeated calls are fine.
        Directory.CreateDirectory(localAppDataGeostru)
        Return Path.Combine(localAppDataGeostru, $"CV Soil.{targetVersionThreeSeg}.zip")
    End Function

    ''' <summary>
    ''' Delegates the cleanup of previous backups in the install folder
    ''' to <c>Geostru.Updater.Swapper.CleanupBackups</c>. Best-effort:
    ''' exceptions are swallowed.
    ''' </summary>
    Public Shared Sub CleanupPreviousBackups()
        Try
            ' The folder comes from AppContext.BaseDirectory, not from the InstallDir property,
            ' which lets this method stay Shared.
            Swapper.CleanupBackups(DetectInstallDir())
        Catch
            ' Failures are ignored; the backup folders stay in place.
        End Try
    End Sub

    ''' <summary>
    ''' Current version of the installed product, in the four-segment
    ''' form, read from the executable's FileVersion via
    ''' <see cref="System.Diagnostics.FileVersionInfo"/>. On any error
    ''' the function returns <c>"0.0.0.0"</c>.
    ''' </summary>
    Public Shared Function DetectCurrentVersion() As String
        Try
            ' Application.ExecutablePath is the running host's executable. FileVersion parts that
            ' are not set read as 0.
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            Return $"{info.FileMajorPart}.{info.FileMinorPart}.{info.FileBuildPart}.{info.FilePrivatePart}"
        Catch
            Return "0.0.0.0"
        End Try
    End Function

    ''' <summary>Directory with the app's executable, trailing separator stripped.</summary>
    Public Shared Function DetectInstallDir() As String
        Return AppContext.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Parses a dotted version string into an Int32(3) array; segments
    ''' beyond the input's length stay 0.
    ''' </summary>
    Private Shared Function ParseFourSegments(s As String) As Integer()
        ' Integer.Parse throws on an empty segment ("1..2"), on non-digits or on overflow. Callers
        ' rely on catching this.
        Dim parts() As String = s.Split("."c)
        Dim nums(3) As Integer
        For i As Integer = 0 To 3
            If i < parts.Length Then nums(i) = Integer.Parse(parts(i))
        Next
        Return nums
    End Function

#Region " Higher-level operations "

    ''' <summary>
    ''' Fetches the manifest for the requested version through an
    ''' <see cref="UpdaterClient"/>, and downloads it to the staging path
    ''' returned by <see cref="StagingPathFor"/>, which is returned.
    ''' If the manifest requires a Setup reinstall, throws
    ''' <see cref="SetupReinstallRequiredException"/> with the setup URL.
    ''' </summary>
    Public Async Function DownloadAndStageAsync(targetVersionThreeSeg As String, progress As IProgress(Of DownloadProgress), ct As CancellationToken) As Task(Of String)
        Using http As New HttpClient()
            ' This one timeout applies to each request made through this client and is longer than
            ' the 100-second default.
            http.Timeout = TimeSpan.FromMinutes(10)
            Dim client As New UpdaterClient(http, _BaseUrl, _ProductName)
            Dim manifest As UpdateManifest = Await client.FetchManifestAsync(targetVersionThreeSeg, ct).ConfigureAwait(False)
            ' The check runs before any download, so nothing is staged when Setup is required.
            If manifest.RequiresSetupReinstall Then
                Throw New SetupReinstallRequiredException(manifest.SetupUrl)
            End If
            Dim stagingDir As String = StagingPathFor(targetVersionThreeSeg)
            Await client.DownloadStagingAsync(manifest, stagingDir, progress, ct).ConfigureAwait(False)
            ' The value returned is the zip file path built by StagingPathFor.
            Return stagingDir
        End Using
    End Function

#End Region

End Class

''' <summary>
''' Raised when the manifest requires a reinstall through Setup.
''' </summary>
Public Class SetupReinstallRequiredException
    Inherits System.Exception

    Private _SetupUrl As String

    Public ReadOnly Property SetupUrl As String
        Get
            Return _SetupUrl
        End Get
    End Property

    Public Sub New(setupUrl As String)
        MyBase.New("Update requires Setup reinstall.")
        _SetupUrl = setupUrl
    End Sub
End Class
