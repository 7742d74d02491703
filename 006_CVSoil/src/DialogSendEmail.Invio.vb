Partial Public Class DialogSendEmail

    ''' <summary>
    ''' Invia il messaggio del modulo, con allegato il file del progetto (FileName) se indicato.
    ''' </summary>
    Private Function pCvsMailSender(ByVal Da As String, ByVal A As String, ByVal Oggetto As String) As Boolean
        Return ClassPub.SenEmail(Da, A, Oggetto, C1TextBoxCorpo.Text, FileName)
    End Function

End Class
