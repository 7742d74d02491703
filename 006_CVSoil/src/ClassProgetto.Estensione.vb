Partial Public Class ClassProgetto

    ''' <summary>
    ''' Estensione dei file di progetto (minuscola, come la confronta la riga di comando).
    ''' </summary>
    Public Const CVSOIL_EXT As String = "cvsoil"

End Class
