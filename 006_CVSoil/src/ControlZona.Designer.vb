<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlZona
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlZona))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TextBoxNome = New C1.Win.Input.C1TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LabelNazione = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ControlWebBrowser1 = New Geostru.WebBrowser.GSControlWebBrowser()
        Me.C1ToolBar2 = New C1.Win.Command.C1ToolBar()
        Me.C1CommandHolder1 = New C1.Win.Command.C1CommandHolder()
        Me.C1ContextMenu1 = New C1.Win.Command.C1ContextMenu()
        Me.C1CommandLink2 = New C1.Win.Command.C1CommandLink()
        Me.CmdCopia = New C1.Win.Command.C1Command()
        Me.C1CommandLink3 = New C1.Win.Command.C1CommandLink()
        Me.CmdSalva = New C1.Win.Command.C1Command()
        Me.C1CommandLink4 = New C1.Win.Command.C1CommandLink()
        Me.CmdAnteprima = New C1.Win.Command.C1Command()
        Me.CmdPreview = New C1.Win.Command.C1Command()
        Me.C1Command1 = New C1.Win.Command.C1Command()
        Me.C1CommandCattura = New C1.Win.Command.C1Command()
        Me.C1CommandLink6 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink5 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink1 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink7 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink8 = New C1.Win.Command.C1CommandLink()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LabelIndirizzo = New System.Windows.Forms.Label()
        Me.TextBoxDescrizione = New C1.Win.Input.C1TextBox()
        Me.TextBoxCommittente = New C1.Win.Input.C1TextBox()
        Me.TextBoxCantiere = New C1.Win.Input.C1TextBox()
        Me.TextBoxIndirizzo = New C1.Win.Input.C1TextBox()
        Me.TextBoxNazione = New C1.Win.Input.C1TextBox()
        Me.TextBoxOperatore = New C1.Win.Input.C1TextBox()
        Me.TextBoxemail = New C1.Win.Input.C1TextBox()
        Me.TextBoxResponsabile = New C1.Win.Input.C1TextBox()
        Me.TextBoxNote = New C1.Win.Input.C1TextBox()
        Me.C1Combo1 = New C1.Win.List.C1Combo()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.C1SuperTooltip1 = New C1.Win.SuperTooltip.C1SuperTooltip(Me.components)
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.TextBoxNome, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxDescrizione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxCommittente, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxCantiere, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxNazione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxOperatore, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxemail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxResponsabile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1Combo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNome, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelNazione, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Label13, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.LinkLabel1, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 3, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelIndirizzo, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxDescrizione, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxCommittente, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxCantiere, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxIndirizzo, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNazione, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxOperatore, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxemail, 4, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxResponsabile, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNote, 1, 8)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(928, 696)
        Me.TableLayoutPanel1.TabIndex = 18
        Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "(default)")
        '
        'TextBoxNome
        '
        Me.TextBoxNome.BackColor = System.Drawing.Color.White
        Me.TextBoxNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxNome, 4)
        Me.TextBoxNome.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxNome.Location = New System.Drawing.Point(123, 3)
        Me.TextBoxNome.Name = "TextBoxNome"
        Me.TextBoxNome.Size = New System.Drawing.Size(802, 18)
        Me.TextBoxNome.TabIndex = 41
        Me.TextBoxNome.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxNome, "(default)")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(3, 70)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = "Override=False"
        Me.Label1.Text = "Descrizione"
        Me.C1ThemeController1.SetTheme(Me.Label1, "(default)")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(3, 5)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 40
        Me.Label3.Tag = "Override=False"
        Me.Label3.Text = "Name"
        Me.C1ThemeController1.SetTheme(Me.Label3, "(default)")
        '
        'LabelNazione
        '
        Me.LabelNazione.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LabelNazione.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNazione.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LabelNazione.Location = New System.Drawing.Point(3, 175)
        Me.LabelNazione.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.LabelNazione.Name = "LabelNazione"
        Me.LabelNazione.Size = New System.Drawing.Size(101, 19)
        Me.LabelNazione.TabIndex = 31
        Me.LabelNazione.Tag = "Override=False"
        Me.LabelNazione.Text = "Country"
        Me.C1ThemeController1.SetTheme(Me.LabelNazione, "(default)")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(3, 30)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Tag = "Code=KN-2145400"
        Me.Label4.Text = "Description"
        Me.C1ThemeController1.SetTheme(Me.Label4, "(default)")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(3, 110)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 26
        Me.Label2.Tag = "Code=CV-CANT"
        Me.Label2.Text = "Project"
        Me.C1ThemeController1.SetTheme(Me.Label2, "(default)")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(3, 250)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Tag = "Theme=Generic, rs, coulomb"
        Me.Label7.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label7, "(default)")
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(3, 200)
        Me.Label13.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(84, 13)
        Me.Label13.TabIndex = 24
        Me.Label13.Tag = "Code=CV-OPER"
        Me.Label13.Text = "Test Operator"
        Me.C1ThemeController1.SetTheme(Me.Label13, "(default)")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(3, 225)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 13)
        Me.Label9.TabIndex = 32
        Me.Label9.Tag = "Code=CV-RESP"
        Me.Label9.Text = "Test Responsible"
        Me.C1ThemeController1.SetTheme(Me.Label9, "(default)")
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 4)
        Me.Panel1.Controls.Add(Me.ControlWebBrowser1)
        Me.Panel1.Controls.Add(Me.C1ToolBar2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel1.Location = New System.Drawing.Point(123, 288)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(802, 405)
        Me.Panel1.TabIndex = 42
        Me.C1ThemeController1.SetTheme(Me.Panel1, "(default)")
        '
        'ControlWebBrowser1
        '
        Me.ControlWebBrowser1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ControlWebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlWebBrowser1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ControlWebBrowser1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.ControlWebBrowser1.Location = New System.Drawing.Point(0, 24)
        Me.ControlWebBrowser1.Name = "ControlWebBrowser1"
        Me.ControlWebBrowser1.SelectedLanguage = "en-GB"
        Me.ControlWebBrowser1.Size = New System.Drawing.Size(802, 381)
        Me.ControlWebBrowser1.TabIndex = 1
        Me.C1ThemeController1.SetTheme(Me.ControlWebBrowser1, "(default)")
        '
        'C1ToolBar2
        '
        Me.C1ToolBar2.AccessibleName = "ToolBar"
        Me.C1ToolBar2.AutoSize = False
        Me.C1ToolBar2.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar2.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink6, Me.C1CommandLink5, Me.C1CommandLink1, Me.C1CommandLink7, Me.C1CommandLink8})
        Me.C1ToolBar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar2.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar2.Movable = False
        Me.C1ToolBar2.Name = "C1ToolBar2"
        Me.C1ToolBar2.Size = New System.Drawing.Size(802, 24)
        Me.C1ToolBar2.Text = "C1ToolBar2"
        Me.C1ThemeController1.SetTheme(Me.C1ToolBar2, "(default)")
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1ContextMenu1)
        Me.C1CommandHolder1.Commands.Add(Me.CmdCopia)
        Me.C1CommandHolder1.Commands.Add(Me.CmdSalva)
        Me.C1CommandHolder1.Commands.Add(Me.CmdAnteprima)
        Me.C1CommandHolder1.Commands.Add(Me.CmdPreview)
        Me.C1CommandHolder1.Commands.Add(Me.C1Command1)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandCattura)
        Me.C1CommandHolder1.Owner = Me
        '
        'C1ContextMenu1
        '
        Me.C1ContextMenu1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink2, Me.C1CommandLink3, Me.C1CommandLink4})
        Me.C1ContextMenu1.Name = "C1ContextMenu1"
        Me.C1ContextMenu1.ShortcutText = ""
        Me.C1ThemeController1.SetTheme(Me.C1ContextMenu1, "(default)")
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.CmdCopia
        '
        'CmdCopia
        '
        Me.CmdCopia.Image = Global.CVSoil.My.Resources.Resources.ContactCardCopy
        Me.CmdCopia.Name = "CmdCopia"
        Me.CmdCopia.ShortcutText = ""
        Me.CmdCopia.Text = "Copy in DWG"
        Me.CmdCopia.ToolTipText = "Copy in DWG"
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.CmdSalva
        Me.C1CommandLink3.SortOrder = 1
        '
        'CmdSalva
        '
        Me.CmdSalva.Image = Global.CVSoil.My.Resources.Resources.SaveBusinessDataCatalogModel
        Me.CmdSalva.Name = "CmdSalva"
        Me.CmdSalva.ShortcutText = ""
        Me.CmdSalva.Text = "Save in JPG"
        Me.CmdSalva.ToolTipText = "Save in JPG"
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.CmdAnteprima
        Me.C1CommandLink4.SortOrder = 2
        '
        'CmdAnteprima
        '
        Me.CmdAnteprima.Name = "CmdAnteprima"
        Me.CmdAnteprima.ShortcutText = ""
        Me.CmdAnteprima.Text = "Preview"
        '
        'CmdPreview
        '
        Me.CmdPreview.Image = Global.CVSoil.My.Resources.Resources.FilePrintPreview
        Me.CmdPreview.Name = "CmdPreview"
        Me.CmdPreview.ShortcutText = ""
        Me.CmdPreview.Text = "Preview"
        Me.CmdPreview.ToolTipText = "Preview"
        '
        'C1Command1
        '
        Me.C1Command1.Name = "C1Command1"
        Me.C1Command1.ShortcutText = ""
        Me.C1Command1.Text = "Load image"
        Me.C1Command1.Visible = False
        '
        'C1CommandCattura
        '
        Me.C1CommandCattura.Image = Global.CVSoil.My.Resources.Resources.TableBackgroundPictureFill1
        Me.C1CommandCattura.Name = "C1CommandCattura"
        Me.C1CommandCattura.ShortcutText = ""
        Me.C1CommandCattura.Text = "Save where is now"
        Me.C1CommandCattura.ToolTipText = "Save where is now"
        Me.C1CommandCattura.Visible = False
        '
        'C1CommandLink6
        '
        Me.C1CommandLink6.Command = Me.CmdPreview
        Me.C1CommandLink6.Text = "Preview"
        Me.C1CommandLink6.ToolTipText = "Preview"
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.CmdCopia
        Me.C1CommandLink5.SortOrder = 1
        Me.C1CommandLink5.Text = "Copy in DWG"
        Me.C1CommandLink5.ToolTipText = "Copy in DWG"
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.CmdSalva
        Me.C1CommandLink1.SortOrder = 2
        Me.C1CommandLink1.Text = "Save in JPG"
        Me.C1CommandLink1.ToolTipText = "Save in JPG"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Command = Me.C1Command1
        Me.C1CommandLink7.SortOrder = 3
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.C1CommandCattura
        Me.C1CommandLink8.SortOrder = 4
        Me.C1CommandLink8.Text = "Save where is now"
        Me.C1CommandLink8.ToolTipText = "Save where is now"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.IndianRed
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LinkLabel1.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer))
        Me.LinkLabel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LinkLabel1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 297)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(3, 12, 3, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(112, 13)
        Me.LinkLabel1.TabIndex = 11
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Location on a map"
        Me.C1ThemeController1.SetTheme(Me.LinkLabel1, "(default)")
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.MediumOrchid
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(505, 199)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 13)
        Me.Label5.TabIndex = 45
        Me.Label5.Text = "Email"
        Me.C1ThemeController1.SetTheme(Me.Label5, "(default)")
        '
        'LabelIndirizzo
        '
        Me.LabelIndirizzo.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LabelIndirizzo.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelIndirizzo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LabelIndirizzo.Location = New System.Drawing.Point(3, 150)
        Me.LabelIndirizzo.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.LabelIndirizzo.Name = "LabelIndirizzo"
        Me.LabelIndirizzo.Size = New System.Drawing.Size(101, 19)
        Me.LabelIndirizzo.TabIndex = 30
        Me.LabelIndirizzo.Tag = "Theme=Generic, rs, coulomb"
        Me.LabelIndirizzo.Text = "Address"
        Me.C1ThemeController1.SetTheme(Me.LabelIndirizzo, "(default)")
        '
        'TextBoxDescrizione
        '
        Me.TextBoxDescrizione.BackColor = System.Drawing.Color.White
        Me.TextBoxDescrizione.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxDescrizione, 4)
        Me.TextBoxDescrizione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxDescrizione.Location = New System.Drawing.Point(123, 28)
        Me.TextBoxDescrizione.Multiline = True
        Me.TextBoxDescrizione.Name = "TextBoxDescrizione"
        Me.TextBoxDescrizione.Size = New System.Drawing.Size(802, 34)
        Me.TextBoxDescrizione.TabIndex = 46
        Me.TextBoxDescrizione.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxDescrizione, "(default)")
        '
        'TextBoxCommittente
        '
        Me.TextBoxCommittente.BackColor = System.Drawing.Color.White
        Me.TextBoxCommittente.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxCommittente, 4)
        Me.TextBoxCommittente.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxCommittente.Location = New System.Drawing.Point(123, 68)
        Me.TextBoxCommittente.Multiline = True
        Me.TextBoxCommittente.Name = "TextBoxCommittente"
        Me.TextBoxCommittente.Size = New System.Drawing.Size(802, 34)
        Me.TextBoxCommittente.TabIndex = 47
        Me.TextBoxCommittente.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxCommittente, "(default)")
        '
        'TextBoxCantiere
        '
        Me.TextBoxCantiere.BackColor = System.Drawing.Color.White
        Me.TextBoxCantiere.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxCantiere, 4)
        Me.TextBoxCantiere.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxCantiere.Location = New System.Drawing.Point(123, 108)
        Me.TextBoxCantiere.Multiline = True
        Me.TextBoxCantiere.Name = "TextBoxCantiere"
        Me.TextBoxCantiere.Size = New System.Drawing.Size(802, 34)
        Me.TextBoxCantiere.TabIndex = 48
        Me.TextBoxCantiere.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxCantiere, "(default)")
        '
        'TextBoxIndirizzo
        '
        Me.TextBoxIndirizzo.BackColor = System.Drawing.Color.White
        Me.TextBoxIndirizzo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxIndirizzo, 4)
        Me.TextBoxIndirizzo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxIndirizzo.Location = New System.Drawing.Point(123, 148)
        Me.TextBoxIndirizzo.Name = "TextBoxIndirizzo"
        Me.TextBoxIndirizzo.Size = New System.Drawing.Size(802, 18)
        Me.TextBoxIndirizzo.TabIndex = 49
        Me.TextBoxIndirizzo.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxIndirizzo, "(default)")
        Me.C1SuperTooltip1.SetToolTip(Me.TextBoxIndirizzo, resources.GetString("TextBoxIndirizzo.ToolTip"))
        '
        'TextBoxNazione
        '
        Me.TextBoxNazione.BackColor = System.Drawing.Color.White
        Me.TextBoxNazione.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxNazione, 4)
        Me.TextBoxNazione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxNazione.Location = New System.Drawing.Point(123, 173)
        Me.TextBoxNazione.Name = "TextBoxNazione"
        Me.TextBoxNazione.Size = New System.Drawing.Size(802, 18)
        Me.TextBoxNazione.TabIndex = 50
        Me.TextBoxNazione.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxNazione, "(default)")
        Me.C1SuperTooltip1.SetToolTip(Me.TextBoxNazione, resources.GetString("TextBoxNazione.ToolTip"))
        '
        'TextBoxOperatore
        '
        Me.TextBoxOperatore.BackColor = System.Drawing.Color.White
        Me.TextBoxOperatore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxOperatore, 2)
        Me.TextBoxOperatore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxOperatore.Location = New System.Drawing.Point(123, 198)
        Me.TextBoxOperatore.Name = "TextBoxOperatore"
        Me.TextBoxOperatore.Size = New System.Drawing.Size(376, 18)
        Me.TextBoxOperatore.TabIndex = 51
        Me.TextBoxOperatore.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxOperatore, "(default)")
        '
        'TextBoxemail
        '
        Me.TextBoxemail.BackColor = System.Drawing.Color.White
        Me.TextBoxemail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxemail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxemail.Location = New System.Drawing.Point(547, 198)
        Me.TextBoxemail.Name = "TextBoxemail"
        Me.TextBoxemail.Size = New System.Drawing.Size(378, 18)
        Me.TextBoxemail.TabIndex = 52
        Me.TextBoxemail.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxemail, "(default)")
        '
        'TextBoxResponsabile
        '
        Me.TextBoxResponsabile.BackColor = System.Drawing.Color.White
        Me.TextBoxResponsabile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxResponsabile, 4)
        Me.TextBoxResponsabile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxResponsabile.Location = New System.Drawing.Point(123, 223)
        Me.TextBoxResponsabile.Name = "TextBoxResponsabile"
        Me.TextBoxResponsabile.Size = New System.Drawing.Size(802, 18)
        Me.TextBoxResponsabile.TabIndex = 53
        Me.TextBoxResponsabile.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxResponsabile, "(default)")
        '
        'TextBoxNote
        '
        Me.TextBoxNote.BackColor = System.Drawing.Color.White
        Me.TextBoxNote.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxNote, 4)
        Me.TextBoxNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxNote.Location = New System.Drawing.Point(123, 248)
        Me.TextBoxNote.Multiline = True
        Me.TextBoxNote.Name = "TextBoxNote"
        Me.TextBoxNote.Size = New System.Drawing.Size(802, 34)
        Me.TextBoxNote.TabIndex = 54
        Me.TextBoxNote.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxNote, "(default)")
        '
        'C1Combo1
        '
        Me.C1Combo1.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.C1Combo1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1Combo1.Caption = ""
        Me.C1Combo1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.C1Combo1.DeadAreaBackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1Combo1.EditorBackColor = System.Drawing.Color.White
        Me.C1Combo1.EditorFont = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Combo1.EditorForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1Combo1.FlatStyle = C1.Win.List.FlatModeEnum.Flat
        Me.C1Combo1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.C1Combo1.Location = New System.Drawing.Point(0, 0)
        Me.C1Combo1.MatchEntryTimeout = CType(2000, Long)
        Me.C1Combo1.MaxDropDownItems = CType(5, Short)
        Me.C1Combo1.MaxLength = 32767
        Me.C1Combo1.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.C1Combo1.Name = "C1Combo1"
        Me.C1Combo1.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.C1Combo1.Size = New System.Drawing.Size(121, 19)
        Me.C1Combo1.TabIndex = 0
        Me.C1Combo1.Text = "C1Combo1"
        Me.C1ThemeController1.SetTheme(Me.C1Combo1, "(default)")
        Me.C1Combo1.PropBag = resources.GetString("C1Combo1.PropBag")
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'C1SuperTooltip1
        '
        Me.C1SuperTooltip1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.C1SuperTooltip1.InitialDelay = 1
        Me.C1SuperTooltip1.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.C1ThemeController1.SetTheme(Me.C1SuperTooltip1, "(default)")
        '
        'ControlZona
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Name = "ControlZona"
        Me.Size = New System.Drawing.Size(928, 696)
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.TextBoxNome, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxDescrizione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxCommittente, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxCantiere, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxNazione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxOperatore, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxemail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxResponsabile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1Combo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelIndirizzo As System.Windows.Forms.Label
    Friend WithEvents LabelNazione As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents C1CommandHolder1 As C1.Win.Command.C1CommandHolder
    Friend WithEvents C1ContextMenu1 As C1.Win.Command.C1ContextMenu
    Friend WithEvents C1CommandLink2 As C1.Win.Command.C1CommandLink
    Friend WithEvents CmdCopia As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink3 As C1.Win.Command.C1CommandLink
    Friend WithEvents CmdSalva As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink4 As C1.Win.Command.C1CommandLink
    Friend WithEvents CmdAnteprima As C1.Win.Command.C1Command
    Friend WithEvents C1Combo1 As C1.Win.List.C1Combo
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents C1ToolBar2 As C1.Win.Command.C1ToolBar
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents CmdPreview As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink6 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink5 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink1 As C1.Win.Command.C1CommandLink
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents C1Command1 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandCattura As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink7 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink8 As C1.Win.Command.C1CommandLink
    Friend WithEvents ControlWebBrowser1 As Geostru.WebBrowser.GSControlWebBrowser
    Friend WithEvents TextBoxNome As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxDescrizione As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxCommittente As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxCantiere As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxIndirizzo As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxNazione As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxOperatore As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxemail As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxResponsabile As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxNote As C1.Win.Input.C1TextBox
    Friend WithEvents C1SuperTooltip1 As C1.Win.SuperTooltip.C1SuperTooltip
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController

End Class
