Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applica distribuzione: behind the licence check of Calculate, the law chosen in
    ''' DialogApplicaLegge goes to every parameter of the selected borehole (its node or the
    ''' stratigraphy node below it), which is then calculated; the open editor is shown again.
    ''' </summary>
    Private Sub RibbonButtonApplicaDistribuzione_Click(sender As Object, e As EventArgs) Handles RibbonButtonApplicaDistribuzione.Click
        Dim Nodo As TreeNode = TreeView1.SelectedNode
        If Nodo Is Nothing Then Exit Sub
        If VerificaVersioneRuntime(NotifyIcon1, True, False) = False Then Exit Sub

        Dim D As New DialogApplicaLegge
        If D.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        SalvaUltimeModifiche()

        Dim NodoSondaggio As TreeNode = Nodo
        If CType(Nodo.Tag, ClassNodeTag).NodeType = EnumNodeType.Stratigrafia Then NodoSondaggio = Nodo.Parent
        ApplicaDistribuzione(CType(CType(NodoSondaggio.Tag, ClassNodeTag).Obj, ClassSondaggio).Id, D)

        ' Selecting the node again rebuilds its editor from the project.
        TreeView1.SelectedNode = Nothing
        TreeView1.SelectedNode = Nodo
    End Sub

    ''' <summary>
    ''' The project's borehole of that Id: each parameter of its layers takes the dialog's choices and
    ''' is calculated; one with a chart (two measurements or more) keeps its new picture.
    ''' </summary>
    Friend Shared Sub ApplicaDistribuzione(ByVal IdSondaggio As Long, ByVal D As DialogApplicaLegge)
        Dim Sondaggio As ClassSondaggio = Progetto.FindSondaggio(IdSondaggio)
        If Sondaggio Is Nothing Then Exit Sub
        For i As Integer = 1 To UBound(Sondaggio.Stratigrafia)
            For Each Parametro As ClassParametroGeotecnico In Sondaggio.Stratigrafia(i).Parametri
                D.Applica(Parametro)
                Parametro.Calcola()
                If UBound(Parametro.Misure) > 1 Then
                    Using cp As New ControlParametro(Parametro, Sondaggio)
                        cp.Disegna()
                        Using im As Image = cp.C1Chart1.GetImage(Imaging.ImageFormat.Png)
                            Parametro.Imm = im.Clone
                        End Using
                    End Using
                End If
            Next
        Next
        Progetto.FileModificato = True
    End Sub

End Class
