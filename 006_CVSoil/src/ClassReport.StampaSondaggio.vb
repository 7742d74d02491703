Imports Geostru.Translation
Imports Geostru.Report

Partial Public Class ClassReport

    ''' <summary>
    ''' Stampa le zone, i sondaggi, gli strati e i parametri scelti per la stampa.
    ''' </summary>
    Public Sub Stampa()
        DoStampa()
    End Sub

    ''' <summary>
    ''' Stampa un sondaggio della zona: segnalibro e titolo numerati, dati generali, immagine, poi
    ''' ogni strato (un passo di avanzamento ciascuno) con i parametri scelti per la stampa.
    ''' </summary>
    Private Sub StampaSondaggio(ByVal Sondaggio As ClassSondaggio, ByVal numero As Integer)
        Dim Prova As String = ClassTranslate.Translate().Lr(5014, "Sounding") & " " & numero
        CStampa.InsertBookMark(Prova, 1, True)
        CStampa.Write(Prova, ClassPrintReport.EnumAlign.LEFT, True)
        Dim MatriceDati(5, 1) As String
        MatriceDati(0, 0) = ClassTranslate.Translate().Lr(1261, "MD-Name")
        MatriceDati(1, 0) = ClassTranslate.Translate().Lr(1453, "PM-Description")
        MatriceDati(2, 0) = "Lat."
        MatriceDati(3, 0) = "Long."
        MatriceDati(4, 0) = "Alt."
        MatriceDati(5, 0) = "Prof."
        MatriceDati(0, 1) = Sondaggio.Nome
        MatriceDati(1, 1) = Sondaggio.Descrizione
        MatriceDati(2, 1) = Sondaggio.Latitudine
        MatriceDati(3, 1) = Sondaggio.Longitudine
        MatriceDati(4, 1) = Sondaggio.Altitudine
        MatriceDati(5, 1) = CStr(Sondaggio.Profondita)
        CStampa.PrintMatrixDati(MatriceDati, ColoreIntestazioneTabelle, ColoreCorpoTabelle)
        If Sondaggio.Imm IsNot Nothing Then
            CStampa.Write("", ClassPrintReport.EnumAlign.LEFT)
            CStampa.AddImage(Sondaggio.Imm, -1, ClassPrintReport.EnumAlign.CENTER, -1)
        End If

        ' Come nella griglia della stratigrafia, i parametri sono quelli scelti nello strato 0
        ' (modello); la stampa di ciascuno si sceglie in DialogSelezionaStampa.
        Dim Modello As ClassStrato = Sondaggio.Stratigrafia(0)
        Dim Stampati As New List(Of Integer)
        For y As Integer = 0 To Modello.Parametri.Count - 1
            If Modello.Parametri(y).Selected AndAlso Modello.Parametri(y).Stampa Then Stampati.Add(y)
        Next

        For k As Integer = 1 To UBound(Sondaggio.Stratigrafia)
            Dim Strato As ClassStrato = Sondaggio.Stratigrafia(k)
            RaiseEvent aggiornamento(Me, New ReportEventargs(_percentualeAttuale, Strato.Nome))
            Dim Titolo As String = numero & "." & k & " " & Strato.Nome
            CStampa.InsertBookMark(Titolo, 2, False)
            CStampa.Write(Titolo, ClassPrintReport.EnumAlign.LEFT, True)

            ' Spessore e valore di ogni parametro, con le intestazioni della griglia della stratigrafia.
            Dim MatriceStrato(1, Stampati.Count) As String
            MatriceStrato(0, 0) = ClassTranslate.Translate().Lr(2563, "")
            MatriceStrato(1, 0) = Strato.Spessore.ToString("0.0###")
            For c As Integer = 0 To Stampati.Count - 1
                Dim Parametro As ClassParametroGeotecnico = Strato.Parametri(Stampati(c))
                MatriceStrato(0, c + 1) = Parametro.Name & vbCrLf & Parametro.UnitMeasure
                MatriceStrato(1, c + 1) = ValoreStrato(Parametro)
            Next
            CStampa.PrintMatrixDati(MatriceStrato, ColoreIntestazioneTabelle, ColoreCorpoTabelle)

            If Not Sondaggio.StampaMinimale Then
                For Each y In Stampati
                    If UBound(Strato.Parametri(y).Misure) > 0 Then StampaParametro(Strato.Parametri(y))
                Next
            End If
            _percentualeAttuale += _stepPercentuale
        Next
    End Sub

    ''' <summary>
    ''' Il valore mostrato nella griglia della stratigrafia: il valore caratteristico con più misure,
    ''' la misura se è una sola, "*****" se il valore caratteristico non è positivo, vuoto senza misure.
    ''' </summary>
    Private Function ValoreStrato(ByVal Parametro As ClassParametroGeotecnico) As String
        Dim N As Integer = UBound(Parametro.Misure)
        Dim valore As Single = CSng(Parametro.ValoreCaratteristico)
        If N > 1 AndAlso valore > 0 Then Return valore.ToString()
        If N = 1 Then Return Parametro.Misure(1).ToString()
        If N > 1 Then Return "*****"
        Return ""
    End Function

    ''' <summary>
    ''' Un parametro: titolo, risultati (valore caratteristico, misure, elaborazione, risultato e le
    ''' righe del pannello dei risultati) e il grafico.
    ''' </summary>
    Private Sub StampaParametro(ByVal Parametro As ClassParametroGeotecnico)
        CStampa.Write(Parametro.Name, ClassPrintReport.EnumAlign.LEFT, True)
        Using Griglia As New C1.Win.FlexGrid.C1FlexGrid
            Griglia.Rows.Count = 9
            Griglia.Cols.Count = 2
            Parametro.ReportToGrid(Griglia)
            Dim Matrice(12, 1) As String
            Matrice(0, 0) = ClassTranslate.Translate().Lr(5100, "")
            Matrice(0, 1) = Parametro.ValoreCaratteristico.ToString(Griglia.Cols(1).Format) & " " & Parametro.UnitMeasure
            Matrice(1, 0) = ClassTranslate.Translate().Lr(5097, "")
            Matrice(1, 1) = CStr(UBound(Parametro.Misure))
            Matrice(2, 0) = ClassTranslate.Translate().Lr(5098, "")
            Matrice(2, 1) = Parametro.GetTipoElaborazioneName()
            Matrice(3, 0) = ClassTranslate.Translate().Lr(5099, "")
            Matrice(3, 1) = Parametro.GetTipoRisultatoName()
            For r As Integer = 0 To 8
                Matrice(r + 4, 0) = CStr(Griglia(r, 0))
                Matrice(r + 4, 1) = CDbl(Griglia(r, 1)).ToString(Griglia.Cols(1).Format)
            Next
            CStampa.PrintMatrixDati(Matrice, ColoreIntestazioneTabelle, ColoreCorpoTabelle)
        End Using
        If Parametro.Imm IsNot Nothing Then
            CStampa.AddImage(Parametro.Imm, -1, ClassPrintReport.EnumAlign.CENTER, -1)
        End If
    End Sub

End Class
