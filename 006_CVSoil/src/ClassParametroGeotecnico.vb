''' <summary>
''' Holds the measured values of one geotechnical parameter and derives from them its statistics and
''' a characteristic value. It also feeds those results to grids, distribution curves and XML.
''' Measurements live in the 1-based Misure array. Calcola first takes their extremes, then
''' dispatches on TipoElaborazione to a private Calcola* routine that writes the shared result
''' fields (Media, Devstandard, DevStandardMedia, Percentile, PercentileMedia, Varianza, COV,
''' ValoreCaratteristico). The Genera* routines, ReportToGrid and XMLExport only read those fields,
''' so Calcola must run after any change to Misure or to the option fields. With DistrTangente the
''' values are treated as angles in degrees and analysed through their tangents; with ElabLog
''' through their natural logarithms.
''' </summary>
<System.Serializable()>
Public Class ClassParametroGeotecnico
#Region "Property"
    ''' <summary>
    ''' Assigned from the project's NextID by each constructor and again at the end of XMLImport;
    ''' Copy carries it over unchanged.
    ''' </summary>
    Friend ID As Long
    ''' <summary>
    ''' Decides whether Name, UnitMeasure and Symbol come from ClassEnumType or from the custom
    ''' fields; only ZPersonalizzato uses the custom ones.
    ''' </summary>
    Friend Type As ClassEnumType.EnumNomeParametro
    ''' <summary>
    ''' Measurements are 1-based. Element 0 is never read, so UBound(Misure) is the count N, and
    ''' ReDim Misure(0) means no measurements.
    ''' </summary>
    Friend Misure() As Single
    ''' <summary>
    ''' Extremes found by Calcola in the analysed scale (tangent or logarithm), passed through
    ''' Single; MassimoMisure and MinimoMisure give the raw extremes instead.
    ''' </summary>
    Friend Max As Double
    Friend Min As Double
    ''' <summary>
    ''' Mean in the analysed scale; under ElabLog it is the mean of the logarithms.
    ''' </summary>
    Friend Media As Double
    Friend Varianza As Double
    Friend Devstandard As Double
    Friend ValoreCaratteristico As Double
    ''' <summary>
    ''' Spread of the mean: Devstandard divided by the square root of N.
    ''' </summary>
    Friend DevStandardMedia As Double
    ''' <summary>
    ''' Percentile of the population, and in the next field of the mean, on the side chosen by
    ''' TipoPercentile.
    ''' </summary>
    Friend Percentile As Double
    Friend PercentileMedia As Double
    Friend TipoElaborazione As EnumTipoElaborazione
    Friend TipoRisultato As EnumTipoRisultato
    ''' <summary>
    ''' Devstandard / Media. When CovManuale is True it is an input instead, and the calculations
    ''' derive Devstandard from it as COV × Media.
    ''' </summary>
    Friend COV As Double
    ''' <summary>
    ''' Student t factor from the last CalcolaStudent run, already sign-adjusted for TipoPercentile.
    ''' </summary>
    Friend TStudent As Double
    Friend CovManuale As Boolean
    ''' <summary>
    ''' When True the measurements are angles in degrees and the statistics work on their tangents.
    ''' </summary>
    Friend DistrTangente As Boolean
    Friend Imm As Image
    Friend TipoPercentile As EnumPercentile
    ''' <summary>
    ''' Custom texts that Name, UnitMeasure and Symbol return only when Type is ZPersonalizzato.
    ''' </summary>
    Private NamePers As String = ""
    Private UnitaMisPers As String
    Private SymbolPers As String
    Friend Selected As Boolean
    Friend Stampa As Boolean
    ''' <summary>
    ''' Created empty by both constructors and rebuilt element by element in Copy.
    ''' </summary>
    Friend IDStratiRiepilogo As List(Of Integer)
#End Region

#Region "Enum"
    ''' <summary>
    ''' Picks which value becomes ValoreCaratteristico: the population percentile, the percentile of
    ''' the mean, or the mean itself.
    ''' </summary>
    Enum EnumTipoRisultato
        EPopolazione = 0
        EMedia = 1
        EValoreMedio = 2
    End Enum
    Enum EnumTipoCurva
        Standard = 0
        LogNormale = 1
        Student = 2
    End Enum
    ''' <summary>
    ''' Selects the routine Calcola dispatches to; XML stores it as its number.
    ''' </summary>
    Enum EnumTipoElaborazione
        ElabStandard = 0
        ElabLog = 1
        ElabStudent = 2
        Elab3Sigma = 3
    End Enum
    ''' <summary>
    ''' Picks the lower (5%) or upper (95%) tail for Percentile and PercentileMedia.
    ''' </summary>
    Enum EnumPercentile
        Percentile05 = 0
        Percentile95 = 1
    End Enum
#End Region

#Region "Property Public"
    ''' <summary>
    ''' Starts with no measurements, a fresh ID from the project and the defaults standard analysis,
    ''' population result and lower percentile; Type keeps its default value.
    ''' </summary>
    Sub New()
        ID = CLng(Module_Main.Progetto.NextID())
        ReDim Misure(0)
        TipoElaborazione = EnumTipoElaborazione.ElabStandard
        TipoRisultato = EnumTipoRisultato.EPopolazione
        UnitaMisPers = ""
        SymbolPers = ""

        TipoPercentile = EnumPercentile.Percentile05
        Stampa = True
        IDStratiRiepilogo = New List(Of Integer)
    End Sub
    ''' <summary>
    ''' Same defaults as the parameterless constructor, with the parameter kind set from Type_.
    ''' </summary>
    Sub New(ByVal Type_ As ClassEnumType.EnumNomeParametro)
        ID = CLng(Module_Main.Progetto.NextID())
        ReDim Misure(0)
        TipoElaborazione = EnumTipoElaborazione.ElabStandard
        Type = Type_

        TipoRisultato = EnumTipoRisultato.EPopolazione
        UnitaMisPers = ""
        SymbolPers = ""

        TipoPercentile = EnumPercentile.Percentile05
        Stampa = True
        IDStratiRiepilogo = New List(Of Integer)
    End Sub
    ''' <summary>
    ''' The setter always stores the custom name, but the getter returns it only for
    ''' ZPersonalizzato. For built-in types an assigned name is kept but not shown until Type
    ''' changes.
    ''' </summary>
    Property Name() As String
        Get
            If Type <> ClassEnumType.EnumNomeParametro.ZPersonalizzato Then
                Name = ClassEnumType.GetName(Type)
            Else
                Name = NamePers
            End If
        End Get
        Set(ByVal value As String)
            NamePers = value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as Name: an assigned unit is returned only for ZPersonalizzato.
    ''' </summary>
    Property UnitMeasure As String
        Get
            If Type <> ClassEnumType.EnumNomeParametro.ZPersonalizzato Then
                UnitMeasure = ClassEnumType.GetUnitMeasure(Type)
            Else
                UnitMeasure = UnitaMisPers
            End If
        End Get
        Set(ByVal value As String)
            UnitaMisPers = value
        End Set
    End Property
    ''' <summary>
    ''' As for Name, the custom symbol is returned only for ZPersonalizzato; XMLImport sets it
    ''' directly when the symbol matches no built-in type.
    ''' </summary>
    Property Symbol() As String
        Get
            If Type <> ClassEnumType.EnumNomeParametro.ZPersonalizzato Then
                Symbol = ClassEnumType.GetSymbol(Type)
            Else
                Symbol = SymbolPers
            End If
        End Get
        Set(ByVal value As String)
            SymbolPers = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor draws a new ID, which is then overwritten, so copy and original share the
    ''' ID. Measurements go into a new array, the image is cloned and the ID list rebuilt, so later
    ''' edits to these in one object do not reach the other. TStudent is not copied and is 0 in the
    ''' copy.
    ''' </summary>
    Function Copy() As ClassParametroGeotecnico
        Dim R As ClassParametroGeotecnico

        Copy = New ClassParametroGeotecnico
        R = Copy

        With R

            .ID = ID

            .Varianza = Varianza
            .DevStandardMedia = DevStandardMedia
            .Max = Max
            .Percentile = Percentile
            .Min = Min
            .Type = Type
            .Media = Media
            .PercentileMedia = PercentileMedia
            .Devstandard = Devstandard
            .ValoreCaratteristico = ValoreCaratteristico
            Dim I As Integer
            ' Same upper bound, copying from index 1 only; element 0 stays 0.
            ReDim .Misure(UBound(Misure))
            For I = 1 To UBound(Misure)
                .Misure(I) = Misure(I)
            Next
            .TipoElaborazione = TipoElaborazione
            .DistrTangente = DistrTangente
            .TipoRisultato = TipoRisultato
            .COV = COV
            If Not Imm Is Nothing Then .Imm = CType(Imm.Clone, Image)
            .CovManuale = CovManuale
            .Selected = Selected

            .TipoRisultato = TipoRisultato
            ' Goes through the Name setter, which writes the copy's NamePers.
            .Name = NamePers
            .SymbolPers = SymbolPers
            .Stampa = Stampa
            .UnitaMisPers = UnitaMisPers
            .TipoPercentile = TipoPercentile
            If Not IDStratiRiepilogo Is Nothing Then
                .IDStratiRiepilogo = New List(Of Integer)
                Dim maxx As Integer = IDStratiRiepilogo.Count - 1
                For I = 0 To maxx
                    .IDStratiRiepilogo.Add(IDStratiRiepilogo(I))
                Next
            End If
        End With
        R = Nothing
    End Function

    Sub ToGrid(ByVal Gr As C1.Win.FlexGrid.C1FlexGrid)
        Dim NumCifre As String = "0.00"

        If ClassOpzioniProgetto.Istanza.CifreDecimali > 0 Then
            For i As Int32 = ClassOpzioniProgetto.Istanza.CifreDecimali To 1 Step -1
                NumCifre &= "0"
            Next
        Else
            NumCifre = "0"
        End If

        ' One row per measurement plus row 0, which this routine does not write.
        Gr.Rows.Count = UBound(Misure) + 1
        For I As Integer = 1 To Gr.Rows.Count - 1
            Gr(I, 0) = CStr(I)
            If I <= UBound(Misure) Then
                Gr(I, 1) = Misure(I).ToString(NumCifre)
            Else
                Gr(I, 1) = ""
            End If
        Next

    End Sub

    ''' <summary>
    ''' Entry point for the statistics. The loop fills Max and Min in the analysed scale, then the
    ''' dispatched routine computes the rest. Calcola3Sigma reads Max and Min, so this order must
    ''' stay.
    ''' </summary>
    Sub Calcola()
        Dim N As Integer = UBound(Misure)

        Dim DevE As Double

        ' No measurements: the results are reset to 0, while TStudent keeps its value.
        If N = 0 Then
            Me.Max = 0
            Media = 0
            Varianza = 0
            ValoreCaratteristico = 0
            DevStandardMedia = 0
            Devstandard = 0
            Percentile = 0
            COV = 0
            PercentileMedia = 0
            Min = 0
            Exit Sub
        Else
            ' One measurement without manual COV: mean, extremes, percentiles and characteristic
            ' value all equal it untransformed, even with DistrTangente or ElabLog. Varianza,
            ' Devstandard, DevStandardMedia and COV keep their previous values. With CovManuale, N
            ' = 1 goes on; the standard and log routines then take the spread from COV with no
            ' division by N - 1.
            If N = 1 And CovManuale = False Then
                Me.Max = Misure(1)
                Min = Me.Max
                Media = Me.Max
                ValoreCaratteristico = Me.Max
                PercentileMedia = Me.Max
                Percentile = Me.Max
                Exit Sub
            End If
        End If

        ' Single locals, so the stored extremes keep only Single precision.
        Dim Massim As Single = 0, Minimo As Single = 0

        Dim I As Integer
        For I = 1 To N
            ' The tangent test comes first, so with DistrTangente under ElabLog the extremes are
            ' tangents, not their logarithms.
            If DistrTangente Then
                DevE = System.Math.Tan(Misure(I) * System.Math.PI / 180)
            Else
                If TipoElaborazione = EnumTipoElaborazione.ElabLog Then
                    ' Math.Log gives negative infinity for 0 and NaN for negative values, and
                    ' these reach Max or Min.
                    DevE = Math.Log(Misure(I))
                Else
                    DevE = Misure(I)
                End If
            End If
            ' The first value seeds both extremes, so negative or all-equal data need no sentinel
            ' values.
            If I = 1 Then
                Minimo = CSng(DevE) : Massim = CSng(DevE)
            End If
            If DevE < Minimo Then Minimo = CSng(DevE)
            If DevE > Massim Then Massim = CSng(DevE)
        Next

        Me.Max = Massim
        Min = Minimo
        ' A TipoElaborazione outside the four cases leaves every result except Max and Min as it
        ' was.
        Select Case TipoElaborazione
            Case EnumTipoElaborazione.ElabStandard
                CalcolaStandard()
            Case EnumTipoElaborazione.ElabLog
                CalcolaLogStandard()
            Case EnumTipoElaborazione.ElabStudent
                CalcolaStudent()
            Case EnumTipoElaborazione.Elab3Sigma
                Calcola3Sigma()
        End Select

    End Sub

    ''' <summary>
    ''' The mean is taken as in the standard case, but the spread comes from
    ''' Class3Sigma.CalcolaSigma applied to the Max and Min set by Calcola and the count N. Variance
    ''' is the square of that spread, and the percentiles and characteristic value follow
    ''' CalcolaStandard. Any TipoPercentile other than Percentile05 takes the upper side.
    ''' </summary>
    Private Sub Calcola3Sigma()
        Dim N As Integer
        Dim MediaE As Double = 0
        Dim I As Integer
        Dim k As New Class3Sigma
        N = UBound(Misure)
        MediaE = 0
        For I = 1 To N
            If DistrTangente Then
                MediaE += System.Math.Tan(Misure(I) * System.Math.PI / 180)
            Else
                MediaE += Misure(I)
            End If
        Next
        Media = MediaE / N
        Devstandard = k.CalcolaSigma(Me.Max, Min, N)
        DevStandardMedia = Devstandard / Math.Sqrt(N)
        If TipoPercentile = EnumPercentile.Percentile05 Then
            ' 1.645 is the one-sided 5% point of the standard normal distribution: subtracted for
            ' the lower percentile, added for the upper.
            Percentile = Media - 1.645 * Devstandard
            PercentileMedia = Media - 1.645 * DevStandardMedia
        Else
            Percentile = Media + 1.645 * Devstandard
            PercentileMedia = Media + 1.645 * DevStandardMedia
        End If
        Varianza = Devstandard ^ 2
        If Not CovManuale Then COV = Devstandard / Media
        Select Case TipoRisultato
            Case EnumTipoRisultato.EPopolazione
                ValoreCaratteristico = Percentile
            Case EnumTipoRisultato.EMedia
                ValoreCaratteristico = PercentileMedia
            Case EnumTipoRisultato.EValoreMedio
                ValoreCaratteristico = Media
        End Select
    End Sub

    ''' <summary>
    ''' Returns through its ByRef arguments. detmedia is the mean of the raw measurements, without
    ''' tangents, while the spread is the stored COV times the Media field, not detmedia. Example:
    ''' COV 0.1, Media 20, N 4 gives 2, 1 and 4. With no measurements it returns at once and leaves
    ''' all four arguments as passed.
    ''' </summary>
    Private Sub GetParameterStatistics(ByRef detmedia As Double, ByRef devstandard_ As Double, ByRef dev1stand As Double, ByRef DevS As Double)
        Dim N As Integer
        Dim MediaE As Double = 0
        Dim I As Integer
        N = UBound(Misure)
        If N <= 0 Then Return
        For I = 1 To N
            MediaE += Misure(I)
        Next
        detmedia = MediaE / N
        devstandard_ = COV * Media


        dev1stand = devstandard_ / Math.Sqrt(N)
        DevS = devstandard_ ^ 2
    End Sub

    ''' <summary>
    ''' Normal statistics on the values or their tangents. Example 10, 12, 14: Media 12, squared
    ''' deviations sum to 8, Varianza 8 / 2 = 4, Devstandard 2, DevStandardMedia 2 / √3 ≈ 1.155. The
    ''' 5% Percentile is 12 - 3.29 = 8.71, PercentileMedia ≈ 10.10 and COV 2 / 12 ≈ 0.167.
    ''' </summary>
    Private Sub CalcolaStandard()
        Dim N As Integer
        Dim MediaE As Double = 0

        Dim I As Integer
        N = UBound(Misure)

        MediaE = 0
        For I = 1 To N
            If DistrTangente Then
                MediaE += System.Math.Tan(Misure(I) * System.Math.PI / 180)
            Else
                MediaE += Misure(I)
            End If
        Next
        Media = MediaE / N

        ' Sample variance over N - 1; Calcola reaches this branch with N of 2 or more.
        If Not CovManuale Then
            MediaE = 0
            For I = 1 To N
                If DistrTangente Then
                    MediaE += (System.Math.Tan(Misure(I) * System.Math.PI / 180) - Media) ^ 2
                Else
                    MediaE += (Misure(I) - Media) ^ 2
                End If
            Next

            Varianza = MediaE / (N - 1)
            Devstandard = Math.Sqrt(Varianza)
            DevStandardMedia = Devstandard / Math.Sqrt(N)
        Else
            ' With manual COV the spread is rebuilt from it, so a negative Media gives a negative
            ' Devstandard.
            Devstandard = COV * Media
            DevStandardMedia = Devstandard / Math.Sqrt(N)
            Varianza = Devstandard ^ 2
        End If

        If TipoPercentile = EnumPercentile.Percentile05 Then
            Percentile = Media - 1.645 * Devstandard
            PercentileMedia = Media - 1.645 * DevStandardMedia
        ElseIf TipoPercentile = EnumPercentile.Percentile95 Then
            Percentile = Media + 1.645 * Devstandard
            PercentileMedia = Media + 1.645 * DevStandardMedia
        End If
        ' A zero Media makes COV infinite or NaN.
        If Not CovManuale Then COV = Devstandard / Media
        Select Case TipoRisultato
            Case EnumTipoRisultato.EPopolazione
                ValoreCaratteristico = Percentile
            Case EnumTipoRisultato.EMedia
                ValoreCaratteristico = PercentileMedia
            Case EnumTipoRisultato.EValoreMedio
                ValoreCaratteristico = Media
        End Select
    End Sub

    ''' <summary>
    ''' Works on tangents whatever DistrTangente says, and returns the percentiles as angles in
    ''' degrees via Atan. Only the lower side is computed, whatever TipoPercentile is. Any
    ''' TipoRisultato other than EPopolazione, EValoreMedio included, takes PercentileMedia.
    ''' </summary>
    Private Sub CalcolaLogNormale()
        Dim N As Integer
        Dim MediaE As Double = 0

        Dim I As Integer
        N = UBound(Misure)

        For I = 1 To N
            MediaE += System.Math.Tan(Misure(I) * System.Math.PI / 180)
        Next
        Media = MediaE / N

        If Not CovManuale Then
            MediaE = 0
            For I = 1 To N
                MediaE += (System.Math.Tan(Misure(I) * System.Math.PI / 180) - Media) ^ 2
            Next

            Varianza = MediaE / (N - 1)
            Devstandard = Math.Sqrt(Varianza)
            DevStandardMedia = Devstandard / Math.Sqrt(N)
        Else
            Devstandard = COV * Media
            DevStandardMedia = Devstandard / Math.Sqrt(N)
            Varianza = Devstandard ^ 2
        End If

        ' Example: Media 0.6, Devstandard 0.05 gives a tangent of 0.51775, which Atan turns into
        ' about 27.37 degrees.
        Percentile = Math.Atan(Media - 1.645 * Devstandard) * 180 / Math.PI
        PercentileMedia = Math.Atan(Media - 1.645 * DevStandardMedia) * 180 / Math.PI
        If Not CovManuale Then COV = Devstandard / Media
        If TipoRisultato = EnumTipoRisultato.EPopolazione Then
            ValoreCaratteristico = Percentile
        Else
            ValoreCaratteristico = PercentileMedia
        End If
    End Sub

    ''' <summary>
    ''' Lognormal statistics: mean and spread are taken on natural logarithms (of the tangents with
    ''' DistrTangente), and the percentiles come back through Exp. Example e, e², e³: logs 1, 2, 3,
    ''' Media 2, Varianza 1, Devstandard 1, 5% Percentile exp(0.355) ≈ 1.43. Media, Devstandard,
    ''' Varianza and COV stay in log scale, so the curve routines take the log of the percentile
    ''' before comparing.
    ''' </summary>
    Private Sub CalcolaLogStandard()
        Dim N As Integer
        Dim MediaE As Double = 0

        Dim I As Integer
        N = UBound(Misure)

        MediaE = 0
        ' Zero gives negative infinity and negative values NaN, which then spread to every result.
        For I = 1 To N
            If DistrTangente Then
                MediaE += Math.Log(System.Math.Tan(Misure(I) * System.Math.PI / 180))
            Else
                MediaE += Math.Log(Misure(I))
            End If
        Next


        Media = MediaE / N

        If Not CovManuale Then
            MediaE = 0
            For I = 1 To N
                If DistrTangente Then
                    MediaE += (System.Math.Log(System.Math.Tan(Misure(I) * System.Math.PI / 180)) - Media) ^ 2
                Else
                    MediaE += (System.Math.Log((Misure(I))) - Media) ^ 2
                End If
            Next

            Varianza = MediaE / (N - 1)
            Devstandard = Math.Sqrt(Varianza)
        Else
            Devstandard = COV * Media
            Varianza = Devstandard ^ 2
        End If

        ' Computed after both branches, so it also holds with manual COV.
        DevStandardMedia = Devstandard / Math.Sqrt(N)
        If TipoPercentile = EnumPercentile.Percentile05 Then
            Percentile = Math.Exp(Media - 1.645 * Devstandard)
            PercentileMedia = Math.Exp(Media - 1.645 * DevStandardMedia)
        ElseIf TipoPercentile = EnumPercentile.Percentile95 Then
            Percentile = Math.Exp(Media + 1.645 * Devstandard)
            PercentileMedia = Math.Exp(Media + 1.645 * DevStandardMedia)
        End If
        ' COV is relative to the mean of the logarithms, so a geometric mean of 1 (log mean 0)
        ' makes it infinite or NaN.
        If Not CovManuale Then COV = Devstandard / Media
        Select Case TipoRisultato
            Case EnumTipoRisultato.EPopolazione
                ValoreCaratteristico = Percentile
            Case EnumTipoRisultato.EMedia
                ValoreCaratteristico = PercentileMedia
            ' Media is the mean of the logarithms: like the percentiles, the mean value is taken
            ' back to the scale of the measurements.
            Case EnumTipoRisultato.EValoreMedio
                ValoreCaratteristico = Math.Exp(Media)
        End Select
    End Sub
    ''' <summary>
    ''' Plot vectors in standard units. Ix moves in steps of 0.008 before each point, so the 1001
    ''' points cover -3.992 to 4.008. Y is the standard normal density times 100 at Ix, so the
    ''' height is the same whatever the spread. X is Media + Ix × spread. Reads only fields set by
    ''' Calcola, so call that first.
    ''' </summary>
    Sub GeneraVettoriStandardizzata(ByRef X() As Double, ByRef Y() As Double, ByRef XMedia() As Double, ByRef YMedia() As Double, ByRef XPercentile() As Double, ByRef YPercentile() As Double, ByRef XMis() As Double, ByRef YMis() As Double)
        Dim InizialeX, FinaleX, StepX As Single

        Dim Npuntixarr As Integer = 1000
        InizialeX = 0
        FinaleX = 0
        ReDim X(Npuntixarr)
        ReDim Y(Npuntixarr)
        Dim Ix As Single, I As Integer

        Ix = -4
        StepX = CSng(8 / Npuntixarr)

        For I = 0 To Npuntixarr
            Ix += StepX
            Y(I) = 1 / Math.Sqrt(2 * Math.PI) * Math.Exp(-0.5 * Ix ^ 2) * 100 ' Y
            X(I) = Devstandard * Ix + Media ' X
        Next I

        ' Curve of the mean: same heights, narrower X span from DevStandardMedia.
        ReDim XMedia(Npuntixarr)
        ReDim YMedia(Npuntixarr)
        StepX = (FinaleX - InizialeX) / Npuntixarr

        Ix = -4
        StepX = CSng(8 / Npuntixarr)

        For I = 0 To Npuntixarr
            Ix += StepX
            YMedia(I) = 1 / Math.Sqrt(2 * Math.PI) * Math.Exp(-0.5 * Ix ^ 2) * 100 ' Y
            XMedia(I) = Ix * DevStandardMedia + Media
        Next

        ReDim XPercentile(Npuntixarr)
        ReDim YPercentile(Npuntixarr)
        Ix = -4
        StepX = CSng(8 / Npuntixarr)

        Dim RPX, COVX As Double
        ' The percentile curve uses the spread and percentile that match TipoRisultato.
        If TipoRisultato = EnumTipoRisultato.EPopolazione Then
            RPX = Percentile : COVX = Devstandard
        Else
            RPX = PercentileMedia : COVX = DevStandardMedia
        End If

        ' Under ElabLog the percentile came back through Exp while Media is a logarithm, so the
        ' cut-off is moved back to log scale.
        If TipoElaborazione = EnumTipoElaborazione.ElabLog Then RPX = Math.Log(RPX)

        For I = 0 To Npuntixarr
            Ix = Ix + StepX
            YPercentile(I) = 1 / Math.Sqrt(2 * Math.PI) * Math.Exp(-0.5 * Ix ^ 2) * 100 ' Y
            XPercentile(I) = COVX * Ix + Media ' X
            ' The first point past the percentile is pulled onto it, its height recomputed and the
            ' arrays cut to I + 1 points, so the filled curve ends exactly at RPX. Example Media
            ' 12, spread 2, RPX 8.71: the cut falls at Ix = -1.645. If no point passes RPX, all
            ' 1001 points stay.
            If XPercentile(I) > RPX Then
                XPercentile(I) = RPX

                Ix = CSng((XPercentile(I) - Media) / COVX)
                ReDim Preserve XPercentile(I)
                ReDim Preserve YPercentile(I)
                YPercentile(I) = 1 / Math.Sqrt(2 * Math.PI) * Math.Exp(-0.5 * Ix ^ 2) * 100 ' Y
                Exit For

            End If
        Next I

        Dim psx As Single
        ' With no measurements the bound is -1, which makes zero-length arrays.
        ReDim XMis(UBound(Misure) - 1)
        ReDim YMis(UBound(Misure) - 1)

        For I = 1 To UBound(Misure)
            ' Same transform as in Calcola, except that under ElabLog with DistrTangente this
            ' takes the logarithm of the tangent.
            If TipoElaborazione = EnumTipoElaborazione.ElabLog Then
                psx = CSng(Math.Log(Misure(I)))
                If Me.DistrTangente Then psx = CSng(Math.Log(Math.Tan(Misure(I) * Math.PI / 180)))
            Else
                If Me.DistrTangente Then
                    psx = CSng(Math.Tan(Misure(I) * Math.PI / 180))
                Else
                    psx = Misure(I)
                End If
            End If
            ' Standardising and mapping back returns psx up to Single rounding, so each marker
            ' sits on the curve at its measured position. A zero Devstandard makes Ix NaN or
            ' infinite.
            Ix = CSng((psx - Media) / Devstandard)
            YMis(I - 1) = 1 / Math.Sqrt(2 * Math.PI) * Math.Exp(-0.5 * Ix ^ 2) * 100 ' Y
            XMis(I - 1) = Ix * Devstandard + Media

        Next I
    End Sub

    ''' <summary>
    ''' Returns only the curve of the mean, in the same form as XMedia: 1001 points with Ix from
    ''' -3.992 to 4.008, X = Media + Ix × DevStandardMedia and Y the standard normal density times
    ''' 100. The returned values come only from the Ix sweep; VX, A1 and A2 do not reach X or Y.
    ''' </summary>
    Sub GeneraVettoriStandardizzataMedia(ByRef X() As Double, ByRef Y() As Double)
        Dim InizialeX As Single = 0, FinaleX As Single
        Dim Npuntixarr As Integer = 1000
        ReDim X(Npuntixarr)
        ReDim Y(Npuntixarr)

        ' Peak of the normal density with spread DevStandardMedia; the next lines solve for where
        ' it falls to 0.01.
        Dim YP As Single = CSng(1 / Math.Sqrt(2 * Math.PI * Me.DevStandardMedia ^ 2))
        FinaleX = CSng(-2 * Me.DevStandardMedia ^ 2 * Math.Log(0.01 / YP))
        InizialeX = CSng(Media - Math.Sqrt(FinaleX))
        FinaleX = CSng(Media + Math.Sqrt(FinaleX))

        Dim VX As Single
        Dim Ix As Single, I As Integer
        Dim StepX As Single, StepIx As Single
        Dim Npuntitot As Integer = Npuntixarr
        Dim A1 As Single, A2 As Single

        StepX = (FinaleX - InizialeX) / Npuntixarr
        VX = InizialeX - StepX
        Ix = -4
        StepIx = CSng(8 / Npuntixarr)
        I = 0
        Do While I <= Npuntitot
            VX = VX + StepX
            Ix = Ix + StepIx
            A1 = CSng((VX - Media) ^ 2)
            A2 = CSng(2 * Me.DevStandardMedia ^ 2)
            Y(I) = 1 / Math.Sqrt(2 * Math.PI) * Math.Exp(-0.5 * Ix ^ 2) * 100 ' Y
            X(I) = Ix * DevStandardMedia + Media
            I = I + 1
        Loop
    End Sub


    ''' <summary>
    ''' Student version: mean and sample spread as in CalcolaStandard, then the spread is scaled by
    ''' √(N/(N-1)). The percentiles are Media + T × spread, with T from ClassStudent.Get_t for N - 1
    ''' degrees of freedom.
    ''' </summary>
    Private Sub CalcolaStudent()
        Dim N As Integer
        Dim MediaE As Double = 0

        Dim I As Integer
        N = UBound(Misure)

        Dim GradoLib As Integer = N - 1
        Dim Stud As New ClassStudent
        Dim T As Double
        T = Stud.Get_t(GradoLib)
        ' Flipping the sign puts the 95% percentile on the opposite side of the mean from the 5%
        ' one; the signed T is kept in TStudent.
        If TipoPercentile <> EnumPercentile.Percentile05 Then T = -T

        MediaE = 0
        For I = 1 To N
            If DistrTangente Then
                MediaE += Math.Tan(Misure(I) * Math.PI / 180)
            Else
                MediaE += Misure(I)
            End If
        Next
        Media = MediaE / N

        If Not CovManuale Then
            MediaE = 0
            For I = 1 To N
                If DistrTangente Then
                    MediaE += (Math.Tan(Misure(I) * Math.PI / 180) - Media) ^ 2
                Else
                    MediaE += (Misure(I) - Media) ^ 2
                End If
            Next

            Varianza = MediaE / (N - 1)
            Devstandard = Math.Sqrt(Varianza)
        Else
            ' Manual COV sets only Devstandard here; Varianza keeps its previous value.
            Devstandard = COV * Media
        End If

        ' Example 10, 12, 14: Devstandard 2 becomes 2 × √1.5 ≈ 2.449 and DevStandardMedia ≈ 1.414,
        ' while Varianza stays the unscaled 4. The spread from manual COV is scaled as well.
        If N > 1 Then Devstandard = Math.Sqrt(N / (N - 1)) * Devstandard
        DevStandardMedia = Devstandard / Math.Sqrt(N)
        ' Taken from the scaled spread, so it is √(N/(N-1)) times the CalcolaStandard value.
        If Not CovManuale Then COV = Devstandard / Media

        Percentile = Media + T * Devstandard
        PercentileMedia = Media + T * DevStandardMedia
        Select Case TipoRisultato
            Case EnumTipoRisultato.EPopolazione
                ValoreCaratteristico = Percentile
            Case EnumTipoRisultato.EMedia
                ValoreCaratteristico = PercentileMedia
            Case EnumTipoRisultato.EValoreMedio
                ValoreCaratteristico = Media
        End Select
        TStudent = T
    End Sub


    ''' <summary>
    ''' Plot vectors for the Student curve. Heights come from the t density with GradoLibTm1 = N - 1
    ''' degrees of freedom, raised to at least 1, times 100. X maps Ix to Media + Ix × spread.
    ''' </summary>
    Sub GeneraVettoriStudent(ByRef X() As Double, ByRef Y() As Double, ByRef XMedia() As Double, ByRef YMedia() As Double, ByRef XPercentile() As Double, ByRef YPercentile() As Double, ByRef XMis() As Double, ByRef YMis() As Double)
        Dim InizialeX, FinaleX, StepX As Single

        Dim Npuntixarr As Integer = 1000
        InizialeX = -5
        FinaleX = 5

        ReDim X(Npuntixarr)
        ReDim Y(Npuntixarr)
        Dim Ix As Single, I As Integer
        StepX = (FinaleX - InizialeX) / Npuntixarr
        ' Step is 0.01. The first two loops set the point before advancing Ix, so they run from
        ' -5.01 to 4.99; the percentile loop advances first and runs from -5 to 5.
        Ix = InizialeX - StepX
        Dim Term As Double
        Dim k As New ClassStudent
        Dim GradoLibTm1 As Integer

        GradoLibTm1 = UBound(Misure) - 1
        If GradoLibTm1 <= 0 Then GradoLibTm1 = 1
        ' Term with the Gamma ratio has the form of the t density's normalising factor Γ((ν+1)/2)
        ' / (√(νπ) Γ(ν/2)).
        Term = 1 / Math.Sqrt(Math.PI * GradoLibTm1)
        Term = Term * k.Gamma((GradoLibTm1 + 1) / 2) / k.Gamma(GradoLibTm1 / 2)

        For I = 0 To Npuntixarr
            X(I) = Media + Ix * Devstandard
            Y(I) = Term * ((1 + Ix * Ix / GradoLibTm1) ^ (-((GradoLibTm1 + 1) / 2))) * 100
            Ix = Ix + StepX
        Next

        Ix = InizialeX - StepX
        ReDim XMedia(Npuntixarr)
        ReDim YMedia(Npuntixarr)
        For I = 0 To Npuntixarr
            XMedia(I) = Media + Ix * DevStandardMedia
            YMedia(I) = Term * ((1 + Ix * Ix / GradoLibTm1) ^ (-((GradoLibTm1 + 1) / 2))) * 100
            Ix = Ix + StepX
        Next

        ReDim XPercentile(Npuntixarr)
        ReDim YPercentile(Npuntixarr)

        ' This local COV holds a spread and hides the COV field inside this routine.
        Dim PercX, COV As Double
        If TipoRisultato = EnumTipoRisultato.EPopolazione Then
            PercX = Me.Percentile : COV = Me.Devstandard
        Else
            PercX = Me.PercentileMedia : COV = Me.DevStandardMedia
        End If
        Ix = InizialeX - StepX

        For I = 0 To Npuntixarr
            Ix = Ix + StepX
            XPercentile(I) = Media + Ix * COV
            YPercentile(I) = Term * ((1 + Ix * Ix / GradoLibTm1) ^ (-((GradoLibTm1 + 1) / 2))) * 100
            ' As in the normal routine, the first point past PercX is moved onto it and the arrays
            ' are cut there; no log conversion is applied here.
            If XPercentile(I) > PercX Then
                Ix = CSng((PercX - Media) / COV)
                XPercentile(I) = Media + Ix * COV
                YPercentile(I) = Term * ((1 + Ix * Ix / GradoLibTm1) ^ (-((GradoLibTm1 + 1) / 2))) * 100
                ReDim Preserve XPercentile(I)
                ReDim Preserve YPercentile(I)
                Exit For
            End If
        Next I

        ReDim XMis(UBound(Misure) - 1)
        ReDim YMis(UBound(Misure) - 1)

        For I = 1 To UBound(Misure)

            ' Standardise and map back, so XMis holds the value or its tangent, never a logarithm.
            Ix = CSng((Misure(I) - Media) / Devstandard)
            If DistrTangente Then Ix = CSng((Math.Tan(Misure(I) * Math.PI / 180) - Media) / Devstandard)
            YMis(I - 1) = Term * ((1 + Ix * Ix / GradoLibTm1) ^ (-((GradoLibTm1 + 1) / 2))) * 100
            XMis(I - 1) = Media + Ix * Devstandard
        Next I
    End Sub

    ''' <summary>
    ''' Plots the actual density rather than standard units. For standard, 3-sigma and log analyses
    ''' it builds a normal curve with mean Media and spread DevStd (population or mean, by
    ''' TipoRisultato), measurement markers, and a curve cut at the percentile. For Student only X
    ''' and Y are built, and the other four arrays are left as passed.
    ''' </summary>
    Sub GeneraDistrubuzionePopolazione(ByRef X() As Double, ByRef Y() As Double, ByRef XMis() As Double, ByRef YMis() As Double, ByRef XPercentile() As Double, ByRef YPercentile() As Double)
        Dim InizialeX As Single = 0, FinaleX As Single, StepX As Single
        Dim yp As Single, Npuntixarr As Integer, I As Integer, Ix As Single
        Dim Argomento As Single, EsponenteExp As Single

        Dim DevStd As Double, X_ As Double
        If TipoRisultato = EnumTipoRisultato.EPopolazione Then
            DevStd = Devstandard
        Else
            DevStd = DevStandardMedia
        End If

        If TipoRisultato = EnumTipoRisultato.EPopolazione Then
            X_ = Percentile
        Else
            X_ = PercentileMedia
        End If

        ' Percentile is on the measurement scale under ElabLog, while Media is a logarithm, hence
        ' the conversion.
        If TipoElaborazione = EnumTipoElaborazione.ElabLog Then X_ = Math.Log(X_)

        If TipoElaborazione = EnumTipoElaborazione.ElabStandard Or TipoElaborazione = EnumTipoElaborazione.Elab3Sigma Or TipoElaborazione = EnumTipoElaborazione.ElabLog Then
            Npuntixarr = 1000
            ReDim X(Npuntixarr)
            ReDim Y(Npuntixarr)

            ' yp is the peak height. Solving yp·exp(-(x-Media)²/(2s²)) = 0.001 gives the
            ' half-width √(-2s²·ln(0.001/yp)); for s = 2, yp ≈ 0.1995 and X spans Media ± 6.51. At
            ' s of about 399 or more, yp ≤ 0.001 and the span becomes zero or NaN.
            yp = CSng(1 / Math.Sqrt(2 * Math.PI * DevStd ^ 2))
            FinaleX = CSng(-2 * DevStd ^ 2 * Math.Log(0.001 / yp))
            InizialeX = CSng(Media - Math.Sqrt(FinaleX))
            FinaleX = CSng(Media + Math.Sqrt(FinaleX))

            StepX = (FinaleX - InizialeX) / Npuntixarr

            ' Advancing before each point makes the 1001 X values run from InizialeX to FinaleX
            ' inclusive.
            Ix = InizialeX - StepX
            For I = 0 To Npuntixarr
                Ix += StepX
                Argomento = CSng((Ix - Media) ^ 2)
                EsponenteExp = CSng(2 * DevStd ^ 2)
                Y(I) = yp * Math.Exp(-(Argomento) / (EsponenteExp))
                X(I) = Ix
            Next

            ReDim XMis(UBound(Misure) - 1)
            ReDim YMis(UBound(Misure) - 1)

            ' Markers at the measured values, their tangents, or under ElabLog their logarithms,
            ' with heights from the same density.
            For I = 1 To UBound(Misure)
                If TipoElaborazione = EnumTipoElaborazione.ElabLog Then
                    XMis(I - 1) = Math.Log(Misure(I))
                    If DistrTangente Then XMis(I - 1) = Math.Log(Math.Tan(Misure(I) * Math.PI / 180))
                    Argomento = CSng((XMis(I - 1) - Media) ^ 2)
                    EsponenteExp = CSng(2 * DevStd ^ 2)
                    YMis(I - 1) = yp * Math.Exp(-(Argomento) / (EsponenteExp))
                Else
                    XMis(I - 1) = Misure(I)
                    If DistrTangente Then XMis(I - 1) = Math.Tan(Misure(I) * Math.PI / 180)
                    Argomento = CSng((XMis(I - 1) - Media) ^ 2)
                    EsponenteExp = CSng(2 * DevStd ^ 2)
                    YMis(I - 1) = yp * Math.Exp(-(Argomento) / (EsponenteExp))
                End If
            Next

            ReDim XPercentile(Npuntixarr)
            ReDim YPercentile(Npuntixarr)
            Ix = InizialeX - StepX
            For I = 0 To Npuntixarr
                Ix += StepX
                Argomento = CSng((Ix - Media) ^ 2)
                EsponenteExp = CSng(2 * DevStd ^ 2)
                YPercentile(I) = yp * Math.Exp(-(Argomento) / (EsponenteExp))
                XPercentile(I) = Ix
                ' Cut at X_ as in the other curve routines; if InizialeX already lies above X_,
                ' the arrays keep a single point.
                If XPercentile(I) > X_ Then
                    XPercentile(I) = X_
                    Argomento = CSng((XPercentile(I) - Media) ^ 2)
                    EsponenteExp = CSng(2 * DevStd ^ 2)
                    YPercentile(I) = yp * Math.Exp(-(Argomento) / (EsponenteExp))
                    ReDim Preserve XPercentile(I)
                    ReDim Preserve YPercentile(I)
                    Exit For
                End If
            Next
            Exit Sub

        End If

        ' t density with N - 1 degrees of freedom over -5.01 to 4.99 standard units, always mapped
        ' with Devstandard. The count is not raised here, so one measurement gives 0 and the
        ' divisions by it yield infinite or NaN values.
        If TipoElaborazione = EnumTipoElaborazione.ElabStudent Then
            Dim Npuntitot As Integer = 1000
            Dim extrLeft, extrRight, step1 As Single
            extrLeft = -5 : extrRight = 5

            ReDim X(Npuntitot)
            ReDim Y(Npuntitot)
            Dim VX As Single, I1 As Integer
            Dim Term As Double
            Dim k As New ClassStudent
            Dim GradoLibTm1 As Integer
            Dim FrazioneForma As Double

            GradoLibTm1 = UBound(Misure) - 1
            FrazioneForma = (1 / Math.Sqrt(Math.PI * GradoLibTm1))
            Term = FrazioneForma * k.Gamma((GradoLibTm1 + 1) / 2) / k.Gamma(GradoLibTm1 / 2)

            step1 = (extrRight - extrLeft) / Npuntitot
            VX = extrLeft - step1

            For I1 = 0 To Npuntitot
                X(I1) = Media + (VX * Devstandard)
                Y(I1) = Term * ((1 + VX * VX / GradoLibTm1) ^ (-((GradoLibTm1 + 1) / 2))) * 100
                VX += step1
            Next

        End If
    End Sub


