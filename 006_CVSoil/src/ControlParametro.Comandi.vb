' Implements the command and event handlers of the parameter editor: saving or discarding the
' edited parameter, choosing the calculation and result type, pasting and importing measurements,
' selecting and copying grids, and exporting the chart image. Every handler works on the shared
' _ParametroSel object and writes the user's choices straight into it. Paste and import change its
' Misure array and redraw the measurement grid. ChiediSalvataggio finds the same parameter in the
' survey's stratigraphy by ID. It then either stores a copy of _ParametroSel there or restores the
' survey's grid cell from the stored values, and finally clears _FileModificato.
Imports C1.Win.C1Chart
Imports C1.Win.Command
Imports C1.Win.FlexGrid
Imports C1.Win.InputPanel
Imports C1.Win.Ribbon
Imports Geostru.Report
Imports Geostru.Translation

Partial Public Class ControlParametro
  Inherits System.Windows.Forms.UserControl

  Public Sub ChiediSalvataggio(ByRef SondaggioS As ClassSondaggio, Optional ForzaSalvataggio As Boolean = False)

    ' The demo version and a disabled control return before anything is written, and
    ' _FileModificato is left unchanged.
    If (ClassRegistrazione.VersioneGPA_WP = ClassRegistrazione.EVersion.DEMO) Then Exit Sub
    If Me.Enabled = False Then Exit Sub

    ' When nothing forces a save and the file is not modified, Risposta keeps its default value
    ' DialogResult.None, so the discard branch below runs and the grid cell is redrawn from the
    ' stored parameter.
    Dim Risposta As DialogResult
    If (ForzaSalvataggio) Then
      Risposta = DialogResult.Yes
    ElseIf (AccettaModificheAutomatiche) Then
      Risposta = DialogResult.Yes
    ElseIf _FileModificato Then
      Dim D As New DialogConfirm

      Risposta = D.ShowDialog()
      D.Dispose()
    End If

    ' ColPar starts at 1 because column 0 of the stratigraphy grid is not a parameter column; the
    ' count of selected parameters up to the match is added to it.
    Dim ColPar As Integer = 1

    Dim IndiceParametro As Integer
    Dim IndiceStrato As Integer = 0
    Dim IndiceStratoSel As Integer = 0
    Dim ColSelezionata As Integer = 0

    ' For each stratum, ColSelezionata counts the selected parameters scanned so far, including
    ' the current one. Example: the selected flags are T,F,T,T and the ID matches at r=2;
    ' ColSelezionata is then 2, so ColPar becomes 3. When several strata match, the indices of the
    ' last one are kept.
    For w As Integer = 1 To UBound(SondaggioS.Stratigrafia, 1)
      ColSelezionata = 0
      For r As Integer = 0 To SondaggioS.Stratigrafia(w).Parametri.Count - 1
        If SondaggioS.Stratigrafia(w).Parametri(r).Selected Then
          ColSelezionata += 1
        End If
        If SondaggioS.Stratigrafia(w).Parametri(r).ID = _ParametroSel.ID Then
          IndiceStrato = w
          IndiceParametro = r
          IndiceStratoSel = w

          ColPar += ColSelezionata
        End If
      Next r
    Next w

    ' Processes pending window messages before the stratigraphy grid is written.
    System.Windows.Forms.Application.DoEvents()

    ' Discard path: the cell shows the survey's stored parameter, so any edits made in
    ' _ParametroSel are not reflected.
    If (Risposta <> DialogResult.Yes) Then

      Dim Griglia1 As C1.Win.FlexGrid.C1FlexGrid = DirectCast(OpenedControl, ControlSondaggio).C1FlexGridStratigrafia
      ' An upper bound above 0 means at least one measurement exists at index 1 or later. A
      ' positive characteristic value is shown first. Otherwise a lone measurement (Count = 2,
      ' meaning indices 0 and 1) is shown, and any other count shows "-".
      If (UBound(SondaggioS.Stratigrafia(IndiceStrato).Parametri(IndiceParametro).Misure, 1) > 0) Then
        If SondaggioS.Stratigrafia(IndiceStrato).Parametri(IndiceParametro).ValoreCaratteristico > 0.0 Then
          Griglia1(IndiceStratoSel, ColPar) = SondaggioS.Stratigrafia(IndiceStrato).Parametri(IndiceParametro).ValoreCaratteristico
        Else
          If (SondaggioS.Stratigrafia(IndiceStrato).Parametri(IndiceParametro).Misure.Count = 2) Then
            Griglia1(IndiceStratoSel, ColPar) = SondaggioS.Stratigrafia(IndiceStrato).Parametri(IndiceParametro).Misure(1)
          Else
            Griglia1(IndiceStratoSel, ColPar) = "-"
          End If
        End If
      Else
        Griglia1(IndiceStratoSel, ColPar) = ""
      End If
      Griglia1 = Nothing
    Else

      ' Save path: the survey gets a copy of _ParametroSel, not the same object, and the grid cell
      ' is then refreshed from _ParametroSel.
      SondaggioS.Stratigrafia(IndiceStrato).Parametri(IndiceParametro) = _ParametroSel.Copy()

      Dim Griglia1 As C1.Win.FlexGrid.C1FlexGrid = DirectCast(OpenedControl, ControlSondaggio).C1FlexGridStratigrafia

      If (UBound(_ParametroSel.Misure, 1) > 0) Then
        If (_ParametroSel.ValoreCaratteristico > 0.0) Then
          Griglia1(IndiceStratoSel, ColPar) = _ParametroSel.ValoreCaratteristico
        Else
          Griglia1(IndiceStratoSel, ColPar) = "-"
        End If
        ' This check runs after the characteristic value has been written, so with exactly one
        ' measurement the cell shows that measurement even when the characteristic value is
        ' positive.
        If _ParametroSel.Misure.Count = 2 Then
          Griglia1(IndiceStratoSel, ColPar) = _ParametroSel.Misure(1)
        End If
      Else
        Griglia1(IndiceStratoSel, ColPar) = ""
      End If
      Griglia1 = Nothing
    End If
    ' Cleared in both branches, so the next call does not show the confirm dialog again until
    ' another edit sets the flag.
    _FileModificato = False

  End Sub

  ''' <summary>
  ''' Each of the four calculation radio buttons routes to SetTipoCalcolo. CheckedChanged fires on
  ''' both uncheck and check, so the state is rebuilt from all the buttons each time.
  ''' </summary>
  Private Sub SetTipoCalcolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputRadioButtonNormale.CheckedChanged
    SetTipoCalcolo()
  End Sub

  ''' <summary>
  ''' First resets the COV box to empty and disabled, then enables it showing the current COV only
  ''' when manual COV is checked. Next it maps the checked radio button to TipoElaborazione. 3 Sigma
  ''' also disables manual COV entirely, and Student forces ComboBox1 to index 0 and locks it.
  ''' </summary>
  Sub SetTipoCalcolo()

    InputTextBoxCOV.Enabled = False
    InputTextBoxCOV.Text = ""
    InputCheckBoxCovManuale.Enabled = True
    Select Case True
      Case InputCheckBoxCovManuale.Checked
        InputTextBoxCOV.Text = _ParametroSel.COV.ToString("0.###")
        InputTextBoxCOV.Enabled = True
    End Select

    If Not _ParametroSel Is Nothing Then
      With _ParametroSel
        If InputRadioButtonNormale.Checked Then
          .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabStandard
        End If
        If InputRadioButtonLogaritmo.Checked Then
          .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabLog
        End If
        If InputRadioButtonStudent.Checked Then
          .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabStudent
        End If
        If InputRadioButton3Sigma.Checked Then
          .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.Elab3Sigma
          InputCheckBoxCovManuale.Enabled = False
          InputTextBoxCOV.Enabled = False
        End If

        ' The Student test reads the value just assigned, so ComboBox1 is unlocked again as soon
        ' as any other type is chosen.
        If .TipoElaborazione = ClassParametroGeotecnico.EnumTipoElaborazione.ElabStudent Then
          ComboBox1.SelectedIndex = 0
          ComboBox1.Enabled = False
        Else
          ComboBox1.Enabled = True
        End If

      End With
    End If
  End Sub


  Private Sub SetTipoCalcoloMedio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputRadioButtonLogaritmo.CheckedChanged
    SetTipoCalcolo()
  End Sub

  Private Sub SetTipoCalcoloStudent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputRadioButtonStudent.CheckedChanged
    SetTipoCalcolo()
  End Sub

  ''' <summary>
  ''' Stores the manual flag on the parameter and shows its COV with up to three decimals while
  ''' manual entry is on; unchecking empties and disables the box.
  ''' </summary>
  Private Sub InputCheckBoxCovManuale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputCheckBoxCovManuale.CheckedChanged

    InputTextBoxCOV.Text = ""
    InputTextBoxCOV.Enabled = False

    _ParametroSel.CovManuale = InputCheckBoxCovManuale.Checked

    Select Case True
      Case InputCheckBoxCovManuale.Checked
        InputTextBoxCOV.Text = _ParametroSel.COV.ToString("0.###")
        InputTextBoxCOV.Enabled = True
    End Select

  End Sub

  Private Sub SetTipoCalcoloIndeterminato(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputRadioButton3Sigma.CheckedChanged
    SetTipoCalcolo()
  End Sub


  Private Sub InputCheckBoxtangente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputCheckBoxtangente.CheckedChanged
    _ParametroSel.DistrTangente = InputCheckBoxtangente.Checked
  End Sub

  ''' <summary>
  ''' Resizing runs on Validated, when focus leaves the box, not on every keystroke; the TextChanged
  ''' handler below is empty.
  ''' </summary>
  Private Sub TextBoxNumeroMisure_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxNumeroMisure.Validated

    AggiornaDimensione()

  End Sub


  Private Sub InputRadioButtonValorePopolazione_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputRadioButtonValorePopolazione.CheckedChanged
    ' Result-type handlers return early when no parameter is loaded, because CheckedChanged can
    ' fire while the radio buttons are being initialised.
    If _ParametroSel Is Nothing Then Exit Sub
    _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EPopolazione
  End Sub

  Private Sub InputRadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles InputRadioButton1.CheckedChanged
    If (_ParametroSel Is Nothing) Then Exit Sub
    _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EMedia
  End Sub


  ''' <summary>
  ''' Selects from cell 0,0, so fixed header rows and columns are included. The measurement-grid
  ''' menu below starts at 1,1 and excludes them.
  ''' </summary>
  Private Sub SelezionaTutto1_Click(GrigliaMisure As C1.Win.FlexGrid.C1FlexGrid)
    With GrigliaMisure
      .Select(0, 0, .Rows.Count - 1, .Cols.Count - 1)
    End With
  End Sub

  Private Sub SelezionaTutto2_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuSelezionatutto.Click
    With C1FlexGridMisure
      .Select(1, 1, .Rows.Count - 1, .Cols.Count - 1)
    End With
  End Sub

  Private Sub Copia_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles mnuCopia.Click
    CopiaGriglia(C1FlexGridMisure)
  End Sub

  ''' <summary>
  ''' Inserts pasted values after the selected row, and stops without changes if the licence check
  ''' fails. Multi-line text splits into lines; otherwise it splits on tabs. Example: measurements
  ''' 1..4, RowSel 2, three pasted values give Ntot 7. Slots 1-2 keep the old values 1-2, slots 3-5
  ''' take the pasted ones, and slots 6-7 receive the old values 3-4. A RowSel of 0 or -1 puts the
  ''' pasted values before all the others.
  ''' </summary>
  Private Sub Incolla_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuIncolla.Click
    If VerificaLicenza(MDIParent1.NotifyIcon1, False, False) = False Then Exit Sub
    Dim s As String = Clipboard.GetText()
    s = s.Trim()
    Dim Sep As String = vbTab
    If s.Contains(vbLf) Then Sep = vbLf

    Dim Righe() As String = s.Split(Sep)

    Dim N As Integer = UBound(Righe) + 1

    Dim IndiceRigaVecchia As Integer = Math.Max(C1FlexGridMisure.RowSel, 0)
    ' The old values are copied out before the array is resized, because ReDim without Preserve
    ' clears it; index 0 of the new array is left at zero.
    Dim VecchieMisure(UBound(_ParametroSel.Misure, 1)) As Single
    For w As Integer = 0 To UBound(_ParametroSel.Misure, 1)
      VecchieMisure(w) = _ParametroSel.Misure(w)
    Next w
    Dim Ntot As Integer = UBound(_ParametroSel.Misure, 1) + N

    ReDim _ParametroSel.Misure(Ntot)
    Dim ind As Integer = 1
    Dim c As Integer
    If IndiceRigaVecchia > 0 Then
      For c = 1 To IndiceRigaVecchia
        _ParametroSel.Misure(ind) = VecchieMisure(c)
        ind += 1
      Next
    End If

    For w As Integer = 1 To N
      _ParametroSel.Misure(ind) = ClassPub.Valr(Righe(w - 1))
      ind += 1
    Next

    ' Inserimento della coda  
    For w As Integer = IndiceRigaVecchia + 1 To UBound(VecchieMisure)
      _ParametroSel.Misure(ind) = VecchieMisure(w)
      ind += 1
    Next

    ' Index 0 is not a measurement, so the count equals the upper bound. The grid gets one extra
    ' row for its header.
    TextBoxNumeroMisure.Text = UBound(_ParametroSel.Misure, 1)
    C1FlexGridMisure.Rows.Count = UBound(_ParametroSel.Misure, 1) + 1
    _ParametroSel.ToGrid(C1FlexGridMisure)

    ' Marks the parameter as modified so ChiediSalvataggio will ask before the edits are stored or
    ' dropped.
    _FileModificato = True
  End Sub

  ''' <summary>
  ''' Overload of the helper above with the same name; the menu version selects the whole results
  ''' grid, headers included.
  ''' </summary>
  Private Sub SelezionaTutto1_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuSelezionatutto2.Click
    SelezionaTutto1_Click(C1FlexGridRisultati)
  End Sub

  Private Sub Copia2_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles mnuCopia2.Click
    CopiaGriglia(C1FlexGridRisultati)
  End Sub

  Private Sub GestoreVuoto(ByVal sender As Object, ByVal e As System.EventArgs)
  End Sub

  Private Sub Panel6_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel6.Paint
  End Sub

  Sub MnuPrintPrev() Handles MnuPrintPreview.Click
    ' The chart image is cloned so the preview works on its own image object.
    Dim im As System.Drawing.Image = C1Chart1.GetImage().Clone()
    PreviewBitmap(im)
  End Sub


  Sub MnuSaveImmg() Handles MnuSaveAs.Click
    SaveBitmap(C1Chart1.GetImage)
  End Sub

  Public Sub MnuCopiaImmg() Handles MnuCopiaImmagine.Click
    ' The clipboard receives the chart rendered as JPEG.
    AppuntiBitmap(C1Chart1.GetImage(System.Drawing.Imaging.ImageFormat.Jpeg))
  End Sub

  Private Sub Grafico_Load(ByVal sender As Object, ByVal e As System.EventArgs)

  End Sub

  Private Sub SaveImgGraficodaMenuContestuale(ByVal sender As System.Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuSaveAs.Click

  End Sub

  Private Sub CopyImgGraficodaMenuContestuale(ByVal sender As System.Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuCopiaImmagine.Click

  End Sub

  Private Sub PrintPreviewGraficodaMenuContestuale(ByVal sender As System.Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuPrintPreview.Click

  End Sub

  ''' <summary>
  ''' Builds the tooltip from translated text pieces, each followed by a comma. It is shown 10 and
  ''' 35 pixels from the button's bounds origin, and MouseLeave hides it.
  ''' </summary>
  Private Sub InputRadioButton1_MouseEnter(sender As Object, e As EventArgs) Handles InputRadioButton1.MouseEnter

    Dim M As String = ""
    M = M & ClassTranslate.Translate().Lr(5070, "The mean of the values is calculated at the point of interest, which can be referred to as the mean value of population.") & ","
    M = M & ClassTranslate.Translate().Lr(5071, "It is further divided by a length of 3 times the grid thickness.") & ","
    M = M & ClassTranslate.Translate().Lr(5072, "The result obtained using this criterion provides a smooth representation of the parameter profile along the geotechnical modeling.") & ","
    M = M & ClassTranslate.Translate().Lr(5073, "") & ","
    Dim P As New Point(InputRadioButton1.Bounds.X + 10, InputRadioButton1.Bounds.Y + 35)
    C1SuperTooltip1.Show(M, Me, P)

  End Sub

  Private Sub InputRadioButton1_MouseLeave(sender As Object, e As EventArgs) Handles InputRadioButton1.MouseLeave
    C1SuperTooltip1.Hide(Me)
  End Sub
  Private Sub InputRadioButton3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles InputRadioButton1.SelectedIndexChanged

  End Sub

  ''' <summary>
  ''' Same tooltip scheme as the mean-value button, with text for the population option.
  ''' </summary>
  Private Sub InputRadioButtonValorePopolazione_MouseEnter(sender As Object, e As EventArgs) Handles InputRadioButtonValorePopolazione.MouseEnter

    Dim M As String = ""
    M = M & ClassTranslate.Translate().Lr(5074, "Applied when the number of elements is not pre-established.") & ","
    M = M & ClassTranslate.Translate().Lr(5075, "") & ","
    M = M & ClassTranslate.Translate().Lr(5076, "") & ","
    M = M & ClassTranslate.Translate().Lr(5077, "") & ","
    Dim P As New Point(InputRadioButtonValorePopolazione.Bounds.X + 10, InputRadioButtonValorePopolazione.Bounds.Y + 35)
    C1SuperTooltip1.Show(M, Me, P)

  End Sub

  Private Sub InputRadioButtonValorePopolazione_MouseLeave(sender As Object, e As EventArgs) Handles InputRadioButtonValorePopolazione.MouseLeave
    C1SuperTooltip1.Hide(Me)
  End Sub
  Private Sub InputRadioButtonValorePopolazione_SelectedIndexChanged(sender As Object, e As EventArgs) Handles InputRadioButtonValorePopolazione.SelectedIndexChanged

  End Sub


  ''' <summary>
  ''' Sets the mean-value result type; like the other result radios, it does nothing until a
  ''' parameter is loaded.
  ''' </summary>
  Private Sub InputRadioButtonValoreMedio_CheckedChanged(sender As Object, e As EventArgs) Handles InputRadioButtonValoreMedio.CheckedChanged

    If _ParametroSel Is Nothing Then Exit Sub
    _ParametroSel.TipoRisultato = ClassParametroGeotecnico.EnumTipoRisultato.EValoreMedio

  End Sub

  Private Sub InputRadioButtonValoreMedio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles InputRadioButtonValoreMedio.SelectedIndexChanged

  End Sub

  Private Sub C1InputPanel4_Click(sender As Object, e As EventArgs) Handles C1InputPanel4.Click

  End Sub

  ''' <summary>
  ''' Searches the project's zones for the one that contains the current survey, matched by Id, and
  ''' opens the data-selection dialog for that zone with the parameter's type, summary strata and
  ''' name.
  ''' </summary>
  Private Sub C1ButtonImportaMisure_Click(sender As Object, e As EventArgs) Handles C1ButtonImportaMisure.Click

    Dim Continua As Boolean = False

    For Each Zona As ClassZona In Progetto.Zone
      For Each Sondaggio As ClassSondaggio In Zona.Sondaggi
        If Sondaggio.Id = _Sondaggio.Id Then

          Dim SD As New DialogSelezionaDati(Zona, _ParametroSel.Type, _ParametroSel.IDStratiRiepilogo, _ParametroSel.Name)

          If SD.ShowDialog = DialogResult.OK Then
            Dim valori As Single() = SD.Valori


            ' The imported values fill the array from index 0, so its upper bound becomes the
            ' number of values minus 1. The summary strata chosen in the dialog are stored, and
            ' both the measurement grid and the results grid are redrawn.
            ReDim Preserve _ParametroSel.Misure(valori.Length - 1)
            For w As Integer = 0 To valori.Length - 1
              _ParametroSel.Misure(w) = valori(w)

            Next
            _ParametroSel.IDStratiRiepilogo = SD.IDStratiInRiepilogo
            _ParametroSel.ToGrid(C1FlexGridMisure)
            _ParametroSel.ReportToGrid(C1FlexGridRisultati)
          End If
          Continua = True
          Exit For
        End If
        If Continua Then Exit For
      Next
    Next


  End Sub

  Private Sub C1FlexGridMisure_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.FlexGrid.RowColEventArgs) Handles C1FlexGridMisure.BeforeEdit

  End Sub



  Private Sub TextBoxNumeroMisure_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNumeroMisure.TextChanged

  End Sub

  Private Sub Grafico_Load_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Chart1.Load

  End Sub
End Class
