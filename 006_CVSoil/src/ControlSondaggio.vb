' Shows and edits a local copy of a ClassSondaggio, taken from the project by Id, in a FlexGrid
' with one row per layer and a ControlParametro in the right split panel for the parameter picked
' from the grid. Grid edits, cell buttons and layer deletion change only the copy and set
' _FileModificato. ChiediSalvataggio later asks the parameter panel to save into the copy and
' writes copies of it back over the project entries with the same Id. ToGrid rebuilds the whole
' grid from the copy and runs after construction, after deletion and on reformat. Layer 0 is a
' template: it is not shown, grid row N is layer N, new layers are cloned from it, and its
' selected parameters set the grid columns. The code reads the right panel at Controls(0), so that
' panel is kept to one ControlParametro.
Imports C1.Win.FlexGrid

Public Class ControlSondaggio

    ''' <summary>
    ''' Set by every grid edit and cell button click and by nothing else here. ChiediSalvataggio
    ''' acts only while it is True and clears it on a Yes or No answer.
    ''' </summary>
    Private _FileModificato As Boolean
    ''' <summary>
    ''' All editing works on this copy, so the project does not change until ChiediSalvataggio
    ''' writes copies back.
    ''' </summary>
    Friend _SondaggioSel As ClassSondaggio 'Copia Locale


    ''' <summary>
    ''' Looks for the ClassSondaggio with a matching Id in every zone of the project and keeps a
    ''' copy of it. ToGrid needs a match, because it reads _SondaggioSel right away.
    ''' </summary>
    Public Sub New(ByVal Sondaggio As ClassSondaggio)
        Call InitializeComponent()

        SuspendLayout()
        Geostru.Translation.ClassTranslate.Translate.translateControls(Me.Controls)

        Dim prj = Progetto
        Dim ultimo = prj.Zone.Count - 1
        For xZona = 0 To ultimo
            For xSondaggio = 0 To prj.Zone(xZona).Sondaggi.Count - 1
                If prj.Zone(xZona).Sondaggi(xSondaggio).Id = Sondaggio.Id Then
                    _SondaggioSel = prj.Zone(xZona).Sondaggi(xSondaggio).Copy()
                    ' Exit For leaves only the inner loop, so later zones are still searched and a
                    ' later match replaces an earlier copy.
                    Exit For
                End If
            Next
        Next
        prj = Nothing
        ' The grid is built before the ID of the first template parameter is reset on the next
        ' line.
        Call ToGrid()
        _SondaggioSel.Stratigrafia(0).Parametri(0).ID = 0 'Ripristina l'ID originale ha creato la copia

        ' The first panel shows the template's first parameter and is disabled. It acts as a
        ' placeholder until a parameter cell button puts in a live panel.
        Dim pgc As New ControlParametro(_SondaggioSel.Stratigrafia(0).Parametri(0), _SondaggioSel)

        pgc.Dock = DockStyle.Fill
        pgc.Enabled = False
        pgc.LabelTitolo.Text = Geostru.Translation.ClassTranslate.Translate.Lr(5102, "")

        With C1FlexGridStratigrafia
            .Styles.EmptyArea.BackColor = System.Drawing.ColorTranslator.FromHtml("AliceBlue")
        End With

        ' This is the only child of Panel2. Later code reads it as Controls(0).
        SplitContainer1.Panel2.Controls.Add(pgc)

        'MOUSE MOVE *************************
        'CHANGE THESE PROPS ELIMINATES ANNOYING TOOLTIP FLICKERING
        C1SuperTooltip1.AutomaticDelay = 0
        C1SuperTooltip1.AutoPopDelay = Int32.MaxValue
        C1SuperTooltip1.IsBalloon = False

        'BUTTON LINK TRANSLATIONS
        C1CommandLink1.Text = Geostru.Translation.ClassTranslate.Translate.Lr(CInt(Val(C1CommandLink1.Text)))
        C1CommandLink1.ToolTipText = Geostru.Translation.ClassTranslate.Translate.Lr(CInt(Val(C1CommandLink1.ToolTipText)))
        C1Command1.Text = Geostru.Translation.ClassTranslate.Translate.Lr(CInt(Val(C1Command1.Text)))
        C1Command1.ToolTipText = Geostru.Translation.ClassTranslate.Translate.Lr(CInt(Val(C1Command1.ToolTipText)))

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Does nothing in DEMO or TRIAL versions or when nothing was edited. A forced save or
    ''' AccettaModificheAutomatiche skips the confirmation dialog. Any answer other than Yes or No
    ''' leaves _FileModificato True, so the next call asks again.
    ''' </summary>
    Public Sub ChiediSalvataggio(Optional ByVal ForzaSalavatggio As Boolean = False)
        If Not (ClassRegistrazione.VersioneGPA_WP() = ClassRegistrazione.EVersion.DEMO Or ClassRegistrazione.VersioneGPA_WP() = ClassRegistrazione.EVersion.TRIAL) Then
            If _FileModificato Then
                Dim Risposta As DialogResult
                If ForzaSalavatggio Then
                    Risposta = DialogResult.Yes
                Else
                    If Module_PreClickOnce.AccettaModificheAutomatiche Then
                        Risposta = DialogResult.Yes
                    Else
                        Using D As New DialogConfirm
                            Risposta = D.ShowDialog()
                        End Using
                    End If
                End If

                If Risposta = DialogResult.Yes Then
                    ' The parameter panel saves its pending edits into _SondaggioSel before the
                    ' copy is made; copying first would lose them.
                    CType(SplitContainer1.Panel2.Controls(0), ControlParametro).ChiediSalvataggio(_SondaggioSel, True)
                    Dim prj = Progetto
                    Dim ultimo = prj.Zone.Count - 1
                    For xZona = 0 To ultimo
                        For xSondaggio = 0 To prj.Zone(xZona).Sondaggi.Count - 1
                            If prj.Zone(xZona).Sondaggi(xSondaggio).Id = _SondaggioSel.Id Then
                                ' The loop does not stop at the first match, so every entry with
                                ' this Id is replaced, each by its own copy. The project therefore
                                ' never holds the control's working object.
                                prj.Zone(xZona).Sondaggi(xSondaggio) = _SondaggioSel.Copy()
                            End If
                        Next
                    Next
                    prj = Nothing
                    _FileModificato = False
                    ' Marks the project itself as modified, so its own save logic sees the change.
                    Progetto.FileModificato = True
                ElseIf Risposta = DialogResult.No Then
                    ' A No answer only drops the flag. The edits stay in _SondaggioSel and reach
                    ' the project if a later save is accepted.
                    _FileModificato = False
                End If
            End If
        End If
    End Sub

    Private Sub GrigliaStratigrafia_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                AggiornaDimensione()

        End Select
    End Sub

    Private Sub GrigliaStratigrafia_KeyPress(ByVal sender As Object,
                                             ByVal e As KeyPressEventArgs)
    End Sub

    Private Sub GrigliaStratigrafia_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub GrigliaStratigrafia_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Sub AggiornaDimensione()
    End Sub

    Private Sub GrigliaStratigrafia_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
    End Sub

    Private Sub GrigliaStratigrafia_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub ControlSondaggio_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub C1ContextMenu1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
    End Sub

    Private Sub C1FlexGridStratigrafia_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles C1FlexGridStratigrafia.AfterEdit
        With C1FlexGridStratigrafia
            ' Row 0 is the header and layer 0 is the hidden template, so grid row N maps straight
            ' to Stratigrafia(N).
            Dim NumeroStrato As Integer = e.Row
            ' Only edits in the thickness, name or colour column can append a layer. A row at
            ' most one past the last layer adds one layer, and rows further down are blanked.
            ' Example: with layers 1 to 3, an edit in row 4 creates layer 4 and an edit in row 5
            ' is cleared.
            If e.Col = 1 Or e.Col = .Cols.Count - 2 Or e.Col = .Cols.Count - 1 Then
                If e.Row > UBound(_SondaggioSel.Stratigrafia) + 1 Then
                    .Item(e.Row, e.Col) = ""
                    Exit Sub
                End If
                If NumeroStrato > UBound(_SondaggioSel.Stratigrafia) Then
                    ' Grows the array by one slot. The new layer is cloned from template layer 0,
                    ' then it and each of its parameters get fresh IDs from the project, so none
                    ' share layer 0's IDs.
                    ReDim Preserve _SondaggioSel.Stratigrafia(NumeroStrato)
                    _SondaggioSel.Stratigrafia(NumeroStrato) = _SondaggioSel.Stratigrafia(0).Copy()
                    For xParam = 0 To _SondaggioSel.Stratigrafia(NumeroStrato).Parametri.Count - 1
                        _SondaggioSel.Stratigrafia(NumeroStrato).Parametri(xParam).ID = CLng(Progetto.NextID())
                    Next
                    _SondaggioSel.Stratigrafia(NumeroStrato).ID = CLng(Progetto.NextID())
                End If
                ' Numbers the row in column 0, which also fills the number column for a row just
                ' turned into a layer.
                .Item(NumeroStrato, 0) = CStr(NumeroStrato)
            End If
            ' Column 1 holds thickness, parsed with ClassPub.Valr and stored as Single. The colour
            ' column can create a layer above but sets no value here.
            If e.Col = 1 Then
                'Spessore
                _SondaggioSel.Stratigrafia(NumeroStrato).Spessore = CSng(ClassPub.Valr(.Item(e.Row, e.Col).ToString()))
            End If
            If e.Col = .Cols.Count - 2 Then
                'Nome strato
                _SondaggioSel.Stratigrafia(NumeroStrato).Nome = .Item(e.Row, e.Col).ToString()
            End If
        End With
        ' Set for any edited column, but not when the edit was blanked by the early Exit Sub.
        _FileModificato = True
    End Sub

    Private Sub C1FlexGridStratigrafia_CellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs) _
        Handles C1FlexGridStratigrafia.CellButtonClick
        Dim NumeroStrato As Integer = e.Row
        ' Parameter cells map to the Nth selected parameter, with N = column - 1. Example: with
        ' parameters 0, 2 and 5 selected, column 3 gives ColonnaScelta 2; the counter reaches 2 at
        ' parameter 2, so that parameter opens. If the count is never reached, NumeroParametro
        ' keeps column - 2.
        If e.Col > 1 And e.Col < C1FlexGridStratigrafia.Cols.Count - 1 Then
            If NumeroStrato <= UBound(_SondaggioSel.Stratigrafia) Then
                Dim NumeroParametro As Integer = e.Col - 2
                Dim ColonnaScelta As Integer = e.Col - 1
                Dim Contatore As Integer = 0
                For xParam = 0 To _SondaggioSel.Stratigrafia(NumeroStrato).Parametri.Count - 1
                    If _SondaggioSel.Stratigrafia(NumeroStrato).Parametri(xParam).Selected Then
                        Contatore += 1
                        If Contatore = ColonnaScelta Then
                            NumeroParametro = xParam
                            Exit For
                        End If
                    End If
                Next
                If SplitContainer1.Panel2.Controls.Count > 0 Then
                    ' The open panel saves into the copy before it is replaced, so switching
                    ' parameters keeps its edits.
                    CType(SplitContainer1.Panel2.Controls(0), ControlParametro).ChiediSalvataggio(_SondaggioSel, False)
                End If
                Dim pgc As New ControlParametro(_SondaggioSel.Stratigrafia(NumeroStrato).Parametri(NumeroParametro), _SondaggioSel)
                ' The old panel is disposed before the new one is added, so Panel2 still has
                ' exactly one child at index 0.
                SplitContainer1.Panel2.Controls(0).Dispose()
                pgc.Dock = DockStyle.Fill
                SplitContainer1.Panel2.Controls.Add(pgc)
                My.Forms.MDIParent1.HelpProvider1.SetHelpNavigator(pgc, HelpNavigator.KeywordIndex)
                My.Forms.MDIParent1.HelpProvider1.SetHelpKeyword(pgc, Geostru.Translation.ClassTranslate.Translate.Lr(1722, ""))
            End If
        ElseIf e.Col = C1FlexGridStratigrafia.Cols.Count - 1 AndAlso NumeroStrato <= UBound(_SondaggioSel.Stratigrafia) Then
            Dim DialogColore As New DialogColoreRetino(_SondaggioSel.Stratigrafia(e.Row).colore, _SondaggioSel.Stratigrafia(e.Row).Retino.FileName)
            If DialogColore.ShowDialog() = DialogResult.OK Then
                ' TipoScelta 0 means a plain colour: the hatch file name and bytes are cleared,
                ' and the cell gets a style named from its row and column, with no image.
                If DialogColore.TipoScelta = 0 Then
                    _SondaggioSel.Stratigrafia(e.Row).colore = DialogColore.ColoreSelezionato
                    _SondaggioSel.Stratigrafia(e.Row).Retino.FileName = ""
                    _SondaggioSel.Stratigrafia(e.Row).Retino.BinaryFile = New Byte(0) {}
                    Dim StyleColore As CellStyle = C1FlexGridStratigrafia.Styles("" & CStr(e.Row) & CStr(e.Col))
                    If StyleColore Is Nothing Then
                        StyleColore = C1FlexGridStratigrafia.Styles.Add("" & CStr(e.Row) & CStr(e.Col))
                    End If
                    ' The colour is stored as a number and converted to Integer as an ARGB value.
                    StyleColore.BackColor = System.Drawing.Color.FromArgb(CInt(_SondaggioSel.Stratigrafia(e.Row).colore))
                    Dim CellFor = C1FlexGridStratigrafia.GetCellRange(e.Row, e.Col, e.Row, e.Col)
                    CellFor.Image = Nothing
                    CellFor.Style = StyleColore
                Else
                    ' Any other choice shows the dialog's image in the cell and stores its file
                    ' name. The layer colour is kept.
                    Dim CellFor = C1FlexGridStratigrafia.GetCellRange(e.Row, e.Col, e.Row, e.Col)
                    CellFor.Image = DialogColore.GetImage()
                    _SondaggioSel.Stratigrafia(e.Row).Retino.FileName = DialogColore.GetFileName()
                End If
            End If
        End If
        ' Set even when the dialog was cancelled or the click was outside the handled columns.
        _FileModificato = True
    End Sub

    Private Sub C1FlexGridStratigrafia_MouseEnterCell(ByVal sender As Object, ByVal e As RowColEventArgs) _
        Handles C1FlexGridStratigrafia.MouseEnterCell
        Dim UltimoStrato As Integer = _SondaggioSel.Stratigrafia.Count() - 1
        ' Only layer rows and parameter columns (2 to Count-3) show a summary. Any other cell
        ' clears the panel's summary label. The column-to-parameter mapping is the same as in
        ' CellButtonClick.
        If e.Row <= UltimoStrato And e.Row > 0 And e.Col >= 2 And e.Col < C1FlexGridStratigrafia.Cols.Count - 2 Then
            Dim NumeroParametro As Integer = e.Col - 2
            Dim ColonnaScelta As Integer = e.Col - 1
            Dim Contatore As Integer = 0
            For xParam = 0 To _SondaggioSel.Stratigrafia(e.Row).Parametri.Count - 1
                If _SondaggioSel.Stratigrafia(e.Row).Parametri(xParam).Selected Then
                    Contatore += 1
                    If Contatore = ColonnaScelta Then
                        NumeroParametro = xParam
                        Exit For
                    End If
                End If
            Next
            Dim Parametro As ClassParametroGeotecnico = _SondaggioSel.Stratigrafia(e.Row).Parametri(NumeroParametro)
            If Parametro Is Nothing Then Exit Sub

            Dim Testo As String = ""
            ' If the hovered parameter is the one already open in the panel, a fixed translated
            ' message replaces the summary.
            If CType(SplitContainer1.Panel2.Controls(0), ControlParametro)._ParametroSel.ID = Parametro.ID Then
                Testo = Geostru.Translation.ClassTranslate.Translate.Lr(5096, "")
            Else
                ' The measure count is Count - 1 because measures are read from index 1, as ToGrid
                ' does.
                Testo = Parametro.Name & "" & Parametro.Symbol & "" &
                        Geostru.Translation.ClassTranslate.Translate.Lr(5097, "") & "" & (Parametro.Misure.Count() - 1).ToString() & "" &
                        Geostru.Translation.ClassTranslate.Translate.Lr(5098, "") & "" & Parametro.GetTipoElaborazioneName() & "" &
                        Geostru.Translation.ClassTranslate.Translate.Lr(5099, "") & "" & Parametro.GetTipoRisultatoName() & "" &
                        Geostru.Translation.ClassTranslate.Translate.Lr(5100, "") & "" & Parametro.ValoreCaratteristico.ToString("")
                ' A negative characteristic value gets an extra translated note added.
                If Parametro.ValoreCaratteristico < 0 Then
                    Testo = Testo & "" & Geostru.Translation.ClassTranslate.Translate.Lr(5101, "")
                End If
            End If

            ' TryCast leaves the label alone if the panel child is not a ControlParametro.
            Dim PannelloParametro = TryCast(SplitContainer1.Panel2.Controls(0), ControlParametro)
            If PannelloParametro IsNot Nothing Then
                PannelloParametro.LabelRiepilogo.Text = Testo
            End If
        Else
            Dim PannelloParametro = TryCast(SplitContainer1.Panel2.Controls(0), ControlParametro)
            If PannelloParametro IsNot Nothing Then
                PannelloParametro.LabelRiepilogo.Text = ""
            End If
        End If
    End Sub

    Private Sub C1FlexGridStratigrafia_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles _
        C1FlexGridStratigrafia.MouseLeave
        ' Clears the summary when the pointer leaves the grid, so no stale text stays.
        Dim PannelloParametro = TryCast(SplitContainer1.Panel2.Controls(0), ControlParametro)
        If PannelloParametro IsNot Nothing Then
            PannelloParametro.LabelRiepilogo.Text = ""
        End If
    End Sub

    Private Sub ControlSondaggio_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Empties the right panel when this control is disposed.
        SplitContainer1.Panel2.Controls.Clear()
    End Sub

    Private Sub C1FlexGridStratigrafia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles C1FlexGridStratigrafia.Click

    End Sub

    Private Sub C1FlexGridStratigrafia_KeyPress(ByVal sender As Object,
                                                ByVal e As KeyPressEventArgs) Handles _
        C1FlexGridStratigrafia.KeyPress
    End Sub

    Private Sub C1FlexGridStratigrafia_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        C1FlexGridStratigrafia.KeyDown
        Select Case e.KeyCode
        End Select
    End Sub

    Private Sub C1Command1_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles C1Command1.Click
        ' Deletes the layer at the grid's current row (row N is layer N). The grid is then
        ' rebuilt, since the remaining layers move up one row.
        _SondaggioSel.EliminaStrato(C1FlexGridStratigrafia.Row)
        Call ToGrid()
    End Sub

    Private Sub C1FlexGridStratigrafia_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles C1FlexGridStratigrafia.BeforeEdit
    End Sub


#Region "Funzioni Tabella"
    ''' <summary>
    ''' Rebuilds the grid, for example after CifreDecimali changes, then asks the parameter panel to
    ''' reformat itself.
    ''' </summary>
    Public Sub ReformatString()
        Call ToGrid()
        CType(SplitContainer1.Panel2.Controls(0), ControlParametro).ReformatString()
    End Sub

    ''' <summary>
    ''' Lays out columns as: 0 number, 1 thickness, one per selected template parameter, then name,
    ''' then colour. Example: 3 selected parameters give 3+3+1 = 7 columns, with names in column 5
    ''' and colour in column 6.
    ''' </summary>
    Public Sub ToGrid()
        Dim strFormato As String = "0.00"
        ' Example: CifreDecimali = 2 gives "0.0000", and 0 or less gives "0".
        If ClassOpzioniProgetto.Istanza.CifreDecimali > 0 Then
            For qq As Integer = 1 To ClassOpzioniProgetto.Istanza.CifreDecimali
                strFormato &= "0"
            Next
        Else
            strFormato = "0"
        End If

        Dim TotaleParametriSelezionati As Integer = 0

        ' Only layer 0's Selected flags set the column count. Row filling uses each layer's own
        ' flags, which match as long as layers are clones of the template.
        For e = 0 To _SondaggioSel.Stratigrafia(0).Parametri.Count - 1
            If _SondaggioSel.Stratigrafia(0).Parametri(e).Selected Then
                TotaleParametriSelezionati += 1
            End If
        Next

        With C1FlexGridStratigrafia
            .Cols.Count = TotaleParametriSelezionati + 3      'ID STRATO, SPESSORE, NOME STRATO
            ' At least 16 rows are kept, and more if the layers need them. Example: UBound 20
            ' gives 21 rows (header plus layers 1 to 20).
            .Rows.Count = 16
            .Clear(ClearFlags.All)
            If .Rows.Count < UBound(_SondaggioSel.Stratigrafia) + 1 Then .Rows.Count = UBound(_SondaggioSel.Stratigrafia) + 1

            .Cols.Count += 1
            Dim StyleFissoSX As C1.Win.FlexGrid.CellStyle
            StyleFissoSX = .Styles.Add("FissoSX")
            StyleFissoSX.TextAlign = TextAlignEnum.CenterTop
            StyleFissoSX.WordWrap = True

            'Titolo Id Strato
            .Item(0, 0) = ""
            .Cols(0).StyleFixed = StyleFissoSX

            .Item(0, 1) = Geostru.Translation.ClassTranslate.Translate.Lr(2563, "") & ""
            .Cols(1).StyleFixed = StyleFissoSX

            Dim StyleUnitaMisura As C1.Win.FlexGrid.CellStyle
            StyleUnitaMisura = .Styles.Add("UnitaMisura")
            StyleUnitaMisura.TextAlign = TextAlignEnum.RightCenter

            'Imposta Titoli
            Dim NumeroColonnaScel As Integer = 1 'Escluse ID e STRATO, BST, SPESSORE
            ' The counter starts at 1, so the first selected parameter fills column 2.
            For NumeroParametro = 0 To _SondaggioSel.Stratigrafia(0).Parametri.Count - 1
                If _SondaggioSel.Stratigrafia(0).Parametri(NumeroParametro).Selected Then
                    NumeroColonnaScel += 1
                    .Cols(NumeroColonnaScel).StyleFixed = StyleFissoSX
                    .Cols(NumeroColonnaScel).Style = StyleUnitaMisura
                    .Cols(NumeroColonnaScel).ComboList = ""
                    .Item(0, NumeroColonnaScel) = _SondaggioSel.Stratigrafia(0).Parametri(NumeroParametro).Name & vbCrLf _
                          & _SondaggioSel.Stratigrafia(0).Parametri(NumeroParametro).UnitMeasure & ""
                    .Cols(NumeroColonnaScel).Format = strFormato
                End If

            Next

            ' Column Count-2 is the layer name and Count-1 is the colour or hatch column, because
            ' of the extra column added above.
            .Item(0, .Cols.Count - 2) = Geostru.Translation.ClassTranslate.Translate.Lr(2715, "")

            'TITOLO UNITA DI MISURA
            .Cols(.Cols.Count - 2).StyleFixed = StyleFissoSX

            .Item(0, .Cols.Count - 1) = Geostru.Translation.ClassTranslate.Translate.Lr(370, "") & vbCrLf &
                                        " " & vbCrLf &
                                        Geostru.Translation.ClassTranslate.Translate.Lr(5095, "")

            .Cols(.Cols.Count - 1).StyleFixed = StyleFissoSX
            .Cols(.Cols.Count - 1).ComboList = ""

            'Imposto altezza Riga Titoli
            .Rows(0).Height = 45

            ' Lets the grid size itself to its content after the header row height is set.
            .AutoResize = True

            ' Rows run from 1 to UBound, so template layer 0 is never shown. If only the template
            ' exists, no rows are filled.
            Dim NumeroStratr As Integer = UBound(_SondaggioSel.Stratigrafia)

            For NumeroRiga = 1 To NumeroStratr
                .Item(NumeroRiga, 0) = CStr(NumeroRiga)
                ' Thickness uses a fixed "0.0###" format, not the project's decimal setting.
                .Item(NumeroRiga, 1) = (_SondaggioSel.Stratigrafia(NumeroRiga).Spessore).ToString("0.0###")
                NumeroColonnaScel = 1 'Escluse ID e STRATO, BST, SPESSORE
                For ParamNumer = 0 To _SondaggioSel.Stratigrafia(NumeroRiga).Parametri.Count - 1
                    If _SondaggioSel.Stratigrafia(NumeroRiga).Parametri(ParamNumer).Selected Then
                        NumeroColonnaScel += 1
                        Dim valore As Single = CSng(_SondaggioSel.Stratigrafia(NumeroRiga).Parametri(ParamNumer).ValoreCaratteristico)
                        ' Measures start at index 1. Example: with UBound 3 and a characteristic
                        ' value of 12.5, the cell shows 12.5. With UBound 3 and a value of 0 it
                        ' shows "*****". With UBound 1 it shows Misure(1), and with UBound 0 the
                        ' cell stays empty.
                        If UBound(_SondaggioSel.Stratigrafia(NumeroRiga).Parametri(ParamNumer).Misure) > 1 AndAlso valore > 0 Then
                            .Item(NumeroRiga, NumeroColonnaScel) = valore
                        Else
                            If UBound(_SondaggioSel.Stratigrafia(NumeroRiga).Parametri(ParamNumer).Misure) = 1 Then
                                .Item(NumeroRiga, NumeroColonnaScel) =
                                    _SondaggioSel.Stratigrafia(NumeroRiga).Parametri(ParamNumer).Misure(1)
                            ElseIf UBound(_SondaggioSel.Stratigrafia(NumeroRiga).Parametri(ParamNumer).Misure) > 1 AndAlso valore <= 0 Then
                                .Item(NumeroRiga, NumeroColonnaScel) = "*****"
                            End If
                        End If
                    End If
                Next ParamNumer

                'Nome Strato
                .Item(NumeroRiga, .Cols.Count - 2) = _SondaggioSel.Stratigrafia(NumeroRiga).Nome

                Dim StyleColore As C1.Win.FlexGrid.CellStyle

                ' One style per row, named from the row and column, is reused on later rebuilds
                ' instead of being added again.
                StyleColore = .Styles("StyleColorR" & CStr(NumeroRiga) & CStr(.Cols.Count - 1))
                If StyleColore Is Nothing Then
                    StyleColore = .Styles.Add("StyleColorR" & CStr(NumeroRiga) & CStr(.Cols.Count - 1))
                End If
                StyleColore.BackColor = System.Drawing.Color.FromArgb(CInt(_SondaggioSel.Stratigrafia(NumeroRiga).colore))

                ' If the hatch file exists, the bitmap is cloned for the cell and the original is
                ' disposed, which releases the file. Otherwise the cell shows the layer colour
                ' with no image.
                If System.IO.File.Exists(_SondaggioSel.Stratigrafia(NumeroRiga).Retino.FileName) Then
                    Dim CellFor = .GetCellRange(NumeroRiga, .Cols.Count - 1, NumeroRiga, .Cols.Count - 1)
                    Dim b As New Bitmap(_SondaggioSel.Stratigrafia(NumeroRiga).Retino.FileName)
                    CellFor.Image = CType(b.Clone(), Image)
                    b.Dispose()
                Else
                    Dim CellFor = .GetCellRange(NumeroRiga, .Cols.Count - 1, NumeroRiga, .Cols.Count - 1)
                    CellFor.Style = StyleColore
                    CellFor.Image = Nothing
                End If
            Next NumeroRiga

        End With
    End Sub

#End Region

End Class
