Imports Dormeto.Localizer
Public Class FormSuggerimento
    ''' <summary>
    ''' Holds the localized UI strings filled by CaricaTesti; only slots 1 to 9 are written and then
    ''' read by the Load handler and the button handlers.
    ''' </summary>
    Private MatLan(11) As String
    ''' <summary>
    ''' Reads the stored "do not show" flag from the VB registry settings area, with "False" as the
    ''' default when nothing is saved, and returns its negation. So it returns True until the user
    ''' has ticked the checkbox and confirmed with OK, which saves the flag.
    ''' </summary>
    Public Shared Function MostaFinestra() As Boolean
        Return Not CBool(GetSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, PromptResources.Formsuggeriemtofinestra, CStr(False)))
    End Function

    ''' <summary>
    ''' Starts from PromptResources.Lingua; Load reads this field, so any change through Language
    ''' has to be made before the form is shown to take effect.
    ''' </summary>
    Private _language As String = PromptResources.Lingua

    Public Property Language As String
        Set(value As String)
            _language = value
        End Set
        Get
            Return _language
        End Get
    End Property

    ''' <summary>
    ''' An empty or whitespace-only language falls back to English. Matching is exact string
    ''' equality against the PromptResources values, and any value that matches none of the cases
    ''' gets the Italian texts from Case Else.
    ''' </summary>
    Public Sub CaricaTesti(language As String)
        If Len(Trim(language)) <= 0 Then language = PromptResources.inglese
        Select Case language
            Case PromptResources.inglese
                MatLan(1) = "Enter a comment or suggestion"
                ' Slot 2 is the instruction label, slot 3 the checkbox text, slot 4 the Send
                ' button, slot 5 the success message, slot 6 the OK-button notice, slot 8 the
                ' window and header title, and slot 9 the Cancel button.
                MatLan(2) = "Write your message and click Send @Send"
                MatLan(3) = PromptResources.Disattivarenotifiche
                MatLan(4) = PromptResources.Invia1
                MatLan(5) = "Your message was sent correctly" & vbNewLine & "Thank you!"
                MatLan(6) = "Your message has not been cymplated, write your message before send"
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = PromptResources.Inviaunasegnalazione
                MatLan(9) = PromptResources.Annulla1
            Case PromptResources.GetFrancese
                MatLan(1) = "Lasciaci un commento o un suggerimento"
                MatLan(2) = "Inserisci qui il tuo testo e premi il pulsante Invia"
                MatLan(3) = "Non visualizzare questo formadi invio ancora."
                MatLan(4) = "Invia"
                MatLan(5) = "Il messaggio è stato inviato." & vbNewLine & "Grazie della collaborazione."
                MatLan(6) = "Il campo Testo del messaggio è vuoto, scrivi prima qualcosa"
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = PromptResources.Inviaunasegnalazione
                MatLan(9) = PromptResources.Annulla1
            Case PromptResources.spagnolo
                MatLan(1) = "Deja un comentario o una sugerencia"
                ' Empty slots leave the matching control with a blank caption, because Load
                ' assigns them as they are.
                MatLan(2) = ""
                MatLan(3) = "Aviso: los comentarios, quejas y consultas técnicas no serán tomados en cuenta y se eliminarán automáticamente"
                MatLan(4) = ""
                MatLan(5) = " Tu mensaje se envió correctamente. Gracias!"
                MatLan(6) = "Escribe el campo Mensaje vacío antes de enviarlo."
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = "Envía un comentario o sugerencia"
                MatLan(9) = ""
            Case PromptResources.portoghese
                MatLan(1) = "Deixe um comentário, sugestão ou qualquer crítica sobre um dos nossos produtos."
                MatLan(2) = "Nós  também gostaríamos de saber a sua opinião sobre o que  deve melhorar nos nossos produtos."
                MatLan(3) = "Evite deixar aqui críticas, reclamações ou consultas  técnicas, pois serão automaticamente descartadas e  não receberá uma  resposta."
                MatLan(4) = ""
                MatLan(5) = "Enviámos a sua opinião para o departamento de  Desenvolvimento da DormeTo. Agradecemos a sua  colaboração."
                MatLan(6) = "Já escreveu o seu comentário? Escreva-o no campo de  texto abaixo e clique em &quot;Enviar&quot;."
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = "Envie seu comentário ou sugestão"
                MatLan(9) = ""
            Case PromptResources.russo
                MatLan(1) = "Уважаемый Пользователь! Немного поправляем скорость на серверах и по выходным первых месяцев выжстужание доступно UPDATER."
                MatLan(2) = "Очень скоро вы сможете загрузить последнюю версию любого программного обеспечения."
                MatLan(3) = "Не сомневайтесь."
                MatLan(4) = vbNewLine & " С уважением; Ваша команда технической поддержки DORMETO."
                MatLan(5) = "Извините, это временно."
                MatLan(6) = "Вас беспокоит то, как настроены ваши деньги ... мы спасем ... если и когда у вас возникнут проблемы с актуальным ПО в любое время."
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = "Сообщщить нам о чем-то важном"
                MatLan(9) = "Закрыть"
            Case PromptResources.Tedesco
                MatLan(1) = ""
                MatLan(2) = "Kommentar oder Verbesserungsvorschlag"
                MatLan(3) = "Seien Sie bitte nicht zu streng wenn möglich!"
                MatLan(4) = "Ihr Bericht wurde versendet."
                MatLan(5) = ""
                MatLan(6) = ""
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = ""
                MatLan(9) = ""
            Case Else
                MatLan(1) = "Lasciaci un commento o un suggerimento"
                MatLan(2) = "Inserisci qui il tuo testo e premi il pulsante Invia"
                MatLan(3) = "Non visualizzare questo formadi invio ancora."
                MatLan(4) = "Invia"
                MatLan(5) = "Il messaggio è stato inviato." & vbNewLine & "Grazie della collaborazione."
                MatLan(6) = "Il campo Testo del messaggio è vuoto, scrivi prima qualcosa"
                MatLan(7) = PromptResources.avvisoInviaSegnalazioneE
                MatLan(8) = PromptResources.Inviaunasegnalazione
                MatLan(9) = PromptResources.Annulla1
        End Select
    End Sub

    Private inviato As Boolean = False
    Private Sub FormSuggerimento_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Texts must be loaded before the captions below are assigned, since they all read from
        ' MatLan.
        CaricaTesti(_language)
        ' The form title and the header label share slot 8.
        Me.Text = MatLan(8)
        LabelInvio.Text = MatLan(8)
        LabelMessaggio.Text = MatLan(1)
        LabelInserisciQui.Text = MatLan(2)
        CheckBoxNonMostrare.Text = MatLan(3)
        C1ButtonInvia.Text = MatLan(4)
        C1ButtonAnnulla.Text = MatLan(9)
        TextBoxOggetto.Text = Application.ProductName & " v. " & Application.ProductVersion & ", ID = " & ClassPub.Aggiornamenti.ProductID.ToString
        ' Shows the previously saved opt-out state so that pressing OK without touching the
        ' checkbox writes back the same value.
        Dim v As Boolean = CBool(GetSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, PromptResources.Formsuggeriemtofinestra, CStr(False)))
        CheckBoxNonMostrare.Checked = v
    End Sub

    Private Sub C1ButtonOK_Click(sender As Object, e As EventArgs) Handles C1ButtonOK.Click
        ' Typed text that has not been sent yet triggers the slot 6 notice and keeps the form
        ' open. In every other case the checkbox state is persisted and the form closes. For
        ' example, with text typed and inviato False, the notice is shown; after a successful
        ' send, or with an empty box, the form closes.
        If Not inviato And Len(TextBoxTesto.Text) > 0 Then
            MsgBox(MatLan(6), MsgBoxStyle.Information)
        Else
            ' This is the only place the opt-out flag is written, so closing through Cancel does
            ' not change what MostaFinestra returns next time.
            SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, PromptResources.Formsuggeriemtofinestra, CStr(CheckBoxNonMostrare.Checked))
            Me.Close()
        End If
    End Sub

    Private Sub TextBoxTesto_TextChanged(sender As Object, e As EventArgs) Handles TextBoxTesto.TextChanged
        ' Send is enabled only for more than five characters: "hello" (5) leaves it disabled,
        ' "hello!" (6) enables it. Every edit re-evaluates the rule.
        C1ButtonInvia.Enabled = TextBoxTesto.Text.Length > 5
    End Sub

    Private Sub C1ButtonInvia_Click(sender As Object, e As EventArgs) Handles C1ButtonInvia.Click
        ' Subject and body come from the two text boxes, and the first two arguments come from the
        ' same resource value. Only a True result marks the message as sent and shows the
        ' confirmation; a False result leaves inviato unchanged, so OK will still show the slot 6
        ' notice.
        If ClassPub.SenEmail(PromptResources.suggerimenti, PromptResources.suggerimenti, TextBoxOggetto.Text, TextBoxTesto.Text, "") Then
            inviato = True
            MessageBox.Show(MatLan(5), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub C1ButtonAnnulla_Click(sender As Object, e As EventArgs) Handles C1ButtonAnnulla.Click
        ' Closes without saving the checkbox state or checking for unsent text.
        Me.Close()
    End Sub

End Class