#End Region

#Region "Property per i Grafici"

    ''' <summary>
    ''' Raw extremes of the measurements, unlike Max and Min, which Calcola keeps in the analysed
    ''' scale.
    ''' </summary>
    Friend ReadOnly Property MassimoMisure() As Double
        Get
            Return Massimo(True)
        End Get
    End Property
    Friend ReadOnly Property MinimoMisure() As Double
        Get
            Return Massimo(False)
        End Get
    End Property
    ''' <summary>
    ''' True searches the maximum and False the minimum, starting from Misure(1). With no array or
    ''' no measurements, Return Nothing yields 0 for a Double.
    ''' </summary>
    Private Function Massimo(ByVal M As Boolean) As Double
        If Me.Misure Is Nothing OrElse UBound(Misure) = 0 Then
            Return Nothing
        Else
            Dim Massim As Single = Misure(1)
            Dim I As Integer
            For I = 2 To UBound(Misure)
                If M = True Then
                    If Misure(I) > Massim Then
                        Massim = Misure(I)
                    End If
                Else
                    If Misure(I) < Massim Then
                        Massim = Misure(I)
                    End If
                End If
            Next
            Return Massim
        End If
    End Function

#End Region

#Region "Routine Private"

    ''' <summary>
    ''' Fills a nine-row summary: translated labels in column 0 and values in column 1. Rows 0 to 8
    ''' hold max, min, mean, standard deviation, deviation of the mean, variance, percentile,
    ''' percentile of the mean and COV. Labels of rows 6 and 7 follow TipoPercentile. Column 1 takes
    ''' the same number format as ToGrid.
    ''' </summary>
    Sub ReportToGrid(ByVal Gr As C1.Win.FlexGrid.C1FlexGrid)
        Dim NumCifre As String = "0.00"

        If ClassOpzioniProgetto.Istanza.CifreDecimali > 0 Then
            For j As Int32 = ClassOpzioniProgetto.Istanza.CifreDecimali To 1 Step -1
                NumCifre = NumCifre & "0"
            Next

        Else
            NumCifre = "0"
        End If

        With Gr
            .Item(0, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5078, "")
            .Item(1, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5079, "")
            .Item(2, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5080, "")
            .Item(3, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5081, "")
            .Item(4, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5082, "")
            .Item(5, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5083, "")
            If TipoPercentile = EnumPercentile.Percentile05 Then
                .Item(6, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5059, "")
                .Item(7, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5084, "")
            ElseIf TipoPercentile = EnumPercentile.Percentile95 Then
                .Item(6, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5063, "")
                .Item(7, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5085, "")
            End If

            .Item(8, 0) = Geostru.Translation.ClassTranslate.Translate().Lr(5086, "")

            .Cols(1).Format = NumCifre

        End With

        With Gr
            ' With tangents only the two percentiles go back to degrees via Atan (0.5 becomes
            ' about 26.57). Mean, spreads, variance and COV stay in tangent scale, and max and min
            ' are the raw angles.
            If Me.DistrTangente Then
                .Item(0, 1) = MassimoMisure
                .Item(1, 1) = MinimoMisure
                .Item(8, 1) = COV
                .Item(5, 1) = Varianza
                .Item(3, 1) = Devstandard
                .Item(7, 1) = Math.Atan(PercentileMedia) * 180 / Math.PI
                .Item(6, 1) = Math.Atan(Percentile) * 180 / Math.PI
                .Item(4, 1) = DevStandardMedia
                .Item(2, 1) = Media
            Else
                .Item(0, 1) = MassimoMisure
                .Item(3, 1) = Devstandard
                .Item(2, 1) = Media
                .Item(5, 1) = Varianza
                .Item(4, 1) = DevStandardMedia
                .Item(7, 1) = PercentileMedia
                .Item(1, 1) = MinimoMisure
                .Item(6, 1) = Percentile
                .Item(8, 1) = COV
            End If
        End With
    End Sub

