''' <summary>
''' Carries a progress percentage and a description of the current operation, both fixed when the
''' constructor runs.
''' </summary>
Public Class ReportEventargs
    Inherits EventArgs

    Public ReadOnly PercentualeAvazamento As Integer
    Public ReadOnly DescrizioneOperazione As String
    Public Sub New(percentualeAvanzamento As Integer, ByVal Descrione As String)
        PercentualeAvazamento = percentualeAvanzamento
        DescrizioneOperazione = Descrione
    End Sub
End Class
