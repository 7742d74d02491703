''' <summary>
''' Lets the user tick kinds of geotechnical parameter and, on OK, adds one new
''' ClassParametroGeotecnico for each ticked box to the Parametri list of the layer passed to the
''' constructor. The constructor stores that layer in StratoSel, which is the only state the OK
''' handler uses, so it is set before either button can be clicked. Cancel closes with
''' DialogResult.Cancel and adds nothing.
''' </summary>
Public Class DialogSelezionaParametro

    ''' <summary>
    ''' Layer that receives the new parameters. It is set once in the constructor and read only by
    ''' the OK handler.
    ''' </summary>
    Dim StratoSel As ClassStrato
    Sub New(ByRef Strato As ClassStrato)

        ' Chiamata richiesta dalla finestra di progettazione.
        Me.InitializeComponent()
        StratoSel = Strato
    End Sub

    ''' <summary>
    ''' Each check box is tested on its own, so ticking none adds nothing and ticking several adds
    ''' several. Entries are appended in the fixed order of these blocks, not the order of ticking.
    ''' For example, ticking NSPT and then Angolo Attrito adds AngoloAttritoPicco first, then NSPT.
    ''' Entries already in Parametri are not examined before adding.
    ''' </summary>
    Private Sub C1ButtonOk_Click(sender As Object, e As EventArgs) Handles C1ButtonOk.Click
        Dim Par As ClassParametroGeotecnico
        Me.DialogResult = Windows.Forms.DialogResult.OK


        If CheckBoxAngoloAttrito.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.AngoloAttritoPicco)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxCoesioneDrenata.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneDrenata)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxCoesioneNonDrenata.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneNonDrenata)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxDensitaRelativa.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.DensitaRelativa)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxIndiceConsistenza.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.IndiceConsistenza)
            StratoSel.Parametri.Add(Par)
        End If
        If CheckBoxModuloCompressEdom.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModCompressEdometrica)
            StratoSel.Parametri.Add(Par)
        End If
        If CheckBoxModuloYoung.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloYoung)
            StratoSel.Parametri.Add(Par)
        End If
        If CheckBoxNSPT.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.NSPT)
            StratoSel.Parametri.Add(Par)
        End If
        If CheckBoxPesoVolume.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeNaturale)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxPocketPenetrometer.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PocketPenetrometer)
            StratoSel.Parametri.Add(Par)
        End If
        If CheckBoxResistenzaPunta.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenzaPuntaStatico)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxUmiditaNaturale.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.UmiditaNaturale)
            StratoSel.Parametri.Add(Par)
        End If

        If CheckBoxVelocitaOnde.Checked = True Then
            Par = New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.VelocitaOndeTaglio)
            StratoSel.Parametri.Add(Par)
        End If
        ' The dialog closes with the OK result set above, after every ticked kind has been added.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes without touching StratoSel, so the layer's parameter list stays as it was.
    ''' </summary>
    Private Sub C1ButtonCancel_Click(sender As Object, e As EventArgs) Handles C1ButtonAnnulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CheckBoxAngoloAttrito_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAngoloAttrito.CheckedChanged

    End Sub
End Class
