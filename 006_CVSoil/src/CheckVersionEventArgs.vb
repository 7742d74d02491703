''' <summary>
''' Event data holding four values set once by the constructor: a Boolean flag, a version string, a
''' download URL string and a DateTime. All are public mutable fields, so any handler can read or
''' overwrite them.
''' </summary>
Public Class CheckVersionEventArgs

    Inherits EventArgs

    Public Aggiornabile As Boolean
    Public VersioneAggiornamento As String
    Public UrlDownload As String


    Public Sub New(ByVal aggiornabile As Boolean,
                    ByVal versioneAggiornamento As String,
                        ByVal urlDownload As String, ByVal AggiornamentoScadeIl As DateTime)
        Me.Aggiornabile = aggiornabile
        Me.VersioneAggiornamento = versioneAggiornamento
        Me.UrlDownload = urlDownload
        Me.AggiornamentoScadeIl = AggiornamentoScadeIl
    End Sub

    Public AggiornamentoScadeIl As DateTime

End Class
