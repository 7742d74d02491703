<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MDIParent1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents C1CommandHolder1 As C1.Win.Command.C1CommandHolder
    Friend WithEvents C1Ribbon1 As C1.Win.Ribbon.C1Ribbon
    Friend WithEvents RibbonApplicationMenu1 As C1.Win.Ribbon.RibbonApplicationMenu
    Friend WithEvents RibbonConfigToolBar1 As C1.Win.Ribbon.RibbonConfigToolBar
    Friend WithEvents RibbonQat1 As C1.Win.Ribbon.RibbonQat
    Friend WithEvents RibbonTab2 As C1.Win.Ribbon.RibbonTab
    Friend WithEvents RibbonGroup2 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents ToolElimina As ToolStripButton
    Friend WithEvents RibbonTab1 As C1.Win.Ribbon.RibbonTab
    Friend WithEvents RibbonGroup1 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RibbonButtonNuovo As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonSave As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonSaveAs As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonOpen As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonEsci As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonSalvaBarra As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator3 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonButtonImportaProgettoXML2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonImportaZonaXML2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonEsportaProgettoXML2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator6 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonButtonEsportaZonaXML2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents C1SuperTooltip1 As C1.Win.SuperTooltip.C1SuperTooltip
    Friend WithEvents RibbonButtonGeoStruOnline As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonApriCartellaPrincipale As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator4 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator17 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonButtonInviaEmail As C1.Win.Ribbon.RibbonButton
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents RibbonMenu1 As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents RibbonButtonOpzioni2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonButtonLanguage2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonBottomToolBar1 As C1.Win.Ribbon.RibbonBottomToolBar
End Class