#End Region

#Region "Get Memory Data"

    ''' <summary>
    ''' Translated label for the analysis type; values outside the four cases give an empty string.
    ''' </summary>
    Function GetTipoElaborazioneName() As String
        Select Case TipoElaborazione
            Case EnumTipoElaborazione.ElabStandard
                Return Geostru.Translation.ClassTranslate.Translate().Lr(5087, "")
            Case EnumTipoElaborazione.ElabStudent
                Return Geostru.Translation.ClassTranslate.Translate().Lr(5088, "")
            Case EnumTipoElaborazione.Elab3Sigma
                Return Geostru.Translation.ClassTranslate.Translate().Lr(5057, "")
            Case EnumTipoElaborazione.ElabLog
                Return Geostru.Translation.ClassTranslate.Translate().Lr(5089, "")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Only population and mean have labels; EValoreMedio falls to the empty string.
    ''' </summary>
    Function GetTipoRisultatoName() As String
        Select Case TipoRisultato
            Case EnumTipoRisultato.EPopolazione
                Return Geostru.Translation.ClassTranslate.Translate().Lr(5091, "")
            Case EnumTipoRisultato.EMedia
                Return Geostru.Translation.ClassTranslate.Translate().Lr(5090, "")
            Case Else
                Return ""
        End Select
    End Function


