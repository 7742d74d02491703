Partial Class ControlParametro
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents C1Chart1 As C1.Win.C1Chart.C1Chart
    Friend WithEvents C1FlexGridMisure As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents TextBoxNumeroMisure As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents C1FlexGridRisultati As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents C1Sizer1 As C1.Win.Sizer.C1Sizer
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel7 As Panel
    Friend WithEvents Panel6 As Panel
    Friend WithEvents C1ContextMenu1 As C1.Win.Command.C1ContextMenu
    Friend WithEvents C1CommandLink1 As C1.Win.Command.C1CommandLink
    Friend WithEvents MnuSelezionatutto As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink3 As C1.Win.Command.C1CommandLink
    Friend WithEvents mnusep1 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink4 As C1.Win.Command.C1CommandLink
    Friend WithEvents mnuCopia As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink5 As C1.Win.Command.C1CommandLink
    Friend WithEvents MnuIncolla As C1.Win.Command.C1Command
    Friend WithEvents C1CommandHolder1 As C1.Win.Command.C1CommandHolder
    Friend WithEvents C1Command1 As C1.Win.Command.C1Command
    Friend WithEvents C1ContextMenu2 As C1.Win.Command.C1ContextMenu
    Friend WithEvents C1CommandLink6 As C1.Win.Command.C1CommandLink
    Friend WithEvents MnuSelezionatutto2 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink7 As C1.Win.Command.C1CommandLink
    Friend WithEvents mnusep2 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink8 As C1.Win.Command.C1CommandLink
    Friend WithEvents mnuCopia2 As C1.Win.Command.C1Command
    Friend WithEvents LabelTitolo As Label
    Friend WithEvents LabelRiepilogo As Label
End Class
