Partial Public Class ClassSondaggio

    ''' <summary>
    ''' Radice del file XML di un sondaggio: un progetto CVSoil, la stessa radice che il recupero di
    ''' XMLImportFile richiude dopo l'ultimo projectdata.
    ''' </summary>
    Private Const Node_Sondaggio As String = "CVSoilProject"

    Private Const FileXMLStruttura As String = "<?xml version=""1.0"" encoding=""utf-8""?><" & Node_Sondaggio & "/>"

End Class
