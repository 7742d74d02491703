<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogParametroPersonalizzato
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    ' Può essere modificata in Progettazione Windows Form.  
    ' Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.C1ButtonOk = New C1.Win.Input.C1Button()
        Me.C1ButtonAnnulla = New C1.Win.Input.C1Button()
        Me.TextBoxNome = New System.Windows.Forms.TextBox()
        Me.TextBoxUnitaMisura = New System.Windows.Forms.TextBox()
        Me.TextBoxSimbolo = New System.Windows.Forms.TextBox()
        Me.C1Label1 = New C1.Win.Input.C1Label()
        Me.C1Label2 = New C1.Win.Input.C1Label()
        Me.C1Label3 = New C1.Win.Input.C1Label()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.C1Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1Label3, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Controls.Add(Me.C1ButtonOk, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.C1ButtonAnnulla, 1, 0)
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(198, 103)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "(default)")
        '
        'C1ButtonOk
        '
        Me.C1ButtonOk.Location = New System.Drawing.Point(3, 3)
        Me.C1ButtonOk.Name = "C1ButtonOk"
        Me.C1ButtonOk.Size = New System.Drawing.Size(67, 23)
        Me.C1ButtonOk.TabIndex = 7
        Me.C1ButtonOk.Tag = "Ann"
        Me.C1ButtonOk.Text = "Ok"
        Me.C1ThemeController1.SetTheme(Me.C1ButtonOk, "(default)")
        '
        'C1ButtonAnnulla
        '
        Me.C1ButtonAnnulla.Location = New System.Drawing.Point(76, 3)
        Me.C1ButtonAnnulla.Name = "C1ButtonAnnulla"
        Me.C1ButtonAnnulla.Size = New System.Drawing.Size(67, 23)
        Me.C1ButtonAnnulla.TabIndex = 8
        Me.C1ButtonAnnulla.Tag = "Cancel"
        Me.C1ButtonAnnulla.Text = "&Cancel"
        Me.C1ThemeController1.SetTheme(Me.C1ButtonAnnulla, "(default)")
        '
        'TextBoxNome
        '
        Me.TextBoxNome.BackColor = System.Drawing.Color.White
        Me.TextBoxNome.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxNome.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TextBoxNome.Location = New System.Drawing.Point(120, 12)
        Me.TextBoxNome.Name = "TextBoxNome"
        Me.TextBoxNome.Size = New System.Drawing.Size(219, 20)
        Me.TextBoxNome.TabIndex = 1
        Me.C1ThemeController1.SetTheme(Me.TextBoxNome, "(default)")
        '
        'TextBoxUnitaMisura
        '
        Me.TextBoxUnitaMisura.BackColor = System.Drawing.Color.White
        Me.TextBoxUnitaMisura.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxUnitaMisura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TextBoxUnitaMisura.Location = New System.Drawing.Point(120, 38)
        Me.TextBoxUnitaMisura.Name = "TextBoxUnitaMisura"
        Me.TextBoxUnitaMisura.Size = New System.Drawing.Size(219, 20)
        Me.TextBoxUnitaMisura.TabIndex = 2
        Me.C1ThemeController1.SetTheme(Me.TextBoxUnitaMisura, "(default)")
        '
        'TextBoxSimbolo
        '
        Me.TextBoxSimbolo.BackColor = System.Drawing.Color.White
        Me.TextBoxSimbolo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxSimbolo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TextBoxSimbolo.Location = New System.Drawing.Point(120, 64)
        Me.TextBoxSimbolo.Name = "TextBoxSimbolo"
        Me.TextBoxSimbolo.Size = New System.Drawing.Size(219, 20)
        Me.TextBoxSimbolo.TabIndex = 3
        Me.C1ThemeController1.SetTheme(Me.TextBoxSimbolo, "(default)")
        '
        'C1Label1
        '
        Me.C1Label1.AutoSize = True
        Me.C1Label1.BackColor = System.Drawing.Color.Transparent
        Me.C1Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1Label1.Location = New System.Drawing.Point(13, 14)
        Me.C1Label1.Name = "C1Label1"
        Me.C1Label1.Size = New System.Drawing.Size(52, 13)
        Me.C1Label1.TabIndex = 7
        Me.C1Label1.Tag = "Name"
        Me.C1ThemeController1.SetTheme(Me.C1Label1, "(default)")
        Me.C1Label1.Value = "Nome:"
        '
        'C1Label2
        '
        Me.C1Label2.AutoSize = True
        Me.C1Label2.BackColor = System.Drawing.Color.Transparent
        Me.C1Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1Label2.Location = New System.Drawing.Point(13, 40)
        Me.C1Label2.Name = "C1Label2"
        Me.C1Label2.Size = New System.Drawing.Size(52, 13)
        Me.C1Label2.TabIndex = 8
        Me.C1Label2.Tag = "UnitMeasure"
        Me.C1ThemeController1.SetTheme(Me.C1Label2, "(default)")
        Me.C1Label2.Value = "Unità di misura:"
        '
        'C1Label3
        '
        Me.C1Label3.AutoSize = True
        Me.C1Label3.BackColor = System.Drawing.Color.Transparent
        Me.C1Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1Label3.Location = New System.Drawing.Point(13, 66)
        Me.C1Label3.Name = "C1Label3"
        Me.C1Label3.Size = New System.Drawing.Size(52, 13)
        Me.C1Label3.TabIndex = 9
        Me.C1Label3.Tag = "Symbol"
        Me.C1ThemeController1.SetTheme(Me.C1Label3, "(default)")
        Me.C1Label3.Value = "Simbolo"
        '
        'DialogParametroPersonalizzato
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 144)
        Me.Controls.Add(Me.C1Label3)
        Me.Controls.Add(Me.C1Label2)
        Me.Controls.Add(Me.C1Label1)
        Me.Controls.Add(Me.TextBoxSimbolo)
        Me.Controls.Add(Me.TextBoxUnitaMisura)
        Me.Controls.Add(Me.TextBoxNome)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogParametroPersonalizzato"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "New custom parameter"
        Me.Text = "Nuovo parametro personalizzato"
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.C1Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TextBoxNome As TextBox
    Friend WithEvents TextBoxUnitaMisura As TextBox
    Friend WithEvents TextBoxSimbolo As TextBox
    Friend WithEvents C1ButtonOk As C1.Win.Input.C1Button
    Friend WithEvents C1ButtonAnnulla As C1.Win.Input.C1Button
    Friend WithEvents C1Label1 As C1.Win.Input.C1Label
    Friend WithEvents C1Label2 As C1.Win.Input.C1Label
    Friend WithEvents C1Label3 As C1.Win.Input.C1Label
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
End Class
