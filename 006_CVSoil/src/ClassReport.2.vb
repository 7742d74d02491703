Imports Geostru.Translation
Imports Geostru.Report

Partial Public Class ClassReport

    ''' <summary>
    ''' Stampa un sondaggio della zona: segnalibro e titolo numerati, dati generali, immagine.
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
        CStampa.PrintMatrixDati(MatriceDati)
        If Sondaggio.Imm IsNot Nothing Then
            CStampa.Write("", ClassPrintReport.EnumAlign.LEFT)
            CStampa.AddImage(Sondaggio.Imm, -1, ClassPrintReport.EnumAlign.CENTER, -1)
        End If
    End Sub

End Class
