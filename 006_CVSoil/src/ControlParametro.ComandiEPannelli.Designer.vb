Partial Class ControlParametro
    Inherits System.Windows.Forms.UserControl

#Region "Component Designer generated code"

    Friend WithEvents MnuPrintPreview As C1.Win.Command.C1Command
    Friend WithEvents C1ToolBar1 As C1.Win.Command.C1ToolBar
    Friend WithEvents C1CommandLink9 As C1.Win.Command.C1CommandLink
    Friend WithEvents MnuCopiaImmagine As C1.Win.Command.C1CommandControl
    Friend WithEvents MnuSaveAs As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink10 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink2 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandControl1 As C1.Win.Command.C1CommandControl
    Friend WithEvents C1CommandControl2 As C1.Win.Command.C1CommandControl
    Friend WithEvents mnusep5 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink13 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink12 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink11 As C1.Win.Command.C1CommandLink
    Friend WithEvents c1Command2 As C1.Win.Command.C1Command
    Friend WithEvents C1InputPanel1 As C1.Win.InputPanel.C1InputPanel
    Friend WithEvents C1InputPanel2 As C1.Win.InputPanel.C1InputPanel
    Friend WithEvents C1InputPanel3 As C1.Win.InputPanel.C1InputPanel
    Friend WithEvents C1CommandLink15 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandCalcola As C1.Win.Command.C1Command
    Friend WithEvents C1Command3 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink16 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink14 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1HelpParametro As C1.Win.Command.C1Command
    Friend WithEvents C1SuperTooltip1 As C1.Win.SuperTooltip.C1SuperTooltip
    Friend WithEvents C1InputPanel4 As C1.Win.InputPanel.C1InputPanel
    Private WithEvents InputGroupHeader1 As C1.Win.InputPanel.InputGroupHeader
    Private WithEvents InputRadioButtonValorePopolazione As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputRadioButton1 As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputGroupHeader2 As C1.Win.InputPanel.InputGroupHeader
    Private WithEvents InputRadioButtonNormale As C1.Win.InputPanel.InputRadioButton
    Private WithEvents InputRadioButtonLogaritmo As C1.Win.InputPanel.InputRadioButton

#End Region

End Class
