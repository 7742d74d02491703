' Builds the main window's project tree, its startup sequence and a few ribbon commands. Progetto
' holds the project model, and TreeView1 shows it, with each node's Tag a ClassNodeTag that
' carries a node type and an object. New zones are added to both the model and the tree directly.
' New boreholes are added to the model only, after which the whole tree is rebuilt with ToTreeView
' and FindNode locates the new node by its Id. The startup handler translates the form, loads the
' recent documents, then opens a project named on the command line or falls back to
' InitWith_ClassProgetto, and only after that loads settings and starts the update checks.
' ClassPub.ElencoErrori collects errors; it is reset when a project is opened from the templates
' folder, and its contents go into the support email.
Imports System.Net.Http
Imports System.IO.Compression
Imports System.Threading
Imports System.Diagnostics.Process
Imports C1.Win.Themes
Imports C1.Win.List
Imports C1.Win.Input
Imports C1.Win.FlexGrid
Imports C1.Win.Ribbon
Imports C1.Win.C1Chart
Imports System.Resources
Imports System.Net.Mail
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports C1.Win.SuperTooltip
Imports C1.Win.Dialogs
Imports C1.Win.Command
Imports C1.Win.Localization
Imports Geostru.WebBrowserControl.ClassOsmMap
Imports Geostru.Translation

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form


    Public Sub RoutineAggiungiZona() Handles RibbonButtonAggiungiZona.Click

        ' Called before the zone is created, so whatever it saves concerns the node that is
        ' selected before the tree changes.
        SalvaUltimeModifiche(False)

        Dim input As String
        input = InputBox(ClassTranslate.Translate.Lr(5178, ""), Application.ProductName, ClassTranslate.Translate.Lr(5028, ""))
        ' InputBox returns an empty string both for an empty entry and for Cancel, so either one
        ' creates no zone. A name made only of spaces has length above zero and is accepted.
        If Not input.Length > 0 Then
            Exit Sub
        End If
        Dim m_ClassZona As New CVSoil.ClassZona(input)
        Dim m_subTreeNode As System.Windows.Forms.TreeNode

        Progetto.AddZona(m_ClassZona)

        m_subTreeNode = New System.Windows.Forms.TreeNode(m_ClassZona.Nome)
        m_subTreeNode.ImageIndex = 0
        m_subTreeNode.SelectedImageIndex = 0
        ' The tag holds what Copy returns, not the instance passed to AddZona. That is why
        ' RoutineAggiungiSondaggio looks the zone up again by ID with FindZona before changing it.
        m_subTreeNode.Tag = New ClassNodeTag(m_ClassZona.Copy, EnumNodeType.Zona)
        TreeView1.Nodes.Add(m_subTreeNode)

        TreeView1.SelectedNode = m_subTreeNode

    End Sub

    Public Sub RoutineAggiungiSondaggio() Handles RibbonButtonAggiungiSondaggio.Click

        ' With nothing selected there is no zone to attach a borehole to, so the command does
        ' nothing.
        If TreeView1.SelectedNode Is Nothing Then
            Exit Sub
        End If

        SalvaUltimeModifiche(False)


        Dim mtrvNode = TreeView1.SelectedNode
        Dim m_ClassZona As ClassZona = Nothing

        ' A zone node gives its own zone, and a borehole or borehole summary node gives the zone
        ' of its parent node. Any other node type leaves m_ClassZona as Nothing, and the block at
        ' the If Not m_ClassZona Is Nothing check is skipped.
        If CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Zona Then
            m_ClassZona = CType(CType(TreeView1.SelectedNode.Tag, ClassNodeTag).Obj, ClassZona)
            m_ClassZona = Progetto.FindZona(CInt(m_ClassZona.ID))

        ElseIf CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.Sondaggio Or CType(TreeView1.SelectedNode.Tag, ClassNodeTag).NodeType = EnumNodeType.SondaggioRiepilogo Then
            ' This assumes a borehole node sits directly under its zone node. The zone is then
            ' resolved through Progetto by ID, so the borehole is added to the model's zone rather
            ' than to the tag's object.
            m_ClassZona = CType(CType(TreeView1.SelectedNode.Parent.Tag, ClassNodeTag).Obj, ClassZona)
            m_ClassZona = Progetto.FindZona(CInt(m_ClassZona.ID))
            mtrvNode = TreeView1.SelectedNode.Parent
        End If

        Dim input As String
        If Not m_ClassZona Is Nothing Then
            input = InputBox(ClassTranslate.Translate.Lr(5179, ""), Application.ProductName, ClassTranslate.Translate.Lr(5014, ""))
            If Not input.Length > 0 Then
                Exit Sub
            End If
            Dim NewSondaggio As New ClassSondaggio(input)

            ' Each new borehole starts with one stratum at index 0. That stratum holds seventeen
            ' geotechnical parameters, one for each enum member listed, added in this fixed order.
            With NewSondaggio
                ' AGGIUNTA AUTOMATICA DEL PRIMO STRATO
                .Stratigrafia(0) = New ClassStrato
                ' AGGIUNTA AUTOMATICA DEI PARAMETRI DEL PRIMO STRATO
                With .Stratigrafia(0).Parametri
                    'INSERT PARAMETRO ANGOLO ATTRITO PICCO
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.AngoloAttritoPicco))

                    'INSERT PARAMETRO COHESIONE DRENATA
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneDrenata))

                    'INSERT PARAMETRO COHESIONE NON DRENATA
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneNonDrenata))

                    'INSERT PARAMETRO DENSITA RELATIVA
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.DensitaRelativa))

                    'INSERT PARAMETRO INDICE DI CONSISTENZA
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.IndiceConsistenza))

                    'INSERT PARAMETRO MODULO COMPRESSIONE EDOMETRICA
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModCompressEdometrica))

                    'INSERT PARAMETRO MODULO DI TAGLIO IN CONDIZIONI DRENATE (LIVELLO NON SPECIFICATO)
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloTaglio))

                    'INSERT PARAMETRO MODULO DI YOUNG
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloYoung))

                    'INSERT PARAMETRO NSPT
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.NSPT))

                    'INSERT PARAMETRO PESO DI VOLUME NATURALE
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeNaturale))

                    'INSERT PARAMETRO PESO DI VOLUME SATURO
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeSaturo))

                    'INSERT PARAMETRO POCKET PENETROMETER
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PocketPenetrometer))

                    'INSERT PARAMETRO POISSON RATIO
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PoissonRatio))

                    'INSERT PARAMETRO RESISTENZA A COMPRESSIONE UNIASSIALE
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenaCompressioneUniassiale))

                    'INSERT PARAMETRO RESISTENZA PUNTA STATICO
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenzaPuntaStatico))

                    'INSERT PARAMETRO UMIDITA NATURALE
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.UmiditaNaturale))

                    'INSERT PARAMETRO VELOCITA ONDE DI TAGLIO
                    .Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.VelocitaOndeTaglio))
                End With
            End With

            m_ClassZona.Sondaggi.Add(NewSondaggio)
            ' The tree is rebuilt from the whole project, so every earlier node object is
            ' replaced. The new borehole's node can only be found by searching the rebuilt tree.
            Progetto.ToTreeView(TreeView1)
            ' FindNode matches zone IDs and borehole Ids with the same number, and it returns the
            ' first match in depth-first order, so the search starts under the zone's own node.
            TreeView1.SelectedNode = FindNode(TreeView1.Nodes(Progetto.Zone.IndexOf(m_ClassZona)).Nodes, CInt(NewSondaggio.Id))
            ' Expands the owning zone node and everything below it, so the newly selected borehole
            ' is visible.
            TreeView1.SelectedNode.Parent.ExpandAll()
        End If

    End Sub

    ''' <summary>
    ''' Depth-first search in pre-order that returns the first zone or borehole node whose ID equals
    ''' nodeId, or Nothing. Nodes without a Tag, or of another type, are never matched but their
    ''' children are still searched. Example: if root zone ID 1 has child boreholes Id 1 and 2,
    ''' searching for 2 fails on the zone, recurses, and returns the second child.
    ''' </summary>
    Private Function FindNode(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal nodeId As Integer) As System.Windows.Forms.TreeNode
        Dim foundNode As System.Windows.Forms.TreeNode = Nothing
        For Each node As System.Windows.Forms.TreeNode In nodes
            If node.Tag IsNot Nothing Then
                Select Case CType(node.Tag, ClassNodeTag).NodeType
                    Case EnumNodeType.Zona
                        If CType(CType(node.Tag, ClassNodeTag).Obj, ClassZona).ID = nodeId Then
                            Return node
                        End If
                    Case EnumNodeType.Sondaggio, EnumNodeType.SondaggioRiepilogo
                        If CType(CType(node.Tag, ClassNodeTag).Obj, ClassSondaggio).Id = nodeId Then
                            Return node
                        End If
                End Select
            End If
            ' The search recurses even when the current node did not match. The loop stops at the
            ' first hit found in a subtree, so earlier branches win.
            foundNode = FindNode(node.Nodes, nodeId)
            If foundNode IsNot Nothing Then
                Exit For
            End If
        Next
        Return foundNode
    End Function


    Private Sub MDIParent1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The form stays hidden while a project is chosen and loaded. The import and file-open
        ' branches make it visible themselves.
        Me.Visible = False

        RibbonButtonAggiornamento.Visible = False
        RibbonTab4.Visible = False

        Me.AllowDrop = True
        TreeView1.AllowDrop = True

        RibbonLabelVersione.Text = Application.ProductName & " " & Application.ProductVersion
        Me.NotifyIcon1.Text = Application.ProductName
        ClassTranslate.Translate.translateForm(Me)
        ClassTranslate.Translate.translateContextMenu(C1ContextMenu1)

        HelpProvider1.HelpNamespace = ClassPub.HelpFile
        HelpProvider1.SetHelpString(Me, "")
        HelpProvider1.SetShowHelp(Me, True)

        ClassPub.BarraNavigazione = New ClassBarraNavigazione

        'INTESTAZIONI A SINISTRA TUTTO MAIUSCOLO
        For Each a As C1.Win.Ribbon.RibbonTab In C1Ribbon1.Tabs
            ' Runs after translateForm, so the uppercasing applies to the translated tab captions.
            a.Text = a.Text.ToUpper
        Next

        ' The recent list is made before a project given on the command line is added to it.
        Module_PreClickOnce.CaricaDocumentiRecenti()

        ' Any failure during project loading below shows a message and closes the form.
        Try
            'Setta variabile globale KEY_KEY
            Try
                ' A failure here is only reported and startup continues. SaveSetting on the next
                ' line then uses whatever value KEY_KEY holds.
                InitKeyKey()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            'Setta percorso updater
            SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, KEY_KEY, Application.ExecutablePath)

            ' Element 0 is the program path, so args(1) is the first real argument.
            Dim args() As String = Environment.GetCommandLineArgs()

            If args.Length > 1 Then
                ' The form is "/import <xml path>". If the path is missing, pathXML is "",
                ' File.Exists is False, and nothing is imported, though CloseOpenFiles has already
                ' run.
                If args(1) = "/import" Then

                    CloseOpenFiles()

                    Dim p As New ClassProgetto

                    Try
                        Dim pathXML As String = If(args.Length > 2, args(2), "")
                        If File.Exists(pathXML) Then
                            ' Progetto is replaced only after XMLImport returns. If the import
                            ' throws, the message is shown and the previous project stays in
                            ' place.
                            p.XMLImport(pathXML)
                            Progetto = p
                            p.ToTreeView(TreeView1)
                            TreeView1.SelectedNode = TreeView1.Nodes(0)
                            TreeView1.ExpandAll()
                            Me.Visible = True
                            ' Lets the form paint once it is visible, before it is maximized.
                            Windows.Forms.Application.DoEvents()
                            Me.WindowState = FormWindowState.Maximized
                        End If
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    End Try
                ElseIf IO.File.Exists(args(1)) And IO.Path.GetExtension(args(1)).ToLower = "." & ClassProgetto.CVSOIL_EXT Then
                    Module_PreClickOnce.CaricaProgetto(args(1), "")
                    Me.Text = Application.ProductName & " " & Progetto.ZippedName
                    Progetto.ToTreeView(TreeView1)

                    If TreeView1.Nodes.Count > 0 Then
                        TreeView1.SelectedNode = TreeView1.Nodes(0)
                    End If

                    TreeView1.ExpandAll()

                    ' Adds the opened file to the recent documents list that
                    ' CaricaDocumentiRecenti built earlier.
                    recentDocuments.Update(Progetto.FileName)

                    Me.Visible = True
                Else
                    ' aperture
                    InitWith_ClassProgetto()

                End If
            Else
                'aperture
                InitWith_ClassProgetto()


            End If

            ' Reached after every branch, so the pickers take their defaults from whichever
            ' project is current at this point.
            RibbonColorPicker1.DefaultColor = Progetto.TableTitleColor
            RibbonColorPickerIntestazioneTabelle.DefaultColor = Progetto.TableFixedColor

            Me.WindowState = FormWindowState.Maximized
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try

        RibbonButtonAggiornamento.Text = "" & Application.ProductName & " " & Application.ProductVersion

        RibbonStatusDescription.Text = ""

        Windows.Forms.Application.DoEvents()

        Module_PreClickOnce.CaricaImpostazioni()

        AggiornaTextStatus()

        ClassPub.Aggiornamenti.Inizializza(RibbonLabelVersione, RibbonButtonAggiornamento, RibbonButtonVersioneEControllo, ClassTranslate.Translate.CurrentLanguage, Me)

        UpdaterFlow.CleanupPreviousBackups()

        ' These captions hold a translation number in Tag. Val turns a non-numeric Tag into 0, so
        ' such a tag is looked up as entry 0.
        RibbonTextBox1.Text = ClassTranslate.Translate.Lr(CInt(Val(RibbonTextBox1.Tag)), "")
        RibbonButtonLanguage2.Text = ClassTranslate.Translate.Lr(CInt(Val(RibbonButtonLanguage2.Tag)), "") & "" & ClassTranslate.Translate.CurrentLanguage
        RibbonButtonLanguage3.Text = RibbonButtonLanguage2.Text
        RibbonButtonOpzioni2.Text = ClassTranslate.Translate.Lr(CInt(Val(RibbonButtonOpzioni2.Tag)), "")

        ' The tutorial page is shown only for the DEMO or TRIAL edition, and only when the program
        ' was started with no arguments. Opening a file from the shell therefore skips it.
        If (ClassRegistrazione.VersioneGPA_WP() = ClassRegistrazione.EVersion.DEMO Or ClassRegistrazione.VersioneGPA_WP() = ClassRegistrazione.EVersion.TRIAL) And (My.Application.CommandLineArgs.Count = 0) Then

            Dim m_pathHTMLDEMO As String = Application.StartupPath & "\docs\tutorial_demo.html"

            ShowHtml(m_pathHTMLDEMO, False)

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the window title and the version label from scratch on each call. Both are assigned
    ''' before suffissoVersione is appended, so repeated calls do not pile up text. The project name
    ''' is added only when the project has a file name.
    ''' </summary>
    Private Sub AggiornaTextStatus()
        Me.Text = Application.ProductName
        If Progetto.FileName.Length > 0 Then
            Me.Text = Application.ProductName & "" & Progetto.ZippedName
        End If

        RibbonButtonVersioneEControllo.Text = ClassTranslate.Translate.Lr(CInt(Val(RibbonButtonVersioneEControllo.Tag)), "")

        RibbonLabelVersione.Text = Application.ProductName & "" & Application.ProductVersion

        Dim suffissoVersione As String = ""
        Dim versione As ClassRegistrazione.EVersion = ClassRegistrazione.VersioneGPA_WP()

        Select Case versione
            Case ClassRegistrazione.EVersion.BASIC
                suffissoVersione = ""
            Case ClassRegistrazione.EVersion.DEMO
                suffissoVersione = ""
            Case ClassRegistrazione.EVersion.TRIAL
                suffissoVersione = ""
            Case ClassRegistrazione.EVersion.FULL
        End Select

        RibbonLabelVersione.Text &= suffissoVersione
    End Sub

    Private Sub RibbonButtonAggiornamento_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonAggiornamento.MouseEnter
        ' The tooltip appears only when there is warning text, and it is anchored to the status
        ' bar rather than to the button.
        If Not String.IsNullOrEmpty(ClassPub.Aggiornamenti.WarningText) Then
            ToolTipStatus.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
            ToolTipStatus.Show(ClassPub.Aggiornamenti.WarningText, C1StatusBar1)
        End If
    End Sub


    Private Sub ApriCartellaPrincipale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonApriCartellaPrincipale.Click
        ' BlockMultiExe starts at 0. Opening is abandoned when it is 1 after VerificaModifiche
        ' returns.
        Dim BlockMultiExe As Integer = 0
        Module_PreClickOnce.VerificaModifiche(BlockMultiExe)
        If BlockMultiExe = 1 Then Exit Sub
        ' Uses the Templates folder under the startup path if it exists, and otherwise the startup
        ' path itself.
        Dim templatesPath As String = IO.Path.Combine(Application.StartupPath, "Templates")
        If Not IO.Directory.Exists(templatesPath) Then
            templatesPath = Application.StartupPath
        End If
        Module_PreClickOnce.CaricaProgetto("", templatesPath)
        Me.Text = Application.ProductName & "" & Progetto.ZippedName
        RibbonColorPicker1.DefaultColor = Progetto.TableTitleColor
        RibbonColorPickerIntestazioneTabelle.DefaultColor = Progetto.TableFixedColor
        Progetto.ToTreeView(TreeView1)
        If TreeView1.Nodes.Count > 0 Then
            TreeView1.SelectedNode = TreeView1.Nodes(0)
        End If
        TreeView1.ExpandAll()
        recentDocuments.Update(Progetto.FileName)
        ' Starts a new error list, so a later support email reports only errors recorded after
        ' this project was opened.
        ClassPub.ElencoErrori = New List(Of System.Threading.ThreadExceptionEventArgs)
    End Sub

    Private Sub SendEmail(sender As Object, e As EventArgs) Handles RibbonButtonInviaEmail.Click
        ' Nothing happens unless the connection check passes.
        If Module_PreClickOnce.VerificaConnessione(NotifyIcon1, False, False) Then
            Dim prompt As String = ClassTranslate.Translate.Lr(5476, "")
            Dim saveDone As Boolean = False
            ' Saving is optional. The project file is attached only when the user chose to save in
            ' this call, the project has a file name, and that file exists on disk.
            If MessageBox.Show(prompt, Application.ProductName, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Save(Me, EventArgs.Empty)
                saveDone = True
            End If
            Dim m_dialogEmail As New DialogSendEmail
            m_dialogEmail.C1TextBoxDa.Value = ClassRegistrazione.LicenzaGPA_WP.Email
            m_dialogEmail.C1TextBoxA.Value = "support@cvsoil.example"
            m_dialogEmail.C1TextBoxOggetto.Value = Application.ProductName & " " & Application.ProductVersion
            If saveDone Then
                If Progetto.FileName.Length > 0 Then
                    If IO.File.Exists(Progetto.FileName) Then
                        m_dialogEmail.C1TextBoxFile.Value = IO.Path.GetFileName(Progetto.FileName)
                        m_dialogEmail.FileName = Progetto.FileName
                    End If
                End If
            End If

            Dim bodyText As String = ""

            ' Each recorded exception adds its message and stack trace to the body, under one
            ' header line, so an empty error list leaves the body blank.
            If ClassPub.ElencoErrori.Count > 0 Then
                bodyText &= vbCrLf & "C'è stato un errore" & vbCrLf
                For a = 0 To ClassPub.ElencoErrori.Count - 1
                    bodyText &= ClassPub.ElencoErrori.Item(a).Exception.Message & vbCrLf & ClassPub.ElencoErrori.Item(a).Exception.StackTrace & vbCrLf
                Next
            End If

            m_dialogEmail.C1TextBoxCorpo.Value = vbCrLf & bodyText
            m_dialogEmail.C1TextBoxCorpo.Focus()
            m_dialogEmail.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            m_dialogEmail.Dispose()

        End If

    End Sub


End Class
