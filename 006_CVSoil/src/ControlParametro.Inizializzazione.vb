' Builds the parameter editor panel from a geotechnical parameter and its survey, and translates
' its labels once the control loads. The constructor first shows or hides import controls
' depending on whether the survey is a summary. It then copies the option values of the parameter
' into the radio buttons, check boxes and COV box, fills the measurement and result grids, and
' draws the chart. The Load handler runs after construction and applies translated texts to every
' child control.
Imports Geostru.Translation
Imports C1.Win.FlexGrid

Partial Public Class ControlParametro
    Inherits System.Windows.Forms.UserControl

    Private WithEvents InputRadioButtonStudent As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputRadioButton3Sigma As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputGroupHeader3 As C1.Win.InputPanel.InputGroupHeader
    Private WithEvents InputCheckBoxtangente As C1.Win.InputPanel.InputCheckBox
    Private WithEvents InputCheckBoxCovManuale As C1.Win.InputPanel.InputCheckBox
    Private WithEvents InputTextBoxCOV As C1.Win.InputPanel.InputTextBox
    Private WithEvents InputRadioButtonValoreMedio As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputGroupHeader4 As C1.Win.InputPanel.InputGroupHeader
    Private WithEvents InputRadioButtonPercentile05 As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputRadioButtonPercentile95 As C1.Win.InputPanel.InputRadioButton

    Public Sub New(ByRef Parametro As ClassParametroGeotecnico, ByVal Sondaggio As ClassSondaggio)
        _Sondaggio = Sondaggio

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.SuspendLayout()

        ' A summary survey shows the import button in place of the measurement count box, and the
        ' two pairs are always toggled in opposite directions.
        If Not _Sondaggio.IsRiepilogo Then
            LabelImporta.Visible = False
            C1ButtonImportaMisure.Visible = False
            Label1.Visible = True
            TextBoxNumeroMisure.Visible = True
        Else
            LabelImporta.Visible = True
            C1ButtonImportaMisure.Visible = True
            Label1.Visible = False
            TextBoxNumeroMisure.Visible = False
        End If

        _ParametroSel = Parametro.Copy
        LabelTitolo.Text = _ParametroSel.Name
        ' The count shown is one less than the list size, and the grid gets one header row plus
        ' that many data rows: with 6 entries in Misure the box shows 5 and the grid has 6 rows.
        TextBoxNumeroMisure.Text = _ParametroSel.Misure.Count - 1

        With C1FlexGridMisure
            .Rows.Count = 1 + _ParametroSel.Misure.Count - 1
            .Cols.Count = 2
            .Item(0, 0) = ME_RIGATESTING1
            .Item(0, 1) = ClassTranslate.Translate.Lr(5064, IGEO_UNIT_MECH)
        End With

        ' Both arrays hold 1001 zero values, and they are passed to DrawChart only in the
        ' single-entry case below.
        Dim vastop(1000), vasbottom(1000) As Double
        ' Any result type other than population or mean falls through to the mean-value option.
        If _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EPopolazione Then
            InputRadioButtonValorePopolazione.Checked = True
        ElseIf _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EMedia Then
            InputRadioButton1.Checked = True
        Else
            InputRadioButtonValoreMedio.Checked = True
        End If

        ' A processing type outside these four cases leaves every processing radio button as the
        ' designer set it.
        Select Case _ParametroSel.TipoElaborazione
            Case ClassParametroGeotecnico.EnumTipoElaborazione.Elab3Sigma
                InputRadioButton3Sigma.Checked = True
            Case ClassParametroGeotecnico.EnumTipoElaborazione.ElabLog
                InputRadioButtonLogaritmo.Checked = True
            Case ClassParametroGeotecnico.EnumTipoElaborazione.ElabStandard
                InputRadioButtonNormale.Checked = True
            Case ClassParametroGeotecnico.EnumTipoElaborazione.ElabStudent
                InputRadioButtonStudent.Checked = True
        End Select

        InputCheckBoxtangente.Checked = _ParametroSel.DistrTangente

        InputCheckBoxCovManuale.Checked = _ParametroSel.CovManuale
        ' The COV box is filled and enabled only for a manual COV; otherwise it keeps its designer
        ' state.
        If _ParametroSel.CovManuale Then
            InputTextBoxCOV.Text = _ParametroSel.COV.ToString(IGEO_FORMAT_EL1)
            InputTextBoxCOV.Enabled = True
        End If
        ComboBox1.SelectedIndex = 0
        ' Carica le misure all'interno delle tabelle
        _ParametroSel.ToGrid(C1FlexGridMisure)
        _ParametroSel.ReportToGrid(C1FlexGridRisultati)

        ' Disegna il grafico
        If _ParametroSel.Misure.Count = 1 Then
            DrawChart(C1Chart1, vastop, vasbottom, Color.Blue, C1.Win.C1Chart.LinePatternEnum.Solid, ClassTranslate.Translate.Lr(5065, IGEO_UNIT_MECH), strDistrCumulativa, True, C1.Win.C1Chart.SymbolShapeEnum.None, False, "", "")
        Else
            Disegna()
        End If

        ' If the control is disabled when this line runs, the title is replaced with a translated
        ' label.
        If Not Me.Enabled Then
            LabelTitolo.Text = ClassTranslate.Translate.Lr(5066, GRAPH_LEGENDA_ZONA_ICE)
        End If
        Me.BackColor = ColorTranslator.FromHtml(IGEO_COLOR_WINDOWS)

        ' Any percentile type other than 5% selects the 95% option, so exactly one of the two is
        ' checked.
        If _ParametroSel.TipoPercentile = ClassParametroGeotecnico.EnumPercentile.Percentile05 Then
            InputRadioButtonPercentile05.Checked = True
            InputRadioButtonPercentile95.Checked = False
        Else
            InputRadioButtonPercentile05.Checked = False
            InputRadioButtonPercentile95.Checked = True
        End If
        C1SuperTooltip1.AutomaticDelay = 0
        C1SuperTooltip1.AutoPopDelay = 5
        C1SuperTooltip1.IsBalloon = False

        ' The combo box is rebuilt with two translated entries and the first is selected again,
        ' which replaces the earlier selection.
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add(ClassTranslate.Translate.Lr(5203, IGEO_VAL_CAR))
        ComboBox1.Items.Add(ClassTranslate.Translate.Lr(5204, IGEO_POPULATION_VALUE))
        ComboBox1.SelectedIndex = 0
        ClassTranslate.Translate.translateContextMenu(C1ContextMenu1)
        ClassTranslate.Translate.translateContextMenu(C1ContextMenu2)
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The percentile and depth texts are assigned after translateControls, so these values are
    ''' what remain on those controls.
    ''' </summary>
    Private Sub ControlParametro_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.SuspendLayout()
        Label2.BackColor = Color.Transparent
        ClassTranslate.Translate.translateControls(Me.Controls)
        InputRadioButtonPercentile05.Text = ClassTranslate.Translate.Lr(5059, PERCENTILE_05)
        InputRadioButtonPercentile95.Text = ClassTranslate.Translate.Lr(5063, PERCENTILE_95)
        Label2.Text = ClassTranslate.Translate.Lr(300, IGEO_Z) + IGEO_VERTICAL_BAR
        Me.ResumeLayout()
    End Sub
End Class
