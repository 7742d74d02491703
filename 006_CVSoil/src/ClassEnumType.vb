' Translates three enumerations into display text and back. GetSymbol and GetUnitMeasure return
' fixed HTML fragments with entities and sub/sup tags, so they render correctly only where HTML is
' interpreted. GetName and GetTipoProvaName get localized text from ClassTranslate.Translate.Lr,
' passing a numeric key and an Italian default text. GetEnumTipoProvaByName reverses
' GetTipoProvaName by recomputing each name, and GetEnumCatSuoloByName reverses GetCatSuoloName.
' Both reverse lookups end at value 0 of their enum when nothing matches.
Imports Geostru.Translation
Public Class ClassEnumType

    ''' <summary>
    ''' Returns the short symbol as an HTML fragment; for example, AngoloAttritoPicco gives
    ''' &amp;phi;' with a subscript p. ZPersonalizzato and any value outside the enum both give an
    ''' empty string, so a caller cannot tell a member with no symbol from an unknown value.
    ''' </summary>
    Public Shared Function GetSymbol(typePar As EnumNomeParametro) As String
        Select Case typePar
            Case EnumNomeParametro.AngoloAttritoPicco
                Return "&phi;'<sub>p</sub>"
            Case EnumNomeParametro.CoesioneDrenata
                Return "C'<sub>D</sub>"
            Case EnumNomeParametro.CoesioneNonDrenata
                Return "C<sub>U</sub>"
            Case EnumNomeParametro.DensitaRelativa
                Return "D<sub>R</sub>"
            Case EnumNomeParametro.IndiceConsistenza
                Return "I<sub>C</sub>"
            Case EnumNomeParametro.ModCompressEdometrica
                Return "M<sub>o</sub>"
            Case EnumNomeParametro.ModuloYoung
                Return "E<sub>Y</sub>"
            Case EnumNomeParametro.NSPT
                Return "N<sub>spt</sub>"
            Case EnumNomeParametro.PesoVolumeNaturale
                Return "&gamma;<sub>n</sub>"
            Case EnumNomeParametro.PocketPenetrometer
                Return "P<sub>p</sub>"
            Case EnumNomeParametro.ResistenzaPuntaStatico
                Return "R<sub>pd</sub>"
            Case EnumNomeParametro.UmiditaNaturale
                Return "W<sub>n</sub>"
            Case EnumNomeParametro.VelocitaOndeTaglio
                Return "Vs"
            Case EnumNomeParametro.PesoVolumeSaturo
                Return "&gamma;<sub>s</sub>"
            Case EnumNomeParametro.ModuloTaglio
                Return "G"
            Case EnumNomeParametro.ResistenaCompressioneUniassiale
                Return "q<sub>u</sub>"
            Case EnumNomeParametro.ZPersonalizzato
                Return ""
            Case EnumNomeParametro.PoissonRatio
                Return "&nu;"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the unit for each parameter, again as HTML where needed: the volume weights use a
    ''' sup tag for the cube. The argument is declared ByRef but is only read, so the caller's
    ''' variable keeps its value. NSPT carries the count label Strk, and DensitaRelativa,
    ''' IndiceConsistenza and UmiditaNaturale use %.
    ''' </summary>
    Public Shared Function GetUnitMeasure(ByRef typePar As EnumNomeParametro) As String
        Select Case typePar
            Case EnumNomeParametro.AngoloAttritoPicco
                Return "°"
            Case EnumNomeParametro.CoesioneDrenata
                Return "kPa"
            Case EnumNomeParametro.CoesioneNonDrenata
                Return "kPa"
            Case EnumNomeParametro.DensitaRelativa
                Return "%"
            Case EnumNomeParametro.IndiceConsistenza
                Return "%"
            Case EnumNomeParametro.ModCompressEdometrica
                Return "kPa"
            Case EnumNomeParametro.ModuloYoung
                Return "kPa"
            Case EnumNomeParametro.NSPT
                Return "Strk"
            Case EnumNomeParametro.PesoVolumeNaturale
                Return "KN/m<sup>3</sup>"
            Case EnumNomeParametro.PocketPenetrometer
                Return "kPa"
            Case EnumNomeParametro.ResistenzaPuntaStatico
                Return "kPa"
            Case EnumNomeParametro.UmiditaNaturale
                Return "%"
            Case EnumNomeParametro.VelocitaOndeTaglio
                Return "m/s"
            Case EnumNomeParametro.PesoVolumeSaturo
                Return "KN/m<sup>3</sup>"
            Case EnumNomeParametro.ModuloTaglio
                Return "kPa"
            Case EnumNomeParametro.ResistenaCompressioneUniassiale
                Return "kPa"
            ' ZPersonalizzato and PoissonRatio have no unit, so they return the same empty string
            ' as unknown values.
            Case EnumNomeParametro.ZPersonalizzato
                Return ""
            Case EnumNomeParametro.PoissonRatio
                Return ""
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the localized long name: each branch passes one key from 5121 to 5138, with its
    ''' Italian default text, to ClassTranslate.Translate.Lr. A new member therefore needs its own
    ''' unused key. The ByRef argument is only read.
    ''' </summary>
    Public Shared Function GetName(ByRef TypePar As EnumNomeParametro) As String
        Select Case TypePar
            Case EnumNomeParametro.AngoloAttritoPicco
                Return ClassTranslate.Translate.Lr(5121, "Angolo di attrito di picco")
            Case EnumNomeParametro.CoesioneDrenata
                Return ClassTranslate.Translate.Lr(5122, "Coesione drenata")
            Case EnumNomeParametro.CoesioneNonDrenata
                Return ClassTranslate.Translate.Lr(5123, "Coesione non drenata")
            Case EnumNomeParametro.DensitaRelativa
                Return ClassTranslate.Translate.Lr(5124, "Densità relativa")
            Case EnumNomeParametro.IndiceConsistenza
                Return ClassTranslate.Translate.Lr(5125, "Indice di consistenza")
            Case EnumNomeParametro.ModCompressEdometrica
                Return ClassTranslate.Translate.Lr(5126, "Modulo di compressione edometrica")
            Case EnumNomeParametro.ModuloYoung
                Return ClassTranslate.Translate.Lr(5127, "Modulo di Young")
            Case EnumNomeParametro.NSPT
                Return ClassTranslate.Translate.Lr(5128, "N_SPT")
            Case EnumNomeParametro.PesoVolumeNaturale
                Return ClassTranslate.Translate.Lr(5129, "Peso di volume naturale")
            Case EnumNomeParametro.PesoVolumeSaturo
                Return ClassTranslate.Translate.Lr(5130, "Peso di volume saturo")
            Case EnumNomeParametro.PocketPenetrometer
                Return ClassTranslate.Translate.Lr(5131, "Resistenza alla punta (Pocket penetrometer)")
            Case EnumNomeParametro.ResistenzaPuntaStatico
                Return ClassTranslate.Translate.Lr(5132, "Resistenza alla punta (penetrometro statico)")
            Case EnumNomeParametro.UmiditaNaturale
                Return ClassTranslate.Translate.Lr(5133, "Umidità naturale")
            Case EnumNomeParametro.VelocitaOndeTaglio
                Return ClassTranslate.Translate.Lr(5134, "Velocità delle onde di taglio")
            Case EnumNomeParametro.ModuloTaglio
                Return ClassTranslate.Translate.Lr(5135, "Modulo di taglio")
            Case EnumNomeParametro.ResistenaCompressioneUniassiale
                Return ClassTranslate.Translate.Lr(5136, "Resistenza a compressione uniassiale")
            Case EnumNomeParametro.ZPersonalizzato
                ' The suffix is appended after translation, so " (Z)" is the same in every
                ' language.
                Return ClassTranslate.Translate.Lr(5137, "Personalizzato") + " (Z)"
            Case EnumNomeParametro.PoissonRatio
                Return ClassTranslate.Translate.Lr(5138, "Rapporto di Poisson")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the display name of a test type. Keys 5139 to 5143 go through translation, while
    ''' MASW and HVSR are fixed text and so are identical in every language. These strings are also
    ''' what GetEnumTipoProvaByName matches against.
    ''' </summary>
    Public Shared Function GetTipoProvaName(ByVal E As EnumTipoProva) As String
        Select Case E
            Case EnumTipoProva.DinamicaContinua
                Return ClassTranslate.Translate.Lr(5139, "DINAMICA SUPER PESANTE CONTINUA C.P.T.")
            Case EnumTipoProva.DinamicaForo
                Return ClassTranslate.Translate.Lr(5140, "DINAMICA SUPER PESANTE SEVE S.C.P.T.")
            Case EnumTipoProva.Sismica
                Return ClassTranslate.Translate.Lr(5141, "SISMICA")
            Case EnumTipoProva.Statica
                Return ClassTranslate.Translate.Lr(5142, "STATICA PENETROMETRO TIPO BEGMANN")
            Case EnumTipoProva.Altro
                Return ClassTranslate.Translate.Lr(5143, "ALTRO")
            Case EnumTipoProva.MASW
                Return "MASW"
            Case EnumTipoProva.HVSR
                Return "H/V"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the member name as text; a value outside the enum gives an empty string.
    ''' </summary>
    Public Shared Function GetCatSuoloName(ByVal E As EnumCategoriaSuolo) As String
        Select Case E
            Case EnumCategoriaSuolo.A
                Return "A"
            Case EnumCategoriaSuolo.B
                Return "B"
            Case EnumCategoriaSuolo.C
                Return "C"
            Case EnumCategoriaSuolo.D
                Return "D"
            Case EnumCategoriaSuolo.E
                Return "E"
            Case EnumCategoriaSuolo.S1
                Return "S1"
            Case EnumCategoriaSuolo.S2
                Return "S2"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Each Case expression is a call that is evaluated in order at run time, so a name matches
    ''' only if it was produced in the current language. The comparison follows the project's Option
    ''' Compare setting. If nothing matches, no Return runs and the result is the enum default 0,
    ''' which is DinamicaContinua. For example, "MASW" is tested against the five translated names
    ''' before it matches the sixth case.
    ''' </summary>
    Public Shared Function GetEnumTipoProvaByName(S As String) As EnumTipoProva
        Select Case S
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.DinamicaContinua)
                Return EnumTipoProva.DinamicaContinua
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.DinamicaForo)
                Return EnumTipoProva.DinamicaForo
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.Sismica)
                Return EnumTipoProva.Sismica
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.Statica)
                Return EnumTipoProva.Statica
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.Altro)
                Return EnumTipoProva.Altro
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.MASW)
                Return EnumTipoProva.MASW
            Case CVSoil.ClassEnumType.GetTipoProvaName(CVSoil.ClassEnumType.EnumTipoProva.HVSR)
                Return EnumTipoProva.HVSR
        End Select
    End Function

    ''' <summary>
    ''' Matches exact text. Empty text returns A explicitly, and any other unmatched text reaches
    ''' End Function and also yields 0, which is A. A Nothing argument fails at S.Length before any
    ''' comparison.
    ''' </summary>
    Public Shared Function GetEnumCatSuoloByName(S As String) As EnumCategoriaSuolo
        If S.Length = 0 Then Return EnumCategoriaSuolo.A
        Select Case S
            Case "A"
                Return EnumCategoriaSuolo.A
            Case "B"
                Return EnumCategoriaSuolo.B
            Case "C"
                Return EnumCategoriaSuolo.C
            Case "D"
                Return EnumCategoriaSuolo.D
            Case "E"
                Return EnumCategoriaSuolo.E
            Case "S1"
                Return EnumCategoriaSuolo.S1
            Case "S2"
                Return EnumCategoriaSuolo.S2
        End Select
    End Function

    ''' <summary>
    ''' Members take implicit values 0 to 17 in declaration order: PesoVolumeNaturale is 0 and
    ''' ZPersonalizzato is 17. Inserting or reordering members changes these numbers for any code
    ''' that relies on them.
    ''' </summary>
    Public Enum EnumNomeParametro
        PesoVolumeNaturale
        PocketPenetrometer
        IndiceConsistenza
        UmiditaNaturale
        CoesioneDrenata
        CoesioneNonDrenata
        AngoloAttritoPicco
        ModCompressEdometrica
        ModuloYoung
        NSPT
        ResistenzaPuntaStatico
        VelocitaOndeTaglio
        DensitaRelativa
        PesoVolumeSaturo
        ModuloTaglio
        ResistenaCompressioneUniassiale
        PoissonRatio
        ZPersonalizzato
    End Enum

    ''' <summary>
    ''' Values start at 0 with DinamicaContinua, which is what GetEnumTipoProvaByName returns for
    ''' unknown names. Moving that member changes the fallback.
    ''' </summary>
    Public Enum EnumTipoProva
        DinamicaContinua
        DinamicaForo
        Statica
        Sismica
        Altro
        MASW
        HVSR
    End Enum

    ''' <summary>
    ''' A is 0 and is what GetEnumCatSuoloByName returns for empty or unknown text; S1 and S2 are 5
    ''' and 6.
    ''' </summary>
    Public Enum EnumCategoriaSuolo
        A
        B
        C
        D
        E
        S1
        S2
    End Enum
End Class
