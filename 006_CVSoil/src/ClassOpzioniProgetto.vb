Public Class ClassOpzioniProgetto
    Private Sub New()
        ' Impedisce l'istanziazione diretta dall'esterno
    End Sub

    ' Usa un campo privato per memorizzare l'istanza singleton
    Private Shared _istanza As ClassOpzioniProgetto

    Private _cifreDecimali As Integer = 2
    Public Property CifreDecimali As Integer
        Get
            Return _cifreDecimali
        End Get
        Set(value As Integer)
            ' Clamped to 0..8 digits, so 12 becomes 8 and -1 becomes 0.
            If value > 8 Then value = 8
            If value < 0 Then value = 0
            _cifreDecimali = value
        End Set
    End Property
    ' Fornisce l'accesso pubblico all'istanza singleton
    Public Shared ReadOnly Property Istanza As ClassOpzioniProgetto
        Get
            ' Controlla se l'istanza è già stata creata
            If _istanza Is Nothing Then
                ' Created on first access; every caller then shares this one instance and its
                ' settings.
                _istanza = New ClassOpzioniProgetto()
            End If
            Return _istanza
        End Get
    End Property
End Class
