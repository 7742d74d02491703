' Handles the main window's ribbon and menu commands: XML export and import of surveys and zones,
' the status-bar progress bar, help, registration, language, data sharing and web pages. Each
' import runs the same way: it checks VedoModuloClickOnce, finds its target in TreeView1, and
' calls the import on a new object. On success it adds the object to Progetto, rebuilds the tree
' with Progetto.ToTreeView and reselects the new node with FindNode. The progress bar is driven in
' two ways: by percentages that ClassReport sends to MenuReport_ProgressReport, or by a timer that
' StartAutoProgress starts and StopProgress halts and hides. Tree nodes carry a ClassNodeTag, and
' its NodeType decides which handlers act on a node.
Imports System.ComponentModel
Imports C1.Win.Command
Imports C1.Win.Ribbon
Imports Geostru
Imports Geostru.GeoStruLicenseManager
Imports Geostru.Translation

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    Private ToolTipStatus As New System.Windows.Forms.ToolTip

    '''<summary>
    '''SONDAGGIO
    '''</summary>
    Private Sub RibbonButtonEsportaSondaggioXML_Click(sender As Object, e As EventArgs) Handles RibbonButtonEsportaSondaggioXML.Click, RibbonButtonEsportaSondaggioXML3.Click, CmdEsportaSondaggioXML.Click
        ' Every XML command first asks VedoModuloClickOnce; a False result ends the handler before
        ' the project is touched.
        If Not VedoModuloClickOnce(NotifyIcon1, False, False) Then
            Exit Sub
        End If
        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        Dim sondaggio As ClassSondaggio = Nothing
        ' Both a survey node and a summary-survey node are accepted. The tag's object is then
        ' replaced by the instance Progetto holds with the same Id, so the export reads the
        ' project's own copy. With any other node type, or an Id that FindSondaggio does not
        ' resolve, sondaggio stays Nothing and nothing is exported.
        If CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Sondaggio Or CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.SondaggioRiepilogo Then
            sondaggio = CType(CType(TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassSondaggio)
            sondaggio = Progetto.FindSondaggio(sondaggio.Id)
        End If
        If sondaggio Is Nothing Then Exit Sub

        sondaggio.XmlExport()
    End Sub

    Private Sub RibbonButtonImportaZonaXML2_Click(sender As Object, e As EventArgs) Handles RibbonButtonImportaZonaXML2.Click, RibbonButtonImportaZonaXML3.Click
        If Not VedoModuloClickOnce(NotifyIcon1, False, False) Then
            Exit Sub
        End If
        ' The zone starts with an empty name and XmlImport fills it; only when XmlImport returns
        ' True is it added to Progetto.
        Dim tmpZone As New ClassZona("")
        If tmpZone.XmlImport Then
            Progetto.Zone.Add(tmpZone)
            ' ToTreeView rebuilds the tree, so the new zone's node has to be found again by ID
            ' before it can be selected and expanded.
            Progetto.ToTreeView(TreeView1)
            TreeView1.SelectedNode = FindNode(TreeView1.Nodes, CInt(tmpZone.ID))
            TreeView1.SelectedNode.ExpandAll()
        End If
    End Sub

    Private Sub RibbonButtonImportaSondaggioXML_Click() Handles RibbonButtonImportaSondaggioXML.Click, RibbonButtonImportaSondaggioXML3.Click, C1CommandImportaSondaggioXML.Click
        If Not VedoModuloClickOnce(NotifyIcon1, False, False) Then
            Exit Sub
        End If
        Dim zonaSelezionata As ClassZona
        Dim sondaggioSelezionato As ClassSondaggio

        ' Resolves to the zone that owns the current selection, or else to the first zone in the
        ' tree. Selecting it shows the user which zone receives the imported survey.
        Dim nodoSelezionato As TreeNode = Me.NodoTreeViewZonaSelezionata()
        If nodoSelezionato Is Nothing Then
            MessageBox.Show(ClassTranslate.Translate().Lr(5211, "Nessuna zona selezionata. Selezionare una zona prima di importare il sondaggio."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        Else
            TreeView1.SelectedNode = nodoSelezionato
        End If

        zonaSelezionata = CType(CType(nodoSelezionato.Tag, ClassNodeTag).Obj, ClassZona)
        ' Swapped for Progetto's instance, so the survey is added to the Sondaggi list the project
        ' actually holds.
        zonaSelezionata = Progetto.FindZona(CInt(zonaSelezionata.ID))

        sondaggioSelezionato = New ClassSondaggio
        ' Before XMLImport runs, index 0 of Stratigrafia gets a new ClassStrato holding sixteen
        ' ClassParametroGeotecnico entries, one for each parameter name listed below.
        sondaggioSelezionato.Stratigrafia(0) = New ClassStrato : With sondaggioSelezionato.Stratigrafia(0).Parametri
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.AngoloAttritoPicco))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneDrenata))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneNonDrenata))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.DensitaRelativa))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.IndiceConsistenza))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModCompressEdometrica))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloTaglio))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloYoung))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.NSPT))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeNaturale))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeSaturo))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PocketPenetrometer))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenaCompressioneUniassiale))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenzaPuntaStatico))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.UmiditaNaturale))
            .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.VelocitaOndeTaglio))
            'Aggiungo solo 1 strato vuoto
        End With

        ' The wait cursor is set before the import, and StopProgress plus the cursor reset run
        ' whether XMLImport returns True or False.
        Application.UseWaitCursor = True
        If sondaggioSelezionato.XMLImport Then
            zonaSelezionata.Sondaggi.Add(sondaggioSelezionato)

            Progetto.ToTreeView(TreeView1)
            ' The zone's index in Progetto.Zone is used as an index into the root nodes. This
            ' relies on ToTreeView placing zones at the root in the same order, and FindNode then
            ' searches only that zone's children.
            TreeView1.SelectedNode = FindNode(TreeView1.Nodes(Progetto.Zone.IndexOf(zonaSelezionata)).Nodes, CInt(sondaggioSelezionato.Id))
            TreeView1.SelectedNode.Parent.ExpandAll()
        End If
        StopProgress()
        Application.UseWaitCursor = False

    End Sub

    ''' <summary>
    ''' Only ClassReport senders are handled. The bar is shown only for percentages other than 0 and
    ''' 100. For example, 40 shows the bar at 40 with the operation text, and 100 hides it. A value
    ''' of 0 or below hides it and leaves Value and text as they were.
    ''' </summary>
    Private Sub MenuReport_ProgressReport(sender As Object, e As EventArgs)
        If sender.GetType Is GetType(ClassReport) Then
            Dim ReportArg As ReportEventargs = CType(CObj(e), ReportEventargs)
            RibbonMDIProgressBar1.Visible = ReportArg.PercentualeAvazamento > 0 And ReportArg.PercentualeAvazamento <> 100
            If ReportArg.PercentualeAvazamento > 0 Then
                RibbonMDIProgressBar1.Maximum = 100
                RibbonMDIProgressBar1.Value = ReportArg.PercentualeAvazamento
                RibbonStatusDescription.Text = ReportArg.DescrizioneOperazione
            End If
        End If
    End Sub

    'Funzione di avanzamento automatico della ProgressBar
    Private Sub MyProgress()
        Dim count = RibbonMDIProgressBar1.Value

        ' Steps by one per tick and wraps before reaching Maximum. With Maximum 20 the value runs
        ' 0, 1, … 19, then 0 again.
        count = (count + 1) Mod RibbonMDIProgressBar1.Maximum
        RibbonMDIProgressBar1.Value = count
    End Sub

    ''' <summary>
    ''' Created on first use and reused afterwards; the Tick handler is attached only at creation,
    ''' so repeated starts never stack handlers.
    ''' </summary>
    Private TimerProgress As System.Windows.Forms.Timer

    Public Sub StartAutoProgress()
        ' Setup timer MyProgress: one timer, made at the first start; StopProgress stops it.
        If TimerProgress Is Nothing Then
            TimerProgress = New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler TimerProgress.Tick, AddressOf Me.MyProgress
        End If
        TimerProgress.Enabled = True
        'initialize ProgressBar
        RibbonMDIProgressBar1.Maximum = 20
        ' With a 200 ms interval and Maximum 20, one full sweep of the bar takes about 20 × 200 =
        ' 4000 ms.
        RibbonMDIProgressBar1.Visible = True
    End Sub

    Public Sub StopProgress()
        ' Can be called before StartAutoProgress has ever run, because the timer is checked for
        ' Nothing. Resetting Value to 0 makes the next automatic run start from empty.
        If TimerProgress IsNot Nothing Then TimerProgress.Enabled = False
        RibbonMDIProgressBar1.Value = 0
        RibbonMDIProgressBar1.Visible = False
    End Sub

    ''' <summary>
    ''' Walks up from the selected node through its parents and returns the first node tagged Zona,
    ''' so a selected survey resolves to its zone. With no selection, or no zone among the
    ''' ancestors, it falls back to searching the whole tree. It returns Nothing only when no node
    ''' in the tree is a zone.
    ''' </summary>
    Private Overloads Function NodoTreeViewZonaSelezionata() As TreeNode
        Dim retValue As TreeNode = Nothing
        Dim nd As TreeNode = TreeView1.SelectedNode
        Do While nd IsNot Nothing
            ' TryCast makes nodes without a ClassNodeTag count as non-zones instead of raising an
            ' error.
            Dim pnd As ClassNodeTag = TryCast(nd.Tag, ClassNodeTag)
            If pnd IsNot Nothing AndAlso pnd.NodeType = EnumNodeType.Zona Then
                retValue = nd
                Exit Do
            End If
            nd = nd.Parent
        Loop
        If retValue Is Nothing Then
            retValue = Me.NodoTreeViewZonaSelezionata(TreeView1.Nodes)
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Depth-first pre-order search. Each node is tested before its children, and a node's whole
    ''' subtree is searched before its later siblings, so the first zone in display order wins.
    ''' </summary>
    Private Overloads Function NodoTreeViewZonaSelezionata(TVN As TreeNodeCollection) As TreeNode
        For Each nd As TreeNode In TVN
            Dim pnd As ClassNodeTag = TryCast(nd.Tag, ClassNodeTag)
            If pnd IsNot Nothing AndAlso pnd.NodeType = EnumNodeType.Zona Then
                Return nd
            End If

            Dim result As TreeNode = Me.NodoTreeViewZonaSelezionata(nd.Nodes)
            If result Is Nothing Then Continue For
            Return result
        Next
        Return Nothing
    End Function

    Private Sub RibbonButtonHelp_Click(sender As Object, e As EventArgs) Handles RibbonButton2.Click
        ShowHelp(Me)
    End Sub

    Private Sub RibbonButtonSitoWeb_Click(sender As Object, e As EventArgs)
        ' UseShellExecute is set to True so the address is handed to the shell and opens in the
        ' default browser; Process.Start cannot launch a URL directly without it.
        Process.Start(New ProcessStartInfo("https://www.software-vendor.example/download") With {.UseShellExecute = True})
    End Sub

    Private Sub RibbonButtonManuale_Click(sender As Object, e As EventArgs)
        Process.Start(New ProcessStartInfo("https://www.software-vendor.example/manuali") With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Apre il form per la scelta della stampa della relazione al controllo di qualita'
    ''' </summary>
    Private Sub RibbonButtonStampa_Click(sender As Object, e As EventArgs) Handles RibbonButton7.Click
        ' Pending edits are saved before the print dialog opens, so the report reflects current
        ' data; StampaRelazione runs only when the dialog returns OK.
        SalvaUltimeModifiche(False)
        Dim formStampa = New DialogSelezionaStampa()
        If formStampa.ShowDialog() = DialogResult.OK Then StampaRelazione()
    End Sub

    Private Sub RibbonButtonEsci_Click(sender As Object, e As EventArgs) Handles RibbonApplicationMenu1.DoubleClick
        Me.Close()
    End Sub

    Private Sub RibbonColorPicker1_SelectedColorChanged(sender As Object, e As EventArgs) Handles RibbonColorPicker1.SelectedColorChanged
        ' Table colours are stored on Progetto rather than on the form, so they travel with the
        ' project.
        Progetto.TableTitleColor = RibbonColorPicker1.Color
    End Sub

    Private Sub RibbonColorPickerIntestazioneTabelle_SelectedColorChanged(sender As Object, e As EventArgs) Handles RibbonColorPickerIntestazioneTabelle.SelectedColorChanged
        Progetto.TableFixedColor = RibbonColorPickerIntestazioneTabelle.Color
    End Sub

    Private Sub RibbonButton14_Click(sender As Object, e As EventArgs)
        ShowHelp(Me)
    End Sub

    Private Sub RibbonButtonRegistrazione_Click(sender As Object, e As EventArgs) Handles RibbonButtonReg.Click
        ' The wait cursor covers the registration window. AggiornaLicenza runs after that window
        ' returns, so the form reflects any change made there.
        Me.Cursor = Cursors.WaitCursor
        'Apro la form di registrazione
        ClassRegistrazione.LicenzaGPA_WP.ShowWindowActivation(Application.ProductName, ClassRegistrazione.LicenzaGPA_WP)
        AggiornaLicenza()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub RibbonCheckBoxAttivaCondivisione_CheckedChanged(sender As Object, e As EventArgs) Handles RibbonCheckBoxAttivaCondivisione.CheckedChanged
        ' When the module check fails, the checkbox is forced back to unchecked. The recipients
        ' box is enabled only while the box stays checked.
        If VedoModuloClickOnce(NotifyIcon1, False, False) Then
            If RibbonCheckBoxAttivaCondivisione.Checked Then
                MessageBox.Show(ClassTranslate.Translate().Lr(5036, "Condivisione dei dati attivata.") & vbNewLine &
                                ClassTranslate.Translate().Lr(5037, "I dati saranno condivisi con i recapiti indicati.") & vbNewLine & vbNewLine &
                                ClassTranslate.Translate().Lr(5038, "Inserire i recapiti nella casella accanto.") & vbNewLine &
                                ClassTranslate.Translate().Lr(5039, "Per disattivare la condivisione togliere la spunta."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                RibbonTextBoxRecapiti.Enabled = True
            Else
                RibbonTextBoxRecapiti.Enabled = False
            End If
        Else
            RibbonCheckBoxAttivaCondivisione.Checked = False
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        Module_PreClickOnce.InizializzaClickOnce()
    End Sub

    Private Sub RibbonTextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles RibbonTextBox1.KeyPress
        ' Chr(13) is the Enter key, so the typed text goes to BarraNavigazione only when the user
        ' confirms it.
        If e.KeyChar = Chr(13) Then
            BarraNavigazione.BarraStato_TxtInfo_KeyPress(RibbonTextBox1.Text, Me)
        End If
    End Sub

    Private Sub RibbonTextBox1_TextChanged(sender As Object, e As EventArgs) Handles RibbonTextBox1.TextChanged
        ' TextChanged can fire while BarraNavigazione is still Nothing, and the guard skips those
        ' calls. A non-empty returned string replaces the text, which raises TextChanged again and
        ' sends the new text through BarraStato_TxtInfo_Change once more. An empty result leaves
        ' the text as typed.
        If BarraNavigazione Is Nothing Then Exit Sub
        Dim _testo As String
        _testo = BarraNavigazione.BarraStato_TxtInfo_Change(RibbonTextBox1.Text)
        If Len(_testo) > 0 Then
            RibbonTextBox1.Text = _testo
        End If
    End Sub

    Private Sub MnuAggiungiSondaggioRiepilogo_Click(sender As Object, e As C1.Win.Command.ClickEventArgs) Handles MnuAggiungiSondaggioRiepilogo.Click
        ' Both arguments are passed as Nothing.
        RoutineAggiungiSondaggioriepiolo(Nothing, Nothing)
    End Sub

    Private Sub RibbonButtonInfo_Click(sender As Object, e As EventArgs) Handles RibbonButtonInfo.Click
        ClassRegistrazione.LicenzaGPA_WP.ShowAbout(ClassRegistrazione.LicenzaGPA_WP, 1)
    End Sub

    Private Sub RibbonButtonSelezionaLingua_Click(sender As Object, e As EventArgs) Handles RibbonButtonSelezionaLingua.Click, RibbonButtonLanguage2.Click, RibbonButtonLanguage3.Click
        ClassTranslate.Translate().showFormSelectLanguage()
        ' The main window is closed as soon as the language form returns, whatever the user chose
        ' there.
        Me.Close()
    End Sub

    Private Sub RibbonButtonContattaci_Click(sender As Object, e As EventArgs) Handles RibbonButtonContattaci.Click
        Process.Start(New ProcessStartInfo("https://www.software-vendor.example/contatti") With {.UseShellExecute = True})
    End Sub

    Private Sub RibbonButtonRSS_Click(sender As Object, e As EventArgs) Handles RibbonButtonRSS.Click
        ' The current language code from ClassTranslate is appended to the query string, and the
        ' FAQ page below uses it the same way.
        Process.Start(New ProcessStartInfo("https://www.software-vendor.example/category/news/feed/?lang=" & ClassTranslate.Translate().CurrentLanguage & "&rss=1") With {.UseShellExecute = True})
    End Sub

    Private Sub RibbonButtonFAQ_Click(sender As Object, e As EventArgs) Handles RibbonButtonFAQ.Click
        Process.Start(New ProcessStartInfo("https://www.software-vendor.example/faq/?lang=" & ClassTranslate.Translate().CurrentLanguage & "&p=1") With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Returns True only when the request gets a response without any exception. An invalid URL, a
    ''' network failure or an HTTP error status raised by GetResponse all return False. The call
    ''' blocks the calling thread until the request finishes.
    ''' </summary>
    Public Shared Function CheckAddress(URL As String) As Boolean
        Try
            Net.WebRequest.Create(URL).GetResponse()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Sub RibbonTicket_Click(sender As Object, e As EventArgs) Handles RibbonButtonTicket.Click
        Process.Start(New ProcessStartInfo("https://www.software-vendor.example/login") With {.UseShellExecute = True})
    End Sub

    Private Sub RibbonButtonOnline_Click(sender As Object, e As EventArgs) Handles RibbonButtonGeoStruOnline.Click, RibbonButtonDormeToOnline.Click
        ShowGeoApp()
    End Sub

End Class
