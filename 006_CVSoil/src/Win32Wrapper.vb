' Wraps the kernel32 drive and volume queries for managed callers. GetDriveType is exposed
' directly, while GetVolumeInformation stays private and is called only by the two helpers. Both
' helpers fill 256-character buffers. One returns just the volume label; the other returns five
' fields as strings. When the call fails, both return empty strings instead of raising.
Imports System.Runtime.InteropServices
Imports System.Text

Public NotInheritable Class Win32Wrapper
    Public Const DRIVE_UNKNOWN As Integer = 0
    Public Const DRIVE_NO_ROOT_DIR As Integer = 1
    Public Const DRIVE_REMOVABLE As Integer = 2
    Public Const DRIVE_FIXED As Integer = 3
    Public Const DRIVE_REMOTE As Integer = 4
    Public Const DRIVE_CDROM As Integer = 5
    Public Const DRIVE_RAMDISK As Integer = 6

    ''' <summary>
    ''' The returned code matches the DRIVE_ constants above, with 0 meaning the type could not be
    ''' determined.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetDriveType")>
    Public Shared Function GetDriveType(lpRootPathName As String) As UInteger
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GetVolumeInformation")>
    Private Shared Function GetVolumeInformation(lpRootPathName As String, lpVolumeNameBuffer As StringBuilder, nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, lpFileSystemNameBuffer As StringBuilder, nFileSystemNameSize As Integer) As Boolean
    End Function

    Public Shared Function GetVolumeName(strRootPath As String) As String
        Dim volumeName As New StringBuilder(256)
        Dim fileSystemName As New StringBuilder(256)
        Dim serialNumber As Integer = 0
        Dim maxComponentLength As Integer = 0
        Dim fileSystemFlags As Integer = 0
        ' The sizes passed equal the 256-character capacity of each buffer.
        If GetVolumeInformation(strRootPath, volumeName, 256, serialNumber, maxComponentLength, fileSystemFlags, fileSystemName, 256) Then
            Return volumeName.ToString()
        End If
        Return ""
    End Function

    Public Shared Function GetInformations(strRootPath As String) As String()
        Dim volumeName As New StringBuilder(256)
        Dim fileSystemName As New StringBuilder(256)
        Dim serialNumber As Integer = 0
        Dim maxComponentLength As Integer = 0
        Dim fileSystemFlags As Integer = 0
        ' Entry order is volume label, file system name, serial number, maximum component length
        ' and flags. If the call fails, all five stay empty.
        Dim infos() As String = {"", "", "", "", ""}
        If GetVolumeInformation(strRootPath, volumeName, 256, serialNumber, maxComponentLength, fileSystemFlags, fileSystemName, 256) Then
            infos(0) = volumeName.ToString()
            infos(1) = fileSystemName.ToString()
            ' The serial is read into a signed Integer, so a serial with its top bit set prints as
            ' a negative number.
            infos(2) = serialNumber.ToString()
            infos(3) = maxComponentLength.ToString()
            infos(4) = fileSystemFlags.ToString()
        End If
        Return infos
    End Function
End Class
