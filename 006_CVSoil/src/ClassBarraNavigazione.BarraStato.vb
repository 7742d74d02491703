Partial Public Class ClassBarraNavigazione

    ''' <summary>
    ''' Invio nella casella della barra di stato: il nome di un programma apre il suo ultimo
    ''' progetto, altrimenti il testo è un'espressione e se ne mostra il risultato.
    ''' </summary>
    Public Sub BarraStato_TxtInfo_KeyPress(ByVal A As String, ByVal Frm As Form)
        If Len(Trim(A)) = 0 Then Exit Sub
        For Each P As Prog In Programmi
            If String.Equals(P.Nome, A.Trim, StringComparison.OrdinalIgnoreCase) Then
                Process.Start(New ProcessStartInfo(P.path) With {.UseShellExecute = True})
                Exit Sub
            End If
        Next
        Try
            MessageBox.Show(Frm, A & " = " & Evaluate(A).ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Frm, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

End Class
