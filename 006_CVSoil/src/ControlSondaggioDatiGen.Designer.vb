<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlSondaggioDatiGen
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlSondaggioDatiGen))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.C1DateEdit1 = New C1.Win.Calendar.C1DateEdit()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Nome = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ControlWebBrowser1 = New Geostru.WebBrowser.GSControlWebBrowser()
        Me.C1ToolBar1 = New C1.Win.Command.C1ToolBar()
        Me.C1CommandHolder1 = New C1.Win.Command.C1CommandHolder()
        Me.CmdSalva = New C1.Win.Command.C1Command()
        Me.CmdPrintPreview = New C1.Win.Command.C1Command()
        Me.C1ContextMenu1 = New C1.Win.Command.C1ContextMenu()
        Me.C1CommandLink1 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink2 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink3 = New C1.Win.Command.C1CommandLink()
        Me.CmdCopi = New C1.Win.Command.C1Command()
        Me.CmdCopia = New C1.Win.Command.C1CommandControl()
        Me.C1Command1 = New C1.Win.Command.C1Command()
        Me.C1CommandCattura = New C1.Win.Command.C1Command()
        Me.C1CommandLink4 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink6 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink5 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink7 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink8 = New C1.Win.Command.C1CommandLink()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CheckedListBoxPamateri = New System.Windows.Forms.CheckedListBox()
        Me.TextBoxNome = New C1.Win.Input.C1TextBox()
        Me.TextBoxLat = New C1.Win.Input.C1TextBox()
        Me.TextBoxLng = New C1.Win.Input.C1TextBox()
        Me.TextBoxAltitudine = New C1.Win.Input.C1TextBox()
        Me.TextBoxDescrizione = New C1.Win.Input.C1TextBox()
        Me.TextBoxPronondità = New C1.Win.Input.C1TextBox()
        Me.TextBoxNote = New C1.Win.Input.C1TextBox()
        Me.ComboBoxTipoProva = New C1.Win.List.C1Combo()
        Me.ComboBoxFalda = New C1.Win.List.C1Combo()
        Me.ComboBoxCategoriaSuolo = New C1.Win.List.C1Combo()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxNome, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxLat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxLng, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxAltitudine, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxDescrizione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxPronondità, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1DateEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxTipoProva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxFalda, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxCategoriaSuolo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(3, 55)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = ""
        Me.Label1.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label1, "")
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 135.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Nome, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label13, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.LinkLabel1, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label11, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label12, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckedListBoxPamateri, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNome, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxLat, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxLng, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxAltitudine, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxDescrizione, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxPronondità, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNote, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.C1DateEdit1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxTipoProva, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxFalda, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxCategoriaSuolo, 1, 8)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 12
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 107.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(758, 644)
        Me.TableLayoutPanel1.TabIndex = 17
        Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label3.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(3, 30)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Tag = ""
        Me.Label3.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label3, "")
        '
        'Nome
        '
        Me.Nome.AutoSize = True
        Me.Nome.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Nome.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nome.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Nome.Location = New System.Drawing.Point(3, 5)
        Me.Nome.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Nome.Name = "Nome"
        Me.Nome.Size = New System.Drawing.Size(35, 13)
        Me.Nome.TabIndex = 27
        Me.Nome.Tag = ""
        Me.Nome.Text = "Nome"
        Me.C1ThemeController1.SetTheme(Me.Nome, "")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label7.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(3, 245)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Tag = ""
        Me.Label7.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label7, "")
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label13.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(3, 285)
        Me.Label13.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(119, 26)
        Me.Label13.TabIndex = 24
        Me.Label13.Tag = ""
        Me.Label13.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label13, "")
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 4)
        Me.Panel1.Controls.Add(Me.ControlWebBrowser1)
        Me.Panel1.Controls.Add(Me.C1ToolBar1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel1.Location = New System.Drawing.Point(138, 390)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(617, 251)
        Me.Panel1.TabIndex = 31
        Me.C1ThemeController1.SetTheme(Me.Panel1, "")
        '
        'ControlWebBrowser1
        '
        Me.ControlWebBrowser1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ControlWebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlWebBrowser1.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ControlWebBrowser1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.ControlWebBrowser1.Location = New System.Drawing.Point(0, 24)
        Me.ControlWebBrowser1.Name = "ControlWebBrowser1"
        Me.ControlWebBrowser1.SelectedLanguage = ""
        Me.ControlWebBrowser1.Size = New System.Drawing.Size(617, 227)
        Me.ControlWebBrowser1.TabIndex = 8
        Me.C1ThemeController1.SetTheme(Me.ControlWebBrowser1, "")
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.AccessibleName = ""
        Me.C1ToolBar1.AutoSize = False
        Me.C1ToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink4, Me.C1CommandLink6, Me.C1CommandLink5, Me.C1CommandLink7, Me.C1CommandLink8})
        Me.C1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar1.Font = New System.Drawing.Font("", 9.75!)
        Me.C1ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar1.Movable = False
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(617, 24)
        Me.C1ToolBar1.Text = "C1ToolBar1"
        Me.C1ThemeController1.SetTheme(Me.C1ToolBar1, "")
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.CmdSalva)
        Me.C1CommandHolder1.Commands.Add(Me.CmdPrintPreview)
        Me.C1CommandHolder1.Commands.Add(Me.C1ContextMenu1)
        Me.C1CommandHolder1.Commands.Add(Me.CmdCopi)
        Me.C1CommandHolder1.Commands.Add(Me.CmdCopia)
        Me.C1CommandHolder1.Commands.Add(Me.C1Command1)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandCattura)
        Me.C1CommandHolder1.Owner = Me
        '
        'CmdSalva
        '
        Me.CmdSalva.Image = My.Resources.Resources.SaveBusinessDataCatalogModel
        Me.CmdSalva.Name = "CmdSalva"
        Me.CmdSalva.ShortcutText = ""
        Me.CmdSalva.Text = ""
        Me.CmdSalva.ToolTipText = ""
        '
        'CmdPrintPreview
        '
        Me.CmdPrintPreview.Image = My.Resources.Resources.FilePrintPreview
        Me.CmdPrintPreview.Name = "CmdPrintPreview"
        Me.CmdPrintPreview.ShortcutText = ""
        Me.CmdPrintPreview.Text = ""
        Me.CmdPrintPreview.ToolTipText = ""
        '
        'C1ContextMenu1
        '
        Me.C1ContextMenu1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink1, Me.C1CommandLink2, Me.C1CommandLink3})
        Me.C1ContextMenu1.Name = "C1ContextMenu1"
        Me.C1ContextMenu1.ShortcutText = ""
        Me.C1ThemeController1.SetTheme(Me.C1ContextMenu1, "")
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.CmdSalva
        Me.C1CommandLink2.SortOrder = 1
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.CmdPrintPreview
        Me.C1CommandLink3.SortOrder = 2
        '
        'CmdCopi
        '
        Me.CmdCopi.Name = "CmdCopi"
        Me.CmdCopi.ShortcutText = ""
        Me.CmdCopi.Text = ""
        '
        'CmdCopia
        '
        Me.CmdCopia.Image = My.Resources.Resources.ContactCardCopy
        Me.CmdCopia.Name = "CmdCopia"
        Me.CmdCopia.ShortcutText = ""
        Me.CmdCopia.Text = ""
        Me.CmdCopia.ToolTipText = ""
        '
        'C1Command1
        '
        Me.C1Command1.Name = "C1Command1"
        Me.C1Command1.ShortcutText = ""
        Me.C1Command1.Text = ""
        '
        'C1CommandCattura
        '
        Me.C1CommandCattura.Image = My.Resources.Resources.TableBackgroundPictureFill1
        Me.C1CommandCattura.Name = "C1CommandCattura"
        Me.C1CommandCattura.ShortcutText = ""
        Me.C1CommandCattura.Text = ""
        Me.C1CommandCattura.ToolTipText = ""
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.CmdPrintPreview
        Me.C1CommandLink4.Text = ""
        Me.C1CommandLink4.ToolTipText = ""
        '
        'C1CommandLink6
        '
        Me.C1CommandLink6.Command = Me.CmdCopia
        Me.C1CommandLink6.SortOrder = 1
        Me.C1CommandLink6.Text = ""
        Me.C1CommandLink6.ToolTipText = ""
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.CmdSalva
        Me.C1CommandLink5.SortOrder = 2
        Me.C1CommandLink5.Text = ""
        Me.C1CommandLink5.ToolTipText = ""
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
        Me.C1CommandLink8.Text = ""
        Me.C1CommandLink8.ToolTipText = ""
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.IndianRed
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LinkLabel1.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer))
        Me.LinkLabel1.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LinkLabel1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 399)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(3, 12, 3, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(112, 13)
        Me.LinkLabel1.TabIndex = 32
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Tag = ""
        Me.LinkLabel1.Text = ""
        Me.C1ThemeController1.SetTheme(Me.LinkLabel1, "")
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.MediumOrchid
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label4.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(3, 105)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Tag = ""
        Me.Label4.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label4, "")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(3, 144)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 33
        Me.Label2.Tag = ""
        Me.Label2.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label2, "")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label5.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(3, 195)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Tag = ""
        Me.Label5.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label5, "")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label6.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(3, 170)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Tag = ""
        Me.Label6.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label6, "")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label9.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(445, 55)
        Me.Label9.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(17, 13)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label9, "")
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label11.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(3, 80)
        Me.Label11.Margin = New System.Windows.Forms.Padding(3, 5, 0, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(50, 13)
        Me.Label11.TabIndex = 21
        Me.Label11.Tag = ""
        Me.Label11.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label11, "")
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label12.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label12.Location = New System.Drawing.Point(290, 80)
        Me.Label12.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(48, 13)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label12, "")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label8.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(290, 170)
        Me.Label8.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(21, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label8, "")
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label10.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(3, 220)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(91, 13)
        Me.Label10.TabIndex = 35
        Me.Label10.Tag = ""
        Me.Label10.Text = ""
        Me.C1ThemeController1.SetTheme(Me.Label10, "")
        '
        'CheckedListBoxPamateri
        '
        Me.CheckedListBoxPamateri.BackColor = System.Drawing.Color.White
        Me.CheckedListBoxPamateri.CheckOnClick = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.CheckedListBoxPamateri, 4)
        Me.CheckedListBoxPamateri.ColumnWidth = 200
        Me.CheckedListBoxPamateri.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckedListBoxPamateri.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CheckedListBoxPamateri.FormattingEnabled = True
        Me.CheckedListBoxPamateri.Location = New System.Drawing.Point(138, 283)
        Me.CheckedListBoxPamateri.MultiColumn = True
        Me.CheckedListBoxPamateri.Name = "CheckedListBoxPamateri"
        Me.CheckedListBoxPamateri.Size = New System.Drawing.Size(617, 94)
        Me.CheckedListBoxPamateri.TabIndex = 29
        Me.C1ThemeController1.SetTheme(Me.CheckedListBoxPamateri, "")
        '
        'TextBoxNome
        '
        Me.TextBoxNome.BackColor = System.Drawing.Color.White
        Me.TextBoxNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxNome, 2)
        Me.TextBoxNome.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxNome.Location = New System.Drawing.Point(138, 3)
        Me.TextBoxNome.Name = "TextBoxNome"
        Me.TextBoxNome.Size = New System.Drawing.Size(304, 18)
        Me.TextBoxNome.TabIndex = 38
        Me.TextBoxNome.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxNome, "")
        '
        'TextBoxLat
        '
        Me.TextBoxLat.BackColor = System.Drawing.Color.White
        Me.TextBoxLat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxLat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxLat.Location = New System.Drawing.Point(138, 53)
        Me.TextBoxLat.Name = "TextBoxLat"
        Me.TextBoxLat.Size = New System.Drawing.Size(149, 18)
        Me.TextBoxLat.TabIndex = 39
        Me.TextBoxLat.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxLat, "")
        '
        'TextBoxLng
        '
        Me.TextBoxLng.BackColor = System.Drawing.Color.White
        Me.TextBoxLng.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxLng.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxLng.Location = New System.Drawing.Point(293, 53)
        Me.TextBoxLng.Name = "TextBoxLng"
        Me.TextBoxLng.Size = New System.Drawing.Size(149, 18)
        Me.TextBoxLng.TabIndex = 40
        Me.TextBoxLng.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxLng, "")
        '
        'TextBoxAltitudine
        '
        Me.TextBoxAltitudine.BackColor = System.Drawing.Color.White
        Me.TextBoxAltitudine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxAltitudine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxAltitudine.Location = New System.Drawing.Point(138, 78)
        Me.TextBoxAltitudine.Name = "TextBoxAltitudine"
        Me.TextBoxAltitudine.Size = New System.Drawing.Size(149, 18)
        Me.TextBoxAltitudine.TabIndex = 41
        Me.TextBoxAltitudine.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxAltitudine, "")
        '
        'TextBoxDescrizione
        '
        Me.TextBoxDescrizione.BackColor = System.Drawing.Color.White
        Me.TextBoxDescrizione.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxDescrizione, 4)
        Me.TextBoxDescrizione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxDescrizione.Location = New System.Drawing.Point(138, 103)
        Me.TextBoxDescrizione.Multiline = True
        Me.TextBoxDescrizione.Name = "TextBoxDescrizione"
        Me.TextBoxDescrizione.Size = New System.Drawing.Size(617, 34)
        Me.TextBoxDescrizione.TabIndex = 42
        Me.TextBoxDescrizione.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxDescrizione, "")
        '
        'TextBoxPronondità
        '
        Me.TextBoxPronondità.BackColor = System.Drawing.Color.White
        Me.TextBoxPronondità.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxPronondità.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxPronondità.Location = New System.Drawing.Point(138, 168)
        Me.TextBoxPronondità.Name = "TextBoxPronondità"
        Me.TextBoxPronondità.Size = New System.Drawing.Size(149, 18)
        Me.TextBoxPronondità.TabIndex = 43
        Me.TextBoxPronondità.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxPronondità, "")
        '
        'TextBoxNote
        '
        Me.TextBoxNote.BackColor = System.Drawing.Color.White
        Me.TextBoxNote.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxNote, 4)
        Me.TextBoxNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxNote.Location = New System.Drawing.Point(138, 243)
        Me.TextBoxNote.Multiline = True
        Me.TextBoxNote.Name = "TextBoxNote"
        Me.TextBoxNote.Size = New System.Drawing.Size(617, 34)
        Me.TextBoxNote.TabIndex = 44
        Me.TextBoxNote.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.TextBoxNote, "")
        '
        'C1DateEdit1
        '
        Me.C1DateEdit1.AllowSpinLoop = False
        Me.C1DateEdit1.BackColor = System.Drawing.Color.White
        Me.C1DateEdit1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.C1DateEdit1, 2)
        Me.C1DateEdit1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1DateEdit1.Location = New System.Drawing.Point(138, 28)
        Me.C1DateEdit1.Name = "C1DateEdit1"
        Me.C1DateEdit1.Size = New System.Drawing.Size(304, 18)
        Me.C1DateEdit1.TabIndex = 45
        Me.C1DateEdit1.Tag = Nothing
        Me.C1ThemeController1.SetTheme(Me.C1DateEdit1, "")
        '
        'ComboBoxTipoProva
        '
        Me.ComboBoxTipoProva.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.ComboBoxTipoProva.Caption = ""
        Me.ComboBoxTipoProva.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.ComboBoxTipoProva.ColumnHeaders = False
        Me.ComboBoxTipoProva.ComboStyle = C1.Win.List.ComboStyleEnum.DropdownList
        Me.ComboBoxTipoProva.DataMode = C1.Win.List.DataModeEnum.AddItem
        Me.ComboBoxTipoProva.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.ComboBoxTipoProva.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxTipoProva.EditorBackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxTipoProva.EditorFont = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxTipoProva.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxTipoProva.ExtendRightColumn = True
        Me.ComboBoxTipoProva.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxTipoProva.Images.Add(CType(resources.GetObject("ComboBoxTipoProva.Images"), System.Drawing.Image))
        Me.ComboBoxTipoProva.Location = New System.Drawing.Point(138, 143)
        Me.ComboBoxTipoProva.MatchEntryTimeout = CType(2000, Long)
        Me.ComboBoxTipoProva.MaxDropDownItems = CType(5, Short)
        Me.ComboBoxTipoProva.MaxLength = 32767
        Me.ComboBoxTipoProva.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxTipoProva.Name = "ComboBoxTipoProva"
        Me.ComboBoxTipoProva.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.ComboBoxTipoProva.Size = New System.Drawing.Size(149, 21)
        Me.ComboBoxTipoProva.TabIndex = 47
        Me.ComboBoxTipoProva.Text = ""
        Me.ComboBoxTipoProva.PropBag = resources.GetString("ComboBoxTipoProva.PropBag")
        '
        'ComboBoxFalda
        '
        Me.ComboBoxFalda.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.ComboBoxFalda.Caption = ""
        Me.ComboBoxFalda.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.ComboBoxFalda.ColumnHeaders = False
        Me.ComboBoxFalda.ComboStyle = C1.Win.List.ComboStyleEnum.DropdownList
        Me.ComboBoxFalda.DataMode = C1.Win.List.DataModeEnum.AddItem
        Me.ComboBoxFalda.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.ComboBoxFalda.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxFalda.EditorBackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxFalda.EditorFont = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxFalda.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxFalda.ExtendRightColumn = True
        Me.ComboBoxFalda.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxFalda.Images.Add(CType(resources.GetObject("ComboBoxFalda.Images"), System.Drawing.Image))
        Me.ComboBoxFalda.Location = New System.Drawing.Point(138, 193)
        Me.ComboBoxFalda.MatchEntryTimeout = CType(2000, Long)
        Me.ComboBoxFalda.MaxDropDownItems = CType(5, Short)
        Me.ComboBoxFalda.MaxLength = 32767
        Me.ComboBoxFalda.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxFalda.Name = "ComboBoxFalda"
        Me.ComboBoxFalda.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.ComboBoxFalda.Size = New System.Drawing.Size(149, 21)
        Me.ComboBoxFalda.TabIndex = 48
        Me.ComboBoxFalda.Text = ""
        Me.ComboBoxFalda.PropBag = resources.GetString("ComboBoxFalda.PropBag")
        '
        'ComboBoxCategoriaSuolo
        '
        Me.ComboBoxCategoriaSuolo.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.ComboBoxCategoriaSuolo.Caption = ""
        Me.ComboBoxCategoriaSuolo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.ComboBoxCategoriaSuolo.ColumnHeaders = False
        Me.ComboBoxCategoriaSuolo.ComboStyle = C1.Win.List.ComboStyleEnum.DropdownList
        Me.ComboBoxCategoriaSuolo.DataMode = C1.Win.List.DataModeEnum.AddItem
        Me.ComboBoxCategoriaSuolo.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.ComboBoxCategoriaSuolo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxCategoriaSuolo.EditorBackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxCategoriaSuolo.EditorFont = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxCategoriaSuolo.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxCategoriaSuolo.ExtendRightColumn = True
        Me.ComboBoxCategoriaSuolo.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxCategoriaSuolo.Images.Add(CType(resources.GetObject("ComboBoxCategoriaSuolo.Images"), System.Drawing.Image))
        Me.ComboBoxCategoriaSuolo.Location = New System.Drawing.Point(138, 218)
        Me.ComboBoxCategoriaSuolo.MatchEntryTimeout = CType(2000, Long)
        Me.ComboBoxCategoriaSuolo.MaxDropDownItems = CType(5, Short)
        Me.ComboBoxCategoriaSuolo.MaxLength = 32767
        Me.ComboBoxCategoriaSuolo.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxCategoriaSuolo.Name = "ComboBoxCategoriaSuolo"
        Me.ComboBoxCategoriaSuolo.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.ComboBoxCategoriaSuolo.Size = New System.Drawing.Size(149, 21)
        Me.ComboBoxCategoriaSuolo.TabIndex = 49
        Me.ComboBoxCategoriaSuolo.Text = ""
        Me.ComboBoxCategoriaSuolo.PropBag = resources.GetString("ComboBoxCategoriaSuolo.PropBag")
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ControlSondaggioDatiGen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Name = "ControlSondaggioDatiGen"
        Me.Size = New System.Drawing.Size(758, 644)
        Me.C1ThemeController1.SetTheme(Me, "")
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxNome, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxLat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxLng, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxAltitudine, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxDescrizione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxPronondità, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1DateEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxTipoProva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxFalda, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxCategoriaSuolo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents CheckedListBoxPamateri As CheckedListBox
    Friend WithEvents Nome As Windows.Forms.Label
    Friend WithEvents C1CommandHolder1 As C1.Win.Command.C1CommandHolder
    Friend WithEvents C1ContextMenu1 As C1.Win.Command.C1ContextMenu
    Friend WithEvents C1CommandLink1 As C1.Win.Command.C1CommandLink
    Friend WithEvents CmdCopia As C1.Win.Command.C1CommandControl
    Friend WithEvents C1CommandLink2 As C1.Win.Command.C1CommandLink
    Friend WithEvents CmdSalva As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink3 As C1.Win.Command.C1CommandLink
    Friend WithEvents CmdPrintPreview As C1.Win.Command.C1Command
    Friend WithEvents CmdCopi As C1.Win.Command.C1Command
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents C1ToolBar1 As C1.Win.Command.C1ToolBar
    Friend WithEvents C1CommandLink4 As C1.Win.Command.C1CommandLink
    Friend WithEvents LinkLabel1 As Windows.Forms.LinkLabel
    Friend WithEvents C1CommandLink6 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink5 As C1.Win.Command.C1CommandLink
    Friend WithEvents Label2 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents C1Command1 As C1.Win.Command.C1Command
    Friend WithEvents C1CommandCattura As C1.Win.Command.C1Command
    Friend WithEvents C1CommandLink7 As C1.Win.Command.C1CommandLink
    Friend WithEvents C1CommandLink8 As C1.Win.Command.C1CommandLink
    Friend WithEvents ControlWebBrowser1 As Geostru.WebBrowser.GSControlWebBrowser
    Friend WithEvents TextBoxNome As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxLat As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxLng As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxAltitudine As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxDescrizione As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxPronondità As C1.Win.Input.C1TextBox
    Friend WithEvents TextBoxNote As C1.Win.Input.C1TextBox
    Friend WithEvents ComboBoxTipoProva As C1.Win.List.C1Combo
    Friend WithEvents ComboBoxFalda As C1.Win.List.C1Combo
    Friend WithEvents ComboBoxCategoriaSuolo As C1.Win.List.C1Combo
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents C1DateEdit1 As C1.Win.Calendar.C1DateEdit
End Class
