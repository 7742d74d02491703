<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ControlSondaggio
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlSondaggio))
        Me.C1FlexGridStratigrafia = New C1.Win.FlexGrid.C1FlexGrid()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.C1SuperTooltip1 = New C1.Win.SuperTooltip.C1SuperTooltip(Me.components)
        Me.C1ContextMenu1 = New C1.Win.Command.C1ContextMenu()
        Me.C1CommandLink1 = New C1.Win.Command.C1CommandLink()
        Me.C1Command1 = New C1.Win.Command.C1Command()
        Me.C1CommandHolder1 = New C1.Win.Command.C1CommandHolder()
        Me.C1CommandElimina = New C1.Win.Command.C1Command()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        CType(Me.C1FlexGridStratigrafia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1FlexGridStratigrafia
        '
        Me.C1FlexGridStratigrafia.AllowResizing = C1.Win.FlexGrid.AllowResizingEnum.Both
        Me.C1FlexGridStratigrafia.AllowSorting = C1.Win.FlexGrid.AllowSortingEnum.None
        Me.C1FlexGridStratigrafia.BackColor = System.Drawing.Color.White
        Me.C1FlexGridStratigrafia.BorderStyle = C1.Win.FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.C1CommandHolder1.SetC1ContextMenu(Me.C1FlexGridStratigrafia, Me.C1ContextMenu1)
        Me.C1FlexGridStratigrafia.ColumnInfo = resources.GetString("C1FlexGridStratigrafia.ColumnInfo")
        Me.C1FlexGridStratigrafia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGridStratigrafia.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.C1FlexGridStratigrafia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1FlexGridStratigrafia.Location = New System.Drawing.Point(0, 0)
        Me.C1FlexGridStratigrafia.Name = "C1FlexGridStratigrafia"
        Me.C1FlexGridStratigrafia.Rows.DefaultSize = 20
        Me.C1FlexGridStratigrafia.ShowThemedHeaders = C1.Win.FlexGrid.ShowThemedHeadersEnum.Rows
        Me.C1FlexGridStratigrafia.Size = New System.Drawing.Size(792, 200)
        Me.C1FlexGridStratigrafia.StyleInfo = resources.GetString("C1FlexGridStratigrafia.StyleInfo")
        Me.C1FlexGridStratigrafia.TabIndex = 6
        Me.C1ThemeController1.SetTheme(Me.C1FlexGridStratigrafia, "(default)")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.C1FlexGridStratigrafia)
        Me.SplitContainer1.Size = New System.Drawing.Size(792, 653)
        Me.SplitContainer1.SplitterDistance = 200
        Me.SplitContainer1.TabIndex = 7
        Me.C1ThemeController1.SetTheme(Me.SplitContainer1, "(default)")
        '
        'C1SuperTooltip1
        '
        Me.C1SuperTooltip1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.C1SuperTooltip1.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.C1ThemeController1.SetTheme(Me.C1SuperTooltip1, "(default)")
        '
        'C1ContextMenu1
        '
        Me.C1ContextMenu1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink1})
        Me.C1ContextMenu1.Name = "C1ContextMenu1"
        Me.C1ContextMenu1.ShortcutText = ""
        Me.C1ThemeController1.SetTheme(Me.C1ContextMenu1, "(default)")
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.C1Command1
        Me.C1CommandLink1.Text = ""
        Me.C1CommandLink1.ToolTipText = ""
        '
        'C1Command1
        '
        Me.C1Command1.Image = Global.CVSoil.My.Resources.Resources.AdpDiagramDeleteTable1
        Me.C1Command1.Name = "C1Command1"
        Me.C1Command1.ShortcutText = ""
        Me.C1Command1.Text = ""
        Me.C1Command1.ToolTipText = ""
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1ContextMenu1)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandElimina)
        Me.C1CommandHolder1.Commands.Add(Me.C1Command1)
        Me.C1CommandHolder1.Owner = Me
        '
        'C1CommandElimina
        '
        Me.C1CommandElimina.Name = "C1CommandElimina"
        Me.C1CommandElimina.ShortcutText = ""
        Me.C1CommandElimina.Text = ""
        '
        'ControlSondaggio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Name = "ControlSondaggio"
        Me.Size = New System.Drawing.Size(792, 653)
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.C1FlexGridStratigrafia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents C1FlexGridStratigrafia As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents C1CommandLink1 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandHolder1 As C1.Win.Command.C1CommandHolder
    Friend WithEvents C1CommandElimina As C1.Win.Command.C1Command
    Private WithEvents C1SuperTooltip1 As C1.Win.SuperTooltip.C1SuperTooltip
    Private WithEvents C1ContextMenu1 As C1.Win.Command.C1ContextMenu
    Private WithEvents C1Command1 As C1.Win.Command.C1Command
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
End Class
