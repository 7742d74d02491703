Partial Public Class ControlParametro
    Inherits UserControl

    Private Const FONT_LABEL_ASSE As String = "Segoe UI"
    Private Const IGEO_COLOR_WINDOWS As String = "White"
    Private Const IGEO_FORMAT_EL1 As String = "0.00"
    Private Const IGEO_VERTICAL_BAR As String = " | "
    ' Testi predefiniti delle voci di traduzione: senza tabella la voce mostra il suo numero.
    Private Const IGEO_UNIT_MECH As String = ""
    Private Const IGEO_VAL_CAR As String = ""
    Private Const IGEO_POPULATION_VALUE As String = ""
    Private Const IGEO_Z As String = ""
    Private Const ME_RIGATESTING1 As String = ""
    Private Const PERCENTILE_05 As String = ""
    Private Const PERCENTILE_95 As String = ""
    Private Const strDistrCumulativa As String = ""
    Private Const GRAPH_LEGENDA_ZONA_ICE As String = ""
    Private Const STATUS_CALCOLO As String = ""

    ''' <summary>
    ''' Copia negli appunti le celle selezionate: colonne separate da tabulazione, una riga per riga.
    ''' </summary>
    Private Sub CopiaGriglia(ByVal Griglia As C1.Win.FlexGrid.C1FlexGrid)
        Dim Testo As New System.Text.StringBuilder
        For r As Integer = Math.Min(Griglia.Row, Griglia.RowSel) To Math.Max(Griglia.Row, Griglia.RowSel)
            For c As Integer = Math.Min(Griglia.Col, Griglia.ColSel) To Math.Max(Griglia.Col, Griglia.ColSel)
                If c > Math.Min(Griglia.Col, Griglia.ColSel) Then Testo.Append(vbTab)
                Testo.Append(CStr(Griglia(r, c)))
            Next
            Testo.Append(vbCrLf)
        Next
        If Testo.Length > 0 Then Clipboard.SetText(Testo.ToString())
    End Sub

End Class
