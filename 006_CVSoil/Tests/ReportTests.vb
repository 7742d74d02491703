Imports System.Drawing
Imports System.IO.Compression
Imports System.Linq
Imports CVSoil
Imports Geostru.Report

''' <summary>
''' The report: the print button with its choice of what to print, the cover and its picture, the
''' technical office data, the table colours.
''' </summary>
Public Class ReportTests
    Inherits MainFormTests

    ''' <summary>
    ''' SampleProject (zone 1 with two boreholes, zone 2 with one; two layers each) whose friction
    ''' angle and NSPT are chosen in each borehole's model layer, each with its chart picture.
    ''' </summary>
    Private Shared Function ReportProject() As ClassProgetto
        Dim p = SampleProject()
        For Each s In p.Zone.SelectMany(Function(z) z.Sondaggi)
            For Each i In {0, 8}
                s.Stratigrafia(0).Parametri(i).Selected = True
                For l = 1 To 2
                    s.Stratigrafia(l).Parametri(i).Imm = New Bitmap(40 + l, 30)
                Next
            Next
        Next
        Return p
    End Function

    ''' <summary>Prints through the ribbon button; the dialog's choice is made by the given action.</summary>
    Private Shared Function Print(f As MDIParent1, choose As Action(Of DialogSelezionaStampa)) As ClassPrintReport
        Dim report As ClassPrintReport = Nothing
        Using modal As New Risposte(Sub(d As DialogSelezionaStampa)
                                        choose(d)
                                        d.C1ButtonOk.PerformClick()
                                    End Sub,
                                    Sub(r As ReportForm)
                                        report = r.Report
                                        r.Close()
                                    End Sub)
            CType(Membro(f, "RibbonButton7"), C1.Win.Ribbon.RibbonButton).PerformClick()
        End Using
        Return report
    End Function

    Private Shared Function Headings(report As ClassPrintReport) As String()
        Return report.Parts.OfType(Of ClassPrintReport.Bookmark).Select(Function(b) b.Level & " " & b.Text).ToArray()
    End Function

    ''' <summary>
    ''' Zone 2 unticked: the report holds zone 1, its two boreholes, their layers with the chosen
    ''' parameters (tables and chart pictures) in the table colours chosen on the ribbon, an index
    ''' of all headings, the DEMO flag; the progress ends in the status bar; the DOCX holds it.
    ''' </summary>
    <Fact>
    Public Sub PrintButtonReportsTheChosenZonesBoreholesLayersAndParameters()
        Dim file = Temp(".docx")
        ReportProject()
        Progetto.Zone(0).Nazione = "Italia"
        Progetto.Zone(0).email = "zona@cvsoil.example"
        CType(Membro(f, "RibbonColorPicker1"), C1.Win.Ribbon.RibbonColorPicker).Color = Color.Red
        Dim report = Print(f, Sub(d) d.TreeView1.Nodes(1).Checked = False)

        Assert.Equal({"0 OS-Zones", "0 MD-Zone 1", "1 Sounding 1", "2 1.1 Layer 1", "2 1.2 Layer 2",
                      "1 Sounding 2", "2 2.1 Layer 1", "2 2.2 Layer 2"}, Headings(report))
        Assert.Single(report.Parts.OfType(Of ClassPrintReport.Index))
        Dim par = Progetto.Zone(0).Sondaggi(1).Stratigrafia(2).Parametri(8)
        Dim tables = report.Parts.OfType(Of ClassPrintReport.Table).ToList()
        Dim zone = tables.First(Function(t) t.Cells(0, 0) = "MD-Name")
        Assert.Equal({"Italia", "zona@cvsoil.example"}, {zone.Cells(5, 1), zone.Cells(7, 1)})
        Dim results = tables.Where(Function(t) t.Cells(0, 0) = "5100").ToList()
        Assert.Equal(8, results.Count)
        Assert.Equal(par.ValoreCaratteristico, Double.Parse(results.Last().Cells(0, 1).Replace(" " & par.UnitMeasure, "")), 2)
        Assert.Equal(CStr(UBound(par.Misure)), results.Last().Cells(1, 1))
        Dim layer = tables(tables.IndexOf(results.Last()) - 2)
        Assert.Equal({"2563", par.Name & vbCrLf & par.UnitMeasure}, {layer.Cells(0, 0), layer.Cells(0, 2)})
        Assert.Equal(CSng(par.ValoreCaratteristico).ToString(), layer.Cells(1, 2))
        Assert.Equal({41, 41, 42, 42, 41, 41, 42, 42}, report.Parts.OfType(Of ClassPrintReport.Picture).SelectMany(Function(p) If(p.Image.Width > 40, {p.Image.Width}, {})).ToArray())
        Assert.All(tables.Skip(1), Sub(t) Assert.Equal(Color.Red, t.Header))
        Assert.True(ClassPrintReport.DEMO)
        Assert.Equal("Creating_report...", f.RibbonStatusDescription.Text)
        Assert.False(CType(Membro(f, "RibbonMDIProgressBar1"), C1.Win.Ribbon.RibbonProgressBar).Visible)

        report.Save(file)
        Using zip = ZipFile.OpenRead(file)
            Dim xml = New IO.StreamReader(zip.GetEntry("word/document.xml").Open()).ReadToEnd()
            Assert.Contains("2.2 Layer 2", xml)
            Assert.Contains("DEMO", xml)
            Assert.Contains(zip.Entries, Function(e) e.FullName.StartsWith("word/media/"))
        End Using
    End Sub

    ''' <summary>
    ''' With nothing ticked the code still makes the report: only its zones heading. Cancel makes none.
    ''' </summary>
    <Fact>
    Public Sub NothingTickedGivesTheEmptyReportAndCancelNone()
        ReportProject()
        Dim report = Print(f, Sub(d)
                                  d.TreeView1.Nodes(0).Checked = False
                                  d.TreeView1.Nodes(1).Checked = False
                              End Sub)
        Assert.Equal({"0 OS-Zones"}, Headings(report))
        Assert.Empty(report.Parts.OfType(Of ClassPrintReport.Table))

        Using modal As New Risposte(Sub(d As DialogSelezionaStampa) d.C1ButtonAnnulla.PerformClick(), Sub(r As ReportForm) r.Close())
            CType(Membro(f, "RibbonButton7"), C1.Win.Ribbon.RibbonButton).PerformClick()
            Assert.Equal(1, modal.Rimaste)
        End Using
    End Sub

    ''' <summary>
    ''' The minimal borehole print keeps each layer's table and leaves out the parameters' results and
    ''' charts; a parameter unticked for printing has no column, one without measures no results.
    ''' </summary>
    <Fact>
    Public Sub MinimalPrintAndParameterChoice()
        ReportProject()
        Dim report = Print(f, Sub(d) d.CheckBoxMinimale.Checked = True)
        Assert.Equal(6, report.Parts.OfType(Of ClassPrintReport.Table).Count(Function(t) t.Cells(0, 0) = "2563"))
        Assert.DoesNotContain(report.Parts.OfType(Of ClassPrintReport.Table), Function(t) t.Cells(0, 0) = "5100")
        Assert.Empty(report.Parts.OfType(Of ClassPrintReport.Picture))

        For Each s In Progetto.Zone.SelectMany(Function(z) z.Sondaggi)
            s.StampaMinimale = False
            s.Stratigrafia(0).Parametri(8).Stampa = False
            ReDim s.Stratigrafia(1).Parametri(0).Misure(0)
        Next
        report = Print(f, Sub(d) Assert.False(d.CheckBoxMinimale.Checked))
        Dim layers = report.Parts.OfType(Of ClassPrintReport.Table).Where(Function(t) t.Cells(0, 0) = "2563").ToList()
        Assert.All(layers, Sub(t) Assert.Equal(2, t.Cells.GetLength(1)))
        Assert.Equal("", layers(0).Cells(1, 1))
        Assert.Equal(3, report.Parts.OfType(Of ClassPrintReport.Table).Count(Function(t) t.Cells(0, 0) = "5100"))
    End Sub

    ''' <summary>
    ''' The progress step divides by the units to print: with none (no zone ticked, no borehole)
    ''' the report is still made.
    ''' </summary>
    <Fact>
    Public Sub ReportIsMadeWithNothingToCount()
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        Progetto = New ClassProgetto
        Progetto.AddZona(New ClassZona("Zone") With {.Stampa = False})
        ClassReport.getInstance(True).Stampa()
    End Sub

    ''' <summary>
    ''' The cover button makes a report of the cover alone; without its template (not in the test
    ''' runner's folder) the code leaves the cover out.
    ''' </summary>
    <Fact>
    Public Sub CoverButtonLeavesTheCoverOutWithoutItsTemplate()
        Dim report As ClassPrintReport = Nothing
        Using modal As New Risposte(Sub(r As ReportForm)
                                        report = r.Report
                                        r.Close()
                                    End Sub)
            CType(Membro(f, "RibbonButton1"), C1.Win.Ribbon.RibbonButton).PerformClick()
        End Using
        Assert.False(IO.File.Exists(IO.Path.Combine(Application.StartupPath, "stampe", "Sondaggio.dot")))
        Assert.Empty(report.Parts)
    End Sub

    ''' <summary>
    ''' The technical office data: the dialog shows the project's, OK keeps the edits (and the logo)
    ''' in the project, Cancel drops them.
    ''' </summary>
    <Fact>
    Public Sub TechnicalOfficeDataGoToTheProject()
        Progetto.DatiStudioTecnico.Via = "Old street"
        Progetto.FileModificato = False
        Dim shown As String = Nothing
        Using modal As New Risposte(Sub(d As DialogDatiStudioTecnico)
                                        shown = d.TxtVia.Text
                                        d.TxtDatiIntestazione.Text = "Studio"
                                        d.PictureBox1.Image = New Bitmap(6, 9)
                                        d.C1Button3.PerformClick()
                                    End Sub,
                                    Sub(d As DialogDatiStudioTecnico)
                                        d.TxtDatiIntestazione.Text = "Other"
                                        d.C1Button4.PerformClick()
                                    End Sub)
            Dim button = CType(Membro(f, "RibbonButtonDatiStudioTecnico"), C1.Win.Ribbon.RibbonButton)
            button.PerformClick()
            Assert.Equal("Old street", shown)
            Assert.Equal("Studio", Progetto.DatiStudioTecnico.DatiIntestazione)
            Assert.Equal(New Size(6, 9), Progetto.DatiStudioTecnico.getImage().Size)
            Assert.True(Progetto.FileModificato)
            button.PerformClick()
            Assert.Equal(0, modal.Rimaste)
        End Using
        Assert.Equal("Studio", Progetto.DatiStudioTecnico.DatiIntestazione)
    End Sub

    ''' <summary>
    ''' The cover picture: the dialog starts from the project's, OK puts its picture in the project,
    ''' Cancel leaves the project's.
    ''' </summary>
    <Fact>
    Public Sub CoverPictureGoesToTheProject()
        Progetto.ImmagineCoperina = New Bitmap(5, 4)
        Dim shown As Size
        Using modal As New Risposte(Sub(d As DialogImmagineCopertina)
                                        shown = d.PictureBox1.Image.Size
                                        d.PictureBox1.Image = New Bitmap(7, 3)
                                        d.C1Button2.PerformClick()
                                    End Sub,
                                    Sub(d As DialogImmagineCopertina)
                                        d.PictureBox1.Image = New Bitmap(2, 2)
                                        d.C1Button3.PerformClick()
                                    End Sub)
            Dim button = CType(Membro(f, "RibbonButton3"), C1.Win.Ribbon.RibbonButton)
            button.PerformClick()
            Assert.Equal(New Size(5, 4), shown)
            Assert.Equal(New Size(7, 3), Progetto.ImmagineCoperina.Size)
            button.PerformClick()
        End Using
        Assert.Equal(New Size(7, 3), Progetto.ImmagineCoperina.Size)
    End Sub

End Class
