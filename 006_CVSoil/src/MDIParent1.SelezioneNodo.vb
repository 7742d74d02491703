Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selecting a node first saves the open editor (SalvaUltimeModifiche), then shows in the right
    ''' panel the editor of the node: the zone, the general data of the borehole (its node or the
    ''' general data node below it) or its stratigraphy.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim Nodo As ClassNodeTag = TryCast(e.Node.Tag, ClassNodeTag)
        If Nodo Is Nothing Then Exit Sub

        SalvaUltimeModifiche()

        Select Case Nodo.NodeType
            Case EnumNodeType.Zona
                MostraEditor(New ControlZona(CType(Nodo.Obj, ClassZona)))
            Case EnumNodeType.Sondaggio, EnumNodeType.SondaggioRiepilogo
                MostraDatiGeneraliSondaggio(CType(Nodo.Obj, ClassSondaggio))
            Case EnumNodeType.DatiGenerali
                MostraDatiGeneraliSondaggio(CType(CType(e.Node.Parent.Tag, ClassNodeTag).Obj, ClassSondaggio))
            Case EnumNodeType.Stratigrafia
                MostraEditor(New ControlSondaggio(CType(CType(e.Node.Parent.Tag, ClassNodeTag).Obj, ClassSondaggio)))
        End Select
    End Sub

    ''' <summary>
    ''' Like MostraDatiGeneraliSondaggio: the new editor becomes OpenedControl and takes the place of
    ''' the one in the right panel.
    ''' </summary>
    Private Sub MostraEditor(Editor As UserControl)
        OpenedControl = Editor
        If SplitContainer1.Panel2.Controls.Count > 0 Then SplitContainer1.Panel2.Controls(0).Dispose()
        Editor.Dock = DockStyle.Fill
        SplitContainer1.Panel2.Controls.Add(Editor)
    End Sub

End Class
