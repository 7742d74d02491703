''' <summary>
''' Tabella delle stringhe nascoste delle notifiche. Nessuna tabella è fornita: la ricerca
''' risponde come una ricerca senza voce, con il numero stesso.
''' </summary>
Friend NotInheritable Class Translation

    Friend Shared Function bd(ByVal n As Integer) As String
        Return n.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
