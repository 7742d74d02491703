' Edits one zone's descriptive fields and a map of its address, working on a copy of the project's
' zone that is written back only on save. The constructor loads the copy into the text boxes and
' the browser, then clears the change flag; every text edit, map refresh or capture sets the flag
' again. ChiediSalvataggio, called from outside, decides whether to save. On save it copies the
' fields, map image and drawing objects into the copy, replaces the matching zone in Progetto.Zone
' and refreshes the matching node in the parent MDIParent1 tree. The map reloads through
' Aggiorna_Mappa only when both address and country are filled.
Imports Geostru.Translation

Public Class ControlZona

    ''' <summary>
    ''' Working copy of the zone being edited. When the project holds a zone with the same ID, this
    ''' is a Copy of that zone, so edits do not reach Progetto until ChiediSalvataggio stores them.
    ''' </summary>
    Friend _ZonaSel As ClassZona
    ''' <summary>
    ''' Set by text edits, map refreshes and captures. ChiediSalvataggio acts only while this flag
    ''' is set.
    ''' </summary>
    Private _FileModificato As Boolean

    Public Sub New(Zona As ClassZona)

        InitializeComponent()

        ' Layout is suspended while controls are translated and filled, and resumed once at the
        ' end of the constructor.
        Me.SuspendLayout()

        ClassTranslate.Translate().translateControls(Me.Controls)

        LinkLabel1.Text = ClassTranslate.Translate().Lr(5111, "")

        ' If no project zone has a matching ID, the control edits the passed object itself rather
        ' than a copy.
        _ZonaSel = Zona

        For Conta As Integer = 0 To Progetto.Zone.Count - 1
            If Progetto.Zone.Item(Conta).ID = Zona.ID Then
                _ZonaSel = Progetto.Zone.Item(Conta).Copy
                Exit For
            End If
        Next

        ControlWebBrowser1.SelectedLanguage = ClassTranslate.Translate().CurrentLanguage

        If _ZonaSel IsNot Nothing Then
            TextBoxNome.Value = _ZonaSel.Nome
            TextBoxDescrizione.Value = _ZonaSel.Descrizione
            TextBoxCommittente.Value = _ZonaSel.Committente
            TextBoxCantiere.Value = _ZonaSel.Cantiere
            TextBoxIndirizzo.Value = _ZonaSel.Indirizzo
            TextBoxNazione.Value = _ZonaSel.Nazione
            TextBoxOperatore.Value = _ZonaSel.OperatoreProva
            TextBoxResponsabile.Value = _ZonaSel.ResponsabileProva
            TextBoxNote.Value = _ZonaSel.Note
            TextBoxemail.Value = _ZonaSel.email
        End If

        ' This must run before the flag is reset below. Filling the text boxes fires their
        ' TextChanged handlers, and Aggiorna_Mappa sets the flag too, so only the reset afterwards
        ' leaves a freshly opened zone unmodified.
        Aggiorna_Mappa()

        Me.BackColor = System.Drawing.ColorTranslator.FromHtml("")

        If _ZonaSel.Imm IsNot Nothing Then
            ControlWebBrowser1.CaricaSelezione(_ZonaSel.OggettiDisegno)
        End If

        ' Clears the modifications raised by loading, so opening a zone does not by itself trigger
        ' a save prompt.
        _FileModificato = False

        Me.ResumeLayout()

    End Sub

    Public Sub C1CommandCattura_click() Handles C1CommandCattura.Click

        ' Stores the browser's current image in the working copy only; the project sees it only
        ' after ChiediSalvataggio.
        _ZonaSel.Imm = ControlWebBrowser1.getImage

        _FileModificato = True

    End Sub

    ''' <summary>
    ''' ForzaSalvataggio saves without asking. When AccettaModificheAutomatiche is False, the save
    ''' also happens without a dialog, so DialogConfirm is shown only when it is True.
    ''' </summary>
    Public Sub ChiediSalvataggio(Optional ByVal ForzaSalvataggio As Boolean = False)

        If _FileModificato Then

            Dim Risp As DialogResult

            If ForzaSalvataggio Then
                Risp = DialogResult.Yes
            ElseIf AccettaModificheAutomatiche = False Then
                Risp = DialogResult.Yes
            Else
                Using D As New DialogConfirm
                    Risp = D.ShowDialog()
                End Using
            End If

            If Risp = DialogResult.Yes Then
                ' When a map is shown, its image and drawing objects are taken from the browser.
                ' Otherwise the stored image is dropped, so a zone saved without a visible map
                ' loses its picture.
                If ControlWebBrowser1.ZonaVisualizzata Then

                    _ZonaSel.Imm = ControlWebBrowser1.getImage

                    ' The drawing list is rebuilt from scratch on each save, so objects removed in
                    ' the browser do not survive.
                    _ZonaSel.OggettiDisegno = New ArrayList

                    For Conta As Integer = 0 To ControlWebBrowser1.Container.Count - 1
                        _ZonaSel.OggettiDisegno.Add(ControlWebBrowser1.Container.Item(Conta))
                    Next

                    ' Resets the browser's shown state, so a later save without a new map load
                    ' clears the image.
                    ControlWebBrowser1.ZonaVisualizzata = False
                Else
                    _ZonaSel.Imm = Nothing
                End If

                _ZonaSel.Descrizione = TextBoxDescrizione.Text
                _ZonaSel.Committente = TextBoxCommittente.Text
                _ZonaSel.Cantiere = TextBoxCantiere.Text
                _ZonaSel.Indirizzo = TextBoxIndirizzo.Text
                _ZonaSel.Nazione = TextBoxNazione.Text
                _ZonaSel.OperatoreProva = TextBoxOperatore.Text
                _ZonaSel.ResponsabileProva = TextBoxResponsabile.Text
                _ZonaSel.Note = TextBoxNote.Text
                _ZonaSel.Nome = TextBoxNome.Text
                _ZonaSel.email = TextBoxemail.Text

                With Progetto

                    For Conta As Integer = 0 To .Zone.Count - 1
                        If .Zone.Item(Conta).ID = _ZonaSel.ID Then
                            ' Both the project list and the tree tag get their own copies, so
                            ' later edits in this control cannot alter them through shared
                            ' references.
                            .Zone.Item(Conta) = _ZonaSel.Copy
                            For Each Nodo As TreeNode In CType(ParentForm, MDIParent1).TreeView1.Nodes
                                If Nodo.Tag IsNot Nothing AndAlso CType(Nodo.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona AndAlso CType(CType(Nodo.Tag, ClassNodeTag).Obj, ClassZona).ID = .Zone.Item(Conta).ID Then
                                    Nodo.Text = .Zone.Item(Conta).Nome
                                    Nodo.Tag = New ClassNodeTag(.Zone.Item(Conta).Copy, EnumNodeType.Zona)
                                    _FileModificato = False
                                    Progetto.FileModificato = True
                                    ' Stops at the first matching tree node. The flags change only
                                    ' on this path, so if no node matches, _FileModificato stays
                                    ' set.
                                    Exit Sub
                                End If
                            Next
                        End If
                    Next
                End With
            Else
                ' Only an explicit No discards the pending changes. Any other answer keeps the
                ' flag, so the question is asked again next time.
                If Risp = DialogResult.No Then
                    _FileModificato = False
                End If
            End If
        End If

    End Sub

    Private Sub Aggiorna_Mappa()

        Dim Url As String = "<script type=""text/javascript"">function getQueryVariable(){document.getElementById(""q"").value = "
        Dim Indirizzo As String
        Dim Coda As String
        Dim Flags As Long

        ' Both fields are required. An empty one marks the zone as not shown and leaves the flag
        ' unchanged.
        If TextBoxIndirizzo.Text.Length = 0 Or TextBoxNazione.Text.Length = 0 Then
            ControlWebBrowser1.ZonaVisualizzata = False
            Exit Sub
        End If

        Indirizzo = TextBoxIndirizzo.Text & ", " & TextBoxNazione.Text

        ' Spaces become plus signs. For example, "Via Roma 1" and "Italia" give "Via Roma 1,
        ' Italia" and then "Via+Roma+1,+Italia", which is passed to Navigate.
        Indirizzo = Indirizzo.Replace(" ", "+")
        Coda = "; getMap();}</script>"
        Url = Url & Indirizzo & Coda

        ' Without a connection the browser shows a blank page and the zone counts as not shown, so
        ' saving clears its image. Where wininet.dll is missing (not Windows) there is no connection.
        Dim Connesso As Boolean
        Try
            ' Connesso stays False when the DLL is missing, because the exception is swallowed.
            Connesso = Module_PreClickOnce.InternetGetConnectedState(Flags, 0)
        Catch ex As DllNotFoundException
        End Try
        If Connesso Then
            ControlWebBrowser1.Navigate(Indirizzo, True, Nothing, False)
        Else
            ControlWebBrowser1.SetHtml("about:blank")

            ControlWebBrowser1.ZonaVisualizzata = False
        End If

        _FileModificato = True

    End Sub

    Private Sub TextBoxNome_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNome.TextChanged
        _FileModificato = True
    End Sub

    Private Sub C1TextBoxDescrizione_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxDescrizione.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxCommittente_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCommittente.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxCantiere_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCantiere.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxIndirizzo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxIndirizzo.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxNazione_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNazione.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxOperatore_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxOperatore.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxResponsabile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxResponsabile.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxNote_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNote.TextChanged
        _FileModificato = True
    End Sub

    Private Sub TextBoxemail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxemail.TextChanged
        _FileModificato = True
    End Sub

    ''' <summary>
    ''' The copy, save and preview commands all use the browser's current image, not the image
    ''' stored in the zone.
    ''' </summary>
    Private Sub cmdcopia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCopia.Click
        Module_PreClickOnce.AppuntiBitmap(ControlWebBrowser1.getImage())
    End Sub

    Private Sub cmd_salva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSalva.Click
        Module_PreClickOnce.SaveBitmap(ControlWebBrowser1.getImage())
    End Sub

    Private Sub cmdPreview_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdPreview.Click
        Module_PreClickOnce.PreviewBitmap(ControlWebBrowser1.getImage())
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        ' A blank or whitespace-only field shows a translated "required" error next to its label.
        ' The map reload below checks only for empty text.
        If TextBoxIndirizzo.Text.Trim.Length = 0 Then
            ErrorProvider1.SetError(LabelIndirizzo, ClassTranslate.Translate().Lr(5117, "Address") & ": " & ClassTranslate.Translate().Lr(5119, "required."))
        End If
        If TextBoxNazione.Text.Trim.Length = 0 Then
            ErrorProvider1.SetError(LabelNazione, ClassTranslate.Translate().Lr(5118, "Country") & ": " & ClassTranslate.Translate().Lr(5120, "required."))
        End If

        If TextBoxIndirizzo.Text.Length = 0 Or TextBoxNazione.Text.Length = 0 Then
            ControlWebBrowser1.ZonaVisualizzata = False
            Exit Sub
        End If

        Aggiorna_Mappa()

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _FileModificato = True
    End Sub

    Private Sub ControlZona_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub
End Class
