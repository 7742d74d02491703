' Handles the main window's tree-driven edits: adding a summary sounding to a zone, deleting a
' selected zone or sounding, pushing pending edits of the open editor, and opening recent project
' files. Each action reads the selected TreeView node's ClassNodeTag to reach the model object,
' changes Progetto, then rebuilds or trims the tree. The shared OpenedControl field holds the
' editor shown in the right panel of SplitContainer1. SalvaUltimeModifiche runs before the model
' is changed or reloaded so pending edits are handled first, and deletions clear the panel and
' dispose the editor.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Tab
Imports CVSoil.ClassEnumType
Imports Geostru.Translation.ClassTranslate

Partial Public Class MDIParent1
    Inherits Form

    Public Sub RoutineAggiungiSondaggioriepiolo(sender As Object, e As EventArgs) Handles RibbonButtonAggiungiSondaggioRiepilogo.Click

        ' Zn stays Nothing for any node type other than a zone or sounding, and then the routine
        ' does nothing.
        Dim Zn As ClassZona = Nothing
        If TreeView1.SelectedNode IsNot Nothing Then
            ' IDs are reassigned and pending edits saved before the zone is looked up by ID in
            ' Progetto, so Zn is the project's own instance rather than the tag's object.
            Progetto.RiassegnaID()
            SalvaUltimeModifiche()
            Dim tvNodo As TreeNode = TreeView1.SelectedNode
            Select Case CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType
                Case EnumNodeType.Zona
                    Zn = CType(CType(TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassZona)
                    Zn = Progetto.FindZona(Zn.ID)
                Case EnumNodeType.Sondaggio, EnumNodeType.SondaggioRiepilogo
                    Zn = CType(CType(TreeView1.SelectedNode.Parent.Tag, ClassNodeTag).Obj, ClassZona)
                    Zn = Progetto.FindZona(Zn.ID)
                    ' When a sounding is selected, its parent zone node becomes the target.
                    tvNodo = tvNodo.Parent
            End Select
            If Zn IsNot Nothing Then
                Dim Nome As String = InputBox(Translate.Lr(5179, "ENTERSOUNDINGNAME"), Application.ProductName, Translate.Lr(5014, "Sounding"))
                ' An InputBox cancelled or left blank returns an empty string, so no sounding is
                ' added.
                If Nome.Length > 0 Then

                    Dim S As New ClassSondaggio(Nome)

                    ' Aggiungo stratigrafia vuota
                    S.IsRiepilogo = True
                    ' The summary sounding gets a single layer holding 17 standard geotechnical
                    ' parameters, as placeholders for summary values.
                    S.Stratigrafia(0) = New ClassStrato()
                    With S.Stratigrafia(0)

                        With .Parametri
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.AngoloAttritoPicco))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.CoesioneDrenata))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.CoesioneNonDrenata))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.DensitaRelativa))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.IndiceConsistenza))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.ModCompressEdometrica))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.ModuloTaglio))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.ModuloYoung))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.NSPT))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.PesoVolumeNaturale))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.PesoVolumeSaturo))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.PocketPenetrometer))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.PoissonRatio))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.ResistenaCompressioneUniassiale))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.ResistenzaPuntaStatico))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.UmiditaNaturale))
                            .Add(New ClassParametroGeotecnico(EnumNomeParametro.VelocitaOndeTaglio))
                        End With
                    End With

                    ' Aggiungo parametri Z personalizzati
                    Dim ZPaggiunti As New List(Of String)
                    ' Custom Z parameters from every layer of every sounding in the zone are
                    ' copied once each by name. If two soundings both have a custom "Cu2", only
                    ' the first one found is added, with that one's unit and symbol.
                    For Each Sond In Zn.Sondaggi
                        For Each S0 In Sond.Stratigrafia
                            For Each P In S0.Parametri
                                If P.Type = EnumNomeParametro.ZPersonalizzato Then
                                    If Not ZPaggiunti.Contains(P.Name) Then
                                        S.Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ZPersonalizzato) With {.Name = P.Name, .UnitMeasure = P.UnitMeasure, .Symbol = P.Symbol})
                                        ZPaggiunti.Add(P.Name)
                                    End If
                                End If

                            Next
                        Next

                    Next

                    Zn.Sondaggi.Add(S)

                    ' This runs only after S is already in Zn.Sondaggi.
                    Zn.setParametriSondaggioRiepilogo()

                    ' The whole tree is rebuilt from the project. The new node is then found under
                    ' the top-level node at the zone's index in Progetto.Zone, so this relies on
                    ' the tree listing zones in that order.
                    Progetto.ToTreeView(TreeView1)

                    TreeView1.SelectedNode = FindNode(TreeView1.Nodes(Progetto.Zone.IndexOf(Zn)).Nodes, S.Id)

                    TreeView1.SelectedNode.Parent.ExpandAll()

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' One handler serves both delete buttons. What is removed depends on the selected node's type,
    ''' not on which button was pressed.
    ''' </summary>
    Private Sub EliminaElementoSelezionato(sender As Object, e As EventArgs) Handles RibbonButtonEliminaZona.Click, RibbonButtonEliminaSondaggio.Click
        Dim treeNode As TreeNode
        treeNode = TreeView1.SelectedNode
        If treeNode IsNot Nothing Then

            If CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona Then

                If MessageBox.Show(Translate.Lr(5207, "DeleteZoneConfirm") & ChrW(13) & ChrW(10) & Translate.Lr(5208, "Deleting a zone results in the loss of all soundings and data within it."), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Exit Sub
                End If
                Dim IdCancellato As Long = CType(CType(TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassZona).ID
                ' Only the first zone with the matching ID is removed. Exit Sub right after
                ' RemoveAt stops the loop before the shifted indexes matter.
                For n = 0 To Progetto.Zone.Count - 1
                    If Progetto.Zone(n).ID = IdCancellato Then
                        Progetto.Zone.RemoveAt(n)
                        treeNode.Remove()

                        ' Once the model entry is gone, the right panel and the open editor are
                        ' cleared so no editor stays bound to deleted data.
                        SplitContainer1.Panel2.Controls.Clear()

                        OpenedControl.Dispose()
                        OpenedControl = Nothing
                        Exit Sub
                    End If
                Next


            ElseIf CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Sondaggio Or CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.SondaggioRiepilogo Then
                If MessageBox.Show(Translate.Lr(5210, "DeleteSoundingConfirm"), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Exit Sub
                End If

                Dim IdCancellato As Long = CType(CType(TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassSondaggio).Id

                ' The sounding is searched by ID across all zones because the tag holds only the
                ' sounding.
                For a1 = 0 To Progetto.Zone.Count - 1
                    For a2 = 0 To Progetto.Zone(a1).Sondaggi.Count - 1
                        If Progetto.Zone(a1).Sondaggi(a2).Id = IdCancellato Then
                            Progetto.Zone(a1).Sondaggi.RemoveAt(a2)
                            treeNode.Remove()
                            SplitContainer1.Panel2.Controls.Clear()
                            OpenedControl.Dispose()
                            OpenedControl = Nothing
                            ' Exit For leaves only the inner loop, and the outer loop goes on
                            ' through the remaining zones.
                            Exit For
                        End If
                    Next
                Next

            End If


        End If
    End Sub

    ''' <summary>
    ''' Ask to save before closing
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SalvaUltimeModifiche(Optional ForzaSalvataggio As Boolean = False)


        If Not OpenedControl Is Nothing Then

            ' Select Case True picks the first case whose type test is true. The tests compare
            ' exact types, so a subclass of these controls matches no case.
            ' ControlSondaggioDatiGen's call takes no flag, so ForzaSalvataggio has no effect for
            ' it.
            Select Case True

                Case OpenedControl.GetType() Is GetType(ControlSondaggio)
                    CType(OpenedControl, ControlSondaggio).ChiediSalvataggio(ForzaSalvataggio)

                Case OpenedControl.GetType Is GetType(ControlSondaggioDatiGen)
                    CType(OpenedControl, ControlSondaggioDatiGen).ChiediSalvataggio()

                Case OpenedControl.GetType Is GetType(ControlZona)
                    CType(OpenedControl, ControlZona).ChiediSalvataggio(ForzaSalvataggio)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' RecentFile is filled first, then the RecentDocument helper is built on the ribbon menu's
    ''' right pane. ApriDocumentoRecente is its callback when an entry is chosen.
    ''' </summary>
    Friend Sub InizializzaDocumentiRecenti()
        RiempiRecentFile()
        recentDocuments = New RecentDocument(C1Ribbon1.ApplicationMenu.RightPaneItems, RecentFile, AddressOf ApriDocumentoRecente)
    End Sub

    Private Sub ApriDocumentoRecente(NomeFile As String, Optional Opzione As Boolean = False)
        ' Pending edits are handled before the project is replaced. A missing file is silently
        ' ignored.
        SalvaUltimeModifiche()

        If IO.File.Exists(NomeFile) Then
            Dim BloccoFullDemo As Integer
            ' BloccoFullDemo is passed to CheckLicense, and the project loads only if the value is
            ' zero or less afterwards.
            CheckLicense(BloccoFullDemo)
            If BloccoFullDemo <= 0 Then

                CaricaProgetto(NomeFile, "")
                Me.Text = Application.ProductName & " - " & Progetto.ZippedName
                ' The recent list is updated with the loaded project's FileName, which may differ
                ' from the path that was chosen.
                recentDocuments.Update(Progetto.FileName)
                Progetto.ToTreeView(TreeView1)
                ' If the rebuilt tree has no root node, the exception is swallowed, and the
                ' color-picker defaults are skipped too.
                Try
                    TreeView1.Nodes(0).ExpandAll()
                    TreeView1.SelectedNode = TreeView1.Nodes(0)
                    RibbonColorPicker1.DefaultColor = Progetto.TableTitleColor
                    RibbonColorPickerIntestazioneTabelle.DefaultColor = Progetto.TableFixedColor
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    Private Sub MostraDatiGeneraliSondaggio(sondaggio As ClassSondaggio)
        ' The new editor becomes OpenedControl before the old panel content is disposed. Only the
        ' panel's first control is disposed.
        Dim CS As New ControlSondaggioDatiGen(sondaggio)
        OpenedControl = CS
        If SplitContainer1.Panel2.Controls.Count > 0 Then SplitContainer1.Panel2.Controls(0).Dispose()
        ' Layout is suspended while the control is docked to fill the panel, then resumed once it
        ' has been added.
        CS.SuspendLayout()
        CS.BackColor = Color.White
        CS.Dock = DockStyle.Fill
        SplitContainer1.Panel2.Controls.Add(CS)

        CS.ResumeLayout()

        ' F1 help for this editor opens the help index at the translated "Sounding" keyword.
        HelpProvider1.SetHelpNavigator(CS, HelpNavigator.KeywordIndex)
        HelpProvider1.SetHelpKeyword(CS, Translate.Lr(5014, "Sounding"))

    End Sub


End Class
