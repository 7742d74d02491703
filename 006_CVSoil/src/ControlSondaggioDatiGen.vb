' Edits the general data of one survey (sondaggio) inside a user control. The constructor that
' takes a survey finds it by Id in the global project, keeps the result of Copy in _SondaggioSel,
' and loads its fields, combo choices and parameter checklist into the controls. Almost every edit
' handler only raises _FileModificato, and the map browser can show the coordinates and capture an
' image. Nothing returns to the project until ChiediSalvataggio runs. After a confirmation it
' writes the controls into _SondaggioSel, spreads layer 0 parameter selections to the other
' layers, replaces the matching project entry and refreshes its node in the MDIParent1 tree view.
Imports System.ComponentModel
Imports CVSoil.MyCheck
Imports Geostru.Translation
Imports System.Drawing.Imaging
Imports Geostru.WebBrowser
Public Class ControlSondaggioDatiGen
    ''' <summary>
    ''' Working survey for this control. It is assigned only by the Id lookup in the survey
    ''' constructor and is read by every load and save step, so it stays Nothing when no project
    ''' survey matches.
    ''' </summary>
    Private _SondaggioSel As ClassSondaggio

    'File modificato flag
    Private _FileModificato As Boolean



    Public Sub New()
        InitializeComponent()

        ClassTranslate.Translate.translateControls(Me.Controls)
        ' Each link's designer text and tooltip hold a number. Val reads it and Lr's result
        ' replaces the text, so these designer values must stay numeric, since Val of non-numeric
        ' text gives 0.
        C1CommandLink4.Text = ClassTranslate.Translate.Lr(Val(C1CommandLink4.Text), "")
        C1CommandLink4.ToolTipText = ClassTranslate.Translate.Lr(Val(C1CommandLink4.ToolTipText), "")
        C1CommandLink6.Text = ClassTranslate.Translate.Lr(Val(C1CommandLink6.Text), "")
        C1CommandLink6.ToolTipText = ClassTranslate.Translate.Lr(Val(C1CommandLink6.ToolTipText), "")
        C1CommandLink5.Text = ClassTranslate.Translate.Lr(Val(C1CommandLink5.Text), "")
        C1CommandLink5.ToolTipText = ClassTranslate.Translate.Lr(Val(C1CommandLink5.ToolTipText), "")
        C1CommandLink8.Text = ClassTranslate.Translate.Lr(Val(C1CommandLink8.Text), "")
        C1CommandLink8.ToolTipText = ClassTranslate.Translate.Lr(Val(C1CommandLink8.ToolTipText), "")
        LinkLabel1.Text = ClassTranslate.Translate.Lr(5111, " (Google Maps)")

        If Not _SondaggioSel Is Nothing Then
            InizializzaParametriSondaggio()
            ControlWebBrowser1.SelectedLanguage = ClassTranslate.Translate.CurrentLanguage

            If Not _SondaggioSel.Imm Is Nothing Then
                ControlWebBrowser1.CaricaSelezione(_SondaggioSel.OggettiDisegno)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the argument's Id is used, to find the project entry; every field shown comes from that
    ''' entry's Copy, not from the argument itself.
    ''' </summary>
    Public Sub New(Sondaggio As ClassSondaggio)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()

        ClassTranslate.Translate.translateControls(Me.Controls)
        LinkLabel1.Text = ClassTranslate.Translate.Lr(5111, " (Google Maps)")

        'get sondaggioSel
        Dim mProgetto As ClassProgetto = Progetto
        For I As Integer = 0 To mProgetto.Zone.Count - 1
            For J As Integer = 0 To mProgetto.Zone(I).Sondaggi.Count - 1
                If mProgetto.Zone(I).Sondaggi(J).Id = Sondaggio.Id Then
                    _SondaggioSel = mProgetto.Zone(I).Sondaggi(J).Copy
                    Exit For
                End If
            Next J
        Next I
        mProgetto = Nothing

        InizializzaParametriSondaggio()
        If Not _SondaggioSel Is Nothing Then

            'Carica I parametri nel listbox
            CreaCheckList()

            'Leggo dati dalla variabile globale SondaggioSel
            Me.TextBoxNome.Value = _SondaggioSel.Nome

            Me.C1DateEdit1.Value = _SondaggioSel.Data

            ' A value of zero leaves the box empty.
            If _SondaggioSel.Latitudine <> 0 Then
                Me.TextBoxLat.Value = _SondaggioSel.Latitudine
            End If

            If _SondaggioSel.Longitudine <> 0 Then
                Me.TextBoxLng.Value = _SondaggioSel.Longitudine
            End If

            Me.TextBoxAltitudine.Value = _SondaggioSel.Altitudine
            Me.TextBoxDescrizione.Value = _SondaggioSel.Descrizione

            If _SondaggioSel.Profondita > 0 Then
                Me.TextBoxPronondità.Value = _SondaggioSel.Profondita
            End If

            ' Falda is the index itself: 0 selects the first item and 1 the second, in the order
            ' InizializzaParametriSondaggio adds them.
            Me.ComboBoxFalda.SelectedIndex = _SondaggioSel.Falda

            Me.TextBoxNote.Value = _SondaggioSel.Note

            ' Setting the Values above raises the TextChanged handlers, which set the flag True.
            ' Clearing it here makes a freshly loaded survey count as unmodified.
            _FileModificato = False

            ''Lingua Control
            ControlWebBrowser1.SelectedLanguage = ClassTranslate.Translate.CurrentLanguage

            ' The saved drawing objects are reloaded only when a captured image exists, matching
            ' ChiediSalvataggio, which stores Imm and OggettiDisegno together.
            If Not _SondaggioSel.Imm Is Nothing Then
                ControlWebBrowser1.CaricaSelezione(_SondaggioSel.OggettiDisegno)
            End If

            Me.BackColor = ColorTranslator.FromHtml("")

            ' For a summary survey the parameter list cannot be used, but ChiediSalvataggio still
            ' rewrites the selections from whatever is checked.
            If _SondaggioSel.IsRiepilogo Then
                CheckedListBoxPamateri.Enabled = False
            End If
            Me.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Fills the water-table, soil-category and test-type combos in a fixed order, then selects the
    ''' survey's current values. Categories and test types are matched by display name, not by
    ''' position. For example, CategoriaSuolo C selects the item whose text equals
    ''' GetCatSuoloName(C), which is index 2 here; if no text matches, this loop selects nothing.
    ''' ChiediSalvataggio turns the texts back into enum values with the ByName functions, so names
    ''' must round-trip.
    ''' </summary>
    Private Sub InizializzaParametriSondaggio()
        ComboBoxFalda.ClearItems()
        ComboBoxFalda.AddItem(ClassTranslate.Translate.Lr(5113, "Assente"))
        ComboBoxFalda.AddItem(ClassTranslate.Translate.Lr(5114, "Presente"))
        ComboBoxFalda.SelectedIndex = 0
        ComboBoxFalda.SelectedIndex = _SondaggioSel.Falda

        ComboBoxCategoriaSuolo.ClearItems()
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.A))
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.B))
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.C))
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.D))
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.E))
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.S1))
        ComboBoxCategoriaSuolo.AddItem(GetCatSuoloName(EnumCategoriaSuolo.S2))
        Dim mTot As Integer = ComboBoxCategoriaSuolo.ListCount - 1

        For I As Integer = 0 To mTot
            If GetCatSuoloName(_SondaggioSel.CategoriaSuolo) = ComboBoxCategoriaSuolo.GetItemText(I, 0) Then
                ComboBoxCategoriaSuolo.SelectedIndex = I
                Exit For
            End If
        Next

        ComboBoxTipoProva.ClearItems()

        'carica tipo di prove
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.DinamicaContinua))
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.DinamicaForo))
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.Sismica))
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.Statica))
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.MASW))
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.HVSR))
        ComboBoxTipoProva.AddItem(GetTipoProvaName(EnumTipoProva.Altro))

        mTot = ComboBoxTipoProva.ListCount - 1

        For I As Integer = 0 To mTot
            If GetTipoProvaName(_SondaggioSel.TipoProva) = ComboBoxTipoProva.GetItemText(I, 0) Then
                ComboBoxTipoProva.SelectedIndex = I
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the checklist in three parts: the 17 standard parameters, then each custom
    ''' (ZPersonalizzato) parameter found in layer 0, then one last ZPersonalizzato entry that opens
    ''' the custom-parameter dialog when selected. Check marks come only from layer 0's Selected
    ''' flags, since ChiediSalvataggio keeps all layers in step with it.
    ''' </summary>
    Private Sub CreaCheckList()
        CheckedListBoxPamateri.Items.Clear()
        With CheckedListBoxPamateri

            'Scrive tutti I parametri fuori dalle zone e ne controlla i selezionati
            .Items.Add(New CheckParametro(EnumNomeParametro.AngoloAttritoPicco))
            .Items.Add(New CheckParametro(EnumNomeParametro.CoesioneDrenata))
            .Items.Add(New CheckParametro(EnumNomeParametro.CoesioneNonDrenata))
            .Items.Add(New CheckParametro(EnumNomeParametro.DensitaRelativa))
            .Items.Add(New CheckParametro(EnumNomeParametro.IndiceConsistenza))
            .Items.Add(New CheckParametro(EnumNomeParametro.ModCompressEdometrica))
            .Items.Add(New CheckParametro(EnumNomeParametro.ModuloTaglio))
            .Items.Add(New CheckParametro(EnumNomeParametro.ModuloYoung))
            .Items.Add(New CheckParametro(EnumNomeParametro.NSPT))
            .Items.Add(New CheckParametro(EnumNomeParametro.PesoVolumeNaturale))
            .Items.Add(New CheckParametro(EnumNomeParametro.PesoVolumeSaturo))
            .Items.Add(New CheckParametro(EnumNomeParametro.PocketPenetrometer))
            .Items.Add(New CheckParametro(EnumNomeParametro.PoissonRatio))
            .Items.Add(New CheckParametro(EnumNomeParametro.ResistenaCompressioneUniassiale))
            .Items.Add(New CheckParametro(EnumNomeParametro.ResistenzaPuntaStatico))
            .Items.Add(New CheckParametro(EnumNomeParametro.UmiditaNaturale))
            .Items.Add(New CheckParametro(EnumNomeParametro.VelocitaOndeTaglio))

            Dim mParametro As CheckParametro
            For v As Integer = 0 To _SondaggioSel.Stratigrafia(0).Parametri.Count - 1
                If _SondaggioSel.Stratigrafia(0).Parametri(v).Type = EnumNomeParametro.ZPersonalizzato Then
                    ' Custom items are built from the parameter's name and ID, so they can be
                    ' matched later by ID rather than by type.
                    mParametro = New CheckParametro(_SondaggioSel.Stratigrafia(0).Parametri(v).Name, _SondaggioSel.Stratigrafia(0).Parametri(v).ID)
                    .Items.Add(mParametro)
                End If
            Next

            .Items.Add(New CheckParametro(EnumNomeParametro.ZPersonalizzato)) 'Aggiunge l'item creazione di un parametro personalizzato

            ' Each layer 0 parameter is compared with every CheckParametro item, first by Type and
            ' then by ID. A match copies its Selected flag to that item's check mark.
            For v As Integer = 0 To _SondaggioSel.Stratigrafia(0).Parametri.Count - 1
                For c As Integer = 0 To .Items.Count - 1
                    If .Items(c).GetType Is GetType(CheckParametro) Then
                        If DirectCast(.Items(c), CheckParametro).Tag = _SondaggioSel.Stratigrafia(0).Parametri(v).Type Then
                            Console.WriteLine(CStr(c) & "" & _SondaggioSel.Stratigrafia(0).Parametri(v).Name & "" & CStr(_SondaggioSel.Stratigrafia(0).Parametri(v).Selected))
                            .SetItemChecked(c, _SondaggioSel.Stratigrafia(0).Parametri(v).Selected)
                        ElseIf DirectCast(.Items(c), CheckParametro).Tag = _SondaggioSel.Stratigrafia(0).Parametri(v).ID Then
                            .SetItemChecked(c, _SondaggioSel.Stratigrafia(0).Parametri(v).Selected)
                        End If
                    End If
                Next
            Next
            ' Every custom parameter has Type ZPersonalizzato, which is also the Tag of the final
            ' create entry, so the loop above may have checked that entry. It is always cleared
            ' here.
            .SetItemChecked(.Items.Count - 1, False)

        End With
    End Sub

    ''' <summary>
    ''' Shows the typed coordinates on the map only when both boxes have text and neither parses to
    ''' 0 with ClassPub.Valr; for example, a latitude of 0 with any longitude does nothing. When
    ''' online, the browser navigates to the raw texts. When offline, it is reset and
    ''' ZonaVisualizzata is cleared, so a later save will not capture the map.
    ''' </summary>
    Public Sub GoogleMaps()
        Dim mLat As String
        Dim mLng As String
        If Me.TextBoxLat.Text.Length > 0 And Me.TextBoxLng.Text.Length > 0 Then
            mLat = Me.TextBoxLat.Text
            mLng = Me.TextBoxLng.Text

            If Not (ClassPub.Valr(mLat) = 0 Or ClassPub.Valr(mLng) = 0) Then
                Dim mUrl As String = String.Concat(New String() {"http://maps.google.com/maps?q=", mLat.ToString().Replace(",", "."), "+", mLng.ToString().Replace(",", "."), "+(Lat/Lng)&iwloc=A&hl=it"})
                Dim mExit As Long

                Try

                    'Apertura WebBrowser
                    If Module_PreClickOnce.InternetGetConnectedState(mExit, 0) Then
                        ControlWebBrowser1.Navigate(mLat, mLng, True, Nothing, False)

                    Else
                        ControlWebBrowser1.SetHtml("")
                        ControlWebBrowser1.ZonaVisualizzata = False
                    End If
                Catch

                End Try

            End If
        End If
    End Sub

    'Flag Progetto Modificato
    Private Sub C1TextBoxLat_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxLat.TextChanged

        ' Coordinate edits, including those filled in by the map's InfoCoordinate event, mark the
        ' survey as modified.
        _FileModificato = True

    End Sub

    Private Sub C1TextBoxLng_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxLng.TextChanged
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxAltitudin_TextChanged(ByVal a As Object, ByVal b As EventArgs)
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxData_TextChanged(ByVal a As Object, ByVal b As EventArgs)
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxDescrizione_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxDescrizione.TextChanged
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxTipoProva_TextChanged(ByVal a As Object, ByVal b As EventArgs)
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxProfondita_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxPronondità.TextChanged
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxNote_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxNote.TextChanged
        _FileModificato = True
    End Sub

    ''' <summary>
    ''' Stores the current map image in the working survey; the project entry changes only when
    ''' ChiediSalvataggio runs.
    ''' </summary>
    Private Sub C1CommandCattura_Click() Handles C1CommandCattura.Click
        _SondaggioSel.Imm = ControlWebBrowser1.getImage()
        _FileModificato = True
    End Sub

    ''' <summary>
    ''' Saves the control's data into the project when something changed or the map is shown. With
    ''' AccettaModificheAutomatiche set, the dialog is skipped and the answer stays Yes.
    ''' MsgBoxResult.Yes and DialogResult.Yes share the value 6, so the comparisons below work
    ''' across both enums. On No it only clears the flag; any other answer leaves the flag set.
    ''' </summary>
    Public Sub ChiediSalvataggio()

        If _FileModificato = True Or ControlWebBrowser1.ZonaVisualizzata Then

            Dim mDialog As New DialogConfirm

            Dim mRet As Windows.Forms.DialogResult = MsgBoxResult.Yes

            If Not Module_PreClickOnce.AccettaModificheAutomatiche Then
                mRet = mDialog.ShowDialog
            End If
            mDialog.Dispose()


            If mRet = MsgBoxResult.Yes Then
                ' The image and drawing objects are taken only while the map is shown. Otherwise
                ' Imm is cleared, so a survey saved without a visible map loses its stored image.
                If ControlWebBrowser1.ZonaVisualizzata Then

                    _SondaggioSel.Imm = ControlWebBrowser1.getImage

                    ' Clearing ZonaVisualizzata keeps the next call from capturing the map again
                    ' unless the user reopens it.
                    ControlWebBrowser1.ZonaVisualizzata = False

                    _SondaggioSel.OggettiDisegno = New ArrayList

                    For v As Integer = 0 To ControlWebBrowser1.Container.Count - 1
                        _SondaggioSel.OggettiDisegno.Add(ControlWebBrowser1.Container(v))
                    Next

                Else

                    _SondaggioSel.Imm = Nothing

                End If
                _SondaggioSel.Data = CDate(Me.C1DateEdit1.Value)
                Me._SondaggioSel.Latitudine = ClassPub.Valr(Me.TextBoxLat.Text)
                Me._SondaggioSel.Longitudine = ClassPub.Valr(Me.TextBoxLng.Text)
                Me._SondaggioSel.Altitudine = ClassPub.Valr(Me.TextBoxAltitudine.Text)
                Me._SondaggioSel.Descrizione = Me.TextBoxDescrizione.Text
                Me._SondaggioSel.Profondita = ClassPub.Valr(Me.TextBoxPronondità.Text)
                Me._SondaggioSel.Falda = ComboBoxFalda.SelectedIndex
                Me._SondaggioSel.Note = Me.TextBoxNote.Text
                Me._SondaggioSel.Nome = Me.TextBoxNome.Text
                ' Category and test type are rebuilt from the combo texts with the ByName
                ' functions, the reverse of the name match in InizializzaParametriSondaggio.
                Me._SondaggioSel.CategoriaSuolo = GetEnumCatSuoloByName(Me.ComboBoxCategoriaSuolo.Text)
                Me._SondaggioSel.TipoProva = GetEnumTipoProvaByName(Me.ComboBoxTipoProva.Text)
                With CheckedListBoxPamateri
                    ' The create entry is unchecked first so it is not in CheckedItems; otherwise
                    ' its ZPersonalizzato Tag would match every custom parameter by Type and
                    ' select them all.
                    .SetItemChecked(.Items.Count - 1, False)
                    ' Layer 0 drives the selection: each of its parameters is deselected, then
                    ' reselected if any checked item's Tag equals its Type or its ID.
                    For v As Integer = 0 To _SondaggioSel.Stratigrafia(0).Parametri.Count - 1
                        _SondaggioSel.Stratigrafia(0).Parametri(v).Selected = False
                        For n As Integer = 0 To .CheckedItems.Count - 1
                            If _SondaggioSel.Stratigrafia(0).Parametri(v).Type = DirectCast(.CheckedItems(n), CheckParametro).Tag Then
                                _SondaggioSel.Stratigrafia(0).Parametri(v).Selected = True
                            ElseIf _SondaggioSel.Stratigrafia(0).Parametri(v).ID = DirectCast(.CheckedItems(n), CheckParametro).Tag Then

                                _SondaggioSel.Stratigrafia(0).Parametri(v).Selected = True
                            End If
                        Next
                    Next
                    ' Selections are copied by index to layers 1 through UBound. This relies on
                    ' every layer holding the same parameters in the same order, which the
                    ' custom-parameter handler keeps by appending one parameter to each layer.
                    For v As Integer = 0 To _SondaggioSel.Stratigrafia(0).Parametri.Count - 1
                        For i As Integer = 1 To UBound(_SondaggioSel.Stratigrafia)
                            _SondaggioSel.Stratigrafia(i).Parametri(v).Selected = _
                                _SondaggioSel.Stratigrafia(0).Parametri(v).Selected
                        Next
                    Next
                End With


                With Module_Main.Progetto
                    For I As Integer = 0 To .Zone.Count - 1
                        For J As Integer = 0 To .Zone(I).Sondaggi.Count - 1
                            If .Zone(I).Sondaggi(J).Id = Me._SondaggioSel.Id Then

                                ' The project entry is replaced with the result of Copy first, so
                                ' setParametriSondaggioRiepilogo runs on a zone that already holds
                                ' the saved data.
                                .Zone(I).Sondaggi(J) = Me._SondaggioSel.Copy

                                .Zone(I).setParametriSondaggioRiepilogo()


                                'ricerca e aggiorna i nodi del treeview 
                                For Each nodeZ As TreeNode In CType(Me.ParentForm, MDIParent1).TreeView1.Nodes
                                    If Not nodeZ.Tag Is Nothing Then
                                        If CType(nodeZ.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona Then
                                            For Each nodeTemp As TreeNode In nodeZ.Nodes
                                                If Not nodeTemp.Tag Is Nothing Then
                                                    If CType(nodeTemp.Tag, ClassNodeTag).NodeType = EnumNodeType.Sondaggio Or CType(nodeTemp.Tag, ClassNodeTag).NodeType = EnumNodeType.SondaggioRiepilogo Then
                                                        If CType(CType(nodeTemp.Tag, ClassNodeTag).Obj, ClassSondaggio).Id = .Zone(I).Sondaggi(J).Id Then
                                                            nodeTemp.Text = .Zone(I).Sondaggi(J).Nome
                                                            nodeTemp.Tag = _
                                                               New ClassNodeTag(.Zone(I).Sondaggi(J).Copy(), EnumNodeType.Sondaggio)
                                                            ' The modified flag is cleared only once a node
                                                            ' matches, so if none does, the next call prompts
                                                            ' again. The project as a whole is marked modified.
                                                            _FileModificato = False
                                                            Progetto.FileModificato = True
                                                            ' An ordinary survey keeps a Sondaggio tag, while a
                                                            ' summary survey gets image 4 and a
                                                            ' SondaggioRiepilogo tag. Either way Exit Sub ends
                                                            ' the whole save, so at most one node is updated.
                                                            If Not .Zone(I).Sondaggi(J).IsRiepilogo Then
                                                                Exit Sub
                                                            End If
                                                            nodeTemp.ImageIndex = 4
                                                            nodeTemp.SelectedImageIndex = 4
                                                            nodeTemp.Tag = _
                                                                New ClassNodeTag(.Zone(I).Sondaggi(J).Copy(), EnumNodeType.SondaggioRiepilogo)
                                                            Exit Sub
                                                        End If
                                                    End If
                                                End If
                                            Next nodeTemp
                                        End If
                                    End If
                                Next nodeZ
                            End If
                        Next J
                    Next I

                End With
            ElseIf mRet = MsgBoxResult.No Then
                _FileModificato = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Selecting a checklist item counts as an edit even if no check mark changes.
    ''' </summary>
    Private Sub CheckedListBoxPamateri_SelectedIndexChanged(ByVal a As Object, ByVal b As EventArgs) Handles CheckedListBoxPamateri.SelectedIndexChanged
        _FileModificato = True


    End Sub

    Private Sub TextBoxNome_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxNome.TextChanged
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxAltitudine_TextChanged(ByVal a As Object, ByVal b As EventArgs) Handles TextBoxAltitudine.TextChanged
        _FileModificato = True
    End Sub

    ''' <summary>
    ''' Selecting the final create entry opens DialogParametroPersonalizzato. On OK, one new custom
    ''' parameter with the entered name, symbol and unit is appended to every layer; for example,
    ''' three layers (UBound 2) receive three objects, one each. This keeps the layers index-aligned
    ''' for ChiediSalvataggio.
    ''' </summary>
    Private Sub CheckedListBoxPamateri_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckedListBoxPamateri.SelectedValueChanged
        If DirectCast(sender, CheckedListBox).SelectedItem Is Nothing Then Exit Sub
        If DirectCast(DirectCast(sender, CheckedListBox).SelectedItem, CheckParametro).Tag = EnumNomeParametro.ZPersonalizzato Then   'se l'utente ha schc+licato su crea un parametro personalizzato
            ' Disposed here: on Mono the message boxes it showed stay windows it owns, and a
            ' finalizer that lets them go lays the dialog out with its fonts gone (the process ends).
            Using mDialog As New DialogParametroPersonalizzato
            Select Case mDialog.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    Dim mTot As Integer = UBound(_SondaggioSel.Stratigrafia)
                    For I As Integer = 0 To mTot
                        Dim mParam As New ClassParametroGeotecnico(EnumNomeParametro.ZPersonalizzato)
                        mParam.Name = mDialog.NomeParametro
                        mParam.Symbol = mDialog.SimboloParametro
                        mParam.UnitMeasure = mDialog.UnitaMisuraParametro
                        ' Selected is True so the rebuilt list shows the new parameter already
                        ' checked.
                        mParam.Selected = True
                        _SondaggioSel.Stratigrafia(I).Parametri.Add(mParam)

                    Next
                    ' Rebuilding re-reads layer 0, which places the new custom item just before
                    ' the create entry.
                    CreaCheckList()
            End Select
            End Using


        End If

    End Sub

    ''' <summary>
    ''' The copy, save and preview commands each pass the current map image from getImage to a
    ''' Module_PreClickOnce routine; none of them stores anything in the survey.
    ''' </summary>
    Private Sub CmdCopia_Click(a As Object, b As C1.Win.Command.ClickEventArgs) Handles CmdCopia.Click
        Module_PreClickOnce.AppuntiBitmap(ControlWebBrowser1.getImage())
    End Sub


    Private Sub CmdSalva_Click(a As Object, b As C1.Win.Command.ClickEventArgs) Handles CmdSalva.Click
        Module_PreClickOnce.SaveBitmap(ControlWebBrowser1.getImage())
    End Sub

    Private Sub CmdPrintPreview_Click(a As Object, b As C1.Win.Command.ClickEventArgs) Handles CmdPrintPreview.Click
        Module_PreClickOnce.PreviewBitmap(ControlWebBrowser1.getImage())
    End Sub

    Private Sub LinkLabel1_LinkClicked(a As Object, b As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Whitespace-only coordinates count as missing here, before GoogleMaps applies its own
        ' length and zero checks. A missing pair sets an error on Label1, clears ZonaVisualizzata
        ' and shows the message.
        If Me.TextBoxLat.Text.Trim().Length = 0 Or Me.TextBoxLng.Text.Trim().Length = 0 Then
            ErrorProvider1.SetError(Label1, ClassTranslate.Translate.Lr(5115, "Coordinate non presenti"))

            ControlWebBrowser1.ZonaVisualizzata = False
            MessageBox.Show(ClassTranslate.Translate.Lr(5115, "Coordinate non presenti"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        'Apre google maps
        GoogleMaps()
        ' The survey is marked modified even when GoogleMaps draws nothing, so ChiediSalvataggio
        ' will prompt.
        _FileModificato = True
    End Sub

    ''' <summary>
    ''' Clicking a combo counts as an edit even when no new choice is made.
    ''' </summary>
    Private Sub ComboBoxTipoProva_Click(ByVal a As Object, ByVal b As EventArgs) Handles ComboBoxTipoProva.Click
        _FileModificato = True
    End Sub

    Private Sub ComboBoxCategoriaSuolo_Click(a As Object, b As EventArgs) Handles ComboBoxCategoriaSuolo.Click
        _FileModificato = True
    End Sub


    ''' <summary>
    ''' Coordinates picked on the map overwrite the boxes, whose TextChanged handlers then raise the
    ''' modified flag.
    ''' </summary>
    Private Sub C1WebBrowserMappa_InfoCoordinate(a As Object, b As GSControlWebBrowser.EventCoord) Handles ControlWebBrowser1.InfoCoordinate
        TextBoxLat.Text = b.latitudine
        TextBoxLng.Text = b.longitudine
    End Sub

    Private Sub C1DateEdit1_ValueChanged(a As Object, b As EventArgs) Handles C1DateEdit1.ValueChanged
        _FileModificato = True
    End Sub

    Private Sub ComboBoxFalda_Click(a As Object, b As EventArgs) Handles ComboBoxFalda.Click
        _FileModificato = True
    End Sub

    Private Sub ControlSondaggioDatiGen_Load(a As Object, b As EventArgs) Handles MyBase.Load
        ' Docked at load so the checklist fills its container.
        Me.CheckedListBoxPamateri.Dock = DockStyle.Fill
    End Sub


    Private Sub CmdCattura_Click(a As Object, b As C1.Win.Command.ClickEventArgs) Handles C1CommandCattura.Click
    End Sub

    Private Sub C1ToolBar1_Click(b As Object, ByVal a As EventArgs) Handles C1ToolBar1.Click
        Me.BackColor = Color.Red
    End Sub
End Class
