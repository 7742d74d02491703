''' <summary>
''' Controllo delle versioni disponibili: complete riporta l'esito di CheckAsyncUpdates.
''' </summary>
Public Interface ICheckVersion

    Delegate Sub CompleteHandler(sender As Object, e As CheckVersionEventArgs)

    Event complete As CompleteHandler

    ReadOnly Property IsInizialized As Boolean

    Sub CheckAsyncUpdates()

End Interface
