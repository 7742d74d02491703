<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSuggerimento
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSuggerimento))
        Me.LabelInvio = New System.Windows.Forms.Label()
        Me.LabelMessaggio = New System.Windows.Forms.Label()
        Me.LabelInserisciQui = New System.Windows.Forms.Label()
        Me.TextBoxOggetto = New System.Windows.Forms.TextBox()
        Me.TextBoxTesto = New System.Windows.Forms.TextBox()
        Me.CheckBoxNonMostrare = New System.Windows.Forms.CheckBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.C1ButtonInvia = New C1.Win.Input.C1Button()
        Me.C1ButtonOK = New C1.Win.Input.C1Button()
        Me.C1ButtonAnnulla = New C1.Win.Input.C1Button()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelInvio
        '
        Me.LabelInvio.AutoSize = True
        Me.LabelInvio.BackColor = System.Drawing.Color.Transparent
        Me.LabelInvio.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInvio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(19, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.LabelInvio.Location = New System.Drawing.Point(65, 39)
        Me.LabelInvio.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelInvio.Name = "LabelInvio"
        Me.LabelInvio.Size = New System.Drawing.Size(278, 32)
        Me.LabelInvio.TabIndex = 0
        Me.LabelInvio.Text = "Invia un suggerimento"
        '
        'LabelMessaggio
        '
        Me.LabelMessaggio.BackColor = System.Drawing.Color.Transparent
        Me.LabelMessaggio.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMessaggio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LabelMessaggio.Location = New System.Drawing.Point(68, 90)
        Me.LabelMessaggio.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelMessaggio.Name = "LabelMessaggio"
        Me.LabelMessaggio.Size = New System.Drawing.Size(663, 89)
        Me.LabelMessaggio.TabIndex = 2
        Me.LabelMessaggio.Text = "Scrivi oggetto e descrizione della tua segnalazione. Grazie per il contributo di a" &
    "pprezzamento o miglioramento che ci fornisci utilizzando questo strumento."
        '
        'LabelInserisciQui
        '
        Me.LabelInserisciQui.AutoSize = True
        Me.LabelInserisciQui.BackColor = System.Drawing.Color.Transparent
        Me.LabelInserisciQui.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInserisciQui.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(19, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.LabelInserisciQui.Location = New System.Drawing.Point(21, 178)
        Me.LabelInserisciQui.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelInserisciQui.Name = "LabelInserisciQui"
        Me.LabelInserisciQui.Size = New System.Drawing.Size(322, 23)
        Me.LabelInserisciQui.TabIndex = 3
        Me.LabelInserisciQui.Text = "Inserisci qui il tuo testo e premi il pulsante Invia"
        '
        'TextBoxOggetto
        '
        Me.TextBoxOggetto.BackColor = System.Drawing.Color.White
        Me.TextBoxOggetto.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxOggetto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TextBoxOggetto.Location = New System.Drawing.Point(72, 204)
        Me.TextBoxOggetto.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBoxOggetto.Name = "TextBoxOggetto"
        Me.TextBoxOggetto.ReadOnly = True
        Me.TextBoxOggetto.Size = New System.Drawing.Size(657, 22)
        Me.TextBoxOggetto.TabIndex = 4
        Me.TextBoxOggetto.TabStop = False
        Me.C1ThemeController1.SetTheme(Me.TextBoxOggetto, "(None)")
        '
        'TextBoxTesto
        '
        Me.TextBoxTesto.BackColor = System.Drawing.Color.White
        Me.TextBoxTesto.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxTesto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TextBoxTesto.Location = New System.Drawing.Point(72, 238)
        Me.TextBoxTesto.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBoxTesto.Multiline = True
        Me.TextBoxTesto.Name = "TextBoxTesto"
        Me.TextBoxTesto.Size = New System.Drawing.Size(657, 187)
        Me.TextBoxTesto.TabIndex = 5
        Me.C1ThemeController1.SetTheme(Me.TextBoxTesto, "(None)")
        '
        'CheckBoxNonMostrare
        '
        Me.CheckBoxNonMostrare.AutoSize = True
        Me.CheckBoxNonMostrare.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxNonMostrare.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxNonMostrare.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CheckBoxNonMostrare.Location = New System.Drawing.Point(25, 440)
        Me.CheckBoxNonMostrare.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CheckBoxNonMostrare.Name = "CheckBoxNonMostrare"
        Me.CheckBoxNonMostrare.Size = New System.Drawing.Size(291, 21)
        Me.CheckBoxNonMostrare.TabIndex = 6
        Me.CheckBoxNonMostrare.Text = "Non visualizzare questo formadi invio ancora."
        Me.C1ThemeController1.SetTheme(Me.CheckBoxNonMostrare, "(None)")
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(15, 238)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(15, 39)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'C1ButtonInvia
        '
        Me.C1ButtonInvia.Enabled = False
        Me.C1ButtonInvia.Location = New System.Drawing.Point(415, 433)
        Me.C1ButtonInvia.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.C1ButtonInvia.Name = "C1ButtonInvia"
        Me.C1ButtonInvia.Size = New System.Drawing.Size(100, 28)
        Me.C1ButtonInvia.TabIndex = 8
        Me.C1ButtonInvia.Text = "Invia"
        Me.C1ThemeController1.SetTheme(Me.C1ButtonInvia, "(None)")
        '
        'C1ButtonOK
        '
        Me.C1ButtonOK.Location = New System.Drawing.Point(523, 433)
        Me.C1ButtonOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.C1ButtonOK.Name = "C1ButtonOK"
        Me.C1ButtonOK.Size = New System.Drawing.Size(100, 28)
        Me.C1ButtonOK.TabIndex = 9
        Me.C1ButtonOK.Text = "OK"
        Me.C1ThemeController1.SetTheme(Me.C1ButtonOK, "(None)")
        '
        'C1ButtonAnnulla
        '
        Me.C1ButtonAnnulla.Location = New System.Drawing.Point(631, 433)
        Me.C1ButtonAnnulla.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.C1ButtonAnnulla.Name = "C1ButtonAnnulla"
        Me.C1ButtonAnnulla.Size = New System.Drawing.Size(100, 28)
        Me.C1ButtonAnnulla.TabIndex = 10
        Me.C1ButtonAnnulla.Text = "Annulla"
        Me.C1ThemeController1.SetTheme(Me.C1ButtonAnnulla, "(None)")
        '
        'FormSuggerimento
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(741, 481)
        Me.Controls.Add(Me.C1ButtonAnnulla)
        Me.Controls.Add(Me.C1ButtonOK)
        Me.Controls.Add(Me.C1ButtonInvia)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.CheckBoxNonMostrare)
        Me.Controls.Add(Me.TextBoxTesto)
        Me.Controls.Add(Me.TextBoxOggetto)
        Me.Controls.Add(Me.LabelInserisciQui)
        Me.Controls.Add(Me.LabelMessaggio)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LabelInvio)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSuggerimento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Invia un suggerimento"
        Me.C1ThemeController1.SetTheme(Me, "(None)")
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelInvio As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LabelMessaggio As Label
    Friend WithEvents LabelInserisciQui As Label
    Friend WithEvents TextBoxOggetto As TextBox
    Friend WithEvents TextBoxTesto As TextBox
    Friend WithEvents CheckBoxNonMostrare As CheckBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents C1ButtonInvia As C1.Win.Input.C1Button
    Friend WithEvents C1ButtonOK As C1.Win.Input.C1Button
    Friend WithEvents C1ButtonAnnulla As C1.Win.Input.C1Button
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
End Class
