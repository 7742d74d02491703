Partial Public Class ClassSondaggio

    ''' <summary>
    ''' Radice del file XML di un sondaggio (la stessa che ClassProgetto.XMLImport riconosce).
    ''' </summary>
    Private Const Node_Sondaggio As String = "GCLIENTE"

    Private Const FileXMLStruttura As String = "<?xml version=""1.0"" encoding=""utf-8""?><" & Node_Sondaggio & "/>"

End Class
