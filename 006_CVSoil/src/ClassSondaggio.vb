' Holds one soil survey: its site data, a layer array whose slot 0 is a template layer carrying
' the full parameter list, and a list of drawing objects. Layers arrive through AddStrato, through
' the node importer or through the file importer, which builds the template, clones it for each
' layer node and hands each node to the layer's own importer. When the file carries depth
' boundaries, AccorpaStrati then merges the imported layers into one layer per depth interval and
' redraws each parameter chart. The two exporters write the same elements, one into a standalone
' document saved through a dialog and one into a parent element of a larger document. Real layers
' live from index 1 upward, and the import, export and merging loops start there.
Imports System.Xml

''' <summary>
''' Marked Serializable, so every field, the bitmap and the drawing-object list included, takes part
''' in binary serialization of a survey.
''' </summary>
<Serializable()>
Public Class ClassSondaggio
    ''' <summary>
    ''' Identifier drawn from Progetto.NextID by the parameterless and name constructors; both
    ''' importers replace it with a fresh one at the end.
    ''' </summary>
    Friend Id As Long = 0
    Friend Key, Nome, Descrizione As String
    Friend Latitudine, Longitudine, Altitudine As Single
    ''' <summary>
    ''' Slot 0 is a template layer that holds the parameter list, with no measurements after a file
    ''' import; real layers sit at 1..UBound. A fresh instance has a single empty slot, so UBound is
    ''' 0 and there are no layers yet.
    ''' </summary>
    Friend Stratigrafia() As ClassStrato

    Friend Profondita As Double
    ''' <summary>
    ''' Water-table flag kept as an integer: the importers set only 0 or 1, and the exporters write
    ''' it through CBool, so any nonzero value is saved as True and reloads as 1.
    ''' </summary>
    Friend Falda As Integer

    Friend Note As String
    Friend Data As Date
    ''' <summary>
    ''' Optional picture; Copy clones it instead of sharing it.
    ''' </summary>
    Friend Imm As Bitmap
    Friend Stampa As Boolean
    Friend StampaMinimale As Boolean
    Friend CategoriaSuolo As EnumCategoriaSuolo


    Friend TipoProva As EnumTipoProva

    ''' <summary>
    ''' Drawing objects; Copy gives the duplicate a new list that holds the same object references.
    ''' </summary>
    Friend OggettiDisegno As ArrayList


    Friend IsRiepilogo As Boolean
    ''' <summary>
    ''' Leaves Stratigrafia with one empty slot, so slot 0 must be filled before Copy or
    ''' AccorpaStrati, which both read it.
    ''' </summary>
    Sub New()
        Nome = ""
        Data = Now
        Descrizione = ""
        Key = ""
        Longitudine = 0
        Altitudine = 0
        Latitudine = 0
        StampaMinimale = False
        IsRiepilogo = False
        Stampa = True
        OggettiDisegno = New ArrayList
        IsRiepilogo = False
        ReDim Stratigrafia(0)
        Id = Progetto.NextID()


    End Sub
    ''' <summary>
    ''' Takes a fresh Id like the parameterless constructor; the name argument is assigned after the
    ''' defaults, so it is what remains.
    ''' </summary>
    Sub New(Nome As String)
        Me.Nome = ""
        Data = Now
        Descrizione = ""
        Key = ""
        Longitudine = 0
        Altitudine = 0
        Latitudine = 0
        StampaMinimale = False
        Stampa = True


        OggettiDisegno = New ArrayList
        IsRiepilogo = False
        Id = Progetto.NextID()
        Me.Nome = Nome
        ReDim Stratigrafia(0)
        IsRiepilogo = False
    End Sub
    ''' <summary>
    ''' Keeps the caller's id instead of drawing a new one. The coordinate arguments are strings and
    ''' go through implicit conversion to Single, so text that is not a number throws here.
    ''' </summary>
    Sub New(id As Long, nome As String, descrizione As String, latitudine As String, longitudine As String, altitudine As String, localita As String, comune As String, provincia As String)

        Key = ""
        Me.Nome = ""
        Me.Descrizione = ""
        Me.Latitudine = 0
        Me.Longitudine = 0
        Me.Altitudine = 0
        Stampa = True
        StampaMinimale = False
        OggettiDisegno = New ArrayList
        IsRiepilogo = False

        Me.Id = id
        Me.Nome = nome
        Me.Descrizione = descrizione
        Me.Latitudine = latitudine
        Me.Longitudine = longitudine
        Me.Altitudine = altitudine
        ReDim Stratigrafia(0)
        Me.Profondita = 0
        Me.Falda = 0

        Note = ""
        Data = Now
        IsRiepilogo = False
    End Sub
    ''' <summary>
    ''' Grows the array by one past the current upper bound and stores a copy, so later changes to
    ''' the caller's layer do not reach this survey. On a fresh instance the first added layer lands
    ''' at index 1, leaving slot 0 for the template.
    ''' </summary>
    Sub AddStrato(Strato As ClassStrato)

        Dim Index = UBound(Stratigrafia)
        Index += 1
        ReDim Preserve Stratigrafia(Index)


        Stratigrafia(Index) = Strato.Copy


    End Sub
    ''' <summary>
    ''' Deep copy: layers and the image are duplicated, while drawing objects are shared by
    ''' reference. The copy takes this survey's Id, although its constructor still consumes one
    ''' value from Progetto.NextID first.
    ''' </summary>
    Function Copy() As ClassSondaggio

        Dim _Sondaggio As New ClassSondaggio

        Dim scopy As ClassSondaggio
        ' scopy and _Sondaggio refer to the same object, so clearing scopy at the end leaves the
        ' returned instance intact.
        scopy = _Sondaggio



        ' Same upper bound as the source, so every slot, the template included, is copied one to
        ' one.
        ReDim scopy.Stratigrafia(UBound(Stratigrafia))

        scopy.Id = Id
        Dim c As Integer = Stratigrafia.Count - 1
        scopy.Altitudine = Altitudine
        scopy.Nome = Nome
        scopy.Key = Key
        scopy.Longitudine = Longitudine
        scopy.Latitudine = Latitudine

        Dim i As Integer


        ' The loop starts at 0, so slot 0 must hold a layer.
        For i = 0 To c
            scopy.Stratigrafia(i) = Stratigrafia(i).Copy
        Next
        scopy.Profondita = Profondita
        scopy.Descrizione = Descrizione
        If Me.Imm IsNot Nothing Then
            scopy.Imm = Me.Imm.Clone
        End If

        scopy.Data = Data
        scopy.Note = Note
        scopy.Falda = Falda

        scopy.Stampa = Stampa
        scopy.StampaMinimale = StampaMinimale

        scopy.TipoProva = TipoProva
        scopy.CategoriaSuolo = CategoriaSuolo
        'FIXED PER Compatibilità
        scopy.OggettiDisegno = New ArrayList
        ' A missing list on the source is created on the source itself; the copy keeps the empty
        ' list made above.
        If OggettiDisegno Is Nothing Then
            OggettiDisegno = New ArrayList
        Else
            Dim cc As Integer = OggettiDisegno.Count - 1
            Dim j As Integer
            For j = 0 To cc
                _Sondaggio.OggettiDisegno.Add(OggettiDisegno.Item(j))
            Next
        End If
        scopy.IsRiepilogo = IsRiepilogo
        scopy = Nothing

        Return _Sondaggio

    End Function
    ''' <summary>
    ''' Merges layers 1..UBound into one layer per depth interval of Quote, summing thicknesses and
    ''' joining each parameter's measurements, then recalculates statistics and charts. Quote holds
    ''' cumulative depths; comparison starts at Quote(1) and moves on one boundary each time the
    ''' running depth would pass the current one by more than 0.01, a tolerance that keeps rounding
    ''' from splitting a layer that ends exactly on a boundary. Example: thicknesses 1,1,1,2 with
    ''' Quote(1)=2 and Quote(2)=5 give two merged layers, 2 and 3 thick.
    ''' </summary>
    Sub AccorpaStrati(Quote() As Single)
        Dim s As ClassStrato = Nothing
        Dim NS As Integer = 0
        ' Slot 0 of the result is a copy of the current template with zero thickness, and every
        ' new group is cloned from it.
        Dim BakStrati(0) As ClassStrato
        BakStrati(0) = Stratigrafia(0).Copy
        BakStrati(0).Spessore = 0
        Dim SommaSpessori As Single = 0
        Dim ii As Integer = 1
        Dim Num_Misure As Integer
        ' Each layer must list its parameters in the same order and count as the template, because
        ' parameter w of the layer is merged into parameter w of the group.
        For i = 1 To Stratigrafia.Count - 1
            s = Stratigrafia(i)

            ' The first layer always opens group 1 without looking at Quote.
            If i = 1 Then
                NS += 1
                'prima copio stratigrafia
                ReDim Preserve BakStrati(NS)
                BakStrati(NS) = BakStrati(0).Copy
                ' Cloned groups and their parameters get new IDs so they do not repeat the
                ' template's.
                BakStrati(NS).ID = Progetto.NextID
                For w As Integer = 0 To BakStrati(NS).Parametri.Count - 1
                    BakStrati(NS).Parametri(w).ID = Progetto.NextID
                Next
            Else

                'a questo punto creo un nuovo strato solo se e' maggiore
                'della profondita successiva rispetto a quote(ii)

                If (SommaSpessori + s.Spessore) - Quote(ii) > 0.01 Then

                    ' Reached when the running depth plus this layer exceeds Quote(ii) by more
                    ' than 0.01: the layer opens the next group and ii moves to the next boundary.
                    ' Only one boundary is passed per layer, so a layer spanning two boundaries
                    ' still opens a single new group.
                    ii += 1
                    NS += 1

                    'prima copio stratigrafia
                    ReDim Preserve BakStrati(NS)
                    BakStrati(NS) = BakStrati(0).Copy
                    BakStrati(NS).ID = Progetto.NextID

                    For w As Integer = 0 To BakStrati(NS).Parametri.Count - 1
                        BakStrati(NS).Parametri(w).ID = Progetto.NextID
                    Next

                End If
            End If
            ' The thickness goes both to the current group and to the running depth used by the
            ' next comparison.
            BakStrati(NS).Spessore += s.Spessore
            SommaSpessori += s.Spessore
            For w As Integer = 0 To s.Parametri.Count - 1
                'se è il primo strato azzero l'indice MIsure
                If i = 1 Then
                    ' Measurements live from index 1 in each array, with slot 0 unused; Num_Misure
                    ' is the group's last filled index, 0 while the group is still empty.
                    Num_Misure = 0
                Else
                    ' For a freshly cloned group this is 0 as long as the template's arrays hold
                    ' only slot 0, which XMLImportFile sets up.
                    Num_Misure = BakStrati(NS).Parametri(w).Misure.Count - 1

                End If


                ' Example: the group holds slots 0..2 (Num_Misure 2) and the layer holds 0..1; the
                ' array grows to upper bound 2+2-1 = 3 and the layer's measurement 1 goes to slot
                ' 3.
                ReDim Preserve BakStrati(NS).Parametri(w).Misure(Num_Misure + s.Parametri(w).Misure.Count - 1)

                Dim mm As Integer = s.Parametri(w).Misure.Count - 1
                For k = 1 To mm



                    BakStrati(NS).Parametri(w).Misure(Num_Misure + k) = s.Parametri(w).Misure(k)
                Next
            Next
        Next
        ' The merged groups replace the layers, template slot 0 included.
        Stratigrafia = BakStrati
        For i = 1 To Stratigrafia.Count - 1
            ' Keeps the window responsive while the charts are rendered.
            Application.DoEvents()
            For j = 0 To Stratigrafia(i).Parametri.Count - 1
                'ricalcolo medie, sigma etc
                Stratigrafia(i).Parametri(j).Calcola()

                ' A chart is made only when a parameter has at least two measurements, that is an
                ' upper bound above 1.
                If UBound(Stratigrafia(i).Parametri(j).Misure) > 1 Then

                    ' A chart control is built for this parameter and survey, drawn, captured as a
                    ' PNG image and disposed; the clone keeps the picture usable after the
                    ' captured image is disposed.
                    Dim cp As New ControlParametro(Stratigrafia(i).Parametri(j), Me)
                    cp.Disegna()
                    Dim im As Image = cp.C1Chart1.GetImage(Imaging.ImageFormat.Png)
                    Stratigrafia(i).Parametri(j).Imm = im.Clone
                    im.Dispose()
                    cp.Dispose()

                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the array without the element at Index and shifts later ones down. Index counts
    ''' array slots, so 0 is the template and layer n is at n; an Index outside the array leaves
    ''' every element in place.
    ''' </summary>
    Sub EliminaStrato(Index As Integer)
        Dim s() As ClassStrato = Nothing
        Dim N As Integer = 0
        For i = 0 To Stratigrafia.Length - 1
            If i <> Index Then
                ReDim Preserve s(N)
                s(N) = Stratigrafia(i)
                N += 1


            End If
        Next
        Me.Stratigrafia = s
    End Sub

    ''' <summary>
    ''' Reads a survey from a node of a larger document, matching children by element name, so their
    ''' order does not matter and unknown elements are skipped. Slot 0 is first replaced by a
    ''' template holding seventeen parameter kinds, and each layer node clones it before its own
    ''' import.
    ''' </summary>
    Sub XMLImport(Node As XmlNode)

        Dim x As XmlNode
        Dim y As XmlNode
        Stratigrafia(0) = New ClassStrato
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.AngoloAttritoPicco))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.CoesioneDrenata))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.CoesioneNonDrenata))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.DensitaRelativa))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.IndiceConsistenza))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ModCompressEdometrica))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ModuloTaglio))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ModuloYoung))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.NSPT))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PesoVolumeNaturale))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PesoVolumeSaturo))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PocketPenetrometer))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PoissonRatio))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ResistenaCompressioneUniassiale))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ResistenzaPuntaStatico))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.UmiditaNaturale))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.VelocitaOndeTaglio))

        For i = 0 To Node.ChildNodes.Count - 1
            x = Node.ChildNodes(i)
            Select Case x.Name
                Case "Nome"
                    Me.Nome = x.InnerText.Trim
                Case "Latitudine"
                    Me.Latitudine = Valr(x.InnerText.Trim)
                Case "Data"
                    Me.Data = Convert.ToDateTime(x.InnerText.Trim)
                Case "Longitudine"
                    Me.Longitudine = Valr(x.InnerText.Trim)
                Case "Altitudine"
                    Me.Altitudine = Valr(x.InnerText.Trim)
                Case "TipoProva"

                    ' The exporters write the test type as its integer value, and this conversion
                    ' turns that text back into the enum.
                    TipoProva = CType(x.InnerText.Trim, EnumTipoProva)
                Case "CategoriaSuolo"
                    Me.CategoriaSuolo = GetEnumCatSuoloByName(x.InnerText.Trim)
                Case "Descrizione"
                    Me.Descrizione = x.InnerText.Trim

                Case "Falda"
                    Try
                        ' CBool accepts True/False text as well as numbers; any text it rejects
                        ' leaves Falda at 0.
                        If CBool((x.InnerText.Trim)) Then
                            Falda = 1
                        Else
                            Falda = 0
                        End If
                    Catch
                        Falda = 0
                    End Try
                Case "Profondita"
                    Me.Profondita = Valr(x.InnerText.Trim)

                Case "Note"
                    Me.Note = x.InnerText.Trim

                Case "Stratigrafia"
                    Dim j As Integer = 0
                    ' Each child of Stratigrafia becomes the next layer: j counts from 1, the
                    ' array grows by one slot, and the layer starts as a template copy with a
                    ' fresh ID before reading its own node.
                    For w As Integer = 0 To x.ChildNodes.Count - 1
                        y = x.ChildNodes(w)

                        Dim S As New ClassStrato
                        j += 1
                        ReDim Preserve Stratigrafia(j)

                        Stratigrafia(j) = New ClassStrato

                        Stratigrafia(j) = Stratigrafia(0).Copy
                        Stratigrafia(j).ID = Progetto.NextID

                        Stratigrafia(j).XMLImport(y)


                    Next
                    ' The template becomes a copy of the last imported layer; with no layer nodes
                    ' j stays 0 and slot 0 is copied onto itself.
                    Stratigrafia(0) = Stratigrafia(j).Copy

            End Select
        Next
        ' No id is read from the node; the survey always gets a fresh one.
        Me.Id = Progetto.NextID()
    End Sub
    ''' <summary>
    ''' Asks for an XML file and imports it; a cancelled dialog returns False and leaves the survey
    ''' unchanged.
    ''' </summary>
    Function XMLImport() As Boolean
        Dim tmp As New OpenFileDialog

        tmp.FileName = ""
        tmp.Filter = "XML|*.xml"
        If tmp.ShowDialog <> DialogResult.OK Then Return False

        Application.DoEvents()
        Return XMLImportFile(tmp.FileName)



    End Function
    ''' <summary>
    ''' Loads a whole survey file and replaces the current layers. It rebuilds the template, reads
    ''' each element, and when a Quote element exists merges the layers by those depths. Progress
    ''' and status text are started here and stopped on each of the three return paths.
    ''' </summary>
    Function XMLImportFile(percorso As String) As Boolean


        Dim ImportDone As Boolean = False
        ' The dialog object only carries the file name and is never shown.
        Dim tmp As New OpenFileDialog With {.FileName = percorso}
        MDIParent1.StartAutoProgress()
        MDIParent1.RibbonStatusDescription.Text = Mlg("Attendi caricamento " & percorso & " in corso")
        Dim Doc As XmlDocument = New XmlDocument

        Dim riptmp As Boolean = False
        Try
            Doc.Load(tmp.FileName)
        Catch ex1 As Exception
            ' --- Fallback: il file contiene codice residuo dopo </projectdata> ---
            Try
                ' Recovery path: keeps the text up to the last closing projectdata tag, found
                ' without regard to case, and appends a closing root tag. With no such tag the
                ' original load error is rethrown into the handler below, which reports the file
                ' as unreadable and returns False.
                Dim raw As String = System.IO.File.ReadAllText(tmp.FileName)
                Dim marker = raw.LastIndexOf("</projectdata>", StringComparison.OrdinalIgnoreCase)
                If marker < 0 Then Throw ex1
                Dim pulito = raw.Substring(0, marker + "</projectdata>".Length) & "</CVSoilProject>"
                Doc.LoadXml(pulito)
                ' Remembered so that a warning follows a successful import.
                riptmp = True
            Catch ex2 As Exception
                MDIParent1.StopProgress()
                MDIParent1.RibbonStatusDescription.Text = ""
                MessageBox.Show(Mlg("File XML danneggiato. Impossibile recuperare i dati."),
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Try


        Dim Stl As XmlElement
        Dim st As XmlNode
        Dim pr As XmlNode


        Stl = Doc.DocumentElement

        ' The root element name must equal Node_Sondaggio, ignoring case; otherwise no field has
        ' been changed yet and False is returned.
        If Stl.Name.ToLower <> Node_Sondaggio.ToLower Then
            MDIParent1.StopProgress()
            MDIParent1.RibbonStatusDescription.Text = ""
            MessageBox.Show(Mlg("Il documento importato non è un progetto CVSoil"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If


        ' Existing layers are discarded only after the document passes the root check.
        ReDim Stratigrafia(0)
        Stratigrafia(0) = New ClassStrato
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.AngoloAttritoPicco))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.CoesioneDrenata))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.CoesioneNonDrenata))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.DensitaRelativa))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.IndiceConsistenza))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ModCompressEdometrica))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ModuloTaglio))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ModuloYoung))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.NSPT))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PesoVolumeNaturale))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PesoVolumeSaturo))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PocketPenetrometer))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.PoissonRatio))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ResistenaCompressioneUniassiale))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.ResistenzaPuntaStatico))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.UmiditaNaturale))
        Stratigrafia(0).Parametri.Add(New ClassParametroGeotecnico(EnumNomeParametro.VelocitaOndeTaglio))


        'se è un progetto cvsoil carico 

        Dim ppt As String = ""
        Dim i As Integer

        Dim m As Integer

        For i = 0 To Stl.ChildNodes.Count - 1
            Application.DoEvents()
            st = Stl.ChildNodes(i)

            Select Case st.Name

                Case "Nome"
                    Me.Nome = st.InnerText.Trim
                Case "Data"
                    ' An empty Data element keeps the current value, and text that cannot be
                    ' parsed falls back to the present time.
                    If st.InnerText.Length() > 0 Then

                        Try
                            Me.Data = Convert.ToDateTime((st.InnerText.Trim))
                        Catch er As Exception
                            Me.Data = Now
                        End Try
                    End If
                Case "Latitudine"
                    Me.Latitudine = Valr(st.InnerText.Trim)
                Case "Longitudine"
                    Me.Longitudine = Valr(st.InnerText.Trim)
                Case "Altitudine"
                    Me.Altitudine = Valr(st.InnerText.Trim)
                Case "Descrizione"
                    ' Descrizione and Note keep their whitespace here, unlike the other text
                    ' fields.
                    Me.Descrizione = st.InnerText
                Case "TipoProva"
                    Me.TipoProva = CType(st.InnerText.Trim, EnumTipoProva)
                Case "CategoriaSuolo"
                    Me.CategoriaSuolo = GetEnumCatSuoloByName(st.InnerText.Trim)
                Case "Falda"
                    If st.InnerText.Length() > 0 Then

                        Try
                            If CBool(st.InnerText.Trim) Then
                                Me.Falda = 1
                            Else
                                Me.Falda = 0
                            End If
                        Catch er As Exception
                            Me.Falda = 0
                        End Try
                    End If
                Case "Profondita"
                    Me.Profondita = Valr(st.InnerText.Trim)

                Case "Note"
                    Me.Note = st.InnerText

                Case "Stratigrafia"
                    Dim j As Integer = 0
                    For w As Integer = 0 To st.ChildNodes.Count - 1
                        pr = st.ChildNodes(w)

                        Dim S As New ClassStrato
                        j += 1
                        ReDim Preserve Stratigrafia(j)

                        Stratigrafia(j) = New ClassStrato


                        Stratigrafia(j) = Stratigrafia(0).Copy

                        Stratigrafia(j).XMLImport(pr)


                    Next
                    ' The template takes the last layer's structure, then each parameter's
                    ' measurement array is cut to slot 0 only, so groups cloned from it in
                    ' AccorpaStrati start with no measurements.
                    Stratigrafia(0) = Stratigrafia(j).Copy

                    For m = 0 To Stratigrafia(0).Parametri.Count - 1

                        Stratigrafia(0).Parametri(m).Misure = New Single(0) {}
                    Next

                Case "Quote"
                    ' Only stored here; merging waits until every element, the layers included,
                    ' has been read.
                    ppt = st.InnerText.Trim

            End Select
        Next
        If ppt.Length > 0 Then
            Dim strk() As String
            ' Quote is a comma-separated list of cumulative depths, so the values themselves
            ' cannot use a comma as decimal separator.
            strk = ppt.Split(",")
            Dim Q(strk.Length - 1) As Single

            For j = 0 To Q.Length - 1
                Q(j) = Valr(strk(j))
            Next
            Dim pcr As Single = 0
            For j = 0 To UBound(Stratigrafia)
                pcr += Stratigrafia(j).Spessore
            Next
            Dim ps As Integer = UBound(Q)
            ' When the survey is deeper than the last boundary, its depth becomes an extra final
            ' boundary, so the deepest layers still have one to compare against. Example: Quote
            ' 0,3,6 with Profondita 8 gives 0,3,6,8.
            If Me.Profondita > Q(ps) Then

                ps += 1
                ReDim Preserve Q(ps)
                Q(ps) = Profondita
            End If
            Me.AccorpaStrati(Q)

        End If
        If riptmp Then
            MessageBox.Show(Mlg("Il file XML era danneggiato ed è stato recuperato. Verificare i dati importati."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ImportDone = True
        ' Whatever Id the survey had is replaced with a fresh one.
        Me.Id = Progetto.NextID
        MDIParent1.StopProgress()
        MDIParent1.RibbonStatusDescription.Text = ""
        Return ImportDone
    End Function
    ''' <summary>
    ''' Builds a standalone file from the FileXMLStruttura skeleton, using its root element as the
    ''' survey element, and saves it where the user chooses; returns True only when the save dialog
    ''' is confirmed.
    ''' </summary>
    Function XmlExport() As Boolean
        XmlExport = False

        Dim Doc As XmlDocument
        Dim ClassSondaggio As XmlElement, Nome As XmlElement, Data As XmlElement
        Dim Latitudine As XmlElement, Longitudine As XmlElement, Altitudine As XmlElement
        Dim Stratigrafia As XmlElement, Falda As XmlElement
        Dim TipoProva As XmlElement, Profondita As XmlElement
        Dim Note As XmlElement
        Dim Descrizione As XmlElement
        Dim CatSuolo As XmlElement
        Doc = New XmlDocument

        Doc.LoadXml(FileXMLStruttura)
        ClassSondaggio = Doc.DocumentElement
        Nome = Doc.CreateElement("Nome") : Data = Doc.CreateElement("Data")
        ' Date, coordinates, depth, test type and flag become text through implicit conversion:
        ' the test type as its integer, the flag as True or False.
        Nome.InnerText = Me.Nome : Data.InnerText = Me.Data
        Latitudine = Doc.CreateElement("Latitudine") : Longitudine = Doc.CreateElement("Longitudine")

        Altitudine = Doc.CreateElement("Altitudine") : Descrizione = Doc.CreateElement("Descrizione")
        Profondita = Doc.CreateElement("Profondita") : Note = Doc.CreateElement("Note")

        TipoProva = Doc.CreateElement("TipoProva")

        CatSuolo = Doc.CreateElement("CategoriaSuolo")

        Falda = Doc.CreateElement("Falda")
        Latitudine.InnerText = Me.Latitudine : Longitudine.InnerText = Me.Longitudine
        Altitudine.InnerText = Me.Altitudine : Descrizione.InnerText = Me.Descrizione


        Profondita.InnerText = Me.Profondita : Note.InnerText = Me.Note : TipoProva.InnerText = CInt(Me.TipoProva)
        CatSuolo.InnerText = GetCatSuoloName(Me.CategoriaSuolo)


        Falda.InnerText = CBool(Me.Falda)

        ClassSondaggio.AppendChild(Nome)
        ClassSondaggio.AppendChild(Data)
        ClassSondaggio.AppendChild(Latitudine)
        ClassSondaggio.AppendChild(Longitudine)
        ClassSondaggio.AppendChild(Altitudine)
        ClassSondaggio.AppendChild(Descrizione)
        ClassSondaggio.AppendChild(TipoProva)
        ClassSondaggio.AppendChild(Profondita)
        ClassSondaggio.AppendChild(Falda)
        ClassSondaggio.AppendChild(CatSuolo)
        ClassSondaggio.AppendChild(Note)

        Stratigrafia = Doc.CreateElement("Stratigrafia")

        ' Only real layers from index 1 are written; the importers rebuild the template
        ' themselves.
        For i = 1 To UBound(Me.Stratigrafia)
            Me.Stratigrafia(i).XMLExport(Doc, Stratigrafia)
        Next
        ClassSondaggio.AppendChild(Stratigrafia)

        Dim ofd As New SaveFileDialog
        ofd.FileName = ""
        ofd.Filter = "CVSoil xml|*.xml"
        If ofd.ShowDialog() = DialogResult.OK Then
            Doc.Save(ofd.FileName)
            XmlExport = True
        End If
    End Function
    ''' <summary>
    ''' Writes the same elements as the standalone export into a new Node_Sondaggio element appended
    ''' to Parent, so the survey can sit inside a larger document; the element names are the ones
    ''' XMLImport(Node) matches.
    ''' </summary>
    Sub XmlExport(ByRef Doc As XmlDocument, ByRef Parent As XmlElement)
        Dim ClassSondaggio As XmlElement, Nome As XmlElement, Data As XmlElement
        Dim Latitudine As XmlElement, Longitudine As XmlElement, Altitudine As XmlElement
        Dim Stratigrafia As XmlElement, Falda As XmlElement
        Dim TipoProva As XmlElement, Profondita As XmlElement
        Dim Note As XmlElement
        Dim Descrizione As XmlElement
        Dim CatSuolo As XmlElement


        ClassSondaggio = Doc.CreateElement(Node_Sondaggio)


        Nome = Doc.CreateElement("Nome") : Data = Doc.CreateElement("Data")
        Latitudine = Doc.CreateElement("Latitudine") : Longitudine = Doc.CreateElement("Longitudine")

        Altitudine = Doc.CreateElement("Altitudine") : Descrizione = Doc.CreateElement("Descrizione")
        Falda = Doc.CreateElement("Falda") : Profondita = Doc.CreateElement("Profondita")

        Note = Doc.CreateElement("Note") : TipoProva = Doc.CreateElement("TipoProva")

        CatSuolo = Doc.CreateElement("CategoriaSuolo")

        Nome.InnerText = Me.Nome : Data.InnerText = Me.Data
        Latitudine.InnerText = Me.Latitudine : Longitudine.InnerText = Me.Longitudine
        Altitudine.InnerText = Me.Altitudine : Descrizione.InnerText = Me.Descrizione

        Falda.InnerText = CBool(Me.Falda)
        Profondita.InnerText = Me.Profondita : Note.InnerText = Me.Note : TipoProva.InnerText = CInt(Me.TipoProva)
        CatSuolo.InnerText = GetCatSuoloName(Me.CategoriaSuolo)

        ClassSondaggio.AppendChild(Nome)
        ClassSondaggio.AppendChild(Data)
        ClassSondaggio.AppendChild(Latitudine)
        ClassSondaggio.AppendChild(Longitudine)
        ClassSondaggio.AppendChild(Altitudine)
        ClassSondaggio.AppendChild(Descrizione)
        ClassSondaggio.AppendChild(TipoProva)
        ClassSondaggio.AppendChild(Profondita)
        ClassSondaggio.AppendChild(Falda)
        ClassSondaggio.AppendChild(CatSuolo)
        ClassSondaggio.AppendChild(Note)

        Stratigrafia = Doc.CreateElement("Stratigrafia")

        For i = 1 To UBound(Me.Stratigrafia)
            Me.Stratigrafia(i).XMLExport(Doc, Stratigrafia)
        Next
        ClassSondaggio.AppendChild(Stratigrafia)

        Parent.AppendChild(ClassSondaggio)


    End Sub
End Class
