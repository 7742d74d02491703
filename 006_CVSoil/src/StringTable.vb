''' <summary>
''' Tabella delle stringhe nascoste dei messaggi. Nessuna tabella è fornita: la ricerca risponde
''' come una ricerca senza voce, con il numero stesso.
''' </summary>
Friend NotInheritable Class StringTable

    Friend Shared Function Read(ByVal n As Integer) As String
        Return n.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
