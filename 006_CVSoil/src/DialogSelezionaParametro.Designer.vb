<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogSelezionaParametro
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.C1ButtonOk = New C1.Win.Input.C1Button()
        Me.C1ButtonAnnulla = New C1.Win.Input.C1Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBoxVelocitaOnde = New System.Windows.Forms.CheckBox()
        Me.CheckBoxUmiditaNaturale = New System.Windows.Forms.CheckBox()
        Me.CheckBoxResistenzaPunta = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPocketPenetrometer = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPesoVolume = New System.Windows.Forms.CheckBox()
        Me.CheckBoxNSPT = New System.Windows.Forms.CheckBox()
        Me.CheckBoxModuloYoung = New System.Windows.Forms.CheckBox()
        Me.CheckBoxModuloCompressEdom = New System.Windows.Forms.CheckBox()
        Me.CheckBoxIndiceConsistenza = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDensitaRelativa = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCoesioneNonDrenata = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCoesioneDrenata = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAngoloAttrito = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.C1ButtonOk, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.C1ButtonAnnulla, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(274, 200)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'C1ButtonOk
        '
        Me.C1ButtonOk.Location = New System.Drawing.Point(3, 3)
        Me.C1ButtonOk.Name = "C1ButtonOk"
        Me.C1ButtonOk.Size = New System.Drawing.Size(67, 23)
        Me.C1ButtonOk.TabIndex = 2
        Me.C1ButtonOk.Tag = "OK"
        Me.C1ButtonOk.Text = "Ok"
        '
        'C1ButtonAnnulla
        '
        Me.C1ButtonAnnulla.Location = New System.Drawing.Point(76, 3)
        Me.C1ButtonAnnulla.Name = "C1ButtonAnnulla"
        Me.C1ButtonAnnulla.Size = New System.Drawing.Size(67, 23)
        Me.C1ButtonAnnulla.TabIndex = 3
        Me.C1ButtonAnnulla.Tag = "CANCEL"
        Me.C1ButtonAnnulla.Text = "Annulla"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBoxVelocitaOnde)
        Me.Panel1.Controls.Add(Me.CheckBoxUmiditaNaturale)
        Me.Panel1.Controls.Add(Me.CheckBoxResistenzaPunta)
        Me.Panel1.Controls.Add(Me.CheckBoxPocketPenetrometer)
        Me.Panel1.Controls.Add(Me.CheckBoxPesoVolume)
        Me.Panel1.Controls.Add(Me.CheckBoxNSPT)
        Me.Panel1.Controls.Add(Me.CheckBoxModuloYoung)
        Me.Panel1.Controls.Add(Me.CheckBoxModuloCompressEdom)
        Me.Panel1.Controls.Add(Me.CheckBoxIndiceConsistenza)
        Me.Panel1.Controls.Add(Me.CheckBoxDensitaRelativa)
        Me.Panel1.Controls.Add(Me.CheckBoxCoesioneNonDrenata)
        Me.Panel1.Controls.Add(Me.CheckBoxCoesioneDrenata)
        Me.Panel1.Controls.Add(Me.CheckBoxAngoloAttrito)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(408, 172)
        Me.Panel1.TabIndex = 1
        '
        'CheckBoxVelocitaOnde
        '
        Me.CheckBoxVelocitaOnde.AutoSize = True
        Me.CheckBoxVelocitaOnde.Location = New System.Drawing.Point(234, 118)
        Me.CheckBoxVelocitaOnde.Name = "CheckBoxVelocitaOnde"
        Me.CheckBoxVelocitaOnde.Size = New System.Drawing.Size(130, 17)
        Me.CheckBoxVelocitaOnde.TabIndex = 26
        Me.CheckBoxVelocitaOnde.Text = "Velocità delle onde->"
        '
        'CheckBoxUmiditaNaturale
        '
        Me.CheckBoxUmiditaNaturale.AutoSize = True
        Me.CheckBoxUmiditaNaturale.Location = New System.Drawing.Point(234, 95)
        Me.CheckBoxUmiditaNaturale.Name = "CheckBoxUmiditaNaturale"
        Me.CheckBoxUmiditaNaturale.Size = New System.Drawing.Size(102, 17)
        Me.CheckBoxUmiditaNaturale.TabIndex = 25
        Me.CheckBoxUmiditaNaturale.Text = "Umidità Naturale"
        '
        'CheckBoxResistenzaPunta
        '
        Me.CheckBoxResistenzaPunta.AutoSize = True
        Me.CheckBoxResistenzaPunta.Location = New System.Drawing.Point(234, 72)
        Me.CheckBoxResistenzaPunta.Name = "CheckBoxResistenzaPunta"
        Me.CheckBoxResistenzaPunta.Size = New System.Drawing.Size(142, 17)
        Me.CheckBoxResistenzaPunta.TabIndex = 24
        Me.CheckBoxResistenzaPunta.Text = "Resistenza di Punta(IV)"
        '
        'CheckBoxPocketPenetrometer
        '
        Me.CheckBoxPocketPenetrometer.AutoSize = True
        Me.CheckBoxPocketPenetrometer.Location = New System.Drawing.Point(234, 49)
        Me.CheckBoxPocketPenetrometer.Name = "CheckBoxPocketPenetrometer"
        Me.CheckBoxPocketPenetrometer.Size = New System.Drawing.Size(125, 17)
        Me.CheckBoxPocketPenetrometer.TabIndex = 23
        Me.CheckBoxPocketPenetrometer.Text = "Pocket Penetrometer"
        '
        'CheckBoxPesoVolume
        '
        Me.CheckBoxPesoVolume.AutoSize = True
        Me.CheckBoxPesoVolume.Location = New System.Drawing.Point(234, 26)
        Me.CheckBoxPesoVolume.Name = "CheckBoxPesoVolume"
        Me.CheckBoxPesoVolume.Size = New System.Drawing.Size(137, 17)
        Me.CheckBoxPesoVolume.TabIndex = 22
        Me.CheckBoxPesoVolume.Text = "Peso Volume Naturale"
        '
        'CheckBoxNSPT
        '
        Me.CheckBoxNSPT.AutoSize = True
        Me.CheckBoxNSPT.Location = New System.Drawing.Point(234, 3)
        Me.CheckBoxNSPT.Name = "CheckBoxNSPT"
        Me.CheckBoxNSPT.Size = New System.Drawing.Size(51, 17)
        Me.CheckBoxNSPT.TabIndex = 21
        Me.CheckBoxNSPT.Text = "NSPT"
        '
        'CheckBoxModuloYoung
        '
        Me.CheckBoxModuloYoung.AutoSize = True
        Me.CheckBoxModuloYoung.Location = New System.Drawing.Point(3, 141)
        Me.CheckBoxModuloYoung.Name = "CheckBoxModuloYoung"
        Me.CheckBoxModuloYoung.Size = New System.Drawing.Size(106, 17)
        Me.CheckBoxModuloYoung.TabIndex = 20
        Me.CheckBoxModuloYoung.Text = "Modulo di Young"
        '
        'CheckBoxModuloCompressEdom
        '
        Me.CheckBoxModuloCompressEdom.AutoSize = True
        Me.CheckBoxModuloCompressEdom.Location = New System.Drawing.Point(3, 118)
        Me.CheckBoxModuloCompressEdom.Name = "CheckBoxModuloCompressEdom"
        Me.CheckBoxModuloCompressEdom.Size = New System.Drawing.Size(178, 17)
        Me.CheckBoxModuloCompressEdom.TabIndex = 19
        Me.CheckBoxModuloCompressEdom.Text = "Modulo Compressibilità Edom."
        '
        'CheckBoxIndiceConsistenza
        '
        Me.CheckBoxIndiceConsistenza.AutoSize = True
        Me.CheckBoxIndiceConsistenza.Location = New System.Drawing.Point(3, 95)
        Me.CheckBoxIndiceConsistenza.Name = "CheckBoxIndiceConsistenza"
        Me.CheckBoxIndiceConsistenza.Size = New System.Drawing.Size(125, 17)
        Me.CheckBoxIndiceConsistenza.TabIndex = 18
        Me.CheckBoxIndiceConsistenza.Text = "Indice Consistenza"
        '
        'CheckBoxDensitaRelativa
        '
        Me.CheckBoxDensitaRelativa.AutoSize = True
        Me.CheckBoxDensitaRelativa.Location = New System.Drawing.Point(3, 72)
        Me.CheckBoxDensitaRelativa.Name = "CheckBoxDensitaRelativa"
        Me.CheckBoxDensitaRelativa.Size = New System.Drawing.Size(99, 17)
        Me.CheckBoxDensitaRelativa.TabIndex = 17
        Me.CheckBoxDensitaRelativa.Text = "Densita Relativa"
        '
        'CheckBoxCoesioneNonDrenata
        '
        Me.CheckBoxCoesioneNonDrenata.AutoSize = True
        Me.CheckBoxCoesioneNonDrenata.Location = New System.Drawing.Point(3, 49)
        Me.CheckBoxCoesioneNonDrenata.Name = "CheckBoxCoesioneNonDrenata"
        Me.CheckBoxCoesioneNonDrenata.Size = New System.Drawing.Size(130, 17)
        Me.CheckBoxCoesioneNonDrenata.TabIndex = 16
        Me.CheckBoxCoesioneNonDrenata.Text = "Coesione Non Drenata"
        '
        'CheckBoxCoesioneDrenata
        '
        Me.CheckBoxCoesioneDrenata.AutoSize = True
        Me.CheckBoxCoesioneDrenata.Location = New System.Drawing.Point(3, 26)
        Me.CheckBoxCoesioneDrenata.Name = "CheckBoxCoesioneDrenata"
        Me.CheckBoxCoesioneDrenata.Size = New System.Drawing.Size(109, 17)
        Me.CheckBoxCoesioneDrenata.TabIndex = 15
        Me.CheckBoxCoesioneDrenata.Text = "Coesione Drenata"
        '
        'CheckBoxAngoloAttrito
        '
        Me.CheckBoxAngoloAttrito.AutoSize = True
        Me.CheckBoxAngoloAttrito.Location = New System.Drawing.Point(3, 3)
        Me.CheckBoxAngoloAttrito.Name = "CheckBoxAngoloAttrito"
        Me.CheckBoxAngoloAttrito.Size = New System.Drawing.Size(139, 17)
        Me.CheckBoxAngoloAttrito.TabIndex = 14
        Me.CheckBoxAngoloAttrito.Text = "Angolo Attrito di Picco"
        '
        'DialogSelezionaParametro
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 241)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogSelezionaParametro"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Selezione Parametro"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CheckBoxVelocitaOnde As CheckBox
    Friend WithEvents CheckBoxUmiditaNaturale As CheckBox
    Friend WithEvents CheckBoxResistenzaPunta As CheckBox
    Friend WithEvents CheckBoxPocketPenetrometer As CheckBox
    Friend WithEvents CheckBoxPesoVolume As CheckBox
    Friend WithEvents CheckBoxNSPT As CheckBox
    Friend WithEvents CheckBoxModuloYoung As CheckBox
    Friend WithEvents CheckBoxModuloCompressEdom As CheckBox
    Friend WithEvents CheckBoxIndiceConsistenza As CheckBox
    Friend WithEvents CheckBoxDensitaRelativa As CheckBox
    Friend WithEvents CheckBoxCoesioneNonDrenata As CheckBox
    Friend WithEvents CheckBoxCoesioneDrenata As CheckBox
    Friend WithEvents CheckBoxAngoloAttrito As CheckBox
    Friend WithEvents C1ButtonOk As C1.Win.Input.C1Button
    Friend WithEvents C1ButtonAnnulla As C1.Win.Input.C1Button
End Class
