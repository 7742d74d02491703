<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogApplicaLegge
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
Private Sub InitializeComponent()
        TableLayoutPanel1 = New TableLayoutPanel()
        C1ButtonAnnulla = New C1.Win.Input.C1Button()
        C1ButtonOk = New C1.Win.Input.C1Button()
        C1InputPanel2 = New C1.Win.InputPanel.C1InputPanel()
        InputGroupHeader2 = New C1.Win.InputPanel.InputGroupHeader()
        InputRadioButtonNormale = New C1.Win.InputPanel.InputRadioButton()
        InputRadioButtonLogaritmo = New C1.Win.InputPanel.InputRadioButton()
        InputRadioButtonStudent = New C1.Win.InputPanel.InputRadioButton()
        InputRadioButton3Sigma = New C1.Win.InputPanel.InputRadioButton()
        C1InputPanel1 = New C1.Win.InputPanel.C1InputPanel()
        InputGroupHeader1 = New C1.Win.InputPanel.InputGroupHeader()
        InputRadioButtonValorePopolazione = New C1.Win.InputPanel.InputRadioButton()
        InputRadioButton1 = New C1.Win.InputPanel.InputRadioButton()
        InputRadioButtonValoreMedio = New C1.Win.InputPanel.InputRadioButton()
        C1InputPanel4 = New C1.Win.InputPanel.C1InputPanel()
        InputGroupHeader4 = New C1.Win.InputPanel.InputGroupHeader()
        InputRadioButtonPercentile05 = New C1.Win.InputPanel.InputRadioButton()
        InputRadioButtonPercentile95 = New C1.Win.InputPanel.InputRadioButton()
        C1InputPanel3 = New C1.Win.InputPanel.C1InputPanel()
        InputGroupHeader3 = New C1.Win.InputPanel.InputGroupHeader()
        InputCheckBoxtangente = New C1.Win.InputPanel.InputCheckBox()
        InputCheckBoxCovManuale = New C1.Win.InputPanel.InputCheckBox()
        InputTextBoxCOV = New C1.Win.InputPanel.InputTextBox()
        C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        TableLayoutPanel1.SuspendLayout()
        CType(C1InputPanel2, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1InputPanel1, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1InputPanel4, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1InputPanel3, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1ThemeController1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        TableLayoutPanel1.BackColor = Color.FromArgb(CByte(241), CByte(241), CByte(241))
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.Controls.Add(C1ButtonAnnulla, 1, 0)
        TableLayoutPanel1.Controls.Add(C1ButtonOk, 0, 0)
        TableLayoutPanel1.Font = New Drawing.Font(fk.bd(20261), 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        TableLayoutPanel1.ForeColor = Color.FromArgb(CByte(68), CByte(68), CByte(68))
        TableLayoutPanel1.Location = New Point(277, 310)
        TableLayoutPanel1.Name = fk.bd(20091)
        TableLayoutPanel1.RowCount = 1
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.Size = New Size(146, 29)
        TableLayoutPanel1.TabIndex = 0
        C1ThemeController1.SetTheme(TableLayoutPanel1, fk.bd(31778))
        ' 
        ' C1ButtonAnnulla
        ' 
        C1ButtonAnnulla.Location = New Point(76, 3)
        C1ButtonAnnulla.Name = fk.bd(20109)
        C1ButtonAnnulla.Size = New Size(67, 23)
        C1ButtonAnnulla.TabIndex = 2
        C1ButtonAnnulla.Tag = fk.bd(32314)
        C1ButtonAnnulla.Text = fk.bd(32319)
        C1ThemeController1.SetTheme(C1ButtonAnnulla, fk.bd(31778))
        ' 
        ' C1ButtonOk
        ' 
        C1ButtonOk.Location = New Point(3, 3)
        C1ButtonOk.Name = fk.bd(32295)
        C1ButtonOk.Size = New Size(67, 23)
        C1ButtonOk.TabIndex = 1
        C1ButtonOk.Tag = fk.bd(28700)
        C1ButtonOk.Text = fk.bd(28687)
        C1ThemeController1.SetTheme(C1ButtonOk, fk.bd(31778))
        ' 
        ' C1InputPanel2
        ' 
        C1InputPanel2.Dock = DockStyle.Top
        C1InputPanel2.Font = New Drawing.Font(fk.bd(32169), 8.25F)
        C1InputPanel2.Items.Add(InputGroupHeader2)
        C1InputPanel2.Items.Add(InputRadioButtonNormale)
        C1InputPanel2.Items.Add(InputRadioButtonLogaritmo)
        C1InputPanel2.Items.Add(InputRadioButtonStudent)
        C1InputPanel2.Items.Add(InputRadioButton3Sigma)
        C1InputPanel2.Location = New Point(0, 0)
        C1InputPanel2.Margin = New Padding(15, 3, 3, 3)
        C1InputPanel2.Name = fk.bd(20128)
        C1InputPanel2.Size = New Size(435, 73)
        C1InputPanel2.TabIndex = 12
        C1ThemeController1.SetTheme(C1InputPanel2, fk.bd(31778))
        ' 
        ' InputGroupHeader2
        ' 
        InputGroupHeader2.Name = fk.bd(18664)
        InputGroupHeader2.Text = fk.bd(18691)
        ' 
        ' InputRadioButtonNormale
        ' 
        InputRadioButtonNormale.Break = C1.Win.InputPanel.BreakType.None
        InputRadioButtonNormale.Checked = True
        InputRadioButtonNormale.Name = fk.bd(19779)
        InputRadioButtonNormale.Text = fk.bd(19858)
        InputRadioButtonNormale.Width = 150
        ' 
        ' InputRadioButtonLogaritmo
        ' 
        InputRadioButtonLogaritmo.Name = fk.bd(17648)
        InputRadioButtonLogaritmo.Text = fk.bd(17683)
        InputRadioButtonLogaritmo.Width = 150
        ' 
        ' InputRadioButtonStudent
        ' 
        InputRadioButtonStudent.Break = C1.Win.InputPanel.BreakType.None
        InputRadioButtonStudent.Name = fk.bd(17702)
        InputRadioButtonStudent.Text = fk.bd(17779)
        InputRadioButtonStudent.Width = 150
        ' 
        ' InputRadioButton3Sigma
        ' 
        InputRadioButton3Sigma.Name = fk.bd(17772)
        InputRadioButton3Sigma.Text = fk.bd(28722)
        InputRadioButton3Sigma.Width = 150
        ' 
        ' C1InputPanel1
        ' 
        C1InputPanel1.Dock = DockStyle.Top
        C1InputPanel1.Font = New Drawing.Font(fk.bd(32169), 8.25F)
        C1InputPanel1.Items.Add(InputGroupHeader1)
        C1InputPanel1.Items.Add(InputRadioButtonValorePopolazione)
        C1InputPanel1.Items.Add(InputRadioButton1)
        C1InputPanel1.Items.Add(InputRadioButtonValoreMedio)
        C1InputPanel1.Location = New Point(0, 73)
        C1InputPanel1.Name = fk.bd(31746)
        C1InputPanel1.Size = New Size(435, 73)
        C1InputPanel1.TabIndex = 13
        C1ThemeController1.SetTheme(C1InputPanel1, fk.bd(31778))
        ' 
        ' InputGroupHeader1
        ' 
        InputGroupHeader1.Height = 23
        InputGroupHeader1.Name = fk.bd(31820)
        InputGroupHeader1.Text = fk.bd(31934)
        ' 
        ' InputRadioButtonValorePopolazione
        ' 
        InputRadioButtonValorePopolazione.Break = C1.Win.InputPanel.BreakType.None
        InputRadioButtonValorePopolazione.Checked = True
        InputRadioButtonValorePopolazione.Name = fk.bd(19895)
        InputRadioButtonValorePopolazione.Text = fk.bd(19925)
        ' 
        ' InputRadioButton1
        ' 
        InputRadioButton1.Name = fk.bd(19959)
        InputRadioButton1.Text = fk.bd(19949)
        ' 
        ' InputRadioButtonValoreMedio
        ' 
        InputRadioButtonValoreMedio.Name = fk.bd(20022)
        InputRadioButtonValoreMedio.Text = fk.bd(20063)
        ' 
        ' C1InputPanel4
        ' 
        C1InputPanel4.Dock = DockStyle.Top
        C1InputPanel4.Font = New Drawing.Font(fk.bd(32169), 8.25F)
        C1InputPanel4.Items.Add(InputGroupHeader4)
        C1InputPanel4.Items.Add(InputRadioButtonPercentile05)
        C1InputPanel4.Items.Add(InputRadioButtonPercentile95)
        C1InputPanel4.Location = New Point(0, 146)
        C1InputPanel4.Name = fk.bd(32264)
        C1InputPanel4.Size = New Size(435, 73)
        C1InputPanel4.TabIndex = 14
        C1ThemeController1.SetTheme(C1InputPanel4, fk.bd(31778))
        ' 
        ' InputGroupHeader4
        ' 
        InputGroupHeader4.Name = fk.bd(17950)
        InputGroupHeader4.Text = fk.bd(22672)
        ' 
        ' InputRadioButtonPercentile05
        ' 
        InputRadioButtonPercentile05.Checked = True
        InputRadioButtonPercentile05.Name = fk.bd(22688)
        InputRadioButtonPercentile05.Text = fk.bd(24009)
        ' 
        ' InputRadioButtonPercentile95
        ' 
        InputRadioButtonPercentile95.Name = fk.bd(21677)
        InputRadioButtonPercentile95.Text = fk.bd(30689)
        ' 
        ' C1InputPanel3
        ' 
        C1InputPanel3.Dock = DockStyle.Top
        C1InputPanel3.Font = New Drawing.Font(fk.bd(32169), 8.25F)
        C1InputPanel3.Items.Add(InputGroupHeader3)
        C1InputPanel3.Items.Add(InputCheckBoxtangente)
        C1InputPanel3.Items.Add(InputCheckBoxCovManuale)
        C1InputPanel3.Items.Add(InputTextBoxCOV)
        C1InputPanel3.Location = New Point(0, 219)
        C1InputPanel3.Name = fk.bd(28705)
        C1InputPanel3.Size = New Size(435, 73)
        C1InputPanel3.TabIndex = 15
        C1ThemeController1.SetTheme(C1InputPanel3, fk.bd(31778))
        ' 
        ' InputGroupHeader3
        ' 
        InputGroupHeader3.Name = fk.bd(28755)
        InputGroupHeader3.Text = fk.bd(28743)
        ' 
        ' InputCheckBoxtangente
        ' 
        InputCheckBoxtangente.Name = fk.bd(29036)
        InputCheckBoxtangente.Text = fk.bd(29067)
        InputCheckBoxtangente.Width = 159
        ' 
        ' InputCheckBoxCovManuale
        ' 
        InputCheckBoxCovManuale.Break = C1.Win.InputPanel.BreakType.None
        InputCheckBoxCovManuale.Name = fk.bd(32338)
        InputCheckBoxCovManuale.Text = fk.bd(32761)
        InputCheckBoxCovManuale.Width = 104
        ' 
        ' InputTextBoxCOV
        ' 
        InputTextBoxCOV.Name = fk.bd(32748)
        InputTextBoxCOV.Width = 43
        ' 
        ' DialogApplicaLegge
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(435, 351)
        Controls.Add(C1InputPanel3)
        Controls.Add(C1InputPanel4)
        Controls.Add(C1InputPanel1)
        Controls.Add(C1InputPanel2)
        Controls.Add(TableLayoutPanel1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = fk.bd(18531)
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Tag = fk.bd(18619)
        Text = fk.bd(18651)
        C1ThemeController1.SetTheme(Me, fk.bd(31778))
        TableLayoutPanel1.ResumeLayout(False)
        CType(C1InputPanel2, ComponentModel.ISupportInitialize).EndInit()
        CType(C1InputPanel1, ComponentModel.ISupportInitialize).EndInit()
        CType(C1InputPanel4, ComponentModel.ISupportInitialize).EndInit()
        CType(C1InputPanel3, ComponentModel.ISupportInitialize).EndInit()
        CType(C1ThemeController1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents C1ButtonOk As C1.Win.Input.C1Button
    Friend WithEvents C1ButtonAnnulla As C1.Win.Input.C1Button
    Friend WithEvents C1InputPanel2 As C1.Win.InputPanel.C1InputPanel
    Private WithEvents InputGroupHeader2 As C1.Win.InputPanel.InputGroupHeader
    Friend WithEvents C1InputPanel1 As C1.Win.InputPanel.C1InputPanel
    Private WithEvents InputGroupHeader1 As C1.Win.InputPanel.InputGroupHeader
    Friend WithEvents C1InputPanel4 As C1.Win.InputPanel.C1InputPanel
    Private WithEvents InputGroupHeader4 As C1.Win.InputPanel.InputGroupHeader
    Friend WithEvents C1InputPanel3 As C1.Win.InputPanel.C1InputPanel
    Private WithEvents InputGroupHeader3 As C1.Win.InputPanel.InputGroupHeader
    Friend WithEvents InputCheckBoxCovManuale As C1.Win.InputPanel.InputCheckBox
    Friend WithEvents InputRadioButtonNormale As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButtonLogaritmo As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButtonStudent As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButton3Sigma As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButtonValorePopolazione As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButton1 As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButtonValoreMedio As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButtonPercentile05 As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputRadioButtonPercentile95 As C1.Win.InputPanel.InputRadioButton
    Friend WithEvents InputCheckBoxtangente As C1.Win.InputPanel.InputCheckBox
    Friend WithEvents InputTextBoxCOV As C1.Win.InputPanel.InputTextBox
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
End Class
