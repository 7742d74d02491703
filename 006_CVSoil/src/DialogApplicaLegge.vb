' A dialog that gathers processing options for a parameter object and closes with OK only after
' the user confirms. The caller can then call Applica to copy the selected radio buttons, check
' boxes and COV text onto that parameter. The Cancel button closes the dialog at once with a
' Cancel result.
Imports Geostru.Translation

Public Class DialogApplicaLegge
    Private Sub C1ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles C1ButtonOk.Click
        ' The dialog closes with OK only if the user confirms in the message box. Choosing Cancel
        ' there leaves the dialog open with its choices as they were.
        If MessageBox.Show(ClassTranslate.Translate().Lr(5185, "Used on this case") & Chr(13) & Chr(13) & ClassTranslate.Translate().Lr(5186, "Confirm your choice?"),
                       Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = vbOK Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub C1ButtonAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles C1ButtonAnnulla.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogApplicaLegge_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Form captions are translated on load, before the dialog is first shown.
        ClassTranslate.Translate().translateForm(Me)
    End Sub

    ''' <summary>
    ''' Gives a parameter the choices of the dialog (method, result, percentile, tangent, manual COV),
    ''' as the parameter panel sets them before Calculate.
    ''' </summary>
    Friend Sub Applica(ByVal Parametro As ClassParametroGeotecnico)
        With Parametro
            ' Each option group is handled by independent If statements. If no button in a group
            ' is checked, the property keeps its old value. If several are checked, the last
            ' matching line wins.
            If InputRadioButtonNormale.Checked Then .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabStandard
            If InputRadioButtonLogaritmo.Checked Then .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabLog
            If InputRadioButtonStudent.Checked Then .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabStudent
            If InputRadioButton3Sigma.Checked Then .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.Elab3Sigma

            If InputRadioButtonValorePopolazione.Checked Then .TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EPopolazione
            If InputRadioButton1.Checked Then .TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EMedia
            If InputRadioButtonValoreMedio.Checked Then .TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EValoreMedio

            If InputRadioButtonPercentile05.Checked Then .TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile05
            If InputRadioButtonPercentile95.Checked Then .TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile95

            ' Unlike the radio groups, both check box flags are always overwritten.
            .DistrTangente = InputCheckBoxtangente.Checked
            .CovManuale = InputCheckBoxCovManuale.Checked
            ' COV is parsed from the text box only when manual COV is enabled. Otherwise the
            ' parameter's existing COV value is left untouched.
            If .CovManuale Then .COV = Valr(InputTextBoxCOV.Text)
        End With
    End Sub
End Class
