' Handles the main window's project commands (new, open, file drop, save, save as, exit, XML
' import and export) and keeps ribbon and context menu items enabled to match the tree selection.
' A timer tick reads the selected node's ClassNodeTag and switches items on or off by node type.
' The project lives in the shared Module_Main.Progetto, and after new, open, drop or import it is
' redrawn into TreeView1 with ToTreeView. Each path that replaces the project first asks
' Module_PreClickOnce.VerificaModifiche and goes on only when the answer is not 1. Save, save as,
' import and export first pass the VerificaLicenza check.
Imports Geostru.Translation
Imports System.Threading
Imports C1.Win.Command
Imports System.IO

Partial Public Class MDIParent1
    Inherits Form

    '****************************************************************
    'PROCEDURA     : Timer1_Tick
    'DATA 		   : 18-10-11
    'DESCRIZIONE   : gestisce i menu sulla base del nodo selezionato
    'PARAMETRI     : 
    'RITORNO       : 
    '****************************************************************
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '/***********************************************************************************************
        'RENDO ATTIVI E DISATTIVI I MENU DI PRIMO LIVELLO
        '/***********************************************************************************************
        Dim AttivaSondaggioRiepilogo As Boolean
        ' Assigned only in the Finally block, from the whole tree rather than from the selected
        ' node.
        Dim AttivaRibbonButtonImportaSondaggiXml As Boolean

        ' The Try has no Catch, so an exception from the casts below still propagates, but only
        ' after Finally has run. Every Return below also runs Finally, so both import-survey
        ' buttons always end the tick with the Finally value. That value replaces whatever any
        ' branch set on them.
        Try
            ' No selection. Items not named here, such as RibbonButtonAggiungiSondaggioRiepilogo,
            ' RibbonButtonApplicaDistribuzione and the project and zone import buttons, keep
            ' whatever state the previous tick left.
            If Me.TreeView1.SelectedNode Is Nothing Then
                '/***********************************************************************************************/
                'SE NON SONO SELEZIONATI ELEMENTI DEL TREEVIEW DISABILITO ALCUNI MENU
                '/***********************************************************************************************/
                'RIBBON CONTROL
                '/***********************************************************************************************/
                Me.RibbonButtonAggiungiZona.Enabled = True
                ' With nothing selected there is no zone to add a survey to, and nothing to delete
                ' or export.
                Me.RibbonButtonAggiungiSondaggio.Enabled = False
                Me.RibbonButtonEliminaZona.Enabled = False
                Me.RibbonButtonEliminaSondaggio.Enabled = False

                '/***********************************************************************************************/
                'MENU CONTEXT
                '/***********************************************************************************************/
                Me.MnuAggiungiZona.Enabled = True
                Me.MnuAggiungiSondaggio.Enabled = False

                ' A single context item deletes either a zone or a survey, so it follows whether
                ' anything deletable is selected.
                Me.MnuElimina.Enabled = False
                Me.CmdEsportaSondaggioXML.Enabled = False
                Me.cmdEsportaZonaXML.Enabled = False
                Me.RibbonButtonEsportaProgettoXML2.Enabled = False
                Me.RibbonButtonEsportaProgettoXML3.Enabled = False

                Me.RibbonButtonEsportaZonaXML2.Enabled = False
                Me.RibbonButtonEsportaZonaXML3.Enabled = False
                Me.RibbonButtonEsportaSondaggioXML.Enabled = False
                Me.RibbonButtonEsportaSondaggioXML3.Enabled = False
                Me.RibbonButtonImportaSondaggioXML.Enabled = False

                ' Nothing depends on the sharing checkbox in any branch of this handler.
                If Me.RibbonCheckBoxAttivaCondivisione.Checked Then
                End If
                Return
            End If

            ' Every tree node's Tag must be a ClassNodeTag. A Tag of another type makes CType
            ' throw InvalidCastException, and an empty Tag fails when NodeType is read.
            If CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona Then
                '/***********************************************************************************************/
                'mi trovo in una zona, attivo le voci per aggiungere sondaggi ed esportare la zona
                '/***********************************************************************************************/
                Me.RibbonButtonAggiungiZona.Enabled = True
                ' A selected zone can take new surveys and can itself be deleted or exported.
                ' Survey-level delete and export stay off.
                Me.RibbonButtonAggiungiSondaggio.Enabled = True
                Me.RibbonButtonEliminaZona.Enabled = True
                Me.RibbonButtonEliminaSondaggio.Enabled = False

                Me.MnuAggiungiZona.Enabled = True
                Me.MnuAggiungiSondaggio.Enabled = True
                Me.MnuElimina.Enabled = True
                Me.CmdEsportaSondaggioXML.Enabled = False
                Me.cmdEsportaZonaXML.Enabled = True
                Me.RibbonButtonEsportaProgettoXML2.Enabled = True
                Me.RibbonButtonEsportaProgettoXML3.Enabled = True

                Me.RibbonButtonEsportaZonaXML2.Enabled = True
                Me.RibbonButtonEsportaZonaXML3.Enabled = True
                Me.RibbonButtonEsportaSondaggioXML.Enabled = False
                Me.RibbonButtonEsportaSondaggioXML3.Enabled = False

                Me.RibbonButtonImportaProgettoXML2.Enabled = True
                Me.RibbonButtonImportaProgettoXML2.Enabled = True

                Me.RibbonButtonImportaZonaXML2.Enabled = True
                Me.RibbonButtonImportaZonaXML2.Enabled = True

                Me.RibbonButtonImportaSondaggioXML.Enabled = True
                Me.RibbonButtonImportaSondaggioXML3.Enabled = True

                If Me.RibbonCheckBoxAttivaCondivisione.Checked Then
                End If

                'il riepilogo dei sondaggi richiede almeno due sondaggi nella zona
                AttivaSondaggioRiepilogo = CType(CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassZona).Sondaggi.Count >= 2
                Me.RibbonButtonAggiungiSondaggioRiepilogo.Enabled = AttivaSondaggioRiepilogo
                Me.MnuAggiungiSondaggioRiepilogo.Enabled = AttivaSondaggioRiepilogo
                Return
            End If

            ' Reached only after the no-selection and zone branches have returned, so those two
            ' cases never change this button.
            Me.RibbonButtonApplicaDistribuzione.Enabled = False
            ' Example: a Stratigrafia node turns this on, fails the survey test that follows, and
            ' ends in the disable-all block. It therefore leaves only distribution and the
            ' Finally-controlled import-survey buttons enabled.
            If CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Sondaggio Or
                CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Stratigrafia Then
                'sono sotto ad un sondaggio quindi rendo attivo il consolidamento distribuzione
                Me.RibbonButtonApplicaDistribuzione.Enabled = True
            End If

            ' SondaggioRiepilogo counts as a survey here but not for distribution above.
            If CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Sondaggio Or
                CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.SondaggioRiepilogo Then
                ' Parent is read with no Nothing check, so survey nodes are expected to sit below
                ' another node. A survey whose parent is not a Zona falls through to the
                ' disable-all block.
                If CType(Me.TreeView1.SelectedNode.Parent.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona Then
                    '/***********************************************************************************************/
                    'mi trovo in un sondaggio, attivo le voci per aggiungere un sondaggio e tolgo quelle per 
                    'aggiungere le zone
                    '/***********************************************************************************************/
                    'RIBBON CONTROL
                    '/***********************************************************************************************/
                    Me.RibbonButtonAggiungiZona.Enabled = False
                    ' On a survey, adding goes to the parent zone, and zone add, delete and export
                    ' are switched off.
                    Me.RibbonButtonAggiungiSondaggio.Enabled = True
                    Me.RibbonButtonEliminaZona.Enabled = False
                    Me.RibbonButtonEliminaSondaggio.Enabled = True

                    '/***********************************************************************************************/
                    'MENU CONTEXT
                    '/***********************************************************************************************/
                    Me.MnuAggiungiZona.Enabled = False

                    Me.MnuAggiungiSondaggio.Enabled = True

                    Me.MnuElimina.Enabled = True
                    ' The context export item and both ribbon survey-export buttons follow the
                    ' survey selection.
                    Me.CmdEsportaSondaggioXML.Enabled = True
                    Me.cmdEsportaZonaXML.Enabled = False
                    Me.RibbonButtonEsportaProgettoXML2.Enabled = True
                    Me.RibbonButtonEsportaProgettoXML3.Enabled = True

                    Me.RibbonButtonEsportaZonaXML2.Enabled = False
                    Me.RibbonButtonEsportaZonaXML3.Enabled = False
                    Me.RibbonButtonEsportaSondaggioXML.Enabled = True
                    Me.RibbonButtonEsportaSondaggioXML3.Enabled = True

                    Me.RibbonButtonImportaProgettoXML2.Enabled = True
                    Me.RibbonButtonImportaProgettoXML2.Enabled = True

                    Me.RibbonButtonImportaZonaXML2.Enabled = True
                    Me.RibbonButtonImportaZonaXML2.Enabled = True

                    Me.RibbonButtonImportaSondaggioXML.Enabled = True
                    Me.RibbonButtonImportaSondaggioXML3.Enabled = True

                    If Me.RibbonCheckBoxAttivaCondivisione.Checked Then
                    End If
                    ' RibbonButtonAggiungiSondaggioRiepilogo is not touched in this branch and
                    ' keeps its earlier state.
                    Return
                End If
            End If

            '********************************************************************************************/
            'TESTO SE LE OPZIONI DI IMPORTAZIONE SONO DISPONIBILI
            '********************************************************************************************/
            Me.RibbonButtonImportaSondaggioXML.Enabled = False

            '/***********************************************************************************************/
            'SONO SU UN NODO CHE NON AMMETTE OPERAZIONI: DISABILITO I MENU
            '/***********************************************************************************************/
            Me.RibbonButtonAggiungiZona.Enabled = False
            ' Any other node type, or a survey not under a zone, lands here: every add, delete,
            ' export and import item is disabled.
            Me.RibbonButtonAggiungiSondaggio.Enabled = False
            Me.RibbonButtonEliminaZona.Enabled = False
            Me.RibbonButtonEliminaSondaggio.Enabled = False

            Me.MnuAggiungiZona.Enabled = False
            Me.MnuAggiungiSondaggio.Enabled = False
            Me.MnuElimina.Enabled = False
            Me.CmdEsportaSondaggioXML.Enabled = False
            Me.cmdEsportaZonaXML.Enabled = False
            Me.RibbonButtonEsportaProgettoXML2.Enabled = False
            Me.RibbonButtonEsportaProgettoXML3.Enabled = False

            Me.RibbonButtonEsportaZonaXML2.Enabled = False
            Me.RibbonButtonEsportaZonaXML3.Enabled = False
            Me.RibbonButtonEsportaSondaggioXML.Enabled = False
            Me.RibbonButtonEsportaSondaggioXML3.Enabled = False

            Me.RibbonButtonImportaProgettoXML2.Enabled = False
            Me.RibbonButtonImportaProgettoXML2.Enabled = False

            Me.RibbonButtonImportaZonaXML2.Enabled = False
            Me.RibbonButtonImportaZonaXML2.Enabled = False

            Me.RibbonButtonImportaSondaggioXML.Enabled = False
            Me.RibbonButtonImportaSondaggioXML3.Enabled = False

            If Me.RibbonCheckBoxAttivaCondivisione.Checked Then
            End If
            Return
        Finally
            '********************************************************************************************/
            'L'IMPORTAZIONE DEI SONDAGGI DIPENDE DAI NODI PRESENTI NEL TREEVIEW
            '********************************************************************************************/
            AttivaRibbonButtonImportaSondaggiXml = NodoTreeViewZonaSelezionata(Me.TreeView1.Nodes) IsNot Nothing
            ' Enabled when NodoTreeViewZonaSelezionata finds a node among TreeView1.Nodes,
            ' whatever type the current selection has.
            Me.RibbonButtonImportaSondaggioXML.Enabled = AttivaRibbonButtonImportaSondaggiXml
            Me.RibbonButtonImportaSondaggioXML3.Enabled = AttivaRibbonButtonImportaSondaggiXml
        End Try
    End Sub

    ''' <summary>
    ''' The context item and RibbonButtonAggiungiZona both lead to zone creation. Only the context
    ''' item is wired in this file.
    ''' </summary>
    Private Sub MnuAggiungiZona_Click(ByVal sender As Object, ByVal e As ClickEventArgs) Handles MnuAggiungiZona.Click
        RoutineAggiungiZona()
    End Sub

    ''' <summary>
    ''' Aggiunta di un sondaggio ad un progetto esistente
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MnuAggiungiSondaggio_Click(ByVal sender As Object, ByVal e As C1.Win.Command.ClickEventArgs) Handles MnuAggiungiSondaggio.Click
        ' Timer1_Tick enables this item only when a zone or a survey under a zone is selected.
        RoutineAggiungiSondaggio()
    End Sub

    ''' <summary>
    ''' The context menu item and the toolbar button share one delete routine and pass their own
    ''' sender and event arguments.
    ''' </summary>
    Private Sub MnuElimina_Click(sender As Object, e As ClickEventArgs) Handles MnuElimina.Click
        EliminaElementoSelezionato(sender, e)
    End Sub

    Private Sub ToolElimina_Click(sender As Object, e As EventArgs) Handles ToolElimina.Click
        EliminaElementoSelezionato(sender, e)
    End Sub

    ''' <summary>
    ''' The ribbon and the quick bar buttons both start a new project.
    ''' </summary>
    Private Sub RibbonButtonNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonNuovo.Click, RibbonButtonNuovoBarra.Click
        CreaNuovoProgetto()
    End Sub

    ''' <summary>
    ''' Risposta is passed ByRef so the caller can read the answer VerificaModifiche gave. The
    ''' import handler relies on this to stop when the answer was not 0.
    ''' </summary>
    Private Sub CreaNuovoProgetto(Optional ByRef Risposta As Integer = 0)
        Dim gr As ClassZona

        ' Called with False here and in SaveAs, and with True only in Save. It runs before the
        ' user is asked about changes.
        SalvaUltimeModifiche(False)

        'permesso solo lo yes o il no, non è ammesso il tasto cancel
        Module_PreClickOnce.VerificaModifiche(Risposta)

        ' When Risposta comes back as 1, the current project, tree and editor panel are all left
        ' as they were.
        If Risposta <> 1 Then

            '/***********************************************************************************************/
            'seleziono di NON salvare, oppure ho selezionato si ed è stato terminato corretamente
            'il salvataggio dei dati
            '/***********************************************************************************************/
            'pulisce pannello centrale con tutti dentro
            SplitContainer1.Panel2.Controls.Clear()
            ' With a blank name the late call goes to the editor's default member: an editor
            ' without one is left as it is, and the new project goes on.
            If Module_PreClickOnce.OpenedControl IsNot Nothing Then
                Try
                    CallByName(Module_PreClickOnce.OpenedControl, "", CallType.Method)
                Catch ex As MissingMemberException
                End Try
            End If
            ' Cleared even when the call above failed, so no editor from the old project stays
            ' referenced.
            Module_PreClickOnce.OpenedControl = Nothing

            ' A fresh project and a fresh error list replace the shared ones. Code holding the old
            ' Progetto keeps a stale reference.
            Module_Main.Progetto = New ClassProgetto
            ClassPub.ElencoErrori = New List(Of ThreadExceptionEventArgs)

            ' The starting zone gets a translated name, with the Italian text as the fallback.
            gr = New ClassZona(ClassTranslate.Translate().Lr(5028, "Ubicazione generica"))
            Module_Main.Progetto.AddZona(gr)

            'situazione inziale del tree view
            Module_Main.Progetto.ToTreeView(Me.TreeView1)
            ' Selecting the first node lets the next Timer1_Tick set the menus for it.
            Me.TreeView1.SelectedNode = Me.TreeView1.Nodes(0)

        End If

    End Sub

    Private Sub RibbonButtonOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonOpen.Click, RibbonButtonApriBarra.Click
        ' Same answer rule as CreaNuovoProgetto, but the panel is not cleared and no new project
        ' is built here. The loading is left to CaricaProgetto.
        Dim Risposta As Integer = 0
        'permesso solo lo yes o il no, non è ammesso il tasto cancel
        Module_PreClickOnce.VerificaModifiche(Risposta)

        If Risposta <> 1 Then
            Module_PreClickOnce.CaricaProgetto("", "")

            ' The window title and both color pickers are refreshed from the loaded project,
            ' because they are not bound to it.
            Me.Text = Application.ProductName & "" & Module_Main.Progetto.ZippedName
            RibbonColorPicker1.DefaultColor = Module_Main.Progetto.TableTitleColor
            RibbonColorPickerIntestazioneTabelle.DefaultColor = Module_Main.Progetto.TableFixedColor

            'situazione inziale del tree view
            Module_Main.Progetto.ToTreeView(Me.TreeView1)
            ' Guarded because the loaded project may produce an empty tree.
            If Me.TreeView1.Nodes.Count > 0 Then
                Me.TreeView1.SelectedNode = Me.TreeView1.Nodes(0)
            End If
            Me.TreeView1.ExpandAll()

            ' Records the project's FileName in the recent list, then empties the error list for
            ' the new session.
            Module_PreClickOnce.recentDocuments.Update(Module_Main.Progetto.FileName)
            ClassPub.ElencoErrori = New List(Of ThreadExceptionEventArgs)
        End If
    End Sub

    Private Sub TreeView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragEnter
        ' The default effect of None refuses the drop. Only a file list whose first entry is a
        ' project file (CVSOIL_EXT) is accepted, in any letter case.
        e.Effect = DragDropEffects.None

        '/***********************************************************************************************/
        'ho trascinato un file su un TREEVIEW
        '/***********************************************************************************************/
        If Not e.Data Is Nothing Then
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                ' TryCast yields Nothing when the drop data is not a string array, and the drop is
                ' then refused.
                Dim c As String() = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
                If Not c Is Nothing AndAlso
                   c.Length > 0 Then
                    'mi fa puntare sempre al primo file della lista
                    Select Case Path.GetExtension(c(0)).ToLower
                        Case "." & ClassProgetto.CVSOIL_EXT
                            '/***********************************************************************************************/
                            'sta passando sull'area del treeview un file di progetto
                            '/***********************************************************************************************/
                            e.Effect = DragDropEffects.Copy
                    End Select
                End If
            End If
        End If
        '/***********************************************************************************************/
    End Sub

    Private Sub TreeView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragDrop
        Try
            ' Repeats the DragEnter checks, because this handler does not rely on them.
            Dim c As String() = TryCast(e.Data.GetData(DataFormats.FileDrop), String())

            If c Is Nothing Then Return
            If c.Length = 0 Then Return

            '/***********************************************************************************************/
            'ho trascinato su un treeview un file di progetto
            '/***********************************************************************************************/
            Dim d As String = c(0)
            Select Case Path.GetExtension(d).ToLower

                Case "." & ClassProgetto.CVSOIL_EXT
                    ' File.Exists is False for a missing path and also for a folder whose name
                    ' ends like a project file. In both cases the drop is ignored.
                    If Not File.Exists(d) Then
                        Return
                    End If

                    ' Same answer rule as the open command: an answer of 1 drops the file without
                    ' loading it.
                    Dim f As Integer = 0
                    'permesso solo lo yes o il no, non è ammesso il tasto cancel
                    Module_PreClickOnce.VerificaModifiche(f)

                    If f = 1 Then
                        Return
                    End If

                    ' Unlike the open command, the dropped path is handed to CaricaProgetto
                    ' directly.
                    Module_PreClickOnce.CaricaProgetto(d, "")

                    ' From here on, the steps match the open command: title, colors, tree,
                    ' selection, recent list and error list.
                    Me.Text = Application.ProductName & "" & Module_Main.Progetto.ZippedName
                    RibbonColorPicker1.DefaultColor = Module_Main.Progetto.TableTitleColor
                    RibbonColorPickerIntestazioneTabelle.DefaultColor = Module_Main.Progetto.TableFixedColor

                    Module_Main.Progetto.ToTreeView(Me.TreeView1)
                    If Me.TreeView1.Nodes.Count > 0 Then
                        Me.TreeView1.SelectedNode = Me.TreeView1.Nodes(0)
                    End If
                    Me.TreeView1.ExpandAll()

                    Module_PreClickOnce.recentDocuments.Update(Module_Main.Progetto.FileName)
                    ClassPub.ElencoErrori = New List(Of ThreadExceptionEventArgs)
            End Select
        Catch ex As Exception
            ' Any failure while loading or redrawing is shown to the user instead of escaping the
            ' drag handler.
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
        End Try
    End Sub

    ''' <summary>
    ''' Both save commands run only after VerificaLicenza passes. SaveAs passes False to
    ''' SalvaUltimeModifiche and True to SalvaProgetto, and Save does the opposite.
    ''' </summary>
    Public Sub SaveAs(sender As Object, e As EventArgs) Handles RibbonButtonSaveAs.Click, RibbonButtonSalvaConNomeBarra.Click
        '/***********************************************************************************************/
        'salva con nome
        '/***********************************************************************************************/
        If Module_PreClickOnce.VerificaLicenza(Me.NotifyIcon1, True, False) Then
            SalvaUltimeModifiche(False)
            'salva nuovo con il salva con nome
            Module_PreClickOnce.SalvaProgetto(True)
            ' FileName is read after saving, so a name chosen during save as is the one recorded.
            Module_PreClickOnce.recentDocuments.Update(Module_Main.Progetto.FileName)
        End If

    End Sub
    Public Sub Save(sender As Object, e As EventArgs) Handles RibbonButtonSave.Click, RibbonButtonSalvaBarra.Click
        '/***********************************************************************************************/
        'salva il contenuto dall'interno al contenitore principale
        '/***********************************************************************************************/
        If Module_PreClickOnce.VerificaLicenza(Me.NotifyIcon1, True, False) Then
            SalvaUltimeModifiche(True)
            Module_PreClickOnce.SalvaProgetto(False)
            Module_PreClickOnce.recentDocuments.Update(Module_Main.Progetto.FileName)
        End If
    End Sub


    '****************************************************************
    'PROCEDURA     : Exit_
    'DATA 		   : 30-04-04 , agg. in 06-01-11
    'DESCRIZIONE   : chiude la finestra principale
    'PARAMETRI     : 
    'RITORNO       : 
    '****************************************************************
    Public Sub Exit_() Handles RibbonButtonEsci.Click
        ' Close goes through the form's normal closing events, so any FormClosing handler still
        ' runs.
        Me.Close()
    End Sub


    '****************************************************************
    'PROCEDURA     : RibbonButtonEsportaProgettoXML2_Click
    'DATA 		   : 10-03-11
    'DESCRIZIONE   : invoca l'export in xml del progetto
    'PARAMETRI     : 
    'RITORNO       : 
    '****************************************************************
    Private Sub RibbonButtonEsportaProgettoXML2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonEsportaProgettoXML2.Click, RibbonButtonEsportaProgettoXML3.Click
        ' Export and import pass False as the second VerificaLicenza argument, while both saves
        ' pass True.
        If Module_PreClickOnce.VerificaLicenza(Me.NotifyIcon1, False, False) Then
            Module_Main.Progetto.XmlExport()
        End If
    End Sub


    '****************************************************************
    'PROCEDURA     : RibbonButtonImportaProgettoXML_Click
    'DATA 		   : 25-04-11
    'DESCRIZIONE   : importa un progetto da XML
    'PARAMETRI     : 
    'RITORNO       : 
    '****************************************************************
    Private Sub RibbonButtonImportaProgettoXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonImportaProgettoXML2.Click, RibbonButtonImportaProgettoXML3.Click
        If Module_PreClickOnce.VerificaLicenza(Me.NotifyIcon1, False, False) Then
            ' The XML is read into a separate project first. A failed or throwing import leaves
            ' the current project and tree untouched, and the exception is not shown.
            Dim progettoImportato As New ClassProgetto
            Dim ok As Boolean = False
            Try
                ok = progettoImportato.XMLImport("")
            Catch ex As Exception
                ok = False

            End Try
            '/***********************************************************************************************/
            'SE HO ESEGUITO L'IMPORT CORRETTAMENTE ALLORA AZZERO IL DOCUMENTO ATTUALMENTE IN MEMORIA
            '/***********************************************************************************************/
            If ok Then
                Dim i As Integer = 0
                ' CreaNuovoProgetto asks about unsaved changes and clears the view. When i comes
                ' back above 0, the imported project is discarded and the current one stays.
                CreaNuovoProgetto(i)
                If i > 0 Then Return
                '/***********************************************************************************************/
                'IMPORTO IL PROGETTO DAL FILE XML
                '/***********************************************************************************************/
                Module_Main.Progetto = progettoImportato
                progettoImportato.ToTreeView(Me.TreeView1)
                '/***********************************************************************************************/
            End If

        End If
    End Sub


    '****************************************************************
    'PROCEDURA     : RibbonButtonEsportaZonaXML2_Click
    'DATA 		   : 23-04-11
    'DESCRIZIONE   : Esporta la zona in XML
    'PARAMETRI     : 
    'RITORNO       : 
    '****************************************************************
    Private Sub RibbonButtonEsportaZonaXML2_Click() Handles RibbonButtonEsportaZonaXML2.Click, RibbonButtonEsportaZonaXML3.Click, cmdEsportaZonaXML.Click
        If Module_PreClickOnce.VerificaLicenza(Me.NotifyIcon1, False, False) Then
            '/***********************************************************************************************/
            'ESPORTO LA ZONA ATTIVA
            '/***********************************************************************************************/
            If Not Me.TreeView1.SelectedNode Is Nothing Then
                Dim Zona As ClassZona = Nothing

                '/***********************************************************************************************/
                If CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona Then
                    Zona = CType(CType(Me.TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassZona)
                    ' The zone is looked up again by ID in the current project, so the export uses
                    ' the project's own object. If no zone matches, nothing is exported.
                    Zona = Module_Main.Progetto.FindZona(CInt(Zona.ID))
                End If
                ' Selections other than a zone leave Zona as Nothing, and the command then does
                ' nothing.
                If Not Zona Is Nothing Then Zona.XmlExport()

            End If
        End If

    End Sub


End Class
