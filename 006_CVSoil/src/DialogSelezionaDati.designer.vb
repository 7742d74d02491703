<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelezionaDati
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing Then
        If components IsNot Nothing Then
          components.Dispose()
        End If
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.C1Button1 = New C1.Win.Input.C1Button()
    Me.C1Button2 = New C1.Win.Input.C1Button()
    Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
    Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
    Me.TableLayoutPanel1.SuspendLayout()
    CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TableLayoutPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.C1Button1, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.C1Button2, 1, 0)
    Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "(none)")
    Me.TableLayoutPanel1.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.TableLayoutPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(479, 282)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 1
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
    Me.TableLayoutPanel1.TabIndex = 0
    '
    'C1Button1
    '
    Me.C1Button1.Location = New System.Drawing.Point(3, 3)
    Me.C1Button1.Name = "C1Button1"
    Me.C1Button1.Size = New System.Drawing.Size(67, 23)
    Me.C1Button1.TabIndex = 0
    Me.C1Button1.Tag = "InputPanelOK"
    Me.C1Button1.Text = "OK"
    Me.C1ThemeController1.SetTheme(Me.C1Button1, "(none)")
    '
    'C1Button2
    '
    Me.C1Button2.Location = New System.Drawing.Point(76, 3)
    Me.C1Button2.Name = "C1Button2"
    Me.C1Button2.Size = New System.Drawing.Size(67, 23)
    Me.C1Button2.TabIndex = 1
    Me.C1Button2.Tag = "InputPanelCancel"
    Me.C1Button2.Text = "Cancel"
    Me.C1ThemeController1.SetTheme(Me.C1Button2, "(none)")
    '
    'FlowLayoutPanel1
    '
    Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
    Me.FlowLayoutPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
    Me.FlowLayoutPanel1.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
    Me.FlowLayoutPanel1.Size = New System.Drawing.Size(637, 268)
    Me.C1ThemeController1.SetTheme(Me.FlowLayoutPanel1, "(none)")
    Me.FlowLayoutPanel1.TabIndex = 1
    Me.FlowLayoutPanel1.AutoScroll = True
    Me.FlowLayoutPanel1.BackColor = System.Drawing.Color.White
    '
    'DialogSelezionaDati
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(637, 323)
    Me.Controls.Add(Me.FlowLayoutPanel1)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "DialogSelezionaDati"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.C1ThemeController1.SetTheme(Me, "(none)")
    Me.TableLayoutPanel1.ResumeLayout(False)
    CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents C1Button1 As C1.Win.Input.C1Button
  Friend WithEvents C1Button2 As C1.Win.Input.C1Button
  Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
End Class
