Imports C1.Win.Input
Imports C1.Win.InputPanel
Imports C1.Win.Command
Imports C1.Win.FlexGrid
Imports C1.Win.Themes
Imports C1.Win.Sizer
Imports C1.Win.C1Chart
Partial Public Class ControlParametro
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlParametro))
        Me.C1Chart1 = New C1.Win.C1Chart.C1Chart()
        Me.C1FlexGridMisure = New C1.Win.FlexGrid.C1FlexGrid()
        Me.TextBoxNumeroMisure = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.C1Sizer1 = New C1.Win.Sizer.C1Sizer()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LabelImporta = New System.Windows.Forms.Label()
        Me.C1ButtonImportaMisure = New C1.Win.Input.C1Button()
        Me.C1FlexGridRisultati = New C1.Win.FlexGrid.C1FlexGrid()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.C1InputPanel3 = New C1.Win.InputPanel.C1InputPanel()
        Me.InputGroupHeader3 = New C1.Win.InputPanel.InputGroupHeader()
        Me.InputCheckBoxtangente = New C1.Win.InputPanel.InputCheckBox()
        Me.InputCheckBoxCovManuale = New C1.Win.InputPanel.InputCheckBox()
        Me.InputTextBoxCOV = New C1.Win.InputPanel.InputTextBox()
        Me.C1InputPanel4 = New C1.Win.InputPanel.C1InputPanel()
        Me.InputGroupHeader4 = New C1.Win.InputPanel.InputGroupHeader()
        Me.InputRadioButtonPercentile05 = New C1.Win.InputPanel.InputRadioButton()
        Me.InputRadioButtonPercentile95 = New C1.Win.InputPanel.InputRadioButton()
        Me.C1InputPanel2 = New C1.Win.InputPanel.C1InputPanel()
        Me.InputGroupHeader2 = New C1.Win.InputPanel.InputGroupHeader()
        Me.InputRadioButtonNormale = New C1.Win.InputPanel.InputRadioButton()
        Me.InputRadioButtonLogaritmo = New C1.Win.InputPanel.InputRadioButton()
        Me.InputRadioButtonStudent = New C1.Win.InputPanel.InputRadioButton()
        Me.InputRadioButton3Sigma = New C1.Win.InputPanel.InputRadioButton()
        Me.C1InputPanel1 = New C1.Win.InputPanel.C1InputPanel()
        Me.InputGroupHeader1 = New C1.Win.InputPanel.InputGroupHeader()
        Me.InputRadioButtonValorePopolazione = New C1.Win.InputPanel.InputRadioButton()
        Me.InputRadioButton1 = New C1.Win.InputPanel.InputRadioButton()
        Me.InputRadioButtonValoreMedio = New C1.Win.InputPanel.InputRadioButton()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.LabelTitolo = New System.Windows.Forms.Label()
        Me.LabelRiepilogo = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.C1ToolBar1 = New C1.Win.Command.C1ToolBar()
        Me.C1CommandHolder1 = New C1.Win.Command.C1CommandHolder()
        Me.C1ContextMenu1 = New C1.Win.Command.C1ContextMenu()
        Me.C1CommandLink1 = New C1.Win.Command.C1CommandLink()
        Me.MnuSelezionatutto = New C1.Win.Command.C1Command()
        Me.C1CommandLink3 = New C1.Win.Command.C1CommandLink()
        Me.mnusep1 = New C1.Win.Command.C1Command()
        Me.C1CommandLink4 = New C1.Win.Command.C1CommandLink()
        Me.mnuCopia = New C1.Win.Command.C1Command()
        Me.C1CommandLink5 = New C1.Win.Command.C1CommandLink()
        Me.MnuIncolla = New C1.Win.Command.C1Command()
        Me.C1ContextMenu2 = New C1.Win.Command.C1ContextMenu()
        Me.C1CommandLink6 = New C1.Win.Command.C1CommandLink()
        Me.MnuSelezionatutto2 = New C1.Win.Command.C1Command()
        Me.C1CommandLink7 = New C1.Win.Command.C1CommandLink()
        Me.mnusep2 = New C1.Win.Command.C1Command()
        Me.C1CommandLink8 = New C1.Win.Command.C1CommandLink()
        Me.mnuCopia2 = New C1.Win.Command.C1Command()
        Me.C1Command1 = New C1.Win.Command.C1Command()
        Me.MnuPrintPreview = New C1.Win.Command.C1Command()
        Me.MnuCopiaImmagine = New C1.Win.Command.C1CommandControl()
        Me.MnuSaveAs = New C1.Win.Command.C1Command()
        Me.C1CommandControl1 = New C1.Win.Command.C1CommandControl()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.C1CommandControl2 = New C1.Win.Command.C1CommandControl()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.mnusep5 = New C1.Win.Command.C1Command()
        Me.c1Command2 = New C1.Win.Command.C1Command()
        Me.C1CommandCalcola = New C1.Win.Command.C1Command()
        Me.C1Command3 = New C1.Win.Command.C1Command()
        Me.C1HelpParametro = New C1.Win.Command.C1Command()
        Me.C1CommandLink9 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink10 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink2 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink13 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink11 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink12 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink16 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink14 = New C1.Win.Command.C1CommandLink()
        Me.C1CommandLink15 = New C1.Win.Command.C1CommandLink()
        Me.C1SuperTooltip1 = New C1.Win.SuperTooltip.C1SuperTooltip(Me.components)
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1FlexGridMisure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.C1Sizer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1Sizer1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.C1ButtonImportaMisure, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1FlexGridRisultati, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel7.SuspendLayout()
        CType(Me.C1InputPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1InputPanel4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1InputPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.C1ToolBar1.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1Chart1
        '
        Me.C1Chart1.BackColor = System.Drawing.Color.White
        Me.C1Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1Chart1.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1Chart1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1Chart1.Interaction.Enabled = True
        Me.C1Chart1.Interaction.RotateData = "LeftButtonWheelUp"
        Me.C1Chart1.Interaction.ScaleData = "WheelUp"
        Me.C1Chart1.Interaction.TranslationData = "LeftButtonArrowKeysDirection"
        Me.C1Chart1.Interaction.ZoomData = "LeftButtonWheelDown"
        Me.C1Chart1.Location = New System.Drawing.Point(0, 29)
        Me.C1Chart1.Name = "C1Chart1"
        Me.C1Chart1.PropBag = resources.GetString("C1Chart1.PropBag")
        Me.C1Chart1.Size = New System.Drawing.Size(696, 367)
        Me.C1Chart1.TabIndex = 1
        '
        'C1FlexGridMisure
        '
        Me.C1FlexGridMisure.AllowDragging = C1.Win.FlexGrid.AllowDraggingEnum.None
        Me.C1FlexGridMisure.AllowResizing = C1.Win.FlexGrid.AllowResizingEnum.Both
        Me.C1FlexGridMisure.AllowSorting = C1.Win.FlexGrid.AllowSortingEnum.None
        Me.C1FlexGridMisure.BackColor = System.Drawing.Color.White
        Me.C1FlexGridMisure.BorderStyle = C1.Win.FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.C1CommandHolder1.SetC1ContextMenu(Me.C1FlexGridMisure, Me.C1ContextMenu1)
        Me.C1FlexGridMisure.ColumnInfo = resources.GetString("C1FlexGridMisure.ColumnInfo")
        Me.C1FlexGridMisure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGridMisure.ExtendLastCol = True
        Me.C1FlexGridMisure.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1FlexGridMisure.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1FlexGridMisure.Location = New System.Drawing.Point(0, 29)
        Me.C1FlexGridMisure.Name = "C1FlexGridMisure"
        Me.C1FlexGridMisure.Rows.DefaultSize = 20
        Me.C1FlexGridMisure.ShowThemedHeaders = C1.Win.FlexGrid.ShowThemedHeadersEnum.Rows
        Me.C1FlexGridMisure.Size = New System.Drawing.Size(235, 174)
        Me.C1FlexGridMisure.StyleInfo = resources.GetString("C1FlexGridMisure.StyleInfo")
        Me.C1FlexGridMisure.TabIndex = 3
        Me.C1ThemeController1.SetTheme(Me.C1FlexGridMisure, "AFX")
        '
        'TextBoxNumeroMisure
        '
        Me.TextBoxNumeroMisure.BackColor = System.Drawing.Color.White
        Me.TextBoxNumeroMisure.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxNumeroMisure.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TextBoxNumeroMisure.Location = New System.Drawing.Point(152, 4)
        Me.TextBoxNumeroMisure.Name = "TextBoxNumeroMisure"
        Me.TextBoxNumeroMisure.Size = New System.Drawing.Size(39, 20)
        Me.TextBoxNumeroMisure.TabIndex = 1
        Me.C1ThemeController1.SetTheme(Me.TextBoxNumeroMisure, "AFX")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(-3, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "domandaVariabili"
        Me.Label1.Text = "Inserire le misure"
        Me.C1ThemeController1.SetTheme(Me.Label1, "AFX")
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 241.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 102.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(943, 504)
        Me.TableLayoutPanel1.TabIndex = 4
        Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "AFX")
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Panel2.Controls.Add(Me.C1Sizer1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel2.Location = New System.Drawing.Point(3, 105)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(235, 396)
        Me.Panel2.TabIndex = 5
        Me.C1ThemeController1.SetTheme(Me.Panel2, "AFX")
        '
        'C1Sizer1
        '
        Me.C1Sizer1.Controls.Add(Me.Panel5)
        Me.C1Sizer1.Controls.Add(Me.C1FlexGridRisultati)
        Me.C1Sizer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1Sizer1.GridDefinition = "50.2512562814071:False:True;0.415282391029264:False:False;49.7487437185929:False:" &
    "True;"
        Me.C1Sizer1.Location = New System.Drawing.Point(0, 0)
        Me.C1Sizer1.Margin = New System.Windows.Forms.Padding(0)
        Me.C1Sizer1.Name = "C1Sizer1"
        Me.C1Sizer1.Padding = New System.Windows.Forms.Padding(0)
        Me.C1Sizer1.Size = New System.Drawing.Size(235, 396)
        Me.C1Sizer1.TabIndex = 5
        Me.C1Sizer1.Text = "C1Sizer1"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Panel5.Controls.Add(Me.C1FlexGridMisure)
        Me.Panel5.Controls.Add(Me.Panel4)
        Me.Panel5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(235, 203)
        Me.Panel5.TabIndex = 5
        Me.C1ThemeController1.SetTheme(Me.Panel5, "AFX")
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Panel4.Controls.Add(Me.Label1)
        Me.Panel4.Controls.Add(Me.LabelImporta)
        Me.Panel4.Controls.Add(Me.C1ButtonImportaMisure)
        Me.Panel4.Controls.Add(Me.TextBoxNumeroMisure)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(235, 29)
        Me.Panel4.TabIndex = 4
        Me.C1ThemeController1.SetTheme(Me.Panel4, "AFX")
        '
        'LabelImporta
        '
        Me.LabelImporta.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LabelImporta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelImporta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LabelImporta.Location = New System.Drawing.Point(-3, 0)
        Me.LabelImporta.Name = "LabelImporta"
        Me.LabelImporta.Size = New System.Drawing.Size(119, 26)
        Me.LabelImporta.TabIndex = 1
        Me.LabelImporta.Tag = "BtnCarica3D"
        Me.LabelImporta.Text = "Importa da CSV/TXT"
        Me.C1ThemeController1.SetTheme(Me.LabelImporta, "AFX")
        '
        'C1ButtonImportaMisure
        '
        Me.C1ButtonImportaMisure.Location = New System.Drawing.Point(197, 2)
        Me.C1ButtonImportaMisure.Name = "C1ButtonImportaMisure"
        Me.C1ButtonImportaMisure.Size = New System.Drawing.Size(24, 23)
        Me.C1ButtonImportaMisure.TabIndex = 2
        Me.C1ButtonImportaMisure.Text = "..."
        Me.C1ThemeController1.SetTheme(Me.C1ButtonImportaMisure, "AFX")
        '
        'C1FlexGridRisultati
        '
        Me.C1FlexGridRisultati.AllowDragging = C1.Win.FlexGrid.AllowDraggingEnum.None
        Me.C1FlexGridRisultati.AllowEditing = False
        Me.C1FlexGridRisultati.AllowResizing = C1.Win.FlexGrid.AllowResizingEnum.Both
        Me.C1FlexGridRisultati.AllowSorting = C1.Win.FlexGrid.AllowSortingEnum.None
        Me.C1FlexGridRisultati.BackColor = System.Drawing.Color.White
        Me.C1FlexGridRisultati.BorderStyle = C1.Win.FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.C1CommandHolder1.SetC1ContextMenu(Me.C1FlexGridRisultati, Me.C1ContextMenu2)
        Me.C1FlexGridRisultati.ColumnInfo = resources.GetString("C1FlexGridRisultati.ColumnInfo")
        Me.C1FlexGridRisultati.ExtendLastCol = True
        Me.C1FlexGridRisultati.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1FlexGridRisultati.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.C1FlexGridRisultati.Location = New System.Drawing.Point(0, 207)
        Me.C1FlexGridRisultati.Name = "C1FlexGridRisultati"
        Me.C1FlexGridRisultati.Rows.Count = 9
        Me.C1FlexGridRisultati.Rows.DefaultSize = 20
        Me.C1FlexGridRisultati.Rows.Fixed = 0
        Me.C1FlexGridRisultati.ShowThemedHeaders = C1.Win.FlexGrid.ShowThemedHeadersEnum.Rows
        Me.C1FlexGridRisultati.Size = New System.Drawing.Size(235, 189)
        Me.C1FlexGridRisultati.StyleInfo = resources.GetString("C1FlexGridRisultati.StyleInfo")
        Me.C1FlexGridRisultati.TabIndex = 4
        Me.C1ThemeController1.SetTheme(Me.C1FlexGridRisultati, "AFX")
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 2)
        Me.Panel1.Controls.Add(Me.Panel7)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(943, 102)
        Me.Panel1.TabIndex = 4
        Me.C1ThemeController1.SetTheme(Me.Panel1, "AFX")
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Panel7.Controls.Add(Me.C1InputPanel3)
        Me.Panel7.Controls.Add(Me.C1InputPanel4)
        Me.Panel7.Controls.Add(Me.C1InputPanel2)
        Me.Panel7.Controls.Add(Me.C1InputPanel1)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel7.Location = New System.Drawing.Point(0, 27)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(943, 73)
        Me.Panel7.TabIndex = 11
        Me.C1ThemeController1.SetTheme(Me.Panel7, "AFX")
        '
        'C1InputPanel3
        '
        Me.C1InputPanel3.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1InputPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1InputPanel3.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1InputPanel3.Items.Add(Me.InputGroupHeader3)
        Me.C1InputPanel3.Items.Add(Me.InputCheckBoxtangente)
        Me.C1InputPanel3.Items.Add(Me.InputCheckBoxCovManuale)
        Me.C1InputPanel3.Items.Add(Me.InputTextBoxCOV)
        Me.C1InputPanel3.Location = New System.Drawing.Point(751, 0)
        Me.C1InputPanel3.Name = "C1InputPanel3"
        Me.C1InputPanel3.Size = New System.Drawing.Size(192, 73)
        Me.C1InputPanel3.TabIndex = 12
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel3, "AFX")
        '
        'InputGroupHeader3
        '
        Me.InputGroupHeader3.Name = "InputGroupHeader3"
        Me.InputGroupHeader3.Text = "COV"
        '
        'InputCheckBoxtangente
        '
        Me.InputCheckBoxtangente.Name = "InputCheckBoxtangente"
        Me.InputCheckBoxtangente.Text = "Impostazione automatica unificata"
        Me.InputCheckBoxtangente.Width = 159
        '
        'InputCheckBoxCovManuale
        '
        Me.InputCheckBoxCovManuale.Break = C1.Win.InputPanel.BreakType.None
        Me.InputCheckBoxCovManuale.Name = "InputCheckBoxCovManuale"
        Me.InputCheckBoxCovManuale.Text = "inserimento manuale"
        Me.InputCheckBoxCovManuale.Width = 104
        '
        'InputTextBoxCOV
        '
        Me.InputTextBoxCOV.Name = "InputTextBoxCOV"
        Me.InputTextBoxCOV.Width = 43
        '
        'C1InputPanel4
        '
        Me.C1InputPanel4.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1InputPanel4.Dock = System.Windows.Forms.DockStyle.Left
        Me.C1InputPanel4.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1InputPanel4.Items.Add(Me.InputGroupHeader4)
        Me.C1InputPanel4.Items.Add(Me.InputRadioButtonPercentile05)
        Me.C1InputPanel4.Items.Add(Me.InputRadioButtonPercentile95)
        Me.C1InputPanel4.Location = New System.Drawing.Point(641, 0)
        Me.C1InputPanel4.Name = "C1InputPanel4"
        Me.C1InputPanel4.Size = New System.Drawing.Size(110, 73)
        Me.C1InputPanel4.TabIndex = 13
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel4, "AFX")
        '
        'InputGroupHeader4
        '
        Me.InputGroupHeader4.Name = "InputGroupHeader4"
        Me.InputGroupHeader4.Text = "Percentile"
        '
        'InputRadioButtonPercentile05
        '
        Me.InputRadioButtonPercentile05.Checked = True
        Me.InputRadioButtonPercentile05.Name = "InputRadioButtonPercentile05"
        Me.InputRadioButtonPercentile05.Text = "0,05"
        '
        'InputRadioButtonPercentile95
        '
        Me.InputRadioButtonPercentile95.Name = "InputRadioButtonPercentile95"
        Me.InputRadioButtonPercentile95.Text = "0,95"
        '
        'C1InputPanel2
        '
        Me.C1InputPanel2.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1InputPanel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.C1InputPanel2.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1InputPanel2.Items.Add(Me.InputGroupHeader2)
        Me.C1InputPanel2.Items.Add(Me.InputRadioButtonNormale)
        Me.C1InputPanel2.Items.Add(Me.InputRadioButtonLogaritmo)
        Me.C1InputPanel2.Items.Add(Me.InputRadioButtonStudent)
        Me.C1InputPanel2.Items.Add(Me.InputRadioButton3Sigma)
        Me.C1InputPanel2.Location = New System.Drawing.Point(321, 0)
        Me.C1InputPanel2.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.C1InputPanel2.Name = "C1InputPanel2"
        Me.C1InputPanel2.Size = New System.Drawing.Size(320, 73)
        Me.C1InputPanel2.TabIndex = 11
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel2, "AFX")
        '
        'InputGroupHeader2
        '
        Me.InputGroupHeader2.Name = "InputGroupHeader2"
        Me.InputGroupHeader2.Text = "Distribuzione"
        '
        'InputRadioButtonNormale
        '
        Me.InputRadioButtonNormale.Break = C1.Win.InputPanel.BreakType.None
        Me.InputRadioButtonNormale.Checked = True
        Me.InputRadioButtonNormale.Name = "InputRadioButtonNormale"
        Me.InputRadioButtonNormale.Text = "Normale"
        Me.InputRadioButtonNormale.Width = 150
        '
        'InputRadioButtonLogaritmo
        '
        Me.InputRadioButtonLogaritmo.Name = "InputRadioButtonLogaritmo"
        Me.InputRadioButtonLogaritmo.Text = "LogNormale"
        Me.InputRadioButtonLogaritmo.Width = 150
        '
        'InputRadioButtonStudent
        '
        Me.InputRadioButtonStudent.Break = C1.Win.InputPanel.BreakType.None
        Me.InputRadioButtonStudent.Name = "InputRadioButtonStudent"
        Me.InputRadioButtonStudent.Text = "t di Student"
        Me.InputRadioButtonStudent.Width = 150
        '
        'InputRadioButton3Sigma
        '
        Me.InputRadioButton3Sigma.Name = "InputRadioButton3Sigma"
        Me.InputRadioButton3Sigma.Text = "3 sigma"
        Me.InputRadioButton3Sigma.Width = 150
        '
        'C1InputPanel1
        '
        Me.C1InputPanel1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1InputPanel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.C1InputPanel1.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.C1InputPanel1.Items.Add(Me.InputGroupHeader1)
        Me.C1InputPanel1.Items.Add(Me.InputRadioButtonValorePopolazione)
        Me.C1InputPanel1.Items.Add(Me.InputRadioButton1)
        Me.C1InputPanel1.Items.Add(Me.InputRadioButtonValoreMedio)
        Me.C1InputPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1InputPanel1.Name = "C1InputPanel1"
        Me.C1InputPanel1.Size = New System.Drawing.Size(321, 73)
        Me.C1InputPanel1.TabIndex = 10
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel1, "AFX")
        '
        'InputGroupHeader1
        '
        Me.InputGroupHeader1.Height = 23
        Me.InputGroupHeader1.Name = "InputGroupHeader1"
        Me.InputGroupHeader1.Text = "Tipo valore"
        '
        'InputRadioButtonValorePopolazione
        '
        Me.InputRadioButtonValorePopolazione.Break = C1.Win.InputPanel.BreakType.None
        Me.InputRadioButtonValorePopolazione.Checked = True
        Me.InputRadioButtonValorePopolazione.Name = "InputRadioButtonValorePopolazione"
        Me.InputRadioButtonValorePopolazione.Text = "Valore di popolazione"
        '
        'InputRadioButton1
        '
        Me.InputRadioButton1.Name = "InputRadioButton1"
        Me.InputRadioButton1.Text = "Valore caratteristico"
        '
        'InputRadioButtonValoreMedio
        '
        Me.InputRadioButtonValoreMedio.Name = "InputRadioButtonValoreMedio"
        Me.InputRadioButtonValoreMedio.Text = "Valore medio"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Panel6.Controls.Add(Me.LabelTitolo)
        Me.Panel6.Controls.Add(Me.LabelRiepilogo)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(943, 27)
        Me.Panel6.TabIndex = 10
        Me.C1ThemeController1.SetTheme(Me.Panel6, "AFX")
        '
        'LabelTitolo
        '
        Me.LabelTitolo.AutoSize = True
        Me.LabelTitolo.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LabelTitolo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitolo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LabelTitolo.Location = New System.Drawing.Point(7, 2)
        Me.LabelTitolo.Name = "LabelTitolo"
        Me.LabelTitolo.Size = New System.Drawing.Size(55, 13)
        Me.LabelTitolo.TabIndex = 5
        Me.LabelTitolo.Tag = "h7"
        Me.LabelTitolo.Text = "Risultati"
        Me.C1ThemeController1.SetTheme(Me.LabelTitolo, "AFX")
        '
        'LabelRiepilogo
        '
        Me.LabelRiepilogo.AutoSize = True
        Me.LabelRiepilogo.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.LabelRiepilogo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRiepilogo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LabelRiepilogo.Location = New System.Drawing.Point(230, 7)
        Me.LabelRiepilogo.Name = "LabelRiepilogo"
        Me.LabelRiepilogo.Size = New System.Drawing.Size(0, 13)
        Me.LabelRiepilogo.TabIndex = 11
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Panel3.Controls.Add(Me.C1Chart1)
        Me.Panel3.Controls.Add(Me.C1ToolBar1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Panel3.Location = New System.Drawing.Point(244, 105)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(696, 396)
        Me.Panel3.TabIndex = 6
        Me.C1ThemeController1.SetTheme(Me.Panel3, "AFX")
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.AccessibleName = "Tool Bar"
        Me.C1ToolBar1.AutoSize = False
        Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink9, Me.C1CommandLink10, Me.C1CommandLink2, Me.C1CommandLink13, Me.C1CommandLink11, Me.C1CommandLink12, Me.C1CommandLink16, Me.C1CommandLink14})
        Me.C1ToolBar1.Controls.Add(Me.Label2)
        Me.C1ToolBar1.Controls.Add(Me.ComboBox1)
        Me.C1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar1.Font = New System.Drawing.Font("Calibri", 9.75!)
        Me.C1ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar1.Movable = False
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(696, 29)
        Me.C1ToolBar1.Text = "C1ToolBar1"
        Me.C1ThemeController1.SetTheme(Me.C1ToolBar1, "AFX")
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1ContextMenu1)
        Me.C1CommandHolder1.Commands.Add(Me.C1Command1)
        Me.C1CommandHolder1.Commands.Add(Me.MnuSelezionatutto)
        Me.C1CommandHolder1.Commands.Add(Me.mnusep1)
        Me.C1CommandHolder1.Commands.Add(Me.mnuCopia)
        Me.C1CommandHolder1.Commands.Add(Me.MnuIncolla)
        Me.C1CommandHolder1.Commands.Add(Me.C1ContextMenu2)
        Me.C1CommandHolder1.Commands.Add(Me.MnuSelezionatutto2)
        Me.C1CommandHolder1.Commands.Add(Me.mnusep2)
        Me.C1CommandHolder1.Commands.Add(Me.mnuCopia2)
        Me.C1CommandHolder1.Commands.Add(Me.MnuPrintPreview)
        Me.C1CommandHolder1.Commands.Add(Me.MnuCopiaImmagine)
        Me.C1CommandHolder1.Commands.Add(Me.MnuSaveAs)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandControl1)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandControl2)
        Me.C1CommandHolder1.Commands.Add(Me.mnusep5)
        Me.C1CommandHolder1.Commands.Add(Me.c1Command2)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandCalcola)
        Me.C1CommandHolder1.Commands.Add(Me.C1Command3)
        Me.C1CommandHolder1.Commands.Add(Me.C1HelpParametro)
        Me.C1CommandHolder1.Owner = Me
        '
        'C1ContextMenu1
        '
        Me.C1ContextMenu1.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink1, Me.C1CommandLink3, Me.C1CommandLink4, Me.C1CommandLink5})
        Me.C1ContextMenu1.Name = "C1ContextMenu1"
        Me.C1ContextMenu1.ShortcutText = ""
        Me.C1ThemeController1.SetTheme(Me.C1ContextMenu1, "AFX")
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.MnuSelezionatutto
        Me.C1CommandLink1.Text = "Seleziona tutto"
        Me.C1CommandLink1.ToolTipText = "Seleziona tutto"
        '
        'MnuSelezionatutto
        '
        Me.MnuSelezionatutto.Name = "MnuSelezionatutto"
        Me.MnuSelezionatutto.ShortcutText = ""
        Me.MnuSelezionatutto.Text = "Seleziona tutto"
        Me.MnuSelezionatutto.ToolTipText = "Seleziona tutto"
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.mnusep1
        Me.C1CommandLink3.SortOrder = 1
        '
        'mnusep1
        '
        Me.mnusep1.Name = "mnusep1"
        Me.mnusep1.ShortcutText = ""
        Me.mnusep1.Text = "-"
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.mnuCopia
        Me.C1CommandLink4.SortOrder = 2
        Me.C1CommandLink4.Text = "Copia"
        Me.C1CommandLink4.ToolTipText = "Copia"
        '
        'mnuCopia
        '
        Me.mnuCopia.Image = My.Resources.Resources.ContactCardCopy
        Me.mnuCopia.Name = "mnuCopia"
        Me.mnuCopia.ShortcutText = ""
        Me.mnuCopia.Text = "Copia"
        Me.mnuCopia.ToolTipText = "Copia"
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.MnuIncolla
        Me.C1CommandLink5.SortOrder = 3
        Me.C1CommandLink5.Text = "Incolla"
        Me.C1CommandLink5.ToolTipText = "Incolla"
        '
        'MnuIncolla
        '
        Me.MnuIncolla.Image = My.Resources.Resources.ContactCardPaste
        Me.MnuIncolla.Name = "MnuIncolla"
        Me.MnuIncolla.ShortcutText = ""
        Me.MnuIncolla.Text = "Incolla"
        Me.MnuIncolla.ToolTipText = "Incolla"
        '
        'C1ContextMenu2
        '
        Me.C1ContextMenu2.CommandLinks.AddRange(New C1.Win.Command.C1CommandLink() {Me.C1CommandLink6, Me.C1CommandLink7, Me.C1CommandLink8})
        Me.C1ContextMenu2.Name = "C1ContextMenu2"
        Me.C1ContextMenu2.ShortcutText = ""
        Me.C1ThemeController1.SetTheme(Me.C1ContextMenu2, "AFX")
        '
        'C1CommandLink6
        '
        Me.C1CommandLink6.Command = Me.MnuSelezionatutto2
        Me.C1CommandLink6.Text = "Seleziona tutto"
        Me.C1CommandLink6.ToolTipText = "Seleziona tutto"
        '
        'MnuSelezionatutto2
        '
        Me.MnuSelezionatutto2.Name = "MnuSelezionatutto2"
        Me.MnuSelezionatutto2.ShortcutText = ""
        Me.MnuSelezionatutto2.Text = "Seleziona tutto"
        Me.MnuSelezionatutto2.ToolTipText = "Seleziona tutto"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Command = Me.mnusep2
        Me.C1CommandLink7.SortOrder = 1
        '
        'mnusep2
        '
        Me.mnusep2.Name = "mnusep2"
        Me.mnusep2.ShortcutText = ""
        Me.mnusep2.Text = "-"
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.mnuCopia2
        Me.C1CommandLink8.SortOrder = 2
        Me.C1CommandLink8.Text = "Copia"
        Me.C1CommandLink8.ToolTipText = "Copia"
        '
        'mnuCopia2
        '
        Me.mnuCopia2.Image = My.Resources.Resources.ContactCardCopy
        Me.mnuCopia2.Name = "mnuCopia2"
        Me.mnuCopia2.ShortcutText = ""
        Me.mnuCopia2.Text = "Copia"
        Me.mnuCopia2.ToolTipText = "Copia"
        '
        'C1Command1
        '
        Me.C1Command1.Name = "C1Command1"
        Me.C1Command1.ShortcutText = ""
        Me.C1Command1.Text = "Copia grafico"
        '
        'MnuPrintPreview
        '
        Me.MnuPrintPreview.Image = My.Resources.Resources.FilePrintPreview
        Me.MnuPrintPreview.Name = "MnuPrintPreview"
        Me.MnuPrintPreview.ShortcutText = ""
        Me.MnuPrintPreview.Text = "Anteprima di stampa"
        Me.MnuPrintPreview.ToolTipText = "Anteprima di stampa"
        '
        'MnuCopiaImmagine
        '
        Me.MnuCopiaImmagine.Image = My.Resources.Resources.ContactCardCopy
        Me.MnuCopiaImmagine.Name = "MnuCopiaImmagine"
        Me.MnuCopiaImmagine.ShortcutText = ""
        Me.MnuCopiaImmagine.Text = "Copia"
        Me.MnuCopiaImmagine.ToolTipText = "Copia"
        '
        'MnuSaveAs
        '
        Me.MnuSaveAs.Image = My.Resources.Resources.SaveBusinessDataCatalogModel
        Me.MnuSaveAs.Name = "MnuSaveAs"
        Me.MnuSaveAs.ShortcutText = ""
        Me.MnuSaveAs.Text = "Salva come immagine"
        Me.MnuSaveAs.ToolTipText = "Salva come immagine"
        '
        'C1CommandControl1
        '
        Me.C1CommandControl1.Control = Me.Label2
        Me.C1CommandControl1.Name = "C1CommandControl1"
        Me.C1CommandControl1.ShortcutText = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(80, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Scala (X:Y)"
        Me.C1ThemeController1.SetTheme(Me.Label2, "AFX")
        '
        'C1CommandControl2
        '
        Me.C1CommandControl2.Control = Me.ComboBox1
        Me.C1CommandControl2.Name = "C1CommandControl2"
        Me.C1CommandControl2.ShortcutText = ""
        '
        'ComboBox1
        '
        Me.ComboBox1.BackColor = System.Drawing.Color.White
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"1:1", "1:10"})
        Me.ComboBox1.Location = New System.Drawing.Point(138, 4)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(194, 21)
        Me.ComboBox1.TabIndex = 9
        Me.ComboBox1.TabStop = False
        Me.C1ThemeController1.SetTheme(Me.ComboBox1, "AFX")
        '
        'mnusep5
        '
        Me.mnusep5.Name = "mnusep5"
        Me.mnusep5.ShortcutText = ""
        Me.mnusep5.Text = "-"
        '
        'c1Command2
        '
        Me.c1Command2.Image = CType(resources.GetObject("c1Command2.Image"), System.Drawing.Image)
        Me.c1Command2.Name = "c1Command2"
        Me.c1Command2.ShortcutText = ""
        Me.c1Command2.Text = "Richiama VerSoil"
        '
        'C1CommandCalcola
        '
        Me.C1CommandCalcola.Image = My.Resources.Resources.CalculateNow
        Me.C1CommandCalcola.Name = "C1CommandCalcola"
        Me.C1CommandCalcola.ShortcutText = ""
        Me.C1CommandCalcola.Text = "Calcola"
        Me.C1CommandCalcola.ToolTipText = "Calcola"
        '
        'C1Command3
        '
        Me.C1Command3.Name = "C1Command3"
        Me.C1Command3.ShortcutText = ""
        Me.C1Command3.Text = "-"
        '
        'C1HelpParametro
        '
        Me.C1HelpParametro.Name = "C1HelpParametro"
        Me.C1HelpParametro.ShortcutText = ""
        Me.C1HelpParametro.Text = "Help"
        '
        'C1CommandLink9
        '
        Me.C1CommandLink9.Command = Me.MnuPrintPreview
        Me.C1CommandLink9.Text = "Anteprima di stampa"
        Me.C1CommandLink9.ToolTipText = "Anteprima di stampa"
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.MnuCopiaImmagine
        Me.C1CommandLink10.SortOrder = 1
        Me.C1CommandLink10.Text = "Copia"
        Me.C1CommandLink10.ToolTipText = "Copia"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.ButtonLook = C1.Win.Command.ButtonLookFlags.Image
        Me.C1CommandLink2.Command = Me.MnuSaveAs
        Me.C1CommandLink2.SortOrder = 2
        Me.C1CommandLink2.Text = "Salva come immagine"
        Me.C1CommandLink2.ToolTipText = "Salva come immagine"
        '
        'C1CommandLink13
        '
        Me.C1CommandLink13.Command = Me.mnusep5
        Me.C1CommandLink13.SortOrder = 3
        '
        'C1CommandLink11
        '
        Me.C1CommandLink11.Command = Me.C1CommandControl1
        Me.C1CommandLink11.SortOrder = 4
        '
        'C1CommandLink12
        '
        Me.C1CommandLink12.Command = Me.C1CommandControl2
        Me.C1CommandLink12.SortOrder = 5
        '
        'C1CommandLink16
        '
        Me.C1CommandLink16.Command = Me.C1Command3
        Me.C1CommandLink16.SortOrder = 6
        '
        'C1CommandLink14
        '
        Me.C1CommandLink14.ButtonLook = CType((C1.Win.Command.ButtonLookFlags.Image Or C1.Win.Command.ButtonLookFlags.Text), C1.Win.Command.ButtonLookFlags)
        Me.C1CommandLink14.Command = Me.C1CommandCalcola
        Me.C1CommandLink14.SortOrder = 7
        Me.C1CommandLink14.Text = "Calcola"
        Me.C1CommandLink14.ToolTipText = "Calcola"
        '
        'C1SuperTooltip1
        '
        Me.C1SuperTooltip1.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.C1SuperTooltip1.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.C1ThemeController1.SetTheme(Me.C1SuperTooltip1, "AFX")
        '
        'ControlParametro
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Name = "ControlParametro"
        Me.Size = New System.Drawing.Size(943, 504)
        Me.C1ThemeController1.SetTheme(Me, "AFX")
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1FlexGridMisure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.C1Sizer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1Sizer1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.C1ButtonImportaMisure, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1FlexGridRisultati, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        CType(Me.C1InputPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1InputPanel4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1InputPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.C1ToolBar1.ResumeLayout(False)
        Me.C1ToolBar1.PerformLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
