Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opzioni: cifre decimali del progetto; l'editor aperto si riscrive con il nuovo formato.
    ''' </summary>
    Private Sub RibbonButtonOpzioni_Click(sender As Object, e As EventArgs) Handles RibbonButton4.Click, RibbonButtonOpzioni2.Click
        Using dlg As New DialogOpzioni
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        End Using
        If TypeOf OpenedControl Is ControlSondaggio Then
            CType(OpenedControl, ControlSondaggio).ReformatString()
        End If
    End Sub

    ''' <summary>
    ''' Suggerimento: il modulo si apre finché l'utente non chiede di non vederlo più.
    ''' </summary>
    Private Sub RibbonButtonTip_Click(sender As Object, e As EventArgs) Handles RibbonButtonTip.Click
        If FormSuggerimento.MostaFinestra() Then
            Using frm As New FormSuggerimento
                frm.ShowDialog(Me)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Controllo della versione e offerta dell'aggiornamento; a manutenzione scaduta gli
    ''' aggiornamenti sono bloccati.
    ''' </summary>
    Private Async Sub RibbonButtonAggiornamento_Click(sender As Object, e As EventArgs) Handles RibbonButtonVersioneEControllo.Click, RibbonButtonAggiornamento.Click
        If Licensed() Then Exit Sub
        Await UpdaterFlow.CheckAndOfferAsync()
    End Sub

    Private Sub RibbonLabelVersione_Click(sender As Object, e As EventArgs) Handles RibbonLabelVersione.Click
        ClassRegistrazione.MostraAbout()
    End Sub

End Class