#End Region

#Region "XML"

    ''' <summary>
    ''' Reads a Coeff element as XMLExport writes it, child by child in any order, ignoring unknown
    ''' children. Results are taken as stored, not recalculated. TipoPercentile, Stampa, Selected,
    ''' Imm and IDStratiRiepilogo have no element and keep their current values.
    ''' </summary>
    Sub XMLImport(ByRef Node As Xml.XmlNode)
        Dim XN As Xml.XmlNode
        For Each XN In Node.ChildNodes
            Dim NodeName As String, I As Integer
            NodeName = XN.Name
            Select Case NodeName
                Case "Symbol"
                    ' Each built-in symbol is compared in turn and the first match sets Type; any
                    ' other text makes a custom parameter with that symbol.
                    Select Case XN.InnerText
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.AngoloAttritoPicco)
                            Type = ClassEnumType.EnumNomeParametro.AngoloAttritoPicco
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.CoesioneDrenata)
                            Type = ClassEnumType.EnumNomeParametro.CoesioneDrenata
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.CoesioneNonDrenata)
                            Type = ClassEnumType.EnumNomeParametro.CoesioneNonDrenata
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.DensitaRelativa)
                            Type = ClassEnumType.EnumNomeParametro.DensitaRelativa
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.IndiceConsistenza)
                            Type = ClassEnumType.EnumNomeParametro.IndiceConsistenza
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.ModCompressEdometrica)
                            Type = ClassEnumType.EnumNomeParametro.ModCompressEdometrica
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.ModuloTaglio)
                            Type = ClassEnumType.EnumNomeParametro.ModuloTaglio
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.ModuloYoung)
                            Type = ClassEnumType.EnumNomeParametro.ModuloYoung
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.NSPT)
                            Type = ClassEnumType.EnumNomeParametro.NSPT
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.PesoVolumeNaturale)
                            Type = ClassEnumType.EnumNomeParametro.PesoVolumeNaturale
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.PesoVolumeSaturo)
                            Type = ClassEnumType.EnumNomeParametro.PesoVolumeSaturo
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.PocketPenetrometer)
                            Type = ClassEnumType.EnumNomeParametro.PocketPenetrometer
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.PoissonRatio)
                            Type = ClassEnumType.EnumNomeParametro.PoissonRatio
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.ResistenaCompressioneUniassiale)
                            Type = ClassEnumType.EnumNomeParametro.ResistenaCompressioneUniassiale
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.ResistenzaPuntaStatico)
                            Type = ClassEnumType.EnumNomeParametro.ResistenzaPuntaStatico
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.UmiditaNaturale)
                            Type = ClassEnumType.EnumNomeParametro.UmiditaNaturale
                        Case ClassEnumType.GetSymbol(ClassEnumType.EnumNomeParametro.VelocitaOndeTaglio)
                            Type = ClassEnumType.EnumNomeParametro.VelocitaOndeTaglio
                        Case Else
                            Type = ClassEnumType.EnumNomeParametro.ZPersonalizzato
                            SymbolPers = XN.InnerText
                    End Select
                Case "Name"
                    Dim AttN As Xml.XmlAttribute
                    ' The first Name element holds the name. Export writes the CovValue and
                    ' TangentDistr attributes on the second, which has no text.
                    If XN.InnerText.Length > 0 Then NamePers = XN.InnerText
                    For Each AttN In XN.Attributes
                        Select Case AttN.Name
                            Case "CovValue"
                                ' CType from String to Boolean accepts the "True"/"False" written
                                ' by ToString and throws on text that is neither a Boolean nor a
                                ' number.
                                CovManuale = CType(AttN.InnerText, Boolean)
                            Case "TangentDistr"
                                DistrTangente = CType(AttN.InnerText, Boolean)
                        End Select
                    Next

                Case "UM"
                    UnitaMisPers = XN.InnerText
                Case "TypeElab"
                    ' Enum values travel as numbers: CStr writes them and CType reads them back
                    ' through the number; non-numeric text throws.
                    TipoElaborazione = CType(XN.InnerText, ClassParametroGeotecnico.EnumTipoElaborazione)
                Case "TypeRis"
                    TipoRisultato = CType(XN.InnerText, ClassParametroGeotecnico.EnumTipoRisultato)
                Case "Measures"
                    ' Rebuilt 1-based from every child in document order, whatever the children
                    ' are named.
                    ReDim Misure(0)
                    I = 0

                    Dim Xxx As Xml.XmlNode
                    For Each Xxx In XN.ChildNodes
                        I += 1
                        ReDim Preserve Misure(I)
                        Misure(I) = CSng(ClassPub.Valr(Xxx.InnerText))
                    Next
                Case "Results"
                    Dim X As Xml.XmlNode
                    For Each X In XN.ChildNodes
                        Select Case X.Name

                            Case "VL"
                                Min = ClassPub.Valr(X.InnerText)
                            Case "VM"
                                Max = ClassPub.Valr(X.InnerText)
                            Case "Mean"
                                Media = ClassPub.Valr(X.InnerText)
                            Case "Standard"
                                Devstandard = ClassPub.Valr(X.InnerText)
                            Case "PercentileStandard"
                                DevStandardMedia = ClassPub.Valr(X.InnerText)
                            Case "Percentile"
                                Percentile = ClassPub.Valr(X.InnerText)
                            Case "PercentileMedia"
                                PercentileMedia = ClassPub.Valr(X.InnerText)
                            Case "Variance"
                                Varianza = ClassPub.Valr(X.InnerText)
                            Case "COV"
                                COV = ClassPub.Valr(X.InnerText)
                            Case "CharacteristicValue"
                                ValoreCaratteristico = ClassPub.Valr(X.InnerText)
                        End Select
                    Next

            End Select
        Next

        ' A fresh ID is drawn after reading, so the ID in memory never comes from the file.
        ID = CLng(Module_Main.Progetto.NextID())
    End Sub

    ''' <summary>
    ''' Appends one Coeff element under Parent holding names, type codes, the CovValue and
    ''' TangentDistr flags on a second Name element, the measurements and the results, matching the
    ''' cases XMLImport reads.
    ''' </summary>
    Sub XMLExport(ByRef Doc As Xml.XmlDocument, ByRef Parent As Xml.XmlElement)
        Dim X As Xml.XmlElement

        Dim Node As Xml.XmlElement = Doc.CreateElement("Coeff")

        Dim Att As Xml.XmlAttribute

        X = Doc.CreateElement("Name")
        ' Property getters write the built-in name, unit and symbol for standard types; XMLImport
        ' recognises the type again from the symbol.
        X.InnerText = Me.Name
        Node.AppendChild(X)

        X = Doc.CreateElement("UM")
        X.InnerText = Me.UnitMeasure
        Node.AppendChild(X)

        X = Doc.CreateElement("Symbol")
        X.InnerText = Me.Symbol
        Node.AppendChild(X)

        Dim Child As Xml.XmlElement = Doc.CreateElement("TypeElab")
        Child.InnerText = CStr(Me.TipoElaborazione)
        Node.AppendChild(Child)

        Child = Doc.CreateElement("Name")

        Att = Doc.CreateAttribute("CovValue")
        Att.InnerText = Me.CovManuale.ToString
        Child.Attributes.Append(Att)

        Att = Doc.CreateAttribute("TangentDistr")
        Att.InnerText = Me.DistrTangente.ToString
        Child.Attributes.Append(Att)

        Node.AppendChild(Child)

        Child = Doc.CreateElement("TypeRis")
        Child.InnerText = CStr(Me.TipoRisultato)
        Node.AppendChild(Child)

        Child = Doc.CreateElement("Measures")

        Dim XH As Xml.XmlElement

        Dim I As Integer
        ' One template element is cloned per measurement; CStr formats with the current culture.
        XH = Doc.CreateElement("measure")
        For I = 1 To UBound(Misure)

            X = CType(XH.Clone, Xml.XmlElement)
            X.InnerText = CStr(Misure(I))
            Child.AppendChild(X)
        Next

        Node.AppendChild(Child)

        Child = Doc.CreateElement("Results")

        X = Doc.CreateElement("VL")
        X.InnerText = CStr(Me.Min)
        Child.AppendChild(X)

        X = Doc.CreateElement("VM")
        X.InnerText = CStr(Me.Max)
        Child.AppendChild(X)

        X = Doc.CreateElement("Mean")
        X.InnerText = CStr(Me.Media)
        Child.AppendChild(X)

        X = Doc.CreateElement("Variance")
        X.InnerText = CStr(Me.Varianza)
        Child.AppendChild(X)

        X = Doc.CreateElement("Standard")
        X.InnerText = CStr(Me.Devstandard)
        Child.AppendChild(X)

        X = Doc.CreateElement("PercentileStandard")
        X.InnerText = CStr(Me.DevStandardMedia)
        Child.AppendChild(X)

        X = Doc.CreateElement("Percentile")
        X.InnerText = CStr(Me.Percentile)
        Child.AppendChild(X)

        X = Doc.CreateElement("PercentileMedia")
        X.InnerText = CStr(Me.PercentileMedia)
        Child.AppendChild(X)

        X = Doc.CreateElement("COV")
        X.InnerText = CStr(Me.COV)
        Child.AppendChild(X)

        X = Doc.CreateElement("CharacteristicValue")
        ' Zero, negative and NaN characteristic values are all written as 0.
        If Me.ValoreCaratteristico > 0 Then
            X.InnerText = CStr(Me.ValoreCaratteristico)
        Else
            X.InnerText = CStr(0)
        End If
        Child.AppendChild(X)

        Node.AppendChild(Child)

        Parent.AppendChild(Node)
    End Sub
#End Region

End Class
