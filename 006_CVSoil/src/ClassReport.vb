' Drives a ClassPrintReport instance, CStampa, to build a report for a project made of zones and
' their soundings. The constructor sets the shared DEMO/TRIAL flags of ClassPrintReport from the
' registration version and passes the language to CStampa. CreaCopertina loads a cover template
' and fills its placeholders. DoStampa writes every printable zone through StampaZona, which
' writes the zone's soundings in turn. Progress is reported through the aggiornamento event, using
' the shared counters _percentualeAttuale and _stepPercentuale.
Imports System.IO
Imports Geostru.Translation
Imports Geostru.Report

Partial Public Class ClassReport
    ''' <summary>
    ''' Holds the most recent instance built by getInstance.
    ''' </summary>
    Private Shared Istanza As ClassReport
    Dim CStampa As ClassPrintReport
    ''' <summary>
    ''' Stored by SetColoriTabella; no code here reads these colours.
    ''' </summary>
    Dim ColoreIntestazioneTabelle As Color = Color.LemonChiffon
    Dim ColoreCorpoTabelle As Color = Color.White

    Private language As String

    ''' <summary>
    ''' Running progress percentage sent with each aggiornamento event. DoStampa ends by setting it
    ''' to 100.
    ''' </summary>
    Private _percentualeAttuale As Integer = 0
    ''' <summary>
    ''' Amount added to _percentualeAttuale for each zone or sounding written. DoStampa recalculates
    ''' it before printing.
    ''' </summary>
    Private _stepPercentuale As Integer = 1

    Public Event aggiornamento(ByVal sender As Object, ByVal e As ReportEventargs)

    ''' <summary>
    ''' Private constructor, so instances come only from getInstance. If the version matches none of
    ''' DEMO, TRIAL or FULL, the shared flags keep their earlier values.
    ''' </summary>
    Private Sub New(ByVal language As String)
        CStampa = New ClassPrintReport
        Dim VerEnum As ClassRegistrazione.EVersion = ClassRegistrazione.VersioneGPA_WP()
        If VerEnum = ClassRegistrazione.EVersion.DEMO Then
            ClassPrintReport.DEMO = True
            ClassPrintReport.TRIAL = False
        ElseIf VerEnum = ClassRegistrazione.EVersion.TRIAL Then
            ClassPrintReport.DEMO = False
            ClassPrintReport.TRIAL = True
        ElseIf VerEnum = ClassRegistrazione.EVersion.FULL Then
            ClassPrintReport.DEMO = False
            ClassPrintReport.TRIAL = False
        End If
        Me.language = language
        CStampa.SelectedLanguage = language
    End Sub

    ''' <summary>
    ''' Each call builds a new ClassReport and replaces Istanza, so earlier instances are not
    ''' reused. Ddemo is not read here; the demo state comes from the registration version in the
    ''' constructor.
    ''' </summary>
    Public Shared Function getInstance(ByVal Ddemo As Boolean, Optional ByVal language As String = "IT") As ClassReport
        Istanza = New ClassReport(language)

        Return Istanza
    End Function
    Public Sub showForm()
        CStampa.showForm(True)
    End Sub
    ''' <summary>
    ''' Writes the index first, then reloads the tree view unless the caller passes False.
    ''' </summary>
    Public Sub StampaIndice(Optional ByVal Treeview As Boolean = True)
        CStampa.StampaIndiceVeloce()
        If (Treeview) Then
            CStampa.CaricaTV()
        End If
    End Sub

    Public Sub AggiornaTreeView()
        CStampa.CaricaTV()
    End Sub

    Public Sub SetColoriTabella(ByVal ColoreIntestazione As Color, ByVal ColoreCorpoTabella As Color)
        ColoreIntestazioneTabelle = ColoreIntestazione
        ColoreCorpoTabelle = ColoreCorpoTabella
    End Sub

    Public Sub InserisciInterruzionePagina()
        CStampa.InserisciInterruzionePagina()
    End Sub

    Public Sub CreaCopertina()
        ' Default cover template. German and Spanish have their own templates; any other language,
        ' including unlisted ones, keeps this default.
        Dim path As String = System.Windows.Forms.Application.StartupPath & "\stampe\Sondaggio.dot"
        Dim lingua = ClassTranslate.Translate().CurrentLanguage
        Select Case lingua
            Case "DE"
                path = System.Windows.Forms.Application.StartupPath & "\stampe\SCHICHTDUTSCH.DOT"
            Case "EN"
                path = System.Windows.Forms.Application.StartupPath & "\stampe\Sondaggio.dot"
            Case "FR"
                path = System.Windows.Forms.Application.StartupPath & "\stampe\Sondaggio.dot"
            Case "IT"
                path = System.Windows.Forms.Application.StartupPath & "\stampe\Sondaggio.dot"
            Case "ES"
                path = System.Windows.Forms.Application.StartupPath & "\stampe\SONDAGESPAGNOL.DOT"
        End Select

        ' If the chosen template file is missing, no cover is produced and no error is raised.
        If File.Exists(path) Then
            CStampa.LoadDoc(path)
            Dim img As System.Drawing.Image = Progetto.DatiStudioTecnico.getImage()
            Dim scal As Single
            Try
                If img Is Nothing = False Then
                    ' Scales the studio logo so its longer side fits the space: 16 mm when the
                    ' image is taller than or as tall as it is wide, 160 mm when wider. Pixels
                    ' divided by dpi gives inches, and times 25.4 gives mm. For example, a 300×300
                    ' px image at 300 dpi is 25.4 mm tall, so scal = 16/25.4×100 ≈ 63.
                    If img.Height >= img.Width Then
                        scal = 16 / (img.Height / img.VerticalResolution * 25.4) * 100.0
                    Else
                        scal = 160 / (img.Width / img.HorizontalResolution * 25.4) * 100.0
                    End If
                    ' Caps the scale at 100 percent, so small images are never enlarged.
                    If scal > 100 Then scal = 100
                    CStampa.FindAndReplaceImage("IMMLOGO", img, scal)
                Else
                    ' With no logo, a 1×1 white bitmap fills the IMMLOGO placeholder.
                    img = New Bitmap(1, 1)
                    Dim grafico As Graphics = Graphics.FromImage(img)
                    grafico.Clear(Color.White)
                    grafico.Dispose()
                    CStampa.FindAndReplaceImage("IMMLOGO", img, scal)
                End If
            Catch ex As Exception
                CStampa.FindAndReplace("IMMLOGO", "")
            End Try

            CStampa.FindAndReplace("DATIINTESTAZIONE", Progetto.DatiStudioTecnico.DatiIntestazione)
            CStampa.FindAndReplace("COD", Progetto.DatiStudioTecnico.CodiceFiscale)
            CStampa.FindAndReplace("PI", Progetto.DatiStudioTecnico.PartitaIva)
            CStampa.FindAndReplace("VIA", Progetto.DatiStudioTecnico.Via)
            CStampa.FindAndReplace("VIA", Progetto.DatiStudioTecnico.Via)
            CStampa.FindAndReplace("CAP", Progetto.DatiStudioTecnico.CAP)
            CStampa.FindAndReplace("COMUNE", Progetto.DatiStudioTecnico.Comune)
            CStampa.FindAndReplace("PROVINCIA", Progetto.DatiStudioTecnico.Provincia)
            CStampa.FindAndReplace("TEL", Progetto.DatiStudioTecnico.TelefonoFisso)
            CStampa.FindAndReplace("CELL", Progetto.DatiStudioTecnico.TelefonoCellulatre)
            CStampa.FindAndReplace("FAX", Progetto.DatiStudioTecnico.Fax)
            CStampa.FindAndReplace("email", Progetto.DatiStudioTecnico.email)
            CStampa.FindAndReplace("WEB", Progetto.DatiStudioTecnico.WEB)
            CStampa.FindAndReplace("PAROLACORRISPONDENZA", "")
            ' Fills in the day and full month name in the current culture.
            CStampa.FindAndReplace("NOWDATA", Now.ToString("dd MMMM yyyy"))
            CStampa.FindAndReplace("DESTINATARIO", "")

            img = Progetto.ImmagineCoperina
            Try
                If img Is Nothing = False Then
                    ' The cover image uses a different box: 100 mm high for portrait images or 65
                    ' mm wide for landscape ones, again capped at 100 percent.
                    If img.Height >= img.Width Then
                        scal = 100 / (img.Height / img.VerticalResolution * 25.4) * 100.0
                    Else
                        scal = 65 / (img.Width / img.HorizontalResolution * 25.4) * 100.0
                    End If
                    If scal > 100 Then scal = 100
                    CStampa.FindAndReplaceImage("IMMLOGO1", img, scal)
                Else
                    CStampa.FindAndReplace("IMMLOGO1", "")
                End If
            Catch ex As Exception
                CStampa.FindAndReplace("IMMLOGO1", "")

            End Try
            Dim ClientString = ""
            Try
                ' The licence line is added only when a non-empty licence number exists. Otherwise
                ' COUNTERMASTER is cleared.
                If ClassPub.LicenseNumber IsNot Nothing AndAlso ClassPub.LicenseNumber.Length > 0 Then
                    ClientString = "User license N°: " & ClassPub.LicenseNumber
                End If
                CStampa.FindAndReplace("COUNTERMASTER", ClientString)
            Catch ex As Exception
                CStampa.FindAndReplace("COUNTERMASTER", "")
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Writes one zone: a bookmarked heading, a two-column table of labels and values, the optional
    ''' zone image, and then each sounding flagged Stampa. numero is the printed position, not the
    ''' index in Progetto.Zone.
    ''' </summary>
    Private Sub StampaZona(ByVal Zona As ClassZona, ByVal numero As Integer)
        Dim Prova As String = ClassTranslate.Translate().Lr(2721, "MD-Zone") & " " & numero
        CStampa.InsertBookMark(Prova, 0, True)
        CStampa.Write(Prova, ClassPrintReport.EnumAlign.LEFT, True)
        ' A 10×2 array: column 0 holds the translated labels and column 1 holds the zone values,
        ' row by row.
        Dim MatriceDati(9, 1) As String
        MatriceDati(0, 0) = ClassTranslate.Translate().Lr(1261, "MD-Name") 'Nome:"
        MatriceDati(1, 0) = ClassTranslate.Translate().Lr(1453, "PM-Description") ' "Descrizione:"
        MatriceDati(2, 0) = ClassTranslate.Translate().Lr(2716, "OS-CLIENT") '"Committente:"
        MatriceDati(3, 0) = ClassTranslate.Translate().Lr(2717, "MD-WorkSite") '"Cantiere:"
        MatriceDati(4, 0) = ClassTranslate.Translate().Lr(5145, "PM-Address") '"Indirizzo:"
        MatriceDati(5, 0) = ClassTranslate.Translate().Lr(5116, "MD-Province") '"Provincia:"
        MatriceDati(6, 0) = ClassTranslate.Translate().Lr(2719, "MD-Municipality") '"Comune:"
        MatriceDati(7, 0) = ClassTranslate.Translate().Lr(2713, "MD-Nation") '"Nazione:"
        MatriceDati(8, 0) = ClassTranslate.Translate().Lr(2720, "PM-Operator") '"Operatore:"
        MatriceDati(9, 0) = ClassTranslate.Translate().Lr(5109, "RA-notes") ' "Note:"
        MatriceDati(0, 1) = Zona.Nome
        MatriceDati(1, 1) = Zona.Descrizione
        MatriceDati(2, 1) = Zona.Committente
        MatriceDati(3, 1) = Zona.Cantiere
        MatriceDati(4, 1) = Zona.Indirizzo
        MatriceDati(5, 1) = Zona.Nazione
        MatriceDati(6, 1) = Zona.OperatoreProva
        MatriceDati(7, 1) = Zona.email
        MatriceDati(8, 1) = Zona.ResponsabileProva
        MatriceDati(9, 1) = Zona.Note

        CStampa.PrintMatrixDati(MatriceDati)

        If Zona.Imm IsNot Nothing Then
            ' Empty lines before and after the image keep it apart from the table and the
            ' following text.
            CStampa.Write("", ClassPrintReport.EnumAlign.LEFT)
            CStampa.AddImage(Zona.Imm, -1, ClassPrintReport.EnumAlign.CENTER, -1)
            CStampa.Write("", ClassPrintReport.EnumAlign.LEFT)
        End If

        ' Counts only the soundings actually printed, so the numbering stays continuous when some
        ' are skipped.
        Dim k As Integer = 1

        For j As Integer = 0 To Zona.Sondaggi.Count - 1
            If Zona.Sondaggi(j).Stampa = True Then
                Dim codice = ClassTranslate.Translate().Lr(5014, "RE-NumberVerifyZones") & " " & k
                ' Raised before the sounding is written, with the progress value from before this
                ' step.
                RaiseEvent aggiornamento(Me, New ReportEventargs(_percentualeAttuale, codice))
                CStampa.Write("", ClassPrintReport.EnumAlign.LEFT)
                StampaSondaggio(Zona.Sondaggi(j), k)
                k += 1
                _percentualeAttuale += _stepPercentuale
            End If
        Next
    End Sub

    Private Sub DoStampa()
        ' Counts the steps used to split the remaining progress. Each printable zone adds 1, each
        ' printable sounding adds 1, and each sounding adds UBound of its Stratigrafia, whether or
        ' not it prints.
        Dim numerozone As Integer = 0

        For j As Integer = 0 To Progetto.Zone.Count - 1
            If Progetto.Zone(j).Stampa = True Then
                numerozone += 1
            End If
            For k As Integer = 0 To Progetto.Zone(j).Sondaggi.Count - 1
                If Progetto.Zone(j).Sondaggi(k).Stampa = True Then
                    numerozone += 1
                End If
                numerozone += UBound(Progetto.Zone(j).Sondaggi(k).Stratigrafia)
            Next
        Next

        If numerozone > 0 Then
            ' Splits what is left of 100 evenly. For example, starting from 0 with 8 steps,
            ' CInt(12.5) rounds to even and gives 12. If the count is 0, the previous step is
            ' kept.
            _stepPercentuale = CInt((100 - _percentualeAttuale) / numerozone)
        End If

        ' The section title is bookmarked and written centred before any zone.
        CStampa.InsertBookMark(ClassTranslate.Translate().Lr(5171, "OS-Zones"), 0, True)
        CStampa.Write(ClassTranslate.Translate().Lr(5171, "OS-Zones"), ClassPrintReport.EnumAlign.CENTER, True)
        Dim numero As Integer = 1
        With Progetto
            For j As Integer = 0 To .Zone.Count - 1
                If .Zone(j).Stampa = True Then
                    ' The progress text uses j+1, the zone's position in the project, while
                    ' StampaZona receives numero, the count of printed zones.
                    RaiseEvent aggiornamento(Me, New ReportEventargs(_percentualeAttuale, ClassTranslate.Translate().Lr(2721, "MD-Zone") & (j + 1).ToString))
                    _percentualeAttuale += _stepPercentuale
                    StampaZona(.Zone(j), numero)
                    numero += 1
                End If
            Next

        End With

        ' Forces the bar to 100 percent at the end, whatever rounding left over in the steps.
        _percentualeAttuale = 100
        RaiseEvent aggiornamento(Me, New ReportEventargs(_percentualeAttuale, ClassTranslate.Translate().Lr(914, "Creating_report...")))
    End Sub

End Class
