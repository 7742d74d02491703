' Designer-managed half of the ControlParametro user control: it disposes the component container
' and declares the label, button, panel and theme controller, plus state for the selected
' ClassParametroGeotecnico, a modified flag and a ClassSondaggio.
Imports C1.Win.Command
Imports C1.Win.InputPanel
Imports C1.Win.C1Chart
Imports C1.Win.FlexGrid
Imports C1.Win.Sizer
Imports C1.Win.SuperTooltip
Imports System.ComponentModel

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ControlParametro

    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Child components are released only on explicit disposal (disposing True), and only
            ' if the designer created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' In Finally, so the base control is disposed even if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LabelImporta As System.Windows.Forms.Label
    Friend WithEvents C1ButtonImportaMisure As C1.Win.Input.C1Button
    Friend WithEvents Panel4 As Panel
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController

    ''' <summary>
    ''' Friend, so other code in the same assembly can read or replace the selected parameter
    ''' directly.
    ''' </summary>
    Friend _ParametroSel As ClassParametroGeotecnico
    Private _FileModificato As Boolean
    Private _Sondaggio As ClassSondaggio

End Class
