Imports Geostru.Translation

Public Class DialogApplicaLegge
    Private Sub C1ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles C1ButtonOk.Click
        ' The dialog closes with OK only after this confirmation; answering Cancel leaves it open
        ' with the user's selections unchanged.
        If MessageBox.Show(ClassTranslate.Translate().Lr(5185, "Used on this case") & Chr(13) & Chr(13) & ClassTranslate.Translate().Lr(5186, "Confirm your choice?"),
                       Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = vbOK Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub C1ButtonAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles C1ButtonAnnulla.Click
        ' Callers test DialogResult, so cancelling reports Cancel rather than OK.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogApplicaLegge_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ClassTranslate.Translate().translateForm(Me)
    End Sub
End Class
