Imports System.Drawing
Imports System.Linq
Imports CVSoil
Imports P = CVSoil.ClassParametroGeotecnico

''' <summary>
''' Statistics of a parameter: each method against its formula worked by hand, the answers for too
''' few measurements, and the jobs of the parameter panel behind the licence check.
''' </summary>
Public Class StatisticsTests

    Public Sub New()
        If Progetto Is Nothing Then Progetto = New ClassProgetto()
    End Sub

    ''' <summary>
    ''' A borehole as the program adds one (layer 0 the template with the 17 parameters), with one
    ''' layer for each list of cohesion measurements.
    ''' </summary>
    Private Shared Function Sondaggio(Zona As ClassZona, Nome As String, ParamArray Strati()() As Single) As ClassSondaggio
        Dim S As New ClassSondaggio(Nome)
        S.Stratigrafia(0) = New ClassStrato()
        S.Stratigrafia(0).AggiungiTuttiParametri()
        For Each Misure In Strati
            S.AddStrato(S.Stratigrafia(0))
            Dim L = S.Stratigrafia(UBound(S.Stratigrafia))
            L.ID = Progetto.NextID()
            For Each Par In L.Parametri
                Par.ID = Progetto.NextID()
            Next
            Dim C = L.getParametro(ClassEnumType.EnumNomeParametro.CoesioneDrenata)
            ReDim C.Misure(Misure.Length)
            Array.Copy(Misure, 0, C.Misure, 1, Misure.Length)
        Next
        Zona.Sondaggi.Add(S)
        Return S
    End Function

    Private Shared Function Parametro(Metodo As P.EnumTipoElaborazione, ParamArray Misure() As Single) As P
        Dim R As New P(ClassEnumType.EnumNomeParametro.CoesioneDrenata)
        ReDim R.Misure(Misure.Length)
        For i As Integer = 1 To Misure.Length
            R.Misure(i) = Misure(i - 1)
        Next
        R.TipoElaborazione = Metodo
        Return R
    End Function

    ''' <summary>
    ''' Normal, 28 30 32: mean 30, σ = √((4+0+4)/2) = 2, σ of the mean 2/√3 = 1.1547;
    ''' 5%: 30 − 1.645·2 = 26.71 (population), 30 − 1.645·1.1547 = 28.100518 (mean); COV 2/30.
    ''' </summary>
    <Fact>
    Public Sub NormalGivesTheHandWorkedPercentiles()
        Dim R = Parametro(P.EnumTipoElaborazione.ElabStandard, 28, 30, 32)
        R.Calcola()
        Assert.Equal(30, R.Media, 6)
        Assert.Equal(2, R.Devstandard, 6)
        Assert.Equal(1.154701, R.DevStandardMedia, 5)
        Assert.Equal(26.71, R.Percentile, 6)
        Assert.Equal(28.100518, R.PercentileMedia, 5)
        Assert.Equal(2 / 30, R.COV, 6)
        Assert.Equal(26.71, R.ValoreCaratteristico, 6)
        Assert.Equal(28, R.Min, 6)
        Assert.Equal(32, R.Max, 6)

        R.TipoRisultato = P.EnumTipoRisultato.EMedia
        R.Calcola()
        Assert.Equal(28.100518, R.ValoreCaratteristico, 5)
        R.TipoRisultato = P.EnumTipoRisultato.EValoreMedio
        R.Calcola()
        Assert.Equal(30, R.ValoreCaratteristico, 6)

        R.TipoRisultato = P.EnumTipoRisultato.EPopolazione
        R.TipoPercentile = P.EnumPercentile.Percentile95
        R.Calcola()
        Assert.Equal(33.29, R.ValoreCaratteristico, 6)
    End Sub

    ''' <summary>
    ''' 3-sigma, 28 30 32: σ = range / coefficient for n = 3 (1.7) = 4 / 1.7 = 2.352941;
    ''' 5%: 30 − 1.645·2.352941 = 26.129412, of the mean 30 − 1.645·2.352941/√3 = 27.765315 (the
    ''' table holds Singles). For n = 15 the coefficient is 3.3 + 0.05·3 = 3.45.
    ''' </summary>
    <Fact>
    Public Sub ThreeSigmaTakesSigmaFromTheRange()
        Dim R = Parametro(P.EnumTipoElaborazione.Elab3Sigma, 28, 30, 32)
        R.Calcola()
        Assert.Equal(30, R.Media, 6)
        Assert.Equal(2.352941, R.Devstandard, 5)
        Assert.Equal(26.129412, R.ValoreCaratteristico, 5)
        Assert.Equal(27.765315, R.PercentileMedia, 4)

        Dim k As New Class3Sigma
        Assert.Equal(6 / 3.45, k.CalcolaSigma(10, 4, 15), 5)
        Assert.Equal(6 / 1.1, k.CalcolaSigma(10, 4, 2), 5)
        Assert.Equal(6 / 4.1, k.CalcolaSigma(10, 4, 30), 5)
        ' Out of the table the coefficient is 0: the code answers an infinite σ.
        Assert.True(Double.IsInfinity(k.CalcolaSigma(10, 4, 31)))
    End Sub

    ''' <summary>
    ''' Student, 28 30 32: 2 degrees of freedom, t = −2.92; σ = 2·√(3/2) = 2.449490;
    ''' 5%: 30 − 2.92·2.449490 = 22.847489, of the mean 30 − 2.92·2.449490/√3 = 25.870496.
    ''' </summary>
    <Fact>
    Public Sub StudentUsesTheTableOfT()
        Dim R = Parametro(P.EnumTipoElaborazione.ElabStudent, 28, 30, 32)
        R.Calcola()
        Assert.Equal(-2.92, R.TStudent, 6)
        Assert.Equal(2.44949, R.Devstandard, 5)
        Assert.Equal(22.847489, R.Percentile, 5)
        Assert.Equal(25.870496, R.PercentileMedia, 5)

        R.TipoPercentile = P.EnumPercentile.Percentile95
        R.Calcola()
        Assert.Equal(2.92, R.TStudent, 6)
        Assert.Equal(37.152511, R.Percentile, 5)

        Dim t As New ClassStudent
        Assert.Equal(-6.314, t.Get_t(0), 6)
        Assert.Equal(-1.697, t.Get_t(30), 6)
        Assert.Equal(-1.684, t.Get_t(40), 6)
        Assert.Equal(-1.645, t.Get_t(500), 6)
        Assert.Equal(0.0, t.Get_t(35), 6)
        Assert.Equal(Math.Sqrt(Math.PI), t.Gamma(0.5), 9)
        Assert.Equal(24, t.Gamma(5), 9)
    End Sub

    ''' <summary>
    ''' Log-normal, 10 20 40: mean of the logarithms ln 20, σ = ln 2; 5%: 20·2^−1.645 = 6.394928;
    ''' the mean value goes back to the measurements' scale as the percentiles do: 20.
    ''' </summary>
    <Fact>
    Public Sub LogNormalWorksOnTheLogarithms()
        Dim R = Parametro(P.EnumTipoElaborazione.ElabLog, 10, 20, 40)
        R.Calcola()
        Assert.Equal(Math.Log(20), R.Media, 6)
        Assert.Equal(Math.Log(2), R.Devstandard, 6)
        Assert.Equal(6.394928, R.ValoreCaratteristico, 5)
        R.TipoRisultato = P.EnumTipoRisultato.EValoreMedio
        R.Calcola()
        Assert.Equal(20, R.ValoreCaratteristico, 5)
    End Sub

    ''' <summary>
    ''' Tangent: angles are replaced by their tangents (the results are tangents; the results grid
    ''' shows the percentiles back in degrees). Manual COV: σ = COV·mean, also for one measurement.
    ''' </summary>
    <Fact>
    Public Sub TangentAndManualCov()
        Dim R = Parametro(P.EnumTipoElaborazione.ElabStandard, 28, 30, 32)
        R.DistrTangente = True
        R.Calcola()
        Dim T() As Double = {Math.Tan(28 * Math.PI / 180), Math.Tan(30 * Math.PI / 180), Math.Tan(32 * Math.PI / 180)}
        Dim M As Double = T.Average()
        Dim S As Double = Math.Sqrt(T.Sum(Function(x) (x - M) ^ 2) / 2)
        Assert.Equal(M, R.Media, 9)
        Assert.Equal(M - 1.645 * S, R.Percentile, 9)
        Dim G As New C1.Win.FlexGrid.C1FlexGrid
        G.Rows.Count = 9
        G.Cols.Count = 2
        R.ReportToGrid(G)
        Assert.Equal(Math.Atan(M - 1.645 * S) * 180 / Math.PI, CDbl(G(6, 1)), 9)
        Assert.Equal(32.0, CDbl(G(0, 1)), 6)
        ' The charts put each measurement at its tangent (of its logarithm for the log-normal), on
        ' the axis of the curves.
        Dim XC(), YC(), XM(), YM(), XP(), YP(), XMis(), YMis() As Double
        R.GeneraDistrubuzionePopolazione(XC, YC, XMis, YMis, XP, YP)
        Assert.Equal(T(0), XMis(0), 6)
        R.TipoElaborazione = P.EnumTipoElaborazione.ElabStudent
        R.Calcola()
        R.GeneraVettoriStudent(XC, YC, XM, YM, XP, YP, XMis, YMis)
        Assert.Equal(T(0), XMis(0), 5)
        R.TipoElaborazione = P.EnumTipoElaborazione.ElabLog
        R.Calcola()
        R.GeneraDistrubuzionePopolazione(XC, YC, XMis, YMis, XP, YP)
        Assert.Equal(Math.Log(T(0)), XMis(0), 6)
        R.GeneraVettoriStandardizzata(XC, YC, XM, YM, XP, YP, XMis, YMis)
        Assert.Equal(Math.Log(T(0)), XMis(0), 5)

        Dim C = Parametro(P.EnumTipoElaborazione.ElabStandard, 30)
        C.CovManuale = True
        C.COV = 0.1
        C.Calcola()
        Assert.Equal(3, C.Devstandard, 6)
        Assert.Equal(25.065, C.ValoreCaratteristico, 6)
        Assert.Equal(0.1, C.COV, 9)
    End Sub

    ''' <summary>
    ''' Too few measurements, as the code answers them: none gives zeros; one (without a manual COV)
    ''' is every statistic, whatever the method.
    ''' </summary>
    <Fact>
    Public Sub TooFewMeasurements()
        Dim R = Parametro(P.EnumTipoElaborazione.Elab3Sigma)
        R.Media = 5
        R.Calcola()
        Assert.Equal(0, R.Media)
        Assert.Equal(0, R.ValoreCaratteristico)

        For Each Metodo As P.EnumTipoElaborazione In [Enum].GetValues(GetType(P.EnumTipoElaborazione))
            Dim U = Parametro(Metodo, 17)
            U.Calcola()
            Assert.Equal(17, U.ValoreCaratteristico)
            Assert.Equal(17, U.Percentile)
            Assert.Equal(0, U.Devstandard)
        Next
    End Sub

    ''' <summary>
    ''' Summary borehole: the dialog lists, per ordinary borehole of the zone, its layers (those
    ''' already summed up ticked); OK gives their measurements one after the other from index 1, and
    ''' the IDs of the ticked layers.
    ''' </summary>
    <Fact>
    Public Sub SelezionaDatiGathersTheTickedLayers()
        Dim Z As New ClassZona("Z")
        Dim S1 = Sondaggio(Z, "S1", {10.0F, 11.0F}, {20.0F, 21.0F, 22.0F})
        Dim S2 = Sondaggio(Z, "S2", {30.0F})
        Dim R = Sondaggio(Z, "R")
        R.IsRiepilogo = True
        Dim Scelti As New List(Of Integer) From {CInt(S1.Stratigrafia(2).ID)}
        Using D As New DialogSelezionaDati(Z, ClassEnumType.EnumNomeParametro.CoesioneDrenata, Scelti, "")
            D.Show()
            Dim Pannelli = D.FlowLayoutPanel1.Controls.OfType(Of C1.Win.InputPanel.C1InputPanel)().ToList()
            Assert.Equal(2, Pannelli.Count)
            Dim Strati1 = Pannelli(0).Items.OfType(Of C1.Win.InputPanel.InputCheckBox)().ToList()
            Assert.Equal({False, True}, Strati1.Select(Function(c) c.Checked).ToArray())
            Assert.StartsWith("1", Strati1(0).Text)
            Pannelli(1).Items.OfType(Of C1.Win.InputPanel.InputCheckBox)().Single().Checked = True
            D.C1Button1.PerformClick()
            Assert.Equal(DialogResult.OK, D.DialogResult)
            Assert.Equal(New Single() {0, 20, 21, 22, 30}, D.Valori)
            Assert.Equal(New Integer() {CInt(S1.Stratigrafia(2).ID), CInt(S2.Stratigrafia(1).ID)}, D.IDStratiInRiepilogo.ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' A zone of the project with the given boreholes; the cohesion column is the layer grid's
    ''' column 2.
    ''' </summary>
    Private Shared Function Zona() As ClassZona
        Dim Z As New ClassZona("Z")
        Progetto.AddZona(Z)
        Return Z
    End Function

    Private Shared Sub SelezionaCoesione(S As ClassSondaggio)
        For Each L In S.Stratigrafia
            L.getParametro(ClassEnumType.EnumNomeParametro.CoesioneDrenata).Selected = True
        Next
    End Sub

    ''' <summary>
    ''' The stratigraphy editor of the borehole in a window, with the parameter panel opened by the
    ''' button of its layer's cohesion cell.
    ''' </summary>
    Private Shared Function ApriParametro(S As ClassSondaggio, Strato As Integer, ByRef Editor As ControlSondaggio) As ControlParametro
        SelezionaCoesione(S)
        Editor = New ControlSondaggio(S) With {.Dock = DockStyle.Fill}
        Dim F As New Form With {.Size = New Size(1100, 750)}
        F.Controls.Add(Editor)
        F.Show()
        Editor.C1FlexGridStratigrafia.Select(Strato, 2)
        Editor.C1FlexGridStratigrafia.PerformCellButtonClick(Strato, 2)
        Application.DoEvents()
        Return CType(Editor.SplitContainer1.Panel2.Controls(0), ControlParametro)
    End Function

    ''' <summary>
    ''' Pixels of the picture near the colour (the chart's curves are drawn in plain colours).
    ''' </summary>
    Private Shared Function Pixel(Img As Image, Colore As Color) As Integer
        Dim N As Integer = 0
        Using B As New Bitmap(Img)
            For x As Integer = 0 To B.Width - 1
                For y As Integer = 0 To B.Height - 1
                    Dim c = B.GetPixel(x, y)
                    If Math.Abs(CInt(c.R) - Colore.R) + Math.Abs(CInt(c.G) - Colore.G) + Math.Abs(CInt(c.B) - Colore.B) < 60 Then N += 1
                Next
            Next
        End Using
        Return N
    End Function

    ''' <summary>
    ''' Summary borehole: its panel's import button opens the data selection; the chosen layers'
    ''' measurements become the parameter's, shown in the measurement grid with the decimals of the
    ''' options (2) and two more, as an edited cell shows them.
    ''' </summary>
    <Fact>
    Public Sub SummaryBoreholeImportsTheChosenMeasurements()
        Dim f = StartMainForm()
        Try
            Dim Z = Zona()
            Dim S1 = Sondaggio(Z, "S1", {10.0F, 11.0F})
            Dim S2 = Sondaggio(Z, "S2", {30.0F, 31.0F, 32.0F})
            Dim R = Sondaggio(Z, "R", New Single() {})
            R.IsRiepilogo = True
            Dim cp = ApriParametro(R, 1, Nothing)
            Assert.True(cp.C1ButtonImportaMisure.Visible)
            Using R1 As New Risposte(Sub(D As DialogSelezionaDati)
                                         For Each Ip In D.FlowLayoutPanel1.Controls.OfType(Of C1.Win.InputPanel.C1InputPanel)()
                                             For Each Cb In Ip.Items.OfType(Of C1.Win.InputPanel.InputCheckBox)()
                                                 Cb.Checked = True
                                             Next
                                         Next
                                         D.C1Button1.PerformClick()
                                     End Sub)
                cp.C1ButtonImportaMisure.PerformClick()
            End Using
            Assert.Equal(New Single() {0, 10, 11, 30, 31, 32}, cp._ParametroSel.Misure)
            Assert.Equal(6, cp.C1FlexGridMisure.Rows.Count)
            Assert.Equal((31.0).ToString("0.0000"), CStr(cp.C1FlexGridMisure(4, 1)))
            Assert.Equal(2, cp._ParametroSel.IDStratiRiepilogo.Count)
        Finally
            CloseMainForm(f)
        End Try
    End Sub

    ''' <summary>
    ''' Calculate: refused unlicensed (nothing changes); behind the check the value is the normal
    ''' 5% of 28 30 32 (26.71), it is in the results grid (its row selected) and in the layer's cell,
    ''' the chart shows the curves and the parameter keeps its picture. The combo's second entry
    ''' draws the population distribution at the next Calculate.
    ''' </summary>
    <Fact>
    Public Sub CalculateDrawsTheChartAndWritesTheLayerGrid()
        Dim f = StartMainForm()
        Try
            Dim S = Sondaggio(Zona(), "S", {28.0F, 30.0F, 32.0F})
            Dim Ed As ControlSondaggio = Nothing
            Dim cp = ApriParametro(S, 1, Ed)
            cp.C1CommandCalcola.PerformClick()
            Assert.Equal("DEMO", f.NotifyIcon1.BalloonTipTitle)
            Assert.Equal(0, cp._ParametroSel.ValoreCaratteristico)
            Assert.Null(cp._ParametroSel.Imm)

            cp.Calcola()
            Assert.Equal(26.71, cp._ParametroSel.ValoreCaratteristico, 6)
            Assert.Equal(26.71, CDbl(Ed.C1FlexGridStratigrafia(1, 2)), 6)
            ' The layer grid shows it with the decimals of the options (2) and two more.
            Assert.Equal("0.0000", Ed.C1FlexGridStratigrafia.Cols(2).Format)
            Assert.Equal(26.71, CDbl(cp.C1FlexGridRisultati(6, 1)), 6)
            Assert.Equal(6, cp.C1FlexGridRisultati.Row)
            Assert.Equal(4, cp.C1Chart1.ChartGroups(0).ChartData.SeriesList.Count + cp.C1Chart1.ChartGroups(1).ChartData.SeriesList.Count)
            Dim Img = cp._ParametroSel.Imm
            Assert.Equal(cp.C1Chart1.Size, Img.Size)
            Assert.True(Pixel(Img, Color.Blue) > 100)
            Assert.True(Pixel(Img, Color.Red) > 100)

            cp.ComboBox1.SelectedIndex = 1
            cp.Calcola()
            Assert.Equal(3, cp.C1Chart1.ChartGroups(0).ChartData.SeriesList.Count + cp.C1Chart1.ChartGroups(1).ChartData.SeriesList.Count)
            Assert.True(Pixel(cp._ParametroSel.Imm, Color.Blue) > 100)
            Assert.Equal(0, Pixel(cp._ParametroSel.Imm, Color.Red) \ 1000)
        Finally
            CloseMainForm(f)
        End Try
    End Sub

    ''' <summary>
    ''' The chart-kind combo redraws a calculated parameter's chart at once: the population entry
    ''' draws its three series, the first entry the four of the standardized distribution.
    ''' </summary>
    <Fact>
    Public Sub ChartKindComboSwitchesTheChart()
        Dim f = StartMainForm()
        Try
            Dim cp = ApriParametro(Sondaggio(Zona(), "S", {28.0F, 30.0F, 32.0F}), 1, Nothing)
            cp.Calcola()
            Dim Serie = Function() cp.C1Chart1.ChartGroups(0).ChartData.SeriesList.Count + cp.C1Chart1.ChartGroups(1).ChartData.SeriesList.Count
            cp.ComboBox1.SelectedIndex = 1
            Assert.Equal(3, Serie())
            cp.ComboBox1.SelectedIndex = 0
            Assert.Equal(4, Serie())
        Finally
            CloseMainForm(f)
        End Try
    End Sub

    ''' <summary>
    ''' The measurement count: Student and 3-sigma are offered below 30 measurements, 3-sigma from
    ''' two on.
    ''' </summary>
    <Fact>
    Public Sub MeasurementCountEnablesTheMethods()
        Dim f = StartMainForm()
        Try
            Dim S = Sondaggio(Zona(), "S", {28.0F, 30.0F, 32.0F})
            Dim cp = ApriParametro(S, 1, Nothing)
            Dim Student = CType(Membro(cp, "InputRadioButtonStudent"), C1.Win.InputPanel.InputRadioButton)
            Dim Sigma = CType(Membro(cp, "InputRadioButton3Sigma"), C1.Win.InputPanel.InputRadioButton)
            For Each Caso In {({1, 1, 0}), ({10, 1, 1}), ({35, 0, 0})}
                cp.TextBoxNumeroMisure.Text = CStr(Caso(0))
                cp.AggiornaDimensione()
                Assert.Equal(Caso(0), UBound(cp._ParametroSel.Misure))
                Assert.Equal(Caso(1) = 1, Student.Enabled)
                Assert.Equal(Caso(2) = 1, Sigma.Enabled)
            Next
        Finally
            CloseMainForm(f)
        End Try
    End Sub

    ''' <summary>
    ''' Applica distribuzione: refused unlicensed before its dialog; behind the check every
    ''' parameter of every layer takes the dialog's law and is calculated (Student, mean: 28 30 32
    ''' gives 25.870496), and one with measurements gets its chart picture.
    ''' </summary>
    <Fact>
    Public Sub ApplyDistributionSetsAndCalculatesEveryParameter()
        Dim f = StartMainForm()
        Try
            Dim S = Sondaggio(Zona(), "S", {28.0F, 30.0F, 32.0F}, {10.0F, 20.0F, 40.0F})
            Progetto.ToTreeView(f.TreeView1)
            f.TreeView1.SelectedNode = f.TreeView1.Nodes(1).Nodes(0).Nodes(1)
            Dim Aperti As Integer = 0
            Using R1 As New Risposte(Sub(D As DialogApplicaLegge)
                                         Aperti += 1
                                         D.DialogResult = DialogResult.Cancel
                                     End Sub)
                CType(Membro(f, "RibbonButtonApplicaDistribuzione"), C1.Win.Ribbon.RibbonButton).PerformClick()
            End Using
            Assert.Equal(0, Aperti)
            Assert.Equal("DEMO", f.NotifyIcon1.BalloonTipTitle)

            Using D As New DialogApplicaLegge
                D.InputRadioButtonStudent.Checked = True
                D.InputRadioButton1.Checked = True
                MDIParent1.ApplicaDistribuzione(S.Id, D)
            End Using
            For i As Integer = 1 To 2
                For Each Par In S.Stratigrafia(i).Parametri
                    Assert.Equal(P.EnumTipoElaborazione.ElabStudent, Par.TipoElaborazione)
                    Assert.Equal(P.EnumTipoRisultato.EMedia, Par.TipoRisultato)
                Next
            Next
            Dim C = S.Stratigrafia(1).getParametro(ClassEnumType.EnumNomeParametro.CoesioneDrenata)
            Assert.Equal(25.870496, C.ValoreCaratteristico, 5)
            Assert.NotNull(C.Imm)
            Assert.Null(S.Stratigrafia(1).Parametri(0).Imm)
            Assert.True(Progetto.FileModificato)
        Finally
            CloseMainForm(f)
        End Try
    End Sub

    ''' <summary>
    ''' The chart's menu: copy puts its picture on the clipboard, save writes it (in the format of the
    ''' first filter entry, BMP), print preview opens the preview of the picture.
    ''' </summary>
    <Fact>
    Public Sub ChartPictureCopySaveAndPreview()
        Dim f = StartMainForm()
        Dim File = TempFile(".bmp")
        Try
            Dim S = Sondaggio(Zona(), "S", {28.0F, 30.0F, 32.0F})
            Dim cp = ApriParametro(S, 1, Nothing)
            cp.Calcola()

            Clipboard.Clear()
            cp.MnuCopiaImmagine.PerformClick()
            Assert.True(Clipboard.ContainsImage())

            Using R1 As New Risposte(File)
                cp.MnuSaveAs.PerformClick()
            End Using
            Assert.Equal(New Byte() {&H42, &H4D}, IO.File.ReadAllBytes(File).Take(2).ToArray())

            Using R1 As New Risposte("OK", "OK")
                cp.MnuPrintPreview.PerformClick()
                Dim Anteprima = Application.OpenForms.OfType(Of FormPreview)().Single()
                Application.DoEvents()
                Assert.NotNull(Anteprima.C1PreviewPane1.Document)
                Assert.NotNull(Campo(Anteprima, "Imm"))
                Anteprima.Close()
            End Using
        Finally
            CloseMainForm(f)
            If IO.File.Exists(File) Then IO.File.Delete(File)
        End Try
    End Sub

    ''' <summary>
    ''' Saving a picture: the format is that of the chosen filter entry, counted from 1 (the second,
    ''' JPEG).
    ''' </summary>
    <Fact>
    Public Sub SavedPictureTakesTheChosenFormat()
        Dim File = TempFile(".jpeg")
        Try
            Using R1 As New Risposte(Sub(Fm As Form)
                                         CType(Campo(Campo(Fm, "owner"), "fileTypeComboBox"), ComboBox).SelectedIndex = 1
                                         Risposte.Rispondi(Fm, File)
                                     End Sub)
                Module_PreClickOnce.SaveBitmap(New Bitmap(20, 10))
            End Using
            Assert.Equal(New Byte() {&HFF, &HD8}, IO.File.ReadAllBytes(File).Take(2).ToArray())
        Finally
            If IO.File.Exists(File) Then IO.File.Delete(File)
        End Try
    End Sub

End Class
