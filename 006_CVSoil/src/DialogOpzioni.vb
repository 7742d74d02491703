' Shows the shared project setting for decimal digits in a translated dialog, and writes the
' edited value back to that shared instance only on OK, so Cancel leaves the setting unchanged.
Imports Geostru.Translation

Public Class DialogOpzioni

    Private Sub buttonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1ButtonOk.Click
        ' CInt rounds a fractional entry to the nearest integer before storing it.
        ClassOpzioniProgetto.Istanza.CifreDecimali = CInt(ClassPub.Valr(C1TextBox1.Value))
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1ButtonAnnulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogOpzioni_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ClassTranslate.Translate().translateForm(Me)
        C1TextBox1.Value = ClassOpzioniProgetto.Istanza.CifreDecimali
    End Sub
End Class
