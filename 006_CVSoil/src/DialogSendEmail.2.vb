Partial Public Class DialogSendEmail

    ''' <summary>
    ''' Invia il messaggio del modulo, con il file allegato se indicato.
    ''' </summary>
    Private Function pCvsMailSender(ByVal Da As String, ByVal A As String, ByVal Oggetto As String) As Boolean
        Return ClassPub.SenEmail(Da, A, Oggetto, C1TextBoxCorpo.Text, C1TextBoxFile.Text)
    End Function

End Class
