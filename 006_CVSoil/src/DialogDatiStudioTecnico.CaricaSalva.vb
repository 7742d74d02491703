Partial Public Class DialogDatiStudioTecnico

    ''' <summary>
    ''' Fills each box from Progetto.DatiStudioTecnico. SalvaDati writes the same fields back one
    ''' for one, so a field added here must also be added there.
    ''' </summary>
    Private Sub DialogDatiStudioTecnico_Load(sender As Object, e As EventArgs)
        With Progetto.DatiStudioTecnico
            TxtDatiIntestazione.Text = .DatiIntestazione
            TxtVia.Text = .Via
            TxtComune.Text = .Comune
            TxtProvincia.Text = .Provincia
            TxtCap.Text = .CAP
            TxtTelFisso.Text = .TelefonoFisso
            TxtTelMobile.Text = .TelefonoCellulatre
            TxtFAX.Text = .Fax
            TxtEmail.Text = .email
            TxtCodicefisc.Text = .CodiceFiscale
            TxtPiva.Text = .PartitaIva
            TxtWEB.Text = .WEB
            ' The logo goes through getImage and comes back through setImage in SalvaDati, not
            ' through a plain property like the text fields.
            PictureBox1.Image = .getImage()
        End With
    End Sub

    ''' <summary>
    ''' Riporta i dati del modulo nel progetto.
    ''' </summary>
    Private Sub SalvaDati()
        ' Each box's text overwrites its field as it stands, so a box left empty clears the stored
        ' value.
        With Progetto.DatiStudioTecnico
            .DatiIntestazione = TxtDatiIntestazione.Text
            .Via = TxtVia.Text
            .Comune = TxtComune.Text
            .Provincia = TxtProvincia.Text
            .CAP = TxtCap.Text
            .TelefonoFisso = TxtTelFisso.Text
            .TelefonoCellulatre = TxtTelMobile.Text
            .Fax = TxtFAX.Text
            .email = TxtEmail.Text
            .CodiceFiscale = TxtCodicefisc.Text
            .PartitaIva = TxtPiva.Text
            .WEB = TxtWEB.Text
            .setImage(PictureBox1.Image)
        End With
        ' Set on every save, because the fields are never compared with their old values; the
        ' project counts as changed even when nothing was edited.
        Progetto.FileModificato = True
    End Sub

End Class
