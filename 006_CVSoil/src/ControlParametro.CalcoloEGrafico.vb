' Runs the statistics for the selected geotechnical parameter and shows them as charts and grids
' inside the parameter control. The measurement grid and the measurement-count box feed
' _ParametroSel, and Calcola runs its calculation. Disegna then asks _ParametroSel for the point
' arrays of the chosen chart and passes each series to DrawChart. The first DrawChart call must
' clear the chart, because the axis range kept in its Static variables is reset only on a clearing
' call. Results go back into the results grid and into the current cell of the layer grid of the
' enclosing ControlSondaggio.
Imports C1.Win.Command
Imports C1.Win.FlexGrid
Imports C1.Win.InputPanel
Imports Geostru.Translation

Partial Public Class ControlParametro
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Adds one series per call. Several calls build a chart: the first passes Clear:=True and the
    ''' rest add to it. Filled series go into the second chart group as an area, and all others go
    ''' into the first group as XY lines. ydata decides the loop length, so xdata must have at least
    ''' as many elements.
    ''' </summary>
    Public Sub DrawChart(ByVal Ch As C1.Win.C1Chart.C1Chart, ByVal xdata() As Double, ByVal ydata() As Double, ByVal Colore As Color, Optional ByVal LineStyle As C1.Win.C1Chart.LinePatternEnum = Nothing, Optional ByVal Xlabel As String = "", Optional ByVal YLabel As String = "", Optional ByVal Clear As Boolean = False, Optional ByVal Shape As C1.Win.C1Chart.SymbolShapeEnum = Nothing, Optional ByVal Filled As Boolean = False, Optional ByVal Title As String = "", Optional ByVal Didascalia As String = "")
        ' These Static values outlive the call, so the axis range covers every series drawn since
        ' the last clearing call, not just this one.
        Static miny As Double
        Static maxy As Double
        Static minx As Double
        Static maxx As Double
        With Ch
            If Clear = True Then
                .ChartGroups(0).ChartData.SeriesList.Clear()
                .ChartGroups(1).ChartData.SeriesList.Clear()
            End If
            Dim SeriesData1 As C1.Win.C1Chart.ChartDataSeries
            If Filled Then
                With C1Chart1.ChartGroups.Group1
                    .ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area
                    SeriesData1 = .ChartData.SeriesList.AddNewSeries
                End With
            Else
                C1Chart1.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                SeriesData1 = C1Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
            End If

            SeriesData1.X.CopyDataIn(xdata)
            SeriesData1.Y.CopyDataIn(ydata)
            ' An empty caption leaves the series label at its default instead of blanking it.
            If Didascalia.Length > 0 Then
                SeriesData1.Label = Didascalia
            End If

            ' Axis font, caption and grid change only when a caption is passed, so later calls
            ' without one keep the first call's axis setup.
            If Xlabel.Length > 0 Then
                Dim Font1 As New Font(FONT_LABEL_ASSE, 10.0F, FontStyle.Bold)
                C1Chart1.ChartArea.Style.ForeColor = Color.DarkGray
                Me.C1Chart1.ChartArea.AxisX.Font = Font1
                Me.C1Chart1.ChartArea.AxisX.Text = Xlabel
                Me.C1Chart1.ChartArea.AxisX.GridMajor.Visible = True
                Me.C1Chart1.ChartArea.AxisX.GridMajor.Color = Color.LightGray
            End If

            If YLabel.Length > 0 Then
                Dim Font2 As New Font(FONT_LABEL_ASSE, 10.0F, FontStyle.Bold)
                Me.C1Chart1.ChartArea.AxisY.Font = Font2
                Me.C1Chart1.ChartArea.AxisY.Text = YLabel
                Me.C1Chart1.ChartArea.AxisY.GridMajor.Visible = True
                Me.C1Chart1.ChartArea.AxisY.GridMajor.Color = Color.LightGray
            End If
            SeriesData1.LineStyle.Color = Colore
            SeriesData1.LineStyle.Pattern = LineStyle
            SeriesData1.LineStyle.Thickness = 1
            SeriesData1.SymbolStyle.Shape = Shape
            SeriesData1.SymbolStyle.Color = Colore
            SeriesData1.SymbolStyle.OutlineColor = Color.Black
            SeriesData1.SymbolStyle.Size = 6
            SeriesData1.SymbolStyle.OutlineWidth = 1
            C1Chart1.ChartArea.PlotArea.BackColor = Color.White
            C1Chart1.BackColor = Color.White
            C1Chart1.ChartArea.Style.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.DiagonalDown
            C1Chart1.ChartArea.Style.BackColor = Color.AliceBlue
            C1Chart1.ChartArea.Style.BackColor2 = Color.White
            .Update()

            ' The range restarts from the first point only on a clearing call; without Clear it
            ' keeps widening. For example, clearing with x 0..5 and then adding x 3..8 gives an X
            ' axis of 0..8. A clearing call with empty arrays fails here at index 0.
            If Clear Then
                miny = ydata(0)
                maxy = ydata(0)
                minx = xdata(0)
                maxx = xdata(0)
            End If
            Dim i As Integer
            For i = 0 To UBound(ydata)
                If ydata(i) < miny Then miny = ydata(i)
                If ydata(i) > maxy Then maxy = ydata(i)
                If xdata(i) < minx Then minx = xdata(i)
                If xdata(i) > maxx Then maxx = xdata(i)
            Next
            With .ChartArea.AxisY
                .AutoMax = True
                .AutoMin = True
                .AutoMajor = True
                .AutoMinor = True
                .Min = miny
                .Max = maxy
                .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                .AnnoFormatString = "f2"
            End With

            ' The hidden secondary Y axis copies the primary axis limits so both scales stay the
            ' same.
            With Me.C1Chart1.ChartArea.AxisY2
                .Min = Ch.ChartArea.AxisY.Min
                .Max = Ch.ChartArea.AxisY.Max
                .Visible = False
            End With

            With Me.C1Chart1.ChartArea.AxisX
                .AutoMax = True
                .AutoMin = True
                .AutoMajor = True
                .AutoMinor = True
                .Min = minx
                .Max = maxx
                .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                .AnnoFormatString = "f2"
            End With
        End With

        ' Only a call that passes a title turns on the header and legend and then arranges the
        ' labels.
        If Title.Length > 0 Then
            C1Chart1.Header.Visible = True
            C1Chart1.Header.Text = Title
            C1Chart1.Header.Style.Font = New Font(FONT_LABEL_ASSE, 18, FontStyle.Bold)
            C1Chart1.Legend.Visible = True
            Disegnalegenda()
        End If

    End Sub

    ''' <summary>
    ''' Stacks the first five chart labels in a column centred on the plot area and moves the legend
    ''' just below them. With fewer than five labels it does nothing.
    ''' </summary>
    Private Sub Disegnalegenda()
        With Me.C1Chart1.ChartLabels

            If IsNothing(Me.C1Chart1.ChartLabels) Then Exit Sub

            If .LabelsCollection.Count < 5 Then Exit Sub
            ' The image is discarded. The call renders the chart so that the plot, legend and
            ' label sizes read below are current.
            Me.C1Chart1.GetImage()
            Dim posiz As New Point

            Dim i As Integer
            Dim PlotArea As C1.Win.C1Chart.PlotArea
            Dim legend As C1.Win.C1Chart.Legend
            Dim d As Integer, h As Integer
            PlotArea = Me.C1Chart1.ChartArea.PlotArea
            legend = Me.C1Chart1.Legend
            posiz = legend.Location
            ' Worked example: plot at Y=40 with height 300 gives centre 190. With label height
            ' d=20 and legend height 60, h=160, so labels start at 110 and sit at 110, 130, 150,
            ' 170 and 190. The legend then goes to 210.
            posiz.Y = PlotArea.Location.Y + PlotArea.Size.Height / 2
            d = .Item(0).Size.Height
            h = d * 5 + legend.Size.Height
            posiz.Y = posiz.Y - (h / 2)
            For i = 0 To 4
                With .Item(i)
                    .AttachMethodData.X = posiz.X
                    .AttachMethodData.Y = posiz.Y
                End With
                posiz.Y = posiz.Y + d
            Next
            legend.LocationDefault = New Point(-1, posiz.Y)
        End With
    End Sub

    Private Sub TextBoxNumeroMisure_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxNumeroMisure.KeyDown
        If e.KeyCode = Keys.Enter Then
            AggiornaDimensione()
        End If
    End Sub

    ''' <summary>
    ''' Resizes the measurement list to the number typed in the box and clears every computed
    ''' statistic, so results never describe a different set of measurements.
    ''' </summary>
    Public Sub AggiornaDimensione()
        Dim nummisure As Integer = Int(val(TextBoxNumeroMisure.Text))
        MDIParent1.StatusCVSoil(1) = STATUS_CALCOLO
        ' Zero, including text that does not parse as a number, only redraws the grid from the
        ' current measurements and leaves size and results untouched.
        If nummisure = 0 Then
            _ParametroSel.ToGrid(C1FlexGridMisure)
            Exit Sub
        End If

        ' ReDim with upper bound n gives n+1 slots, indices 0..n. The grid gets n+1 rows to match,
        ' so grid row r and Misure(r) refer to the same slot. Preserve keeps the values already
        ' typed.
        ReDim Preserve _ParametroSel.Misure(nummisure)
        _FileModificato = True
        C1FlexGridMisure.Rows.Count = nummisure + 1
        _ParametroSel.Media = 0
        _ParametroSel.Min = 0
        _ParametroSel.Max = 0
        _ParametroSel.Devstandard = 0
        _ParametroSel.Varianza = 0
        _ParametroSel.PercentileMedia = 0
        _ParametroSel.Percentile = 0
        _ParametroSel.COV = 0
        _ParametroSel.ValoreCaratteristico = 0
        _ParametroSel.DevStandardMedia = 0
        _ParametroSel.ReportToGrid(C1FlexGridRisultati)

        ' The Student and 3-sigma choices depend on sample size. From 30 measurements both are
        ' disabled. From 2 to 29 both are enabled. Below 2 only Student stays enabled. For
        ' example, 1 gives Student on and 3-sigma off.
        If nummisure >= 30 Then
            InputRadioButtonStudent.Enabled = False
            InputRadioButton3Sigma.Enabled = False
        Else
            InputRadioButtonStudent.Enabled = True
            InputRadioButton3Sigma.Enabled = True
        End If
        If nummisure < 2 Then
            InputRadioButton3Sigma.Enabled = False
        ElseIf nummisure < 30 Then
            InputRadioButton3Sigma.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Redraws both grids from _ParametroSel, for example after the number of decimals changes.
    ''' </summary>
    Public Sub ReformatString()
        _ParametroSel.ToGrid(C1FlexGridMisure)
        _ParametroSel.ReportToGrid(C1FlexGridRisultati)
    End Sub
    ''' <summary>
    ''' Stores the edited cell as a number in the slot whose index equals the grid row, then
    ''' rewrites the cell in display format.
    ''' </summary>
    Private Sub C1FlexGridMisure_AfterEdit(sender As Object, e As RowColEventArgs) Handles C1FlexGridMisure.AfterEdit
        Dim numfmt As String = "0.00"
        Dim t As Integer
        ' The format starts at two decimals and gains one more per configured decimal digit. A
        ' setting of zero or less gives whole numbers.
        If ClassOpzioniProgetto.Istanza.CifreDecimali > 0 Then
            For t = 1 To ClassOpzioniProgetto.Istanza.CifreDecimali
                numfmt = numfmt & "0"
            Next
        Else
            numfmt = "0"
        End If

        ' The parsed value is stored as a Single, so the array and the cell hold the same rounded
        ' number.
        Dim val As Single = valr(C1FlexGridMisure(e.Row, e.Col))

        _ParametroSel.Misure(e.Row) = val
        C1FlexGridMisure(e.Row, e.Col) = val.ToString(numfmt)

        _FileModificato = True
    End Sub
    Private Sub C1CommandCalcola_Click(ByVal sender As System.Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles C1CommandCalcola.Click

        ' When the runtime check returns False, nothing is calculated and the results are left as
        ' they were.
        If VerificaVersioneRuntime(MDIParent1.NotifyIcon1, True, False) = False Then
            Exit Sub
        End If
        Calcola()
    End Sub

    ''' <summary>
    ''' The calculation behind the licence check of the Calculate command: results, chart, stored
    ''' image, results grid and the value in the layer grid.
    ''' </summary>
    Friend Sub Calcola()
        Dim I As Image
        Dim CF As C1.Win.FlexGrid.C1FlexGrid

        ' With neither percentile button checked, the percentile type already stored in the
        ' parameter is kept.
        If InputRadioButtonPercentile05.Checked Then
            _ParametroSel.TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile05
        ElseIf InputRadioButtonPercentile95.Checked Then
            _ParametroSel.TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile95
        End If
        ' A manual COV is written before the calculation so that the calculation uses it instead
        ' of any earlier value.
        If InputCheckBoxCovManuale.Checked = True Then
            _ParametroSel.COV = valr(InputTextBoxCOV.Text)
        End If
        _ParametroSel.Calcola()
        Disegna()
        ' The chart must be drawn before this point so that the saved image shows the new results.
        ' The parameter keeps a clone, and the image taken from the chart is disposed.
        I = Me.C1Chart1.GetImage(Imaging.ImageFormat.Png)
        _ParametroSel.Imm = I.Clone
        I.Dispose()
        _ParametroSel.ReportToGrid(C1FlexGridRisultati)

        ' Selects the results-grid row that matches the result kind. Rows 6, 7 and 2 are the
        ' positions fixed by ReportToGrid for these kinds.
        If _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EPopolazione Then
            C1FlexGridRisultati.Select(6, 0, 6, 1)
        ElseIf _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EMedia Then
            C1FlexGridRisultati.Select(7, 0, 7, 1)
        ElseIf _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EValoreMedio Then
            C1FlexGridRisultati.Select(2, 0, 2, 1)
        End If
        _FileModificato = True

        ' The control sits three parents below a ControlSondaggio. The characteristic value is
        ' written into whichever layer-grid cell is current.
        CF = CType(Parent.Parent.Parent, ControlSondaggio).C1FlexGridStratigrafia
        ' A result of zero or less is shown as "N.D." instead of a number.
        If _ParametroSel.ValoreCaratteristico > 0 Then
            CF.Item(CF.Row, CF.Col) = _ParametroSel.ValoreCaratteristico
        Else
            CF.Item(CF.Row, CF.Col) = "N.D."
        End If
    End Sub

    ''' <summary>
    ''' Forwards a plain EventArgs to the handler above by casting it to the command click
    ''' arguments.
    ''' </summary>
    Private Sub C1CommandCalcola_Click(sender As Object, e As EventArgs)
        C1CommandCalcola_Click(sender, CType(e, C1.Win.Command.ClickEventArgs))
    End Sub

    ''' <summary>
    ''' The chart kind chosen in the combo is drawn at once; with no measurements the empty chart of
    ''' New stays.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        If _ParametroSel.Misure.Count > 1 Then Disegna()
    End Sub

    ''' <summary>
    ''' Rebuilds the chart chosen in ComboBox1. Each case fills its arrays through one _ParametroSel
    ''' generator call and then draws them series by series. The first series clears the chart, sets
    ''' the X caption and title, and resets the axis range. Series after it only add.
    ''' </summary>
    Public Sub Disegna()
        Dim XMisure() As Double, YMisure() As Double
        Dim XPercentile() As Double, YPercentile() As Double
        Dim XArea() As Double, YArea() As Double
        Dim XCurva() As Double, YCurva() As Double

        Dim TestoPercentile As String = ""
        If _ParametroSel.TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile05 Then
            TestoPercentile = ""
        ElseIf _ParametroSel.TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile95 Then
            TestoPercentile = ""
        End If

        Dim Simbolo As String = ""
        ' The title symbol has a separate branch for tangent-distributed parameters and for log
        ' processing, with plain symbol text otherwise.
        If _ParametroSel.DistrTangente Then
            Simbolo = "" & _ParametroSel.Symbol & ""
        ElseIf _ParametroSel.TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabLog Then
            Simbolo = "" & _ParametroSel.Symbol & ""
        Else
            Simbolo = _ParametroSel.Symbol
        End If
        Dim Titolo As String = Simbolo & "" & _ParametroSel.Name

        ' Student processing offers only the first chart kind, so any other combo index leaves the
        ' chart as it was. Other processing offers index 0, the standardized curve with area and
        ' percentile marker, and index 1, the population distribution.
        If _ParametroSel.TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabStudent Then
            Select Case ComboBox1.SelectedIndex
                Case 0
                    _ParametroSel.GeneraVettoriStudent(XMisure, YMisure, XCurva, YCurva, XArea, YArea, XPercentile, YPercentile)
                    DrawChart(C1Chart1, XMisure, YMisure, Color.Blue, Xlabel:=ClassTranslate.Translate().Lr(5065, ""), YLabel:="", Clear:=True, Title:=Titolo, Didascalia:=ClassTranslate.Translate().Lr(5068, ""))
                    DrawChart(C1Chart1, XCurva, YCurva, Color.Red, Didascalia:=ClassTranslate.Translate().Lr(5067, ""))
                    DrawChart(C1Chart1, XArea, YArea, Color.Green, Filled:=True, Didascalia:=TestoPercentile & ClassTranslate.Translate().Lr(5058, ""))
                    ' Without a line pattern and with vertical-line symbols, the percentile points
                    ' show as markers rather than a connected line.
                    DrawChart(C1Chart1, XPercentile, YPercentile, Color.Orange, C1.Win.C1Chart.LinePatternEnum.None, Shape:=C1.Win.C1Chart.SymbolShapeEnum.VerticalLine, Didascalia:=ClassTranslate.Translate().Lr(5069, ""))
            End Select
        Else
            Select Case ComboBox1.SelectedIndex
                Case 0
                    _ParametroSel.GeneraVettoriStandardizzata(XMisure, YMisure, XCurva, YCurva, XArea, YArea, XPercentile, YPercentile)
                    DrawChart(C1Chart1, XMisure, YMisure, Color.Blue, Xlabel:=ClassTranslate.Translate().Lr(5065, ""), YLabel:="", Clear:=True, Title:=Titolo, Didascalia:=ClassTranslate.Translate().Lr(5068, ""))
                    DrawChart(C1Chart1, XCurva, YCurva, Color.Red, Didascalia:=ClassTranslate.Translate().Lr(5067, ""))
                    DrawChart(C1Chart1, XArea, YArea, Color.Green, Filled:=True, Didascalia:=TestoPercentile & ClassTranslate.Translate().Lr(5058, ""))
                    DrawChart(C1Chart1, XPercentile, YPercentile, Color.Orange, C1.Win.C1Chart.LinePatternEnum.None, Shape:=C1.Win.C1Chart.SymbolShapeEnum.VerticalLine, Didascalia:=ClassTranslate.Translate().Lr(5069, ""))
                Case 1
                    ' The population chart fills only measurement, percentile and area arrays. Its
                    ' percentile markers are drawn before the filled area.
                    _ParametroSel.GeneraDistrubuzionePopolazione(XMisure, YMisure, XPercentile, YPercentile, XArea, YArea)
                    DrawChart(C1Chart1, XMisure, YMisure, Color.Blue, Xlabel:=ClassTranslate.Translate().Lr(5065, ""), YLabel:="", Clear:=True, Title:=Titolo, Didascalia:=ClassTranslate.Translate().Lr(5068, ""))
                    DrawChart(C1Chart1, XPercentile, YPercentile, Color.Red, C1.Win.C1Chart.LinePatternEnum.None, Shape:=C1.Win.C1Chart.SymbolShapeEnum.VerticalLine, Didascalia:=ClassTranslate.Translate().Lr(5069, ""))
                    DrawChart(C1Chart1, XArea, YArea, Color.Green, Filled:=True, Didascalia:=TestoPercentile & ClassTranslate.Translate().Lr(5058, ""))
            End Select
        End If
    End Sub

End Class
