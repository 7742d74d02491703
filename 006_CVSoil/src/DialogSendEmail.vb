' Dialog that sends an email from its sender, recipient and subject boxes and reports the outcome
' in a message box, translating its own controls when it loads.
Imports Geostru.Translation

Public Class DialogSendEmail

    Property FileName As String = ""

    Private Sub C1ButtonAnnulla_Click(sender As Object, e As EventArgs) Handles C1ButtonAnnulla.Click
        ' Setting Cancel lets a caller using ShowDialog tell that the user dismissed the dialog.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub C1ButtonInvia_Click(sender As Object, e As EventArgs) Handles C1ButtonInvia.Click
        Try
            ' A True return counts as sent; False or an exception is shown as an error, and the
            ' dialog stays open either way.
            If pCvsMailSender(C1TextBoxDa.Text, C1TextBoxA.Text, C1TextBoxOggetto.Text) Then
                MessageBox.Show("Message sent succesfuly", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Error sending:" & Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("Error sending:" & Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End Try
    End Sub

    Private Sub DialogSendEmail_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Runs before the form is first shown, so translated captions replace the designer text
        ' from the start.
        ClassTranslate.Translate.translateForm(Me)

    End Sub

End Class
