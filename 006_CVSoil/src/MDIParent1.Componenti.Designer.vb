Partial Class MDIParent1
    Inherits Form

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(MDIParent1))
        ToolStripStatusLabel = New ToolStripStatusLabel()
        ToolTip = New ToolTip(components)
        SplitContainer1 = New SplitContainer()
        TreeView1 = New TreeView()
        ImageList1 = New ImageList(components)
        ToolStripButton1 = New ToolStripButton()
        Timer1 = New Timer(components)
        C1ContextMenu1 = New C1.Win.Command.C1ContextMenu()
        C1CommandLink2 = New C1.Win.Command.C1CommandLink()
        MnuAggiungiZona = New C1.Win.Command.C1Command()
        C1CommandLink3 = New C1.Win.Command.C1CommandLink()
        MnuAggiungiSondaggio = New C1.Win.Command.C1Command()
        C1CommandLink10 = New C1.Win.Command.C1CommandLink()
        MnuAggiungiSondaggioRiepilogo = New C1.Win.Command.C1Command()
        C1CommandLink1 = New C1.Win.Command.C1CommandLink()
        mnusep2 = New C1.Win.Command.C1Command()
        C1CommandLink5 = New C1.Win.Command.C1CommandLink()
        MnuElimina = New C1.Win.Command.C1Command()
        C1CommandLink4 = New C1.Win.Command.C1CommandLink()
        mnusep1 = New C1.Win.Command.C1Command()
        C1CommandLink8 = New C1.Win.Command.C1CommandLink()
        C1CommandImportaSondaggioXML = New C1.Win.Command.C1Command()
        C1CommandLink9 = New C1.Win.Command.C1CommandLink()
        C1Command1 = New C1.Win.Command.C1Command()
        C1CommandLink7 = New C1.Win.Command.C1CommandLink()
        CmdEsportaSondaggioXML = New C1.Win.Command.C1Command()
        C1CommandLink6 = New C1.Win.Command.C1CommandLink()
        cmdEsportaZonaXML = New C1.Win.Command.C1Command()
        C1CommandHolder1 = New C1.Win.Command.C1CommandHolder()
        ToolElimina = New ToolStripButton()
        RibbonTab1 = New C1.Win.Ribbon.RibbonTab()
        RibbonGroup1 = New C1.Win.Ribbon.RibbonGroup()
        C1Ribbon1 = New C1.Win.Ribbon.C1Ribbon()
        RibbonApplicationMenu1 = New C1.Win.Ribbon.RibbonApplicationMenu()
        RibbonButtonEsci = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonNuovo = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonOpen = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonSave = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonSaveAs = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator3 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonApriCartellaPrincipale = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator4 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonImportaProgettoXML2 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEsportaProgettoXML2 = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator6 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonImportaZonaXML2 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEsportaZonaXML2 = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator17 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonInviaEmail = New C1.Win.Ribbon.RibbonButton()
        RibbonBottomToolBar1 = New C1.Win.Ribbon.RibbonBottomToolBar()
        RibbonConfigToolBar1 = New C1.Win.Ribbon.RibbonConfigToolBar()
        RibbonMenu1 = New C1.Win.Ribbon.RibbonMenu()
        RibbonButtonOpzioni2 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonLanguage2 = New C1.Win.Ribbon.RibbonButton()
        RibbonQat1 = New C1.Win.Ribbon.RibbonQat()
        RibbonButtonSalvaBarra = New C1.Win.Ribbon.RibbonButton()
        RibbonTab2 = New C1.Win.Ribbon.RibbonTab()
        RibbonGroup2 = New C1.Win.Ribbon.RibbonGroup()
        RibbonButtonNuovoBarra = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonApriBarra = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonSalvaConNomeBarra = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator20 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonSeparator1 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonSplitButton1 = New C1.Win.Ribbon.RibbonSplitButton()
        RibbonButtonImportaProgettoXML3 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonImportaZonaXML3 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonImportaSondaggioXML3 = New C1.Win.Ribbon.RibbonButton()
        RibbonSplitButton2 = New C1.Win.Ribbon.RibbonSplitButton()
        RibbonButtonEsportaProgettoXML3 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEsportaZonaXML3 = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEsportaSondaggioXML3 = New C1.Win.Ribbon.RibbonButton()
        RibbonGroup4 = New C1.Win.Ribbon.RibbonGroup()
        RibbonButtonAggiungiZona = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEliminaZona = New C1.Win.Ribbon.RibbonButton()
        RibbonGroup5 = New C1.Win.Ribbon.RibbonGroup()
        RibbonButtonAggiungiSondaggio = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonAggiungiSondaggioRiepilogo = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEliminaSondaggio = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator2 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonImportaSondaggioXML = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonEsportaSondaggioXML = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonApplicaDistribuzione = New C1.Win.Ribbon.RibbonButton()
        RibbonGroup9 = New C1.Win.Ribbon.RibbonGroup()
        RibbonButton4 = New C1.Win.Ribbon.RibbonButton()
        RibbonGroup7 = New C1.Win.Ribbon.RibbonGroup()
        RibbonButtonDatiStudioTecnico = New C1.Win.Ribbon.RibbonButton()
        RibbonTab5 = New C1.Win.Ribbon.RibbonTab()
        RibbonGroupEsportazione = New C1.Win.Ribbon.RibbonGroup()
        RibbonButton7 = New C1.Win.Ribbon.RibbonButton()
        RibbonButton1 = New C1.Win.Ribbon.RibbonButton()
        RibbonColorPicker1 = New C1.Win.Ribbon.RibbonColorPicker()
        RibbonColorPickerIntestazioneTabelle = New C1.Win.Ribbon.RibbonColorPicker()
        RibbonButton3 = New C1.Win.Ribbon.RibbonButton()
        RibbonTab4 = New C1.Win.Ribbon.RibbonTab()
        RibbonGroup6 = New C1.Win.Ribbon.RibbonGroup()
        RibbonSeparator7 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonCheckBoxAttivaCondivisione = New C1.Win.Ribbon.RibbonCheckBox()
        RibbonLabelIntestatarioLicenza = New C1.Win.Ribbon.RibbonLabel()
        RibbonTextBoxRecapiti = New C1.Win.Ribbon.RibbonTextBox()
        RibbonTab3 = New C1.Win.Ribbon.RibbonTab()
        RibbonGroup3 = New C1.Win.Ribbon.RibbonGroup()
        RibbonButtonSelezionaLingua = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator19 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButton2 = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator8 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonFAQ = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator12 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonVersioneEControllo = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator9 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonTicket = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator13 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonDormeToOnline = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator15 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonTip = New C1.Win.Ribbon.RibbonButton()
        RibbonButtonContattaci = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator10 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonRSS = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator11 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonSeparator14 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonInfo = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator16 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonReg = New C1.Win.Ribbon.RibbonButton()
        RibbonTopToolBar1 = New C1.Win.Ribbon.RibbonTopToolBar()
        C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        RibbonStatusDescription = New C1.Win.Ribbon.RibbonLabel()
        RibbonTextBox1 = New C1.Win.Ribbon.RibbonTextBox()
        RibbonMDIProgressBar1 = New C1.Win.Ribbon.RibbonProgressBar()
        RibbonSeparator5 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonLanguage3 = New C1.Win.Ribbon.RibbonButton()
        RibbonLabelVersione = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator18 = New C1.Win.Ribbon.RibbonSeparator()
        RibbonButtonAggiornamento = New C1.Win.Ribbon.RibbonButton()
        HelpProvider1 = New HelpProvider()
        C1SuperTooltip1 = New C1.Win.SuperTooltip.C1SuperTooltip(components)
        C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        NotifyIcon1 = New NotifyIcon(components)
        CType(SplitContainer1, ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer1.Panel1.SuspendLayout()
        SplitContainer1.SuspendLayout()
        CType(C1CommandHolder1, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1Ribbon1, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1StatusBar1, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1ThemeController1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ToolStripStatusLabel.Name = "ToolStripStatusLabel"
        ToolStripStatusLabel.Size = New Size(33, 17)
        ToolStripStatusLabel.Text = "*****"
        SplitContainer1.BackColor = Color.FromArgb(CByte(241), CByte(241), CByte(241))
        SplitContainer1.Dock = DockStyle.Fill
        SplitContainer1.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        SplitContainer1.ForeColor = Color.FromArgb(CByte(68), CByte(68), CByte(68))
        SplitContainer1.Location = New Point(0, 146)
        SplitContainer1.Name = "SplitContainer1"
        SplitContainer1.Panel1.Controls.Add(TreeView1)
        SplitContainer1.Size = New Size(1480, 674)
        SplitContainer1.SplitterDistance = 305
        SplitContainer1.SplitterWidth = 2
        SplitContainer1.TabIndex = 9
        C1ThemeController1.SetTheme(SplitContainer1, "(Office2016)")
        TreeView1.BackColor = Color.White
        TreeView1.BorderStyle = BorderStyle.None
        C1CommandHolder1.SetC1ContextMenu(TreeView1, C1ContextMenu1)
        TreeView1.Dock = DockStyle.Fill
        TreeView1.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        TreeView1.ForeColor = Color.FromArgb(CByte(68), CByte(68), CByte(68))
        TreeView1.ImageIndex = 0
        TreeView1.ImageList = ImageList1
        TreeView1.LineColor = Color.FromArgb(CByte(165), CByte(172), CByte(181))
        TreeView1.Location = New Point(0, 0)
        TreeView1.Name = "TreeView1"
        TreeView1.SelectedImageIndex = 0
        TreeView1.Size = New Size(305, 674)
        TreeView1.TabIndex = 0
        C1ThemeController1.SetTheme(TreeView1, "(Office2016)")
        ImageList1.Images.AddStrip(CType(resources.GetObject(""), Image))
        ImageList1.TransparentColor = Color.Transparent
        ImageList1.Images.SetKeyName(0, "")
        ImageList1.Images.SetKeyName(1, "")
        ImageList1.Images.SetKeyName(2, "")
        ImageList1.Images.SetKeyName(3, "")
        ImageList1.Images.SetKeyName(4, "")
        ToolStripButton1.DisplayStyle = ToolStripItemDisplayStyle.Image
        ToolStripButton1.ImageTransparentColor = Color.Magenta
        ToolStripButton1.Name = ""
        ToolStripButton1.Size = New Size(23, 22)
        ToolStripButton1.Text = ""
        Timer1.Enabled = True
        C1ContextMenu1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {C1CommandLink2, C1CommandLink3, C1CommandLink10, C1CommandLink1, C1CommandLink5, C1CommandLink4, C1CommandLink8, C1CommandLink9, C1CommandLink7, C1CommandLink6})
        C1ContextMenu1.Name = ""
        C1ContextMenu1.ShortcutText = ""
        C1ThemeController1.SetTheme(C1ContextMenu1, "(Office2016)")
        C1CommandLink2.Command = MnuAggiungiZona
        C1CommandLink2.Text = ""
        MnuAggiungiZona.Image = My.Resources.AddAccount
        MnuAggiungiZona.Name = ""
        MnuAggiungiZona.ShortcutText = ""
        MnuAggiungiZona.Text = ""
        C1CommandLink3.Command = MnuAggiungiSondaggio
        C1CommandLink3.SortOrder = 1
        C1CommandLink3.Text = ""
        MnuAggiungiSondaggio.Image = My.Resources.AddAccount
        MnuAggiungiSondaggio.Name = ""
        MnuAggiungiSondaggio.ShortcutText = ""
        MnuAggiungiSondaggio.Text = ""
        C1CommandLink10.Command = MnuAggiungiSondaggioRiepilogo
        C1CommandLink10.SortOrder = 2
        C1CommandLink10.Text = ""
        MnuAggiungiSondaggioRiepilogo.Image = My.Resources.AddChartElementMenu
        MnuAggiungiSondaggioRiepilogo.Name = ""
        MnuAggiungiSondaggioRiepilogo.ShortcutText = ""
        MnuAggiungiSondaggioRiepilogo.Text = ""
        C1CommandLink1.Command = mnusep2
        C1CommandLink1.SortOrder = 3
        mnusep2.Name = ""
        mnusep2.ShortcutText = ""
        mnusep2.Text = ""
        C1CommandLink5.Command = MnuElimina
        C1CommandLink5.SortOrder = 4
        C1CommandLink5.Text = ""
        MnuElimina.Image = My.Resources.AdpDiagramDeleteTable1
        MnuElimina.Name = ""
        MnuElimina.ShortcutText = ""
        MnuElimina.Text = ""
        C1CommandLink4.Command = mnusep1
        C1CommandLink4.SortOrder = 5
        mnusep1.Name = ""
        mnusep1.ShortcutText = ""
        mnusep1.Text = ""
        C1CommandLink8.Command = C1CommandImportaSondaggioXML
        C1CommandLink8.SortOrder = 6
        C1CommandLink8.Text = ""
        C1CommandImportaSondaggioXML.Image = My.Resources.ImportXmlFile1
        C1CommandImportaSondaggioXML.Name = ""
        C1CommandImportaSondaggioXML.ShortcutText = ""
        C1CommandImportaSondaggioXML.Text = ""
        C1CommandLink9.Command = C1Command1
        C1CommandLink9.SortOrder = 7
        C1Command1.Name = ""
        C1Command1.ShortcutText = ""
        C1Command1.Text = ""
        C1CommandLink7.Command = CmdEsportaSondaggioXML
        C1CommandLink7.SortOrder = 8
        C1CommandLink7.Text = ""
        CmdEsportaSondaggioXML.Image = My.Resources.ExportXmlFile1
        CmdEsportaSondaggioXML.Name = ""
        CmdEsportaSondaggioXML.ShortcutText = ""
        CmdEsportaSondaggioXML.Text = ""
        C1CommandLink6.Command = cmdEsportaZonaXML
        C1CommandLink6.SortOrder = 9
        C1CommandLink6.Text = ""
        cmdEsportaZonaXML.Image = My.Resources.ExportXmlFile1
        cmdEsportaZonaXML.Name = ""
        cmdEsportaZonaXML.ShortcutText = ""
        cmdEsportaZonaXML.Text = ""
        C1CommandHolder1.Commands.Add(C1ContextMenu1)
        C1CommandHolder1.Commands.Add(MnuAggiungiZona)
        C1CommandHolder1.Commands.Add(MnuAggiungiSondaggio)
        C1CommandHolder1.Commands.Add(mnusep1)
        C1CommandHolder1.Commands.Add(MnuElimina)
        C1CommandHolder1.Commands.Add(mnusep2)
        C1CommandHolder1.Commands.Add(cmdEsportaZonaXML)
        C1CommandHolder1.Commands.Add(CmdEsportaSondaggioXML)
        C1CommandHolder1.Commands.Add(C1CommandImportaSondaggioXML)
        C1CommandHolder1.Commands.Add(C1Command1)
        C1CommandHolder1.Commands.Add(MnuAggiungiSondaggioRiepilogo)
        C1CommandHolder1.Owner = Me
        ToolElimina.DisplayStyle = ToolStripItemDisplayStyle.Image
        ToolElimina.ImageTransparentColor = Color.Magenta
        ToolElimina.Name = ""
        ToolElimina.Size = New Size(23, 22)
        ToolElimina.Text = ""
        RibbonTab1.Name = ""
        RibbonTab1.Text = ""
        RibbonGroup1.Name = ""
        RibbonGroup1.Text = ""
        C1Ribbon1.ApplicationMenuHolder = RibbonApplicationMenu1
        C1Ribbon1.AutoSizeElement = C1.Framework.AutoSizeElement.Width
        C1Ribbon1.BottomToolBarHolder = RibbonBottomToolBar1
        C1Ribbon1.ConfigToolBarHolder = RibbonConfigToolBar1
        C1Ribbon1.Font = New Font("", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        C1Ribbon1.Location = New Point(0, 0)
        C1Ribbon1.Name = ""
        C1Ribbon1.QatHolder = RibbonQat1
        C1Ribbon1.Size = New Size(1480, 146)
        C1Ribbon1.Tabs.Add(RibbonTab2)
        C1Ribbon1.Tabs.Add(RibbonTab5)
        C1Ribbon1.Tabs.Add(RibbonTab4)
        C1Ribbon1.Tabs.Add(RibbonTab3)
        C1ThemeController1.SetTheme(C1Ribbon1, "")
        C1Ribbon1.TopToolBarHolder = RibbonTopToolBar1
        RibbonApplicationMenu1.BottomPaneItems.Add(RibbonButtonEsci)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonNuovo)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonOpen)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonSave)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonSaveAs)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonSeparator3)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonApriCartellaPrincipale)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonSeparator4)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonImportaProgettoXML2)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonEsportaProgettoXML2)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonSeparator6)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonImportaZonaXML2)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonEsportaZonaXML2)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonSeparator17)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonButtonInviaEmail)
        RibbonApplicationMenu1.Name = ""
        RibbonApplicationMenu1.Text = "File"
        RibbonButtonEsci.Name = ""
        RibbonButtonEsci.SmallImage = My.Resources.FileExit
        RibbonButtonEsci.Tag = ""
        RibbonButtonEsci.Text = ""
        RibbonButtonNuovo.LargeImage = My.Resources.nuovo
        RibbonButtonNuovo.Name = ""
        RibbonButtonNuovo.Tag = "Nuovo"
        RibbonButtonNuovo.Text = "Nuovo"
        RibbonButtonOpen.LargeImage = My.Resources.apri
        RibbonButtonOpen.Name = ""
        RibbonButtonOpen.Tag = "Apri"
        RibbonButtonOpen.Text = "Apri"
        RibbonButtonSave.LargeImage = My.Resources.salva
        RibbonButtonSave.Name = ""
        RibbonButtonSave.Tag = ""
        RibbonButtonSave.Text = ""
        RibbonButtonSaveAs.LargeImage = My.Resources.SaveObjectAs
        RibbonButtonSaveAs.Name = ""
        RibbonButtonSaveAs.Tag = "SalvaConNome"
        RibbonButtonSaveAs.Text = "Salva con nome"
        RibbonSeparator3.Name = ""
        RibbonButtonApriCartellaPrincipale.LargeImage = My.Resources.OpenMainFolder
        RibbonButtonApriCartellaPrincipale.Name = ""
        RibbonButtonApriCartellaPrincipale.Tag = ""
        RibbonButtonApriCartellaPrincipale.Text = ""
        RibbonSeparator4.Name = ""
        RibbonButtonImportaProgettoXML2.LargeImage = My.Resources.ImportXmlFile
        RibbonButtonImportaProgettoXML2.Name = ""
        RibbonButtonImportaProgettoXML2.Tag = ""
        RibbonButtonImportaProgettoXML2.Text = ""
        RibbonButtonEsportaProgettoXML2.LargeImage = My.Resources.ExportXmlFile
        RibbonButtonEsportaProgettoXML2.Name = ""
        RibbonButtonEsportaProgettoXML2.Tag = ""
        RibbonButtonEsportaProgettoXML2.Text = ""
        RibbonSeparator6.Name = ""
        RibbonButtonImportaZonaXML2.Name = ""
        RibbonButtonImportaZonaXML2.Tag = ""
        RibbonButtonImportaZonaXML2.Text = ""
        RibbonButtonEsportaZonaXML2.Name = ""
        RibbonButtonEsportaZonaXML2.Tag = ""
        RibbonButtonEsportaZonaXML2.Text = ""
        RibbonSeparator17.Name = ""
        RibbonButtonInviaEmail.Name = ""
        RibbonBottomToolBar1.Name = ""
        RibbonConfigToolBar1.Items.Add(RibbonMenu1)
        RibbonConfigToolBar1.Name = ""
        RibbonMenu1.Items.Add(RibbonButtonOpzioni2)
        RibbonMenu1.Items.Add(RibbonButtonLanguage2)
        RibbonMenu1.Name = ""
        RibbonMenu1.Tag = ""
        RibbonMenu1.Text = ""
        RibbonButtonOpzioni2.Name = ""
        RibbonButtonOpzioni2.SmallImage = My.Resources.SearchTools1
        RibbonButtonOpzioni2.Tag = ""
        RibbonButtonOpzioni2.Text = ""
        RibbonButtonLanguage2.Name = ""
        RibbonButtonLanguage2.SmallImage = My.Resources.LanguageCommands16
        RibbonButtonLanguage2.Tag = ""
        RibbonButtonLanguage2.Text = "Language"
        RibbonQat1.ItemLinks.Add(RibbonButtonSalvaBarra)
        RibbonQat1.Name = ""
        RibbonButtonSalvaBarra.LargeImage = My.Resources.salva
        RibbonButtonSalvaBarra.Name = ""
        RibbonButtonSalvaBarra.SmallImage = My.Resources.SaveBusinessDataCatalogModel
        RibbonButtonSalvaBarra.Tag = ""
        RibbonButtonSalvaBarra.Text = ""
        RibbonTab2.Groups.Add(RibbonGroup2)
        RibbonTab2.Groups.Add(RibbonGroup4)
        RibbonTab2.Groups.Add(RibbonGroup5)
        RibbonTab2.Groups.Add(RibbonGroup9)
        RibbonTab2.Groups.Add(RibbonGroup7)
        RibbonTab2.Name = "RibbonTab1"
        RibbonTab2.Tag = "Principale"
        RibbonTab2.Text = "File"
        RibbonGroup2.Items.Add(RibbonButtonNuovoBarra)
        RibbonGroup2.Items.Add(RibbonButtonApriBarra)
        RibbonGroup2.Items.Add(RibbonButtonSalvaConNomeBarra)
        RibbonGroup2.Items.Add(RibbonButtonSalvaBarra)
        RibbonGroup2.Items.Add(RibbonSplitButton1)
        RibbonGroup2.Items.Add(RibbonSplitButton2)
        RibbonGroup2.Name = "RibbonGroup1"
        RibbonGroup2.Tag = "File"
        RibbonGroup2.Text = "File"
        RibbonButtonNuovoBarra.LargeImage = My.Resources.nuovo
        RibbonButtonNuovoBarra.Name = "RibbonButtonNuovo"
        RibbonButtonNuovoBarra.Tag = "Nuovo"
        RibbonButtonNuovoBarra.Text = "Nuovo"
        RibbonButtonApriBarra.LargeImage = My.Resources.apri
        RibbonButtonApriBarra.Name = "RibbonButtonOpen"
        RibbonButtonApriBarra.Tag = "Apri"
        RibbonButtonApriBarra.Text = "Apri"
        RibbonButtonSalvaConNomeBarra.LargeImage = My.Resources.SaveObjectAs
        RibbonButtonSalvaConNomeBarra.Name = "RibbonButtonSaveAs"
        RibbonButtonSalvaConNomeBarra.Tag = "SalvaConNome"
        RibbonButtonSalvaConNomeBarra.Text = "Salva con nome"
        RibbonSeparator20.Name = "RibbonSeparator4"
        RibbonSeparator1.Name = "RibbonSeparator1"
        RibbonSplitButton1.Items.Add(RibbonButtonImportaProgettoXML3)
        RibbonSplitButton1.Items.Add(RibbonButtonImportaZonaXML3)
        RibbonSplitButton1.Items.Add(RibbonButtonImportaSondaggioXML3)
        RibbonSplitButton1.Name = ""
        RibbonSplitButton1.Tag = ""
        RibbonSplitButton1.Text = ""
        RibbonButtonImportaProgettoXML3.Name = ""
        RibbonButtonImportaProgettoXML3.Tag = ""
        RibbonButtonImportaProgettoXML3.Text = ""
        RibbonButtonImportaZonaXML3.Name = ""
        RibbonButtonImportaZonaXML3.Tag = ""
        RibbonButtonImportaZonaXML3.Text = ""
        RibbonButtonImportaSondaggioXML3.Name = ""
        RibbonButtonImportaSondaggioXML3.Tag = ""
        RibbonButtonImportaSondaggioXML3.Text = ""
        RibbonButtonImportaSondaggioXML3.Visible = False
        RibbonSplitButton2.Items.Add(RibbonButtonEsportaProgettoXML3)
        RibbonSplitButton2.Items.Add(RibbonButtonEsportaZonaXML3)
        RibbonSplitButton2.Items.Add(RibbonButtonEsportaSondaggioXML3)
        RibbonSplitButton2.Name = ""
        RibbonSplitButton2.Tag = ""
        RibbonSplitButton2.Text = ""
        RibbonButtonEsportaProgettoXML3.Name = ""
        RibbonButtonEsportaProgettoXML3.Tag = ""
        RibbonButtonEsportaProgettoXML3.Text = ""
        RibbonButtonEsportaZonaXML3.Name = ""
        RibbonButtonEsportaZonaXML3.Tag = ""
        RibbonButtonEsportaZonaXML3.Text = ""
        RibbonButtonEsportaSondaggioXML3.Name = ""
        RibbonButtonEsportaSondaggioXML3.Tag = ""
        RibbonButtonEsportaSondaggioXML3.Text = ""
        RibbonButtonEsportaSondaggioXML3.Visible = False
        RibbonGroup4.Items.Add(RibbonButtonAggiungiZona)
        RibbonGroup4.Items.Add(RibbonButtonEliminaZona)
        RibbonGroup4.Name = ""
        RibbonGroup4.Tag = ""
        RibbonGroup4.Text = ""
        RibbonButtonAggiungiZona.LargeImage = My.Resources.AddAccount1
        RibbonButtonAggiungiZona.Name = ""
        RibbonButtonAggiungiZona.SmallImage = My.Resources.AddAccount
        RibbonButtonAggiungiZona.Tag = ""
        RibbonButtonAggiungiZona.Text = ""
        RibbonButtonEliminaZona.LargeImage = My.Resources.AdpDiagramDeleteTable
        RibbonButtonEliminaZona.Name = ""
        RibbonButtonEliminaZona.SmallImage = My.Resources.ContactDelete
        RibbonButtonEliminaZona.Tag = ""
        RibbonButtonEliminaZona.Text = ""
        RibbonGroup5.Items.Add(RibbonButtonAggiungiSondaggio)
        RibbonGroup5.Items.Add(RibbonButtonAggiungiSondaggioRiepilogo)
        RibbonGroup5.Items.Add(RibbonButtonEliminaSondaggio)
        RibbonGroup5.Items.Add(RibbonSeparator2)
        RibbonGroup5.Items.Add(RibbonButtonImportaSondaggioXML)
        RibbonGroup5.Items.Add(RibbonButtonEsportaSondaggioXML)
        RibbonGroup5.Items.Add(RibbonButtonApplicaDistribuzione)
        RibbonGroup5.Name = ""
        RibbonGroup5.Tag = ""
        RibbonGroup5.Text = ""
        RibbonButtonAggiungiSondaggio.LargeImage = My.Resources.AddAccount1
        RibbonButtonAggiungiSondaggio.Name = ""
        RibbonButtonAggiungiSondaggio.SmallImage = My.Resources.AddAccount
        RibbonButtonAggiungiSondaggio.Tag = ""
        RibbonButtonAggiungiSondaggio.Text = ""
        RibbonButtonAggiungiSondaggioRiepilogo.LargeImage = My.Resources.AddChartElementMenu1
        RibbonButtonAggiungiSondaggioRiepilogo.Name = ""
        RibbonButtonAggiungiSondaggioRiepilogo.SmallImage = My.Resources.AddChartElementMenu
        RibbonButtonAggiungiSondaggioRiepilogo.Tag = ""
        RibbonButtonAggiungiSondaggioRiepilogo.Text = ""
        RibbonButtonEliminaSondaggio.LargeImage = My.Resources.AdpDiagramDeleteTable
        RibbonButtonEliminaSondaggio.Name = ""
        RibbonButtonEliminaSondaggio.SmallImage = My.Resources.ContactDelete
        RibbonButtonEliminaSondaggio.Tag = ""
        RibbonButtonEliminaSondaggio.Text = ""
        RibbonSeparator2.Name = ""
        RibbonButtonImportaSondaggioXML.LargeImage = My.Resources.ImportXmlFile
        RibbonButtonImportaSondaggioXML.Name = ""
        RibbonButtonImportaSondaggioXML.Tag = ""
        RibbonButtonImportaSondaggioXML.Text = ""
        RibbonButtonEsportaSondaggioXML.LargeImage = My.Resources.ExportXmlFile
        RibbonButtonEsportaSondaggioXML.Name = ""
        RibbonButtonEsportaSondaggioXML.Tag = ""
        RibbonButtonEsportaSondaggioXML.Text = ""
        RibbonButtonApplicaDistribuzione.LargeImage = My.Resources.DataTypeCalculatedColumn
        RibbonButtonApplicaDistribuzione.Name = ""
        RibbonButtonApplicaDistribuzione.Tag = ""
        RibbonButtonApplicaDistribuzione.Text = ""
        RibbonGroup9.Items.Add(RibbonButton4)
        RibbonGroup9.Name = ""
        RibbonGroup9.Tag = ""
        RibbonGroup9.Text = ""
        RibbonButton4.LargeImage = My.Resources.SearchTools
        RibbonButton4.Name = ""
        RibbonButton4.Tag = ""
        RibbonButton4.Text = ""
        RibbonGroup7.Items.Add(RibbonButtonDatiStudioTecnico)
        RibbonGroup7.Name = ""
        RibbonGroup7.Tag = ""
        RibbonGroup7.Text = ""
        RibbonButtonDatiStudioTecnico.LargeImage = My.Resources.AddUserToPermissionGroup
        RibbonButtonDatiStudioTecnico.Name = ""
        RibbonButtonDatiStudioTecnico.Tag = ""
        RibbonButtonDatiStudioTecnico.Text = ""
        RibbonTab5.Groups.Add(RibbonGroupEsportazione)
        RibbonTab5.Name = ""
        RibbonTab5.Tag = ""
        RibbonTab5.Text = ""
        RibbonGroupEsportazione.Items.Add(RibbonButton7)
        RibbonGroupEsportazione.Items.Add(RibbonButton1)
        RibbonGroupEsportazione.Items.Add(RibbonColorPicker1)
        RibbonGroupEsportazione.Items.Add(RibbonColorPickerIntestazioneTabelle)
        RibbonGroupEsportazione.Items.Add(RibbonButton3)
        RibbonGroupEsportazione.Name = ""
        RibbonGroupEsportazione.Tag = ""
        RibbonGroupEsportazione.Text = ""
        RibbonButton7.LargeImage = My.Resources.CatalogMergeMergeToExistingPublication
        RibbonButton7.Name = ""
        RibbonButton7.Tag = ""
        RibbonButton7.Text = ""
        RibbonButton1.LargeImage = My.Resources.DropCapOptionsDialog1
        RibbonButton1.Name = ""
        RibbonButton1.Tag = ""
        RibbonButton1.Text = ""
        RibbonColorPicker1.Name = ""
        RibbonColorPicker1.SmallImage = My.Resources.TableStyleRowHeaders
        RibbonColorPicker1.Tag = ""
        RibbonColorPicker1.Text = ""
        RibbonColorPickerIntestazioneTabelle.Name = ""
        RibbonColorPickerIntestazioneTabelle.SmallImage = My.Resources.DataTypeText
        RibbonColorPickerIntestazioneTabelle.Tag = ""
        RibbonColorPickerIntestazioneTabelle.Text = ""
        RibbonButton3.LargeImage = My.Resources.TableBackgroundPictureFill
        RibbonButton3.Name = ""
        RibbonButton3.Tag = ""
        RibbonButton3.Text = ""
        RibbonTab4.Groups.Add(RibbonGroup6)
        RibbonTab4.Name = ""
        RibbonTab4.Tag = ""
        RibbonTab4.Text = ""
        RibbonGroup6.Items.Add(RibbonSeparator7)
        RibbonGroup6.Items.Add(RibbonCheckBoxAttivaCondivisione)
        RibbonGroup6.Items.Add(RibbonLabelIntestatarioLicenza)
        RibbonGroup6.Items.Add(RibbonTextBoxRecapiti)
        RibbonGroup6.Name = ""
        RibbonGroup6.Tag = ""
        RibbonGroup6.Text = ""
        RibbonSeparator7.Name = ""
        RibbonCheckBoxAttivaCondivisione.Name = ""
        RibbonCheckBoxAttivaCondivisione.Tag = ""
        RibbonCheckBoxAttivaCondivisione.Text = ""
        RibbonLabelIntestatarioLicenza.Name = ""
        RibbonLabelIntestatarioLicenza.Tag = ""
        RibbonLabelIntestatarioLicenza.Text = ""
        RibbonTextBoxRecapiti.Label = ""
        RibbonTextBoxRecapiti.Name = ""
        RibbonTextBoxRecapiti.Tag = ""
        RibbonTextBoxRecapiti.TextAreaWidth = 110
        RibbonTab3.Groups.Add(RibbonGroup3)
        RibbonTab3.Name = ""
        RibbonTab3.Tag = ""
        RibbonTab3.Text = ""
        RibbonGroup3.Items.Add(RibbonButtonSelezionaLingua)
        RibbonGroup3.Items.Add(RibbonSeparator19)
        RibbonGroup3.Items.Add(RibbonButton2)
        RibbonGroup3.Items.Add(RibbonSeparator8)
        RibbonGroup3.Items.Add(RibbonButtonFAQ)
        RibbonGroup3.Items.Add(RibbonSeparator12)
        RibbonGroup3.Items.Add(RibbonButtonVersioneEControllo)
        RibbonGroup3.Items.Add(RibbonSeparator9)
        RibbonGroup3.Items.Add(RibbonButtonTicket)
        RibbonGroup3.Items.Add(RibbonSeparator13)
        RibbonGroup3.Items.Add(RibbonButtonDormeToOnline)
        RibbonGroup3.Items.Add(RibbonSeparator15)
        RibbonGroup3.Items.Add(RibbonButtonTip)
        RibbonGroup3.Items.Add(RibbonButtonContattaci)
        RibbonGroup3.Items.Add(RibbonSeparator10)
        RibbonGroup3.Items.Add(RibbonButtonRSS)
        RibbonGroup3.Items.Add(RibbonSeparator11)
        RibbonGroup3.Items.Add(RibbonSeparator14)
        RibbonGroup3.Items.Add(RibbonButtonInfo)
        RibbonGroup3.Items.Add(RibbonSeparator16)
        RibbonGroup3.Items.Add(RibbonButtonReg)
        RibbonGroup3.Name = ""
        RibbonGroup3.Tag = ""
        RibbonGroup3.Text = ""
        RibbonButtonSelezionaLingua.LargeImage = My.Resources.Lingua
        RibbonButtonSelezionaLingua.Name = ""
        RibbonButtonSelezionaLingua.Tag = ""
        RibbonButtonSelezionaLingua.Text = ""
        RibbonSeparator19.Name = ""
        RibbonButton2.LargeImage = CType(resources.GetObject(""), Image)
        RibbonButton2.Name = ""
        RibbonButton2.Tag = ""
        RibbonButton2.Text = ""
        RibbonSeparator8.Name = ""
        RibbonSeparator8.Visible = False
        RibbonButtonFAQ.LargeImage = My.Resources.SuggestPivot
        RibbonButtonFAQ.Name = ""
        RibbonButtonFAQ.Text = ""
        RibbonButtonFAQ.Visible = False
        RibbonSeparator12.Name = ""
        RibbonButtonVersioneEControllo.Enabled = False
        RibbonButtonVersioneEControllo.LargeImage = My.Resources.Versione_e_controllo_aggiornamento
        RibbonButtonVersioneEControllo.Name = ""
        RibbonButtonVersioneEControllo.Tag = ""
        RibbonButtonVersioneEControllo.Text = ""
        RibbonSeparator9.Name = ""
        RibbonButtonTicket.LargeImage = My.Resources.Supporto_ex_ticket_
        RibbonButtonTicket.Name = ""
        RibbonButtonTicket.Text = ""
        RibbonSeparator13.Name = ""
        RibbonSeparator13.Visible = False
        RibbonButtonDormeToOnline.LargeImage = My.Resources.Geostru_online
        RibbonButtonDormeToOnline.Name = ""
        RibbonButtonDormeToOnline.Text = ""
        RibbonButtonDormeToOnline.Visible = False
        RibbonSeparator15.Name = ""
        RibbonButtonTip.LargeImage = My.Resources.Suggerimento___QuickSearchHasIMAddress
        RibbonButtonTip.Name = ""
        RibbonButtonTip.Text = ""
        RibbonButtonTip.Visible = False
        RibbonButtonContattaci.LargeImage = My.Resources.contattaci
        RibbonButtonContattaci.Name = ""
        RibbonButtonContattaci.Tag = ""
        RibbonButtonContattaci.Text = ""
        RibbonButtonContattaci.Visible = False
        RibbonSeparator10.Name = ""
        RibbonSeparator10.Visible = False
        RibbonButtonRSS.LargeImage = My.Resources.Updates
        RibbonButtonRSS.Name = ""
        RibbonButtonRSS.Text = ""
        RibbonButtonRSS.Visible = False
        RibbonSeparator11.Name = ""
        RibbonSeparator11.Visible = False
        RibbonSeparator14.Name = ""
        RibbonSeparator14.Visible = False
        RibbonButtonInfo.LargeImage = My.Resources.Informazioni1
        RibbonButtonInfo.Name = ""
        RibbonButtonInfo.Tag = ""
        RibbonButtonInfo.Text = ""
        RibbonSeparator16.Name = ""
        RibbonButtonReg.LargeImage = My.Resources.Registrazione1
        RibbonButtonReg.Name = ""
        RibbonButtonReg.Tag = ""
        RibbonButtonReg.Text = ""
        RibbonTopToolBar1.Name = ""
        C1StatusBar1.AutoSizeElement = C1.Framework.AutoSizeElement.Width
        C1StatusBar1.LeftPaneItems.Add(RibbonStatusDescription)
        C1StatusBar1.LeftPaneItems.Add(RibbonTextBox1)
        C1StatusBar1.Location = New Point(0, 820)
        C1StatusBar1.Name = ""
        C1StatusBar1.RightPaneItems.Add(RibbonMDIProgressBar1)
        C1StatusBar1.RightPaneItems.Add(RibbonSeparator5)
        C1StatusBar1.RightPaneItems.Add(RibbonButtonLanguage3)
        C1StatusBar1.RightPaneItems.Add(RibbonLabelVersione)
        C1StatusBar1.RightPaneItems.Add(RibbonSeparator18)
        C1StatusBar1.RightPaneItems.Add(RibbonButtonAggiornamento)
        C1StatusBar1.Size = New Size(1480, 22)
        C1ThemeController1.SetTheme(C1StatusBar1, "(Office2016)")
        RibbonStatusDescription.Name = ""
        RibbonStatusDescription.Text = ""
        ' 
        ' RibbonTextBox1
        ' 
        RibbonTextBox1.MaxLength = 500
        RibbonTextBox1.Name = ""
        RibbonTextBox1.Tag = ""
        RibbonTextBox1.Text = "1072843"
        RibbonTextBox1.TextAreaWidth = 500
        ' 
        ' RibbonMDIProgressBar1
        ' 
        RibbonMDIProgressBar1.Name = "RibbonProgressBar1"
        RibbonMDIProgressBar1.Width = 120
        ' 
        ' RibbonSeparator5
        ' 
        RibbonSeparator5.Name = "RibbonSeparator5"
        ' 
        ' RibbonButtonLanguage3
        ' 
        RibbonButtonLanguage3.Name = "RibbonButtonLanguage2"
        RibbonButtonLanguage3.SmallImage = My.Resources.LanguageCommands16
        RibbonButtonLanguage3.Text = "Language"
        ' 
        ' RibbonLabelVersione
        ' 
        RibbonLabelVersione.Name = "RibbonLabel3"
        RibbonLabelVersione.Text = "1072842"
        ' 
        ' RibbonSeparator18
        ' 
        RibbonSeparator18.Name = "RibbonSeparator18"
        ' 
        ' RibbonButtonAggiornamento
        ' 
        RibbonButtonAggiornamento.Name = "ribbonButton1"
        RibbonButtonAggiornamento.Text = "Updates"
        ' 
        ' C1SuperTooltip1
        ' 
        C1SuperTooltip1.Font = New Font("segoe ui", 8F)
        C1SuperTooltip1.RightToLeft = RightToLeft.Inherit
        C1ThemeController1.SetTheme(C1SuperTooltip1, "(Office2016)")
        ' 
        ' NotifyIcon1
        ' 
        NotifyIcon1.BalloonTipIcon = ToolTipIcon.Info
        NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), Icon)
        NotifyIcon1.Text = "CVSOIL"
        NotifyIcon1.Visible = True
        ' 
        ' MDIParent1
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1480, 842)
        Controls.Add(SplitContainer1)
        Controls.Add(C1StatusBar1)
        Controls.Add(C1Ribbon1)
        Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        IsMdiContainer = True
        Name = "MDIParent1"
        StartPosition = FormStartPosition.CenterScreen
        Text = "MDIParent1"
        C1ThemeController1.SetTheme(Me, "(Office2016)")
        SplitContainer1.Panel1.ResumeLayout(False)
        CType(SplitContainer1, ComponentModel.ISupportInitialize).EndInit()
        SplitContainer1.ResumeLayout(False)
        CType(C1CommandHolder1, ComponentModel.ISupportInitialize).EndInit()
        CType(C1Ribbon1, ComponentModel.ISupportInitialize).EndInit()
        CType(C1StatusBar1, ComponentModel.ISupportInitialize).EndInit()
        CType(C1ThemeController1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Private WithEvents Timer1 As Timer
    Private WithEvents C1ContextMenu1 As C1.Win.Command.C1ContextMenu
    Private WithEvents C1CommandLink2 As C1.Win.Command.C1CommandLink
    Private WithEvents MnuAggiungiZona As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink3 As C1.Win.Command.C1CommandLink
    Private WithEvents MnuAggiungiSondaggio As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink10 As C1.Win.Command.C1CommandLink
    Private WithEvents MnuAggiungiSondaggioRiepilogo As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink1 As C1.Win.Command.C1CommandLink
    Private WithEvents mnusep2 As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink5 As C1.Win.Command.C1CommandLink
    Private WithEvents MnuElimina As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink4 As C1.Win.Command.C1CommandLink
    Private WithEvents mnusep1 As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink8 As C1.Win.Command.C1CommandLink
    Private WithEvents C1CommandImportaSondaggioXML As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink9 As C1.Win.Command.C1CommandLink
    Private WithEvents C1Command1 As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink7 As C1.Win.Command.C1CommandLink
    Private WithEvents CmdEsportaSondaggioXML As C1.Win.Command.C1Command
    Private WithEvents C1CommandLink6 As C1.Win.Command.C1CommandLink
    Private WithEvents cmdEsportaZonaXML As C1.Win.Command.C1Command
    Private WithEvents RibbonSeparator10 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonRSS As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator11 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonSeparator14 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonInfo As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator16 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonReg As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonTopToolBar1 As C1.Win.Ribbon.RibbonTopToolBar
    Private WithEvents C1StatusBar1 As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents RibbonStatusDescription As C1.Win.Ribbon.RibbonLabel
    Private WithEvents RibbonTextBox1 As C1.Win.Ribbon.RibbonTextBox
    Private WithEvents RibbonMDIProgressBar1 As C1.Win.Ribbon.RibbonProgressBar
    Private WithEvents RibbonSeparator5 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonLanguage3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonLabelVersione As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator18 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonAggiornamento As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonNuovoBarra As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonApriBarra As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonSalvaConNomeBarra As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator20 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonSeparator1 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonSplitButton1 As C1.Win.Ribbon.RibbonSplitButton
    Private WithEvents RibbonButtonImportaProgettoXML3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonImportaZonaXML3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonImportaSondaggioXML3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSplitButton2 As C1.Win.Ribbon.RibbonSplitButton
    Private WithEvents RibbonButtonEsportaProgettoXML3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonEsportaZonaXML3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonEsportaSondaggioXML3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonGroup4 As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonButtonAggiungiZona As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonEliminaZona As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonGroup5 As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonButtonAggiungiSondaggio As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonAggiungiSondaggioRiepilogo As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonEliminaSondaggio As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator2 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonImportaSondaggioXML As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonEsportaSondaggioXML As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonApplicaDistribuzione As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonGroup9 As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonButton4 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonGroup7 As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonButtonDatiStudioTecnico As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonTab5 As C1.Win.Ribbon.RibbonTab
    Private WithEvents RibbonGroupEsportazione As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonButton7 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButton1 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonColorPicker1 As C1.Win.Ribbon.RibbonColorPicker
    Private WithEvents RibbonColorPickerIntestazioneTabelle As C1.Win.Ribbon.RibbonColorPicker
    Private WithEvents RibbonButton3 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonTab4 As C1.Win.Ribbon.RibbonTab
    Private WithEvents RibbonGroup6 As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonSeparator7 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonCheckBoxAttivaCondivisione As C1.Win.Ribbon.RibbonCheckBox
    Private WithEvents RibbonLabelIntestatarioLicenza As C1.Win.Ribbon.RibbonLabel
    Private WithEvents RibbonTextBoxRecapiti As C1.Win.Ribbon.RibbonTextBox
    Private WithEvents RibbonTab3 As C1.Win.Ribbon.RibbonTab
    Private WithEvents RibbonGroup3 As C1.Win.Ribbon.RibbonGroup
    Private WithEvents RibbonButtonSelezionaLingua As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator19 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButton2 As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator8 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonFAQ As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator12 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonVersioneEControllo As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator9 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonTicket As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator13 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonDormeToOnline As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonSeparator15 As C1.Win.Ribbon.RibbonSeparator
    Private WithEvents RibbonButtonTip As C1.Win.Ribbon.RibbonButton
    Private WithEvents RibbonButtonContattaci As C1.Win.Ribbon.RibbonButton
End Class
