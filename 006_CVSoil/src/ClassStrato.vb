' Holds one layer's data and moves it to and from an XML STRATO element: name, description, a
' colour stored as an ARGB value, a Retino file reference with optional bytes, two Single measures
' and a collection of ClassParametroGeotecnico. Every constructor creates an empty Parametri
' collection, and AggiungiTuttiParametri can fill it with a fixed set of types. XMLImport matches
' parameter nodes to that collection by Symbol: entries already present receive the imported data,
' and unmatched nodes become new ZPersonalizzato entries. XMLExport writes only parameters whose
' Selected flag is set, and XMLImport sets that flag on everything it reads, so an export after an
' import carries the same parameters.
Imports System.Collections.ObjectModel

<Serializable()> _
Public Class ClassStrato
    ''' <summary>
    ''' The first two constructors take this from Progetto.NextID and the others from the caller;
    ''' Copy keeps the source's value, so a copy and its original share an ID, and the XML methods
    ''' neither read nor write it.
    ''' </summary>
    Friend ID As Long = 0
    Friend Key As String = ""
    Friend Nome As String = ""
    Friend Descrizione As String = ""
    ''' <summary>
    ''' XMLExport writes only R, G and B, and XMLImport rebuilds the colour with alpha 255, so any
    ''' transparency is lost on an XML round trip.
    ''' </summary>
    Friend colore As Long = 0
    ''' <summary>
    ''' Only FileName goes through XML; BinaryFile is never written or read by XMLExport or
    ''' XMLImport.
    ''' </summary>
    Friend Retino As StructRetino
    ''' <summary>
    ''' Not written by XMLExport, so it is lost on an XML round trip; Spessore travels as ZONA.
    ''' </summary>
    Friend QuotaIniziale As Single = 0

    Friend Spessore As Single = 0


    ''' <summary>
    ''' Because this is a value type, assigning a Retino copies FileName and the array reference,
    ''' not the bytes themselves.
    ''' </summary>
    <Serializable()>
    Public Structure StructRetino
        Public FileName As String
        Public BinaryFile As Byte()
    End Structure


    Friend Parametri As Collections.ObjectModel.Collection(Of ClassParametroGeotecnico)
    Friend Stampa As Boolean = True

    ''' <summary>
    ''' QuotaIniziale and Spessore stay 0 and Retino keeps Nothing in both fields.
    ''' </summary>
    Sub New()
        ID = Progetto.NextID
        Parametri = New Collections.ObjectModel.Collection(Of ClassParametroGeotecnico)
        Key = ""
        Nome = ""
        Descrizione = ""
        colore = System.Drawing.Color.White.ToArgb
    End Sub

    Sub New(ByVal Nome As String)
        ID = Progetto.NextID
        Me.Nome = Nome
        Parametri = New Collections.ObjectModel.Collection(Of ClassParametroGeotecnico)
        Key = ""
        Descrizione = ""
        colore = System.Drawing.Color.White.ToArgb
    End Sub


    ''' <summary>
    ''' Key stays "" and Retino keeps Nothing fields; XMLExport later replaces a Nothing FileName
    ''' with "".
    ''' </summary>
    Sub New(Id As Long, Nome As String, Descrizione As String, Colore As Long, QuotaIniziale As Single, Spessore As Single)
        Me.ID = Id
        Me.Nome = Nome
        Me.Descrizione = Descrizione
        Me.colore = Colore
        Me.QuotaIniziale = QuotaIniziale
        Me.Spessore = Spessore
        Me.Parametri = New Collection(Of ClassParametroGeotecnico)
    End Sub


    ''' <summary>
    ''' The colour is forced to white because no colour is passed.
    ''' </summary>
    Sub New(Id As Long, Nome As String, Descrizione As String, Retino As StructRetino, QuotaIniziale As Single, Spessore As Single)
        Me.ID = Id
        Me.Nome = Nome
        Me.Descrizione = Descrizione
        Me.Retino = Retino
        Me.QuotaIniziale = QuotaIniziale
        Me.Spessore = Spessore
        Me.Parametri = New Collection(Of ClassParametroGeotecnico)
        Me.colore = System.Drawing.Color.White.ToArgb
    End Sub

    ''' <summary>
    ''' Appends 17 entries, one per listed type, without clearing or checking for duplicates, so a
    ''' second call adds every type again and getParametro without a name returns the earlier entry.
    ''' </summary>
    Sub AggiungiTuttiParametri()
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.AngoloAttritoPicco))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneDrenata))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.CoesioneNonDrenata))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.DensitaRelativa))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.IndiceConsistenza))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModCompressEdometrica))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloTaglio))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ModuloYoung))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.NSPT))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeNaturale))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PesoVolumeSaturo))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PocketPenetrometer))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.PoissonRatio))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenaCompressioneUniassiale))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ResistenzaPuntaStatico))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.UmiditaNaturale))
        Parametri.Add(New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.VelocitaOndeTaglio))
    End Sub

    Public Function Copy() As ClassStrato
        Dim C As New ClassStrato
        With C
            .ID = ID
            .Key = Key
            .Nome = Nome
            .Descrizione = Descrizione
            .colore = colore
            ' Retino is reached through the field of the new object, so these assignments change C
            ' itself; BinaryFile is the same array, so editing its bytes affects both layers.
            .Retino.FileName = Retino.FileName
            .Retino.BinaryFile = Retino.BinaryFile
            .QuotaIniziale = QuotaIniziale
            .Spessore = Spessore
            Dim k As Integer
            Dim c1 As Integer
            c1 = Parametri.Count - 1
            For k = 0 To c1
                ' Each parameter is copied through its own Copy into the new collection, so adding
                ' or removing entries on the copy leaves the source untouched.
                .Parametri.Add(Parametri.Item(k).Copy)
            Next
            .Stampa = Stampa
        End With
        Return C
    End Function


    Public Function getParametro(ByVal Type As ClassEnumType.EnumNomeParametro, Optional ByVal name As String = Nothing) As ClassParametroGeotecnico
        ' VB string equality treats Nothing and "" as equal, so getParametro(NSPT, "") also
        ' returns the first NSPT entry whatever its Name.
        If name = Nothing Then
            For Each ele In Parametri
                If ele.Type = Type Then
                    Return ele
                End If
            Next
        Else
            For Each ele In Parametri
                If ele.Type = Type Then
                    If ele.Name = name Then
                        Return ele
                    End If
                End If
            Next
        End If


        ' No match returns Nothing, so callers must check before using the result.
        Return Nothing
    End Function


    Public Sub XMLImport(ByRef Node As Xml.XmlNode)
        Dim f As ControlParametro
        Dim immagine As Image
        Dim im As Image
        Dim trovato As Boolean = False
        ' Children are handled in document order; unknown element names are ignored and a repeated
        ' element overwrites the earlier value.
        For i As Integer = 0 To Node.ChildNodes.Count - 1
            ' DoEvents processes pending window messages so the interface keeps responding during
            ' a long import.
            Application.DoEvents()
            Dim el As Xml.XmlNode = Node.ChildNodes.Item(i)
            Select Case el.Name
                Case "NOME"
                    Nome = el.InnerText.Trim
                Case "DESCRIZIONE"
                    Descrizione = el.InnerText.Trim
                Case "ZONA"
                    ' ZONA fills Spessore, mirroring XMLExport.
                    Spessore = ClassPub.Valr(el.InnerText.Trim)
                Case "COLORE"
                    Dim Rgb() As String
                    ' For example, "0;128;255" gives R 0, G 128, B 255 with alpha 255; text with
                    ' fewer than three parts or a non-numeric part throws and falls back to white.
                    Rgb = el.InnerText.Trim.Split(";")
                    Try
                        colore = Color.FromArgb(CInt(Rgb(0)), CInt(Rgb(1)), CInt(Rgb(2))).ToArgb
                    Catch ex As Exception
                        colore = System.Drawing.Color.White.ToArgb

                    End Try

                Case "RETINO"
                    ' Only the name is read; BinaryFile is left as it was.
                    Retino.FileName = el.InnerText.Trim
                Case "PARAMETRI"
                    For k As Integer = 0 To el.ChildNodes.Count - 1
                        Application.DoEvents()
                        Dim ele As Xml.XmlNode = el.ChildNodes.Item(k)
                        For Each el2 As Xml.XmlNode In ele.ChildNodes
                            If el2.Name = "Symbol" Then
                                Dim j As Integer
                                For j = 0 To Parametri.Count - 1
                                    trovato = False
                                    ' The comparison is trimmed and case-insensitive and stops at
                                    ' the first match, so "phi" and "PHI " select the same entry.
                                    If Parametri.Item(j).Symbol.ToLower = el2.InnerText.Trim.ToLower Then
                                        Parametri.Item(j).Selected = True
                                        Parametri.Item(j).XMLImport(ele)
                                        Parametri.Item(j).Calcola()
                                        ' A chart image is produced only when UBound(Misure)
                                        ' exceeds 1, which means at least three elements; the
                                        ' image is cloned before Dispose so the stored copy
                                        ' survives.
                                        If UBound(Parametri.Item(j).Misure) > 1 Then
                                            f = New ControlParametro(Parametri.Item(j), New ClassSondaggio)
                                            f.Disegna()
                                            immagine = f.C1Chart1.GetImage(System.Drawing.Imaging.ImageFormat.Png)
                                            Parametri.Item(j).Imm = immagine.Clone
                                            immagine.Dispose()
                                        End If
                                        trovato = True
                                        Exit For
                                    End If
                                Next
                                'zparametro personalizzato
                                If Not trovato Then
                                    ' No existing Symbol matched, so a ZPersonalizzato entry is
                                    ' built from the node and marked selected; its chart is drawn
                                    ' when Misure has at least two elements (UBound > 0).
                                    Dim ZParametro As New ClassParametroGeotecnico(ClassEnumType.EnumNomeParametro.ZPersonalizzato)
                                    ZParametro.XMLImport(ele)
                                    ZParametro.Selected = True
                                    ZParametro.Calcola()
                                    If UBound(ZParametro.Misure) > 0 Then
                                        f = New ControlParametro(ZParametro, New ClassSondaggio)
                                        f.Disegna()
                                        im = f.C1Chart1.GetImage(System.Drawing.Imaging.ImageFormat.Png)
                                        ZParametro.Imm = im.Clone
                                        im.Dispose()
                                    End If
                                    ' The new entry goes at the end and joins later Symbol
                                    ' searches, so a second node with the same symbol in this
                                    ' import updates it instead of adding another.
                                    Parametri.Add(ZParametro)


                                End If
                                ' Releases the chart control once its image has been taken.
                                If Not f Is Nothing Then
                                    f.Dispose()
                                End If
                                ' Only the first Symbol child of each parameter node is used.
                                Exit For
                            End If
                        Next
                    Next
            End Select
        Next

        If Not f Is Nothing Then f.Dispose()
    End Sub
    Public Sub XMLExport(ByRef Doc As Xml.XmlDocument, ByRef Parent As Xml.XmlElement)
        Dim OrganismoNode As Xml.XmlElement = Doc.CreateElement("STRATO")
        Dim NomeNode As Xml.XmlElement = Doc.CreateElement("NOME")
        Dim DescrizioneNode As Xml.XmlElement = Doc.CreateElement("DESCRIZIONE")
        Dim ZoneNode As Xml.XmlElement = Doc.CreateElement("ZONA")
        Dim ColoreNode As Xml.XmlElement = Doc.CreateElement("COLORE")
        Dim RetinoNode As Xml.XmlElement = Doc.CreateElement("RETINO")
        Dim ParametriNode As Xml.XmlElement = Doc.CreateElement("PARAMETRI")
        NomeNode.InnerText = Nome
        DescrizioneNode.InnerText = Descrizione
        ' Spessore is converted to text here, and XMLImport reads it back through ClassPub.Valr.
        ZoneNode.InnerText = Spessore
        ' This changes the layer itself: a Nothing FileName becomes "" from now on.
        If Retino.FileName Is Nothing Then
            Retino.FileName = ""
        End If

        Dim c As Color = Color.FromArgb(colore)
        ' For example, opaque orange is written as "255;165;0".
        ColoreNode.InnerText = c.R.ToString + ";" + c.G.ToString + ";" + c.B.ToString
        RetinoNode.InnerText = Retino.FileName
        Dim t As Integer
        Dim t1 As Integer
        t1 = Parametri.Count - 1
        For t = 0 To t1

            ' Parameters without Selected set are left out of PARAMETRI, so XMLImport cannot
            ' restore them.
            If Parametri.Item(t).Selected Then
                Parametri.Item(t).XMLExport(Doc, ParametriNode)
            End If
        Next
        ' Child order is fixed here, but XMLImport matches elements by name and does not rely on
        ' it.
        OrganismoNode.AppendChild(NomeNode)
        OrganismoNode.AppendChild(DescrizioneNode)
        OrganismoNode.AppendChild(ZoneNode)
        OrganismoNode.AppendChild(ColoreNode)
        OrganismoNode.AppendChild(RetinoNode)

        OrganismoNode.AppendChild(ParametriNode)

        ' The finished STRATO element becomes the last child of the Parent element the caller
        ' supplies.
        Parent.AppendChild(OrganismoNode)
    End Sub

End Class
