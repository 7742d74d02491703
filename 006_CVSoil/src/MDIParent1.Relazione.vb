Imports Geostru.Translation

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' La relazione: copertina, indice, zone/sondaggi/strati/parametri scelti per la stampa, con i
    ''' colori delle tabelle del progetto; l'avanzamento va nella barra di stato.
    ''' </summary>
    Private Sub StampaRelazione()
        Dim Report As ClassReport = NuovoReport()
        AddHandler Report.aggiornamento, AddressOf MenuReport_ProgressReport
        Report.SetColoriTabella(Progetto.TableTitleColor, Progetto.TableFixedColor)
        Report.CreaCopertina()
        Report.InserisciInterruzionePagina()
        ' L'indice si scrive dopo la copertina; l'albero si carica quando il testo è completo.
        Report.StampaIndice(False)
        Report.InserisciInterruzionePagina()
        Report.Stampa()
        Report.AggiornaTreeView()
        Report.showForm()
    End Sub

    Private Function NuovoReport() As ClassReport
        Return ClassReport.getInstance(ClassRegistrazione.VersioneGPA_WP() = ClassRegistrazione.EVersion.DEMO, ClassTranslate.Translate().CurrentLanguage)
    End Function

    ''' <summary>
    ''' La copertina della relazione (dati dello studio tecnico e immagine di copertina).
    ''' </summary>
    Private Sub RibbonButtonCopertina_Click(sender As Object, e As EventArgs) Handles RibbonButton1.Click
        Dim Report As ClassReport = NuovoReport()
        Report.CreaCopertina()
        Report.showForm()
    End Sub

    ''' <summary>
    ''' L'immagine di copertina della relazione.
    ''' </summary>
    Private Sub RibbonButtonImmagineCopertina_Click(sender As Object, e As EventArgs) Handles RibbonButton3.Click
        Using Dialogo As New DialogImmagineCopertina(Progetto.ImmagineCoperina)
            If Dialogo.ShowDialog() = DialogResult.OK Then
                Progetto.ImmagineCoperina = Dialogo.Image
                Progetto.FileModificato = True
            End If
        End Using
    End Sub

    Private Sub RibbonButtonDatiStudioTecnico_Click(sender As Object, e As EventArgs) Handles RibbonButtonDatiStudioTecnico.Click
        Using Dialogo As New DialogDatiStudioTecnico()
            Dialogo.ShowDialog()
        End Using
    End Sub

End Class
