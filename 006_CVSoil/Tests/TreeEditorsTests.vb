Imports System.Linq
Imports System.Reflection
Imports CVSoil
Imports CVSoil.ClassEnumType

''' <summary>
''' The project tree and its editors: each node opens its editor, zones and boreholes are added and
''' deleted, the borehole's general data, layers and parameters are edited. The copy runs as DEMO,
''' so the tests look behind the save gate of the layer editor.
''' </summary>
Public Class TreeEditorsTests
    Inherits MainFormTests

    ''' <summary>
    ''' The answer to an input box: the text, then OK.
    ''' </summary>
    Private Shared Function Scrivi(Testo As String) As Action(Of Form)
        Return Sub(d)
                   d.Controls.OfType(Of TextBox)().First().Text = Testo
                   d.DialogResult = DialogResult.OK
               End Sub
    End Function

    Private Shared Function Nodo(f As MDIParent1, ParamArray Testi() As String) As TreeNode
        Dim Nodi As TreeNodeCollection = f.TreeView1.Nodes
        Dim N As TreeNode = Nothing
        For Each t In Testi
            N = Nodi.Cast(Of TreeNode)().First(Function(x) x.Text = t)
            Nodi = N.Nodes
        Next
        Return N
    End Function

    Private Shared Sub AggiungiSondaggio(f As MDIParent1, Nome As String)
        f.TreeView1.SelectedNode = f.TreeView1.Nodes(0)
        Using r As New Risposte(Scrivi(Nome))
            f.RoutineAggiungiSondaggio()
        End Using
    End Sub

    ''' <summary>
    ''' Ticks a parameter of the general data as a click does (the item is selected and checked).
    ''' </summary>
    Private Shared Sub Scegli(Dati As ControlSondaggioDatiGen, Indice As Integer)
        Dati.CheckedListBoxPamateri.SelectedIndex = Indice
        Dati.CheckedListBoxPamateri.SetItemChecked(Indice, True)
    End Sub

    ''' <summary>
    ''' Opens the stratigraphy of a new borehole S1 with its first two parameters chosen in the
    ''' general data.
    ''' </summary>
    Private Shared Function ApriStratigrafia(f As MDIParent1) As ControlSondaggio
        AggiungiSondaggio(f, "S1")
        Dim Dati = CType(Module_PreClickOnce.OpenedControl, ControlSondaggioDatiGen)
        Scegli(Dati, 0)
        Scegli(Dati, 1)
        Using r As New Risposte("Yes")
            f.TreeView1.SelectedNode = Nodo(f, "New Area", "S1", "STRATIGRAFIA")
        End Using
        Return CType(Module_PreClickOnce.OpenedControl, ControlSondaggio)
    End Function

    ''' <summary>
    ''' The splitter between the tree and the editor is drawn in the container's colours.
    ''' </summary>
    <Fact>
    Public Sub SplitterIsDrawnInTheContainersColours()
        Dim s = f.SplitContainer1
        Using b As New Drawing.Bitmap(s.Width, s.Height)
            s.DrawToBitmap(b, s.ClientRectangle)
            Dim r = s.SplitterRectangle
            Assert.Equal(s.ForeColor.ToArgb(), b.GetPixel(r.Left, r.Top + r.Height \ 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub EachNodeOpensItsEditor()
        AggiungiSondaggio(f, "S1")
        Dim Attesi As New Dictionary(Of TreeNode, Type) From {
            {Nodo(f, "New Area"), GetType(ControlZona)},
            {Nodo(f, "New Area", "S1"), GetType(ControlSondaggioDatiGen)},
            {Nodo(f, "New Area", "S1", "DATI_GENERALI"), GetType(ControlSondaggioDatiGen)},
            {Nodo(f, "New Area", "S1", "STRATIGRAFIA"), GetType(ControlSondaggio)}}
        For Each a In Attesi
            f.TreeView1.SelectedNode = a.Key
            Assert.IsType(a.Value, Module_PreClickOnce.OpenedControl)
            Assert.Same(Module_PreClickOnce.OpenedControl, f.SplitContainer1.Panel2.Controls.Cast(Of Control)().Single())
        Next
    End Sub

    <Fact>
    Public Sub AddZoneAndRefuseAnEmptyName()
        Using r As New Risposte(Scrivi("Z2"))
            f.RoutineAggiungiZona()
        End Using
        Assert.Equal(2, Progetto.Zone.Count)
        Assert.Equal("Z2", f.TreeView1.SelectedNode.Text)
        Assert.Equal("Z2", CType(Module_PreClickOnce.OpenedControl, ControlZona)._ZonaSel.Nome)

        Using r As New Risposte(Scrivi(""))
            f.RoutineAggiungiZona()
        End Using
        Assert.Equal(2, Progetto.Zone.Count)
        Assert.Equal(2, f.TreeView1.Nodes.Count)
    End Sub

    <Fact>
    Public Sub AddTwoBoreholesAndASummary()
        AggiungiSondaggio(f, "S1")
        AggiungiSondaggio(f, "S2")
        Assert.Equal({"S1", "S2"}, Progetto.Zone(0).Sondaggi.Select(Function(s) s.Nome))
        Assert.All(Progetto.Zone(0).Sondaggi, Sub(s) Assert.Equal(17, s.Stratigrafia(0).Parametri.Count))
        Assert.Equal("S2", f.TreeView1.SelectedNode.Text)

        f.TreeView1.SelectedNode = Nodo(f, "New Area")
        Using r As New Risposte(Scrivi("R"))
            f.RoutineAggiungiSondaggioriepiolo(Nothing, Nothing)
        End Using
        Assert.True(Progetto.Zone(0).Sondaggi.Last().IsRiepilogo)
        Assert.Equal(EnumNodeType.SondaggioRiepilogo, CType(f.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType)
    End Sub

    <Fact>
    Public Sub DeleteABoreholeOnlyWhenConfirmed()
        AggiungiSondaggio(f, "S1")
        AggiungiSondaggio(f, "S2")
        f.TreeView1.SelectedNode = Nodo(f, "New Area", "S2")
        Using r As New Risposte("No")
            f.ToolElimina.PerformClick()
        End Using
        Assert.Equal(2, Progetto.Zone(0).Sondaggi.Count)

        Using r As New Risposte("Yes")
            f.ToolElimina.PerformClick()
        End Using
        Assert.Equal({"S1"}, Progetto.Zone(0).Sondaggi.Select(Function(s) s.Nome))
        Assert.Equal(1, Nodo(f, "New Area").Nodes.Count)
        Assert.Empty(f.SplitContainer1.Panel2.Controls)
    End Sub

    ''' <summary>
    ''' Leaving the general data saves them (after the confirmation) into the project and the tree;
    ''' the parameters chosen there are the columns of the layer grid.
    ''' </summary>
    <Fact>
    Public Sub GeneralDataAreSavedWhenLeavingTheEditor()
        AggiungiSondaggio(f, "S1")
        Dim Dati = CType(Module_PreClickOnce.OpenedControl, ControlSondaggioDatiGen)
        Dati.TextBoxNome.Text = "S1b"
        Scegli(Dati, 8)
        Using r As New Risposte("Yes")
            f.TreeView1.SelectedNode = Nodo(f, "New Area", "S1", "STRATIGRAFIA")
        End Using

        Dim S = Progetto.Zone(0).Sondaggi(0)
        Assert.Equal("S1b", S.Nome)
        Assert.Equal("S1b", Nodo(f, "New Area").Nodes(0).Text)
        Assert.Equal(EnumNomeParametro.NSPT, S.Stratigrafia(0).Parametri.Single(Function(p) p.Selected).Type)
        Assert.Equal(5, CType(Module_PreClickOnce.OpenedControl, ControlSondaggio).C1FlexGridStratigrafia.Cols.Count)
    End Sub

    ''' <summary>
    ''' A borehole south and west of Greenwich keeps its coordinates when its general data are saved.
    ''' </summary>
    <Fact>
    Public Sub NegativeCoordinatesSurviveTheSave()
        AggiungiSondaggio(f, "S1")
        Progetto.Zone(0).Sondaggi(0).Latitudine = -33.5
        Progetto.Zone(0).Sondaggi(0).Longitudine = -70.25
        Using r As New Risposte("No", "No")
            f.TreeView1.SelectedNode = Nodo(f, "New Area")
            f.TreeView1.SelectedNode = Nodo(f, "New Area", "S1")
        End Using
        Dim Dati = CType(Module_PreClickOnce.OpenedControl, ControlSondaggioDatiGen)
        Dati.TextBoxNome.Text = "S1b"
        Using r As New Risposte("Yes")
            Dati.ChiediSalvataggio()
        End Using
        Assert.Equal({-33.5F, -70.25F}, {Progetto.Zone(0).Sondaggi(0).Latitudine, Progetto.Zone(0).Sondaggi(0).Longitudine})
    End Sub

    ''' <summary>
    ''' The custom parameter dialog opens without an error (its Tag holds no entry number), adds the
    ''' parameter to every layer and refuses an empty field.
    ''' </summary>
    <Fact>
    Public Sub CustomParameterNeedsEveryField()
        AggiungiSondaggio(f, "S1")
        Dim Dati = CType(Module_PreClickOnce.OpenedControl, ControlSondaggioDatiGen)
        Dim Rifiutato As Boolean
        Using r As New Risposte(Sub(D1 As DialogParametroPersonalizzato)
                                    D1.TextBoxNome.Text = "Rp"
                                    D1.TextBoxSimbolo.Text = "r"
                                    ' The refusal's message box opens inside this answer.
                                    Using Avviso As New Risposte("OK")
                                        D1.C1ButtonOk.PerformClick()
                                    End Using
                                    Rifiutato = D1.Visible
                                    D1.TextBoxUnitaMisura.Text = "kPa"
                                    D1.C1ButtonOk.PerformClick()
                                End Sub)
            Dati.CheckedListBoxPamateri.SelectedIndex = Dati.CheckedListBoxPamateri.Items.Count - 1
        End Using
        Assert.True(Rifiutato)
        Dim Nuovo = CType(Module_PreClickOnce.OpenedControl, ControlSondaggioDatiGen).CheckedListBoxPamateri
        Assert.Equal(19, Nuovo.Items.Count)
        Assert.True(Nuovo.GetItemChecked(17))
        Assert.Empty(ClassPub.ElencoErrori)
    End Sub

    ''' <summary>
    ''' The parameter choice of a layer adds one parameter of each kind ticked, unit weight too.
    ''' </summary>
    <Fact>
    Public Sub LayerParameterChoiceAddsEachTickedKind()
        Dim Strato As New ClassStrato("Sabbia")
        Using r As New Risposte(Sub(D As DialogSelezionaParametro)
                                    D.CheckBoxNSPT.Checked = True
                                    D.CheckBoxPesoVolume.Checked = True
                                    D.C1ButtonOk.PerformClick()
                                End Sub)
            Using D As New DialogSelezionaParametro(Strato)
                D.ShowDialog()
            End Using
        End Using
        Assert.Equal({EnumNomeParametro.NSPT, EnumNomeParametro.PesoVolumeNaturale},
                     Strato.Parametri.Select(Function(p) p.Type).ToArray())
    End Sub

    ''' <summary>
    ''' Layer edits in the grid (thickness, name, colour); in DEMO they stay in the editor's copy
    ''' and are not written back to the project.
    ''' </summary>
    <Fact>
    Public Sub LayersAreEditedButNotSavedInDemo()
        Dim Ed = ApriStratigrafia(f)
        Dim G = Ed.C1FlexGridStratigrafia
        G.EditCell(1, 1, "2.5")
        G.EditCell(1, G.Cols.Count - 2, "Sabbia")
        G.EditCell(3, 1, "1")
        Dim Strati = Ed._SondaggioSel.Stratigrafia
        Assert.Equal(1, UBound(Strati))
        Assert.Equal(2.5F, Strati(1).Spessore)
        Assert.Equal("Sabbia", Strati(1).Nome)
        Assert.Equal("", G(3, 1))
        ' A name typed in the first empty row appends a layer as well.
        G.EditCell(2, G.Cols.Count - 2, "Limo")
        Assert.Equal("Limo", Ed._SondaggioSel.Stratigrafia(2).Nome)

        ' Confirming the colour dialog unchanged keeps the layer's colour.
        Using r As New Risposte("OK")
            G.PerformCellButtonClick(1, G.Cols.Count - 1)
        End Using
        Assert.Equal(System.Drawing.Color.White.ToArgb(), CInt(Strati(1).colore))

        Ed.ChiediSalvataggio(True)
        Assert.Equal(0, UBound(Progetto.Zone(0).Sondaggi(0).Stratigrafia))
    End Sub

    ''' <summary>
    ''' A parameter cell's button opens that layer's parameter beside the grid, where the
    ''' measurements are entered.
    ''' </summary>
    <Fact>
    Public Sub ParameterOpensFromTheLayerGridAndTakesMeasurements()
        Dim Ed = ApriStratigrafia(f)
        Dim G = Ed.C1FlexGridStratigrafia
        G.EditCell(1, 1, "2")
        G.PerformCellButtonClick(1, 3)
        Dim P = CType(Ed.SplitContainer1.Panel2.Controls.Cast(Of Control)().Single(), ControlParametro)
        Assert.True(P.Enabled)
        Assert.Equal(Ed._SondaggioSel.Stratigrafia(1).Parametri(1).ID, P._ParametroSel.ID)

        P.TextBoxNumeroMisure.Text = "3"
        P.AggiornaDimensione()
        P.C1FlexGridMisure.EditCell(1, 1, "30")
        P.C1FlexGridMisure.EditCell(2, 1, "32.5")
        Assert.Equal(4, P.C1FlexGridMisure.Rows.Count)
        Assert.Equal({0F, 30.0F, 32.5F, 0F}, P._ParametroSel.Misure)
    End Sub

    ''' <summary>
    ''' The zone editor opens without wininet.dll (no map: no connection) and its edits reach the
    ''' project and the tree when another node is selected.
    ''' </summary>
    <Fact>
    Public Sub ZoneEditorOpensWithoutWininetAndSavesItsData()
        Progetto.Zone(0).Indirizzo = "Via Roma 1"
        Progetto.Zone(0).Nazione = "Italia"
        AggiungiSondaggio(f, "S1")
        f.TreeView1.SelectedNode = Nodo(f, "New Area")
        Dim Z = CType(Module_PreClickOnce.OpenedControl, ControlZona)
        Assert.False(Z.ControlWebBrowser1.ZonaVisualizzata)

        Z.TextBoxNome.Text = "Cantiere nord"
        f.TreeView1.SelectedNode = Nodo(f, "New Area", "S1")
        Assert.Equal("Cantiere nord", Progetto.Zone(0).Nome)
        Assert.Equal("Cantiere nord", f.TreeView1.Nodes(0).Text)
        Assert.True(Progetto.FileModificato)
    End Sub

    ''' <summary>
    ''' The commands follow the selected node: the summary borehole needs two boreholes in the
    ''' zone, a borehole can be deleted but not given a zone.
    ''' </summary>
    <Fact>
    Public Sub CommandsFollowTheSelectedNode()
        Dim Tick = Sub() f.GetType().GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
        Dim Attivo = Function(Nome As String) CType(Membro(f, Nome), C1.Win.Ribbon.RibbonButton).Enabled
        AggiungiSondaggio(f, "S1")
        f.TreeView1.SelectedNode = Nodo(f, "New Area")
        Tick()
        Assert.False(Attivo("RibbonButtonAggiungiSondaggioRiepilogo"))

        AggiungiSondaggio(f, "S2")
        f.TreeView1.SelectedNode = Nodo(f, "New Area")
        Tick()
        Assert.True(Attivo("RibbonButtonAggiungiSondaggioRiepilogo"))

        f.TreeView1.SelectedNode = Nodo(f, "New Area", "S2")
        Tick()
        Assert.True(Attivo("RibbonButtonEliminaSondaggio"))
        Assert.False(Attivo("RibbonButtonAggiungiZona"))
    End Sub

End Class
