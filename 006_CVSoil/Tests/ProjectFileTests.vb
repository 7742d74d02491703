Imports System.Linq
Imports System.Reflection
Imports CVSoil

''' <summary>
''' Project files: new, open (ribbon, recent list, drop, main folder), save and save as, the save
''' prompt and the close prompt. Unlicensed, saving is refused; the saving itself is called
''' behind that gate.
''' </summary>
Public Class ProjectFileTests
    Inherits MainFormTests

    <Fact>
    Public Sub NewProjectStartsWithOneZone()
        SampleProject()
        Progetto.ToTreeView(f.TreeView1)
        ' An editor is open: the new project closes it.
        Module_PreClickOnce.OpenedControl = New UserControl
        f.RibbonButtonNuovo.PerformClick()
        Assert.Equal(1, Progetto.Zone.Count)
        Assert.Equal(1, f.TreeView1.Nodes.Count)
        ' The old editor is gone: the tree selects the new zone and shows its editor.
        Assert.IsType(Of ControlZona)(Module_PreClickOnce.OpenedControl)
        Assert.Empty(ClassPub.ElencoErrori)
    End Sub

    ''' <summary>
    ''' A modified project: Cancel keeps it; Yes is the save, refused unlicensed, so it is kept
    ''' and nothing is written; No drops it.
    ''' </summary>
    <Fact>
    Public Sub SavePromptBeforeNewProject()
        Dim file = Temp(".CVSoil")
        Dim p = SampleProject()
        p.FileName = file
        p.FileModificato = True
        Using answers As New Risposte("Cancel", "Yes", "No")
            f.RibbonButtonNuovo.PerformClick()
            Assert.Same(p, Progetto)
            f.RibbonButtonNuovo.PerformClick()
            Assert.Same(p, Progetto)
            Assert.False(IO.File.Exists(file))
            Assert.Equal("DEMO", f.NotifyIcon1.BalloonTipTitle)
            f.RibbonButtonNuovo.PerformClick()
            Assert.NotSame(p, Progetto)
            Assert.Equal(1, Progetto.Zone.Count)
            Assert.Equal(3, answers.Testi.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAndSaveAsAreRefusedUnlicensed()
        Dim file = Temp(".CVSoil")
        SampleProject().FileName = file
        Using answers As New Risposte("")
            f.RibbonButtonSave.PerformClick()
            f.RibbonButtonSaveAs.PerformClick()
            Assert.Equal(1, answers.Rimaste)
        End Using
        Assert.False(IO.File.Exists(file))
        Assert.Equal("DEMO", f.NotifyIcon1.BalloonTipTitle)
    End Sub

    ''' <summary>
    ''' Behind the gate: saved as a file chosen in the dialog, opened again from the ribbon, the
    ''' project comes back whole (pictures too) and heads the recent list.
    ''' </summary>
    <Fact>
    Public Sub SavedProjectOpensWhole()
        Dim file = Temp(".CVSoil")
        Dim p = SampleProject()
        p.Zone(0).Imm = New Drawing.Bitmap(8, 6)
        p.ImmagineCoperina = New Drawing.Bitmap(5, 4)
        Dim expected = Describe(p)
        Using answers As New Risposte(file, file)
            Module_PreClickOnce.SalvaProgetto(True)
            Assert.True(IO.File.Exists(file))
            f.RibbonButtonNuovo.PerformClick()
            Assert.Equal(1, Progetto.Zone.Count)
            f.RibbonButtonOpen.PerformClick()
        End Using
        Assert.Equal(expected, Describe(Progetto))
        Assert.Equal(New Drawing.Size(8, 6), Progetto.Zone(0).Imm.Size)
        Assert.Equal(New Drawing.Size(5, 4), Progetto.ImmagineCoperina.Size)
        Assert.Equal(file, Progetto.FileName)
        Assert.False(Progetto.FileModificato)
        Assert.Equal(2, f.TreeView1.Nodes.Count)
        Assert.Equal(2, f.TreeView1.Nodes(0).Nodes.Count)
        Assert.Equal(file, Module_PreClickOnce.RecentFile(0))
    End Sub

    ''' <summary>
    ''' The recent list is kept in the settings and opens its file; a dropped project file opens,
    ''' another kind of file is not taken.
    ''' </summary>
    <Fact>
    Public Sub RecentListAndDropOpenTheProject()
        Dim file = Temp(".CVSoil")
        Dim expected = Describe(SampleProject())
        Progetto.FileName = file
        Module_PreClickOnce.SalvaProgetto()
        Module_PreClickOnce.recentDocuments.Update(file)
        f.InizializzaDocumentiRecenti()
        Dim item = f.C1Ribbon1.ApplicationMenu.RightPaneItems.OfType(Of RecentDocumentItem).First()
        Assert.Equal(file, item.FullFileName)

        f.RibbonButtonNuovo.PerformClick()
        item.PerformClick()
        Assert.Equal(expected, Describe(Progetto))

        f.RibbonButtonNuovo.PerformClick()
        Assert.Equal(DragDropEffects.Copy, Drag(f, "OnDragEnter", file))
        Assert.Equal(DragDropEffects.None, Drag(f, "OnDragEnter", IO.Path.ChangeExtension(file, ".prx")))
        Drag(f, "OnDragDrop", file)
        Assert.Equal(expected, Describe(Progetto))
        Assert.Equal(2, f.TreeView1.Nodes.Count)
    End Sub

    <Fact>
    Public Sub OpenMainFolderStartsInTheProgramFolder()
        Dim file = Temp(".CVSoil")
        Dim expected = Describe(SampleProject())
        Progetto.FileName = file
        Module_PreClickOnce.SalvaProgetto()
        f.RibbonButtonNuovo.PerformClick()
        Using answers As New Risposte(file)
            f.RibbonButtonApriCartellaPrincipale.PerformClick()
            Assert.StartsWith(Application.StartupPath, answers.Cartelle.Single())
        End Using
        Assert.Equal(expected, Describe(Progetto))
    End Sub

    ''' <summary>
    ''' A file that is not a project: the open fails and the project in memory stays; dropped, the
    ''' error is shown.
    ''' </summary>
    <Fact>
    Public Sub NotAProjectIsRefused()
        Dim file = Temp(".CVSoil")
        IO.File.WriteAllText(file, "not a project")
        Dim p = Progetto
        Using answers As New Risposte(file, "OK")
            Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() f.RibbonButtonOpen.PerformClick())
            Assert.Same(p, Progetto)
            Drag(f, "OnDragDrop", file)
            Assert.Same(p, Progetto)
            Assert.Single(answers.Testi)
        End Using
    End Sub

    ''' <summary>
    ''' A project file that holds a type no project holds (here a Version among a zone's drawing
    ''' objects) is refused and the project in memory stays; so are cover picture bytes that are
    ''' not a picture.
    ''' </summary>
    <Fact>
    Public Sub ProjectFileWithOtherTypesIsRefused()
        Dim file = Temp(".CVSoil")
        SampleProject().Zone(0).OggettiDisegno.Add(New Version(1, 2))
        Progetto.FileName = file
        Module_PreClickOnce.SalvaProgetto()
        Dim p = SampleProject()
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() Module_PreClickOnce.CaricaProgetto(file))
        Assert.Same(p, Progetto)
        Dim ms As New IO.MemoryStream
        Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Serialize(ms, New Version(1, 2))
        GetType(ClassProgetto).GetField("_immagineCopertina", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(p, ms.ToArray())
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() p.ImmagineCoperina)
    End Sub

    ''' <summary>
    ''' A project written as XML and read back keeps a custom parameter's name, symbol and unit.
    ''' </summary>
    <Fact>
    Public Sub CustomParameterComesBackFromTheXml()
        Dim file = Temp(".xml")
        Dim p = SampleProject()
        p.Zone(0).Sondaggi(0).Stratigrafia(1).Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ZPersonalizzato) With {.Name = "Clay index", .Symbol = "Ic", .UnitMeasure = "kPa/m", .Selected = True})
        Dim imported As New ClassProgetto
        Using answers As New Risposte(file)
            Assert.True(p.XmlExport())
        End Using
        Assert.True(imported.XMLImport(file))
        Dim c = imported.Zone(0).Sondaggi(0).Stratigrafia(1).Parametri.Last()
        Assert.Equal({"Clay index", "Ic", "kPa/m"}, {c.Name, c.Symbol, c.UnitMeasure})
    End Sub

    ''' <summary>
    ''' Closing with changes: Cancel keeps the window open, No closes it.
    ''' </summary>
    <Fact>
    Public Sub ClosePromptCanKeepTheWindow()
        Progetto.FileModificato = True
        Using answers As New Risposte("Cancel", "No")
            f.Close()
            Assert.False(f.IsDisposed)
            Assert.True(f.Visible)
            f.Close()
            Assert.True(f.IsDisposed)
            Assert.Equal(2, answers.Testi.Count)
        End Using
    End Sub

    Private Shared Function Drag(f As MDIParent1, handler As String, file As String) As DragDropEffects
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {file}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.TreeView1, New Object() {e})
        Return e.Effect
    End Function

End Class
