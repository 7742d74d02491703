' Modal dialog that collects a custom parameter's name, unit of measure and symbol, and exposes
' them through three Friend fields. Load translates the controls, clears the fields and may set
' the title from Tag. OK validates the three text boxes before storing them and closing with
' DialogResult OK, so callers should read the fields only after that result.
Imports Geostru.Translation

Public Class DialogParametroPersonalizzato

#Region "Variables"
    ''' <summary>
    ''' Cleared on every Load, so values from an earlier showing never survive a later cancel.
    ''' </summary>
    Friend NomeParametro As String = ""
    Friend UnitaMisuraParametro As String = ""
    Friend SimboloParametro As String = ""
#End Region

#Region "Events"

    Private Sub C1ButtonOk_Click(sender As Object, e As EventArgs) Handles C1ButtonOk.Click
        ' Checks run in the order name, unit, symbol, and only the first blank one is reported;
        ' whitespace-only text such as "  " counts as blank.
        If Me.TextBoxNome.Text.Trim.Length = 0 Then
            MessageBox.Show("dPP001", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        ElseIf Me.TextBoxUnitaMisura.Text.Trim.Length = 0 Then
            MessageBox.Show("dPP002", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        ElseIf Me.TextBoxSimbolo.Text.Trim.Length = 0 Then
            MessageBox.Show("dPP003", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Stores the untrimmed text, so " kPa " keeps its spaces.
        Me.NomeParametro = TextBoxNome.Text
        Me.UnitaMisuraParametro = TextBoxUnitaMisura.Text
        Me.SimboloParametro = TextBoxSimbolo.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub C1ButtonAnnulla_Click(sender As Object, e As EventArgs) Handles C1ButtonAnnulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogParametroPersonalizzato_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClassTranslate.Translate.translateControls(Me.Controls)
        NomeParametro = ""
        UnitaMisuraParametro = ""
        SimboloParametro = ""
        ' A numeric Tag such as "12" becomes CInt 12 and selects the translated title; a
        ' non-numeric or empty Tag leaves the title unchanged.
        If IsNumeric(Me.Tag) Then Me.Text = ClassTranslate.Translate.Lr(CInt(Me.Tag), "")
    End Sub

#End Region

End Class
