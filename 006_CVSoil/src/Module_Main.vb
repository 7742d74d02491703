''' <summary>
''' Dati globali del programma: il progetto aperto e le chiavi delle impostazioni.
''' </summary>
Module Module_Main

    Public Progetto As ClassProgetto

    Public Const KEY_AI_ASSISTANT As String = "CVSoil"
    Public Const KEY_MAINTENANCE_GPA As String = "CVSoil"
    Public Const PATHSHARERESOURCES As String = "Resources\"

    ''' <summary>
    ''' Chiave delle impostazioni sotto cui si salva il percorso dell'eseguibile (per l'updater).
    ''' </summary>
    Public KEY_KEY As String = ""

    ''' <summary>
    ''' Risorse del programma per nome.
    ''' </summary>
    Friend ReadOnly RSC As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Testo nella lingua corrente: senza tabella di traduzione resta quello dato.
    ''' </summary>
    Public Function Mlg(ByVal Testo As String) As String
        Return Testo
    End Function

    Public Sub InitKeyKey()
        KEY_KEY = Application.ProductName.Replace(" ", "") & "Path"
    End Sub

End Module
