Imports System.IO
Imports System.Reflection
Imports CVSoil

''' <summary>
''' XML import and export of project, zone and borehole. Unlicensed the ribbon commands are
''' refused; the tests call the code behind that gate, with the files chosen in its dialogs.
''' A parameter with two or more measurements is imported with its chart picture, drawn by
''' ControlParametro with the chart control of 001_C1.
''' </summary>
Public Class XmlImportExportTests
    Inherits MainFormTests

    ''' <summary>
    ''' A project with two zones goes out and comes back equal; the import's new project can be
    ''' cancelled at the save prompt, and the caller sees it.
    ''' </summary>
    <Fact>
    Public Sub ProjectComesBackEqual()
        Dim a = Temp(".xml"), b = Temp(".xml")
        Dim expected = Describe(SampleProject())
        Dim imported As New ClassProgetto
        Using answers As New Risposte(a, b, "Cancel")
            Assert.True(Progetto.XmlExport())
            Assert.True(imported.XMLImport(a))
            Assert.True(imported.XmlExport())

            Progetto.FileModificato = True
            Dim args As Object() = {0}
            GetType(MDIParent1).GetMethod("CreaNuovoProgetto", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, args)
            Assert.Equal(1, CInt(args(0)))
        End Using
        Assert.Equal(expected, Describe(imported))
        Assert.Equal(File.ReadAllText(a), File.ReadAllText(b))
        Assert.NotNull(imported.Zone(1).Sondaggi(0).Stratigrafia(2).Parametri(8).Imm)
    End Sub

    <Fact>
    Public Sub ZoneComesBackEqual()
        Dim a = Temp(".zo"), b = Temp(".zo")
        Dim zona = SampleProject().Zone(0)
        Dim imported As New ClassZona("")
        Using answers As New Risposte(a, a, b)
            Assert.True(zona.XmlExport())
            Assert.True(imported.XmlImport())
            Assert.True(imported.XmlExport())
        End Using
        Assert.Equal(File.ReadAllText(a), File.ReadAllText(b))
        Assert.Equal(2, imported.Sondaggi.Count)
        Assert.Equal(String.Join(";", zona.Sondaggi(1).Stratigrafia(2).Parametri(8).Misure), String.Join(";", imported.Sondaggi(1).Stratigrafia(2).Parametri(8).Misure))
    End Sub

    ''' <summary>
    ''' A borehole goes out and comes back equal; after each import the status bar's progress bar
    ''' rests (its value stays 0 while the window's thread runs on).
    ''' </summary>
    <Fact>
    Public Sub BoreholeComesBackEqual()
        Dim a = Temp(".xml"), b = Temp(".xml")
        Dim sondaggio = SampleProject().Zone(0).Sondaggi(1)
        Dim imported As New ClassSondaggio
        Using answers As New Risposte(a, b)
            Assert.True(sondaggio.XmlExport())
            Assert.True(imported.XMLImportFile(a))
            Assert.True(imported.XmlExport())
        End Using
        Assert.Equal(File.ReadAllText(a), File.ReadAllText(b))
        Assert.Equal(sondaggio.Nome, imported.Nome)
        Assert.Equal(2, UBound(imported.Stratigrafia))

        Assert.True(New ClassSondaggio().XMLImportFile(a))
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Finestre.Attendi(Function() sw.ElapsedMilliseconds > 1000)
        Assert.Equal(0, CType(Membro(f, "RibbonMDIProgressBar1"), C1.Win.Ribbon.RibbonProgressBar).Value)
    End Sub

    ''' <summary>
    ''' A borehole file with cumulative depths (Quote): layers 1 + 1 thick up to 2 are merged into
    ''' one layer with their measurements, the 2 thick layer below makes the second.
    ''' </summary>
    <Fact>
    Public Sub BoreholeLayersAreMergedByDepth()
        Dim a = Temp(".xml")
        SampleProject()
        Dim s As New ClassSondaggio("Q")
        s.Profondita = 4
        s.Stratigrafia(0) = New ClassStrato
        s.Stratigrafia(0).AggiungiTuttiParametri()
        For l = 1 To 3
            Dim st As New ClassStrato("L" & l)
            st.AggiungiTuttiParametri()
            st.Spessore = If(l = 3, 2, 1)
            Dim p = st.Parametri(If(l = 2, 8, 0))
            p.Selected = True
            p.Misure = New Single() {0, 10 * l}
            s.AddStrato(st)
        Next
        Using answers As New Risposte(a)
            Assert.True(s.XmlExport())
        End Using
        Dim doc As New Xml.XmlDocument
        doc.Load(a)
        doc.DocumentElement.AppendChild(doc.CreateElement("Quote")).InnerText = "0,2,4"
        doc.Save(a)

        Dim imported As New ClassSondaggio
        Assert.True(imported.XMLImportFile(a))
        Assert.Equal(2, UBound(imported.Stratigrafia))
        Assert.Equal(2.0F, imported.Stratigrafia(1).Spessore)
        Assert.Equal(2.0F, imported.Stratigrafia(2).Spessore)
        Assert.Equal(New Single() {0, 10}, imported.Stratigrafia(1).Parametri(0).Misure)
        Assert.Equal(New Single() {0, 20}, imported.Stratigrafia(1).Parametri(8).Misure)
        Assert.Equal(New Single() {0, 30}, imported.Stratigrafia(2).Parametri(0).Misure)
    End Sub

    ''' <summary>
    ''' A borehole file with text left after its last projectdata is read up to there and
    ''' imported; the user is told to check the data.
    ''' </summary>
    <Fact>
    Public Sub DamagedBoreholeFileIsRecovered()
        Dim a = Temp(".xml")
        Dim sondaggio = SampleProject(1).Zone(0).Sondaggi(0)
        Using answers As New Risposte(a, "OK")
            Assert.True(sondaggio.XmlExport())
            Dim doc As New Xml.XmlDocument
            doc.Load(a)
            doc.DocumentElement.AppendChild(doc.CreateElement("projectdata")).InnerText = "1"
            doc.Save(a)
            File.AppendAllText(a, "<residuo>")

            Dim imported As New ClassSondaggio
            Assert.True(imported.XMLImportFile(a))
            Assert.Equal(sondaggio.Nome, imported.Nome)
            Assert.Equal(2, UBound(imported.Stratigrafia))
            Assert.Single(answers.Testi)
        End Using
    End Sub

    ''' <summary>
    ''' Each import refuses a file whose root is not its own, with a message.
    ''' </summary>
    <Fact>
    Public Sub WrongRootsAreRefused()
        Dim projectFile = Temp(".xml"), zoneFile = Temp(".zo")
        File.WriteAllText(projectFile, "<PROGETTO></PROGETTO>")
        File.WriteAllText(zoneFile, "<sounding></sounding>")
        Using answers As New Risposte("OK", projectFile, "OK", "OK")
            Assert.False(New ClassProgetto().XMLImport(zoneFile))
            Assert.False(New ClassZona("").XmlImport())
            Assert.False(New ClassSondaggio().XMLImportFile(projectFile))
            Assert.Equal(3, answers.Testi.Count)
        End Using
    End Sub

End Class
