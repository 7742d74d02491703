Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSplsh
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FormSplsh))
        Me.LabelInfoGen = New Label()
        Me.LabelProductName = New Label()
        Me.ImageList1 = New ImageList(Me.components)
        Me.PictureBox3 = New PictureBox()
        Me.LabelCodeArt = New Label()
        Me.Label1 = New Label()
        Me.LabelVMaior = New Label()
        Me.Label2 = New Label()
        CType(Me.PictureBox3, ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelInfoGen
        '
        Me.LabelInfoGen.AutoSize = True
        Me.LabelInfoGen.BackColor = Color.Transparent
        Me.LabelInfoGen.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInfoGen.ForeColor = Color.White
        Me.LabelInfoGen.Location = New Point(191, 9)
        Me.LabelInfoGen.Name = "LabelInfoGen"
        Me.LabelInfoGen.Size = New Size(43, 13)
        Me.LabelInfoGen.TabIndex = 17
        Me.LabelInfoGen.Text = "InfoGen"
        Me.LabelInfoGen.Visible = False
        '
        'LabelProductName
        '
        Me.LabelProductName.BackColor = Color.Transparent
        Me.LabelProductName.Font = New Font("Microsoft Sans Serif", 20.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Me.LabelProductName.ForeColor = Color.White
        Me.LabelProductName.Location = New Point(8, 87)
        Me.LabelProductName.Name = "LabelProductName"
        Me.LabelProductName.Size = New Size(500, 33)
        Me.LabelProductName.TabIndex = 16
        Me.LabelProductName.Text = "Label3"
        Me.LabelProductName.TextAlign = ContentAlignment.MiddleCenter
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New Size(16, 16)
        Me.ImageList1.TransparentColor = Color.Transparent
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), Image)
        Me.PictureBox3.Location = New Point(14, 25)
        Me.PictureBox3.Margin = New Padding(2)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New Size(161, 50)
        Me.PictureBox3.SizeMode = PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 24
        Me.PictureBox3.TabStop = False
        '
        'LabelCodeArt
        '
        Me.LabelCodeArt.BackColor = Color.Transparent
        Me.LabelCodeArt.Font = New Font("Microsoft Sans Serif", 7.8!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCodeArt.ForeColor = Color.DarkGray
        Me.LabelCodeArt.Location = New Point(340, 9)
        Me.LabelCodeArt.MaximumSize = New Size(340, 100)
        Me.LabelCodeArt.Name = "LabelCodeArt"
        Me.LabelCodeArt.Size = New Size(162, 21)
        Me.LabelCodeArt.TabIndex = 25
        Me.LabelCodeArt.Text = "License & Code Art"
        Me.LabelCodeArt.TextAlign = ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.ForeColor = Color.White
        Me.Label1.Location = New Point(11, 177)
        Me.Label1.Margin = New Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New Size(491, 35)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "This product contains the GeoMap software. Copyright © 2005 Infrastructure and Tr" &
    "ansportation Forecasting Art. - IFT"
        '
        'LabelVMaior
        '
        Me.LabelVMaior.BackColor = Color.Transparent
        Me.LabelVMaior.Font = New Font("Microsoft Sans Serif", 20.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVMaior.ForeColor = Color.White
        Me.LabelVMaior.Location = New Point(-3, 129)
        Me.LabelVMaior.Name = "LabelVMaior"
        Me.LabelVMaior.Size = New Size(519, 33)
        Me.LabelVMaior.TabIndex = 28
        Me.LabelVMaior.Text = "Label4"
        Me.LabelVMaior.TextAlign = ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = Color.DarkGray
        Me.Label2.Location = New Point(12, 234)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New Size(118, 13)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "FormSplsh.vb version 2005"
        '
        'FormSplsh
        '
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.BackColor = Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(115, Byte), Integer), CType(CType(69, Byte), Integer))
        Me.BackgroundImageLayout = ImageLayout.Stretch
        Me.ClientSize = New Size(514, 259)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelVMaior)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelCodeArt)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.LabelInfoGen)
        Me.Controls.Add(Me.LabelProductName)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.Name = "FormSplsh"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        CType(Me.PictureBox3, ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelInfoGen As Label
    Friend WithEvents LabelProductName As Label
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents LabelCodeArt As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents LabelVMaior As Label
    Friend WithEvents Label2 As Label

End Class
