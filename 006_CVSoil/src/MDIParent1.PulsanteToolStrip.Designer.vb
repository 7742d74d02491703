Partial Class MDIParent1
    Inherits System.Windows.Forms.Form

    Private WithEvents ToolStripButton1 As ToolStripButton
End Class
