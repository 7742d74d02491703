Imports System.Collections.ObjectModel
Imports Geostru.Translation

''' <summary>
''' Holds the project's zones and shared settings, hands out numeric IDs, fills tree views for
''' navigation and printing, and converts the whole project to and from XML.
''' </summary>
<Serializable()> Public Class ClassProgetto
    ''' <summary>
    ''' Ordered list of zones; every lookup, tree build, ID pass and XML export walks it from index
    ''' 0 upward.
    ''' </summary>
    Friend Zone As Collection(Of ClassZona)
    Friend FileModificato As Boolean
    Friend FileName As String = ""
    ''' <summary>
    ''' Last value handed out by NextID; set to 100 in the constructor and moved above all existing
    ''' IDs by RiassegnaMaxID.
    ''' </summary>
    Private MaxId As Long
    Friend TableTitleColor As Color
    Friend TableFixedColor As Color
    Friend DatiStudioTecnico As ClassDatiStudioTecnico
    ''' <summary>
    ''' Cover image held as serialized bytes rather than as an Image; Nothing means no image has
    ''' been set.
    ''' </summary>
    Private _immagineCopertina As Byte()

    Public ReadOnly Property ZippedName As String
        Get
            ' Only the last path segment is kept here, so "C:\Lavori\p.cvs" gives f = "p.cvs".
            Dim f = IO.Path.GetFileName(FileName)
            ' Puts the first character of the full path in front of the file name, so the example
            ' above yields "C·- p.cvs"; an empty FileName yields "·- ".
            Return Mid(FileName, 1, 1) & "·- " & f
        End Get

    End Property

    Sub New()
        Zone = New Collection(Of ClassZona)
        FileModificato = False
        DatiStudioTecnico = New ClassDatiStudioTecnico
        ' With this start value, the first NextID call on a new project returns 101.
        MaxId = 100
        TableTitleColor = Color.LemonChiffon
        TableFixedColor = Color.White
    End Sub

    Sub AddZona(ByVal Prova As ClassZona)
        Zone.Add(Prova)
    End Sub

    Function GetProva(ByVal Index As Integer) As ClassZona
        ' An index equal to or beyond Count returns Nothing instead of raising an out-of-range
        ' error.
        If Index < Zone.Count Then Return Zone(Index) Else Return Nothing
    End Function

    Sub ToTreeView(ByRef Tv As TreeView)
        ' Clearing first means a repeated call rebuilds the tree rather than appending a second
        ' copy.
        Tv.Nodes.Clear()
        Dim nd, Nd1, NdP, NdDatiGenerali As TreeNode
        For i = 0 To Zone.Count - 1
            nd = New TreeNode(Zone(i).Nome)

            ' The tag pairs the result of Copy with a node kind, which callers read to know what
            ' the selected node stands for.
            nd.Tag = New ClassNodeTag(Zone(i).Copy, EnumNodeType.Zona)
            nd.SelectedImageIndex = 0
            nd.ImageIndex = 0

            Dim ListaSondaggi As Object
            ' Two passes over the same surveys: pass 1 takes ordinary surveys and pass 2 takes
            ' summary ones, so summaries always appear after ordinary surveys within a zone,
            ' whatever their stored order.
            For j = 1 To 2
                If j = 1 Then
                    ListaSondaggi = (From s As ClassSondaggio In Zone(i).Sondaggi Where Not s.IsRiepilogo Select s)
                Else
                    ListaSondaggi = (From s As ClassSondaggio In Zone(i).Sondaggi Where s.IsRiepilogo Select s)
                End If

                For Each Macro As ClassSondaggio In ListaSondaggi
                    Nd1 = New TreeNode(Macro.Nome)
                    If Macro.IsRiepilogo Then
                        Nd1.ImageIndex = 4
                        Nd1.SelectedImageIndex = 4
                        Nd1.Tag = New ClassNodeTag(Macro.Copy, EnumNodeType.SondaggioRiepilogo)
                    Else
                        Nd1.ImageIndex = 1
                        Nd1.SelectedImageIndex = 1
                        Nd1.Tag = New ClassNodeTag(Macro.Copy, EnumNodeType.Sondaggio)
                    End If

                    ' Every survey node gets the same two children, general data and stratigraphy,
                    ' each identified by its node kind in the tag.
                    NdDatiGenerali = New TreeNode(ClassTranslate.Translate().Lr(501, "DATI_GENERALI"))
                    NdDatiGenerali.Tag = New ClassNodeTag(ClassTranslate.Translate().Lr(5030, "DATI_GENERALI").ToLower, EnumNodeType.DatiGenerali)
                    NdDatiGenerali.ImageIndex = 2
                    NdDatiGenerali.SelectedImageIndex = 2
                    Nd1.Nodes.Add(NdDatiGenerali)

                    ' The displayed label has hyphens turned into dots, while the tag keeps the
                    ' lowercased label without that replacement.
                    NdP = New TreeNode(ClassTranslate.Translate().Lr(5031, "STRATIGRAFIA").Replace("-", "."))
                    NdP.Tag = New ClassNodeTag(ClassTranslate.Translate().Lr(5031, "STRATIGRAFIA").ToLower, EnumNodeType.Stratigrafia)
                    NdP.ImageIndex = 3
                    NdP.SelectedImageIndex = 3
                    Nd1.Nodes.Add(NdP)

                    nd.Nodes.Add(Nd1)
                Next

            Next

            Tv.Nodes.Add(nd)
        Next


    End Sub

    ''' <summary>
    ''' Searches depth-first through zone, survey, layer and parameter, and returns the first
    ''' parameter whose ID matches, or Nothing after a full scan.
    ''' </summary>
    Public Function FindParametro(ByVal IdParametro As Long) As ClassParametroGeotecnico
        Dim j As Integer
        Dim l As Integer
        Dim i As Integer
        For i = 0 To Zone.Count - 1
            For j = 0 To Zone(i).Sondaggi.Count - 1
                ' The layer index runs from 1 up to the upper bound of the first dimension of
                ' Stratigrafia.
                For l = 1 To UBound(Zone(i).Sondaggi(j).Stratigrafia, 1)
                    For z As Integer = 0 To Zone(i).Sondaggi(j).Stratigrafia(l).Parametri.Count - 1
                        If Zone(i).Sondaggi(j).Stratigrafia(l).Parametri(z).ID = IdParametro Then
                            Return Zone(i).Sondaggi(j).Stratigrafia(l).Parametri(z)

                        End If
                    Next
                Next

            Next
        Next
        Return Nothing


    End Function

    ''' <summary>
    ''' Looks only at the survey level of each zone and returns the first survey with a matching Id.
    ''' </summary>
    Public Function FindSondaggio(ByVal IdSOndaggio As Long) As ClassSondaggio
        For i = 0 To Zone.Count - 1
            For j = 0 To Zone(i).Sondaggi.Count - 1
                If Zone(i).Sondaggi(j).Id = IdSOndaggio Then
                    Return Zone(i).Sondaggi(j)
                End If

            Next
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Compares only the top-level zones; IDs of nested items are not checked here.
    ''' </summary>
    Public Function FindZona(ByVal IdZona As Integer) As ClassZona
        For i = 0 To Zone.Count - 1
            If Zone(i).ID = IdZona Then
                Return Zone(i)
            End If

        Next
        Return Nothing
    End Function


    Public Function NextID()
        ' Incrementing before returning means the value handed out is always one above the
        ' previous MaxId, so successive calls never repeat unless MaxId is reset lower.
        MaxId += 1
        Return MaxId
    End Function

    ''' <summary>
    ''' Builds the print-selection tree: the check boxes mirror each item's Stampa flag, and each
    ''' survey lists only the parameters of its first layer that are marked Selected.
    ''' </summary>
    Sub ImpostaStampaToTreeview(ByRef Tv As TreeView)
        Dim NuovoNodo, NuovoNodo1, NuovoNodo2 As TreeNode
        Dim lz As Integer
        Tv.Nodes.Clear()
        Dim Campione = ClassTranslate.Translate().Lr(5177, "CAMPIONI")
        For i = 0 To Zone.Count - 1
            NuovoNodo = New TreeNode(Zone(i).Nome)
            NuovoNodo.Checked = Zone(i).Stampa
            lz = Zone(i).Sondaggi.Count - 1
            ' Here the tag holds the result of Copy directly, with no node kind attached as in
            ' ToTreeView.
            NuovoNodo.Tag = Zone(i).Copy


            For j = 0 To lz
                NuovoNodo1 = New TreeNode(Zone(i).Sondaggi(j).Nome)
                NuovoNodo1.Tag = Zone(i).Sondaggi(j).Copy
                NuovoNodo1.Checked = Zone(i).Sondaggi(j).Stampa
                If Zone(i).Sondaggi(j).IsRiepilogo Then
                    ' Summary surveys get the translated samples label and an empty pair of
                    ' brackets appended to their name.
                    NuovoNodo1.Text &= " " & Campione & " ()"
                End If

                For z = 0 To Zone(i).Sondaggi(j).Stratigrafia(0).Parametri.Count - 1
                    If Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(z).Selected Then
                        NuovoNodo2 = New TreeNode(Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(z).Name)
                        NuovoNodo2.Tag = Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(z).Copy
                        NuovoNodo2.Checked = Zone(i).Sondaggi(j).Stratigrafia(0).Parametri(z).Stampa
                        NuovoNodo1.Nodes.Add(NuovoNodo2)
                    End If

                Next
                NuovoNodo.Nodes.Add(NuovoNodo1)

            Next
            Tv.Nodes.Add(NuovoNodo)

        Next
        ' Expanding at the end shows every zone, survey and parameter at once.
        Tv.ExpandAll()

    End Sub

    ''' <summary>
    ''' Finds the largest ID among zones, surveys, layers and parameters together and puts MaxId one
    ''' above it.
    ''' </summary>
    Private Sub RiassegnaMaxID()
        Dim distinctIds As Integer = 0
        For Each z In Zone
            If z.ID > distinctIds Then distinctIds = z.ID
            For Each sondaggio In z.Sondaggi
                If (sondaggio.Id > distinctIds) Then
                    distinctIds = sondaggio.Id
                End If
                For Each st In sondaggio.Stratigrafia
                    If (st.ID > distinctIds) Then
                        distinctIds = st.ID
                    End If
                    For Each parametro In st.Parametri
                        If (parametro.ID > distinctIds) Then
                            distinctIds = parametro.ID
                        End If
                    Next
                Next
            Next
        Next
        ' Example: if the highest ID anywhere is 150, MaxId becomes 151 and the next NextID call
        ' returns 152; an empty project gives MaxId = 1.
        MaxId = distinctIds + 1
    End Sub

    ''' <summary>
    ''' Linear scan of the list, so each check costs one pass over every ID recorded so far.
    ''' </summary>
    Private Function CheckDuplicateId(id As Integer, ByVal Ids As List(Of Integer)) As Boolean
        For Each i In Ids
            If id = i Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Walks zones, surveys, layers and parameters in that order against a single shared list, so
    ''' an ID counts as taken no matter which level used it first. The first item seen keeps its ID
    ''' and any later holder of the same ID gets a new one from NextID.
    ''' </summary>
    Public Sub RiassegnaID()
        Dim CurrentIds As List(Of Integer) = New List(Of Integer)
        ' Must run before the loop so that every NextID value lies above all existing IDs.
        ' Example: zone 5 and survey 5 with highest ID 120 gives MaxId 121, and the survey becomes
        ' 122.
        RiassegnaMaxID()
        For Each z In Zone
            If CheckDuplicateId(z.ID, CurrentIds) Then
                z.ID = NextID()
                CurrentIds.Add(z.ID)
            Else
                CurrentIds.Add(z.ID)
            End If
            For Each sondaggio In z.Sondaggi
                If CheckDuplicateId(sondaggio.Id, CurrentIds) Then
                    sondaggio.Id = NextID()
                    CurrentIds.Add(sondaggio.Id)
                Else
                    CurrentIds.Add(sondaggio.Id)
                End If
                For Each st In sondaggio.Stratigrafia
                    If CheckDuplicateId(st.ID, CurrentIds) Then
                        st.ID = NextID()
                        CurrentIds.Add(st.ID)
                    Else
                        CurrentIds.Add(st.ID)
                    End If
                    For Each parametro In st.Parametri
                        If CheckDuplicateId(parametro.ID, CurrentIds) Then
                            parametro.ID = NextID()
                            CurrentIds.Add(parametro.ID)
                        Else
                            CurrentIds.Add(parametro.ID)
                        End If
                    Next
                Next
            Next
        Next
    End Sub

    Public Property ImmagineCoperina As Image
        Get
            ' With no stored bytes the getter returns Nothing without touching the formatter.
            If _immagineCopertina Is Nothing Then
                Return Nothing
            End If
            Dim ms As New System.IO.MemoryStream(_immagineCopertina)
            Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The project's own binder is attached before deserializing, so type resolution for
            ' the stored image goes through it.
            binaryFormatter.Binder = New BinderProgetto
            Return DirectCast(binaryFormatter.Deserialize(ms), Image)
        End Get
        Set(ByVal value As Image)
            Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim memoryStream As New System.IO.MemoryStream

            binaryFormatter.Serialize(memoryStream, value)
            ' Stores the serialized form, so the getter rebuilds a new Image from these bytes on
            ' every read.
            _immagineCopertina = memoryStream.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Loads a project, a single zone or a single survey, depending on the XML root element, and
    ''' replaces the current zones; returns False on cancel or on an unknown root.
    ''' </summary>
    Function XMLImport(Optional ByVal FName As String = "") As Boolean
        Dim AperturaFileXML As New OpenFileDialog
        AperturaFileXML.FileName = ""
        AperturaFileXML.Filter = "XML (*.xml)|*.xml"
        Dim Fine As DialogResult
        ' An empty name opens the file dialog; a supplied name skips the dialog and is treated as
        ' confirmed.
        If FName.Length = 0 Then
            Fine = AperturaFileXML.ShowDialog()
            FName = AperturaFileXML.FileName
        Else
            Fine = DialogResult.OK
        End If
        If Fine = DialogResult.OK Then

            Dim Xdocument As New System.Xml.XmlDocument
            Xdocument.Load(FName)

            Dim rootelement As System.Xml.XmlElement = Xdocument.DocumentElement
            Dim RootName = rootelement.Name
            ' The root element name selects the format. PROGETTO holds one zone per child node,
            ' Zona is one zone and GCLIENTE is one survey.
            If RootName = "PROGETTO" Then
                Zone.Clear()
                For Each nodo As System.Xml.XmlNode In rootelement.ChildNodes

                    Dim node As New ClassZona("")
                    node.XmlImport(nodo)
                    Zone.Add(node)

                Next
            ElseIf RootName = "Zona" Then
                Zone.Clear()
                Dim ZoneImport As New ClassZona("")
                ZoneImport.XmlImport(rootelement)
                Zone.Add(ZoneImport)

            ElseIf RootName = "GCLIENTE" Then
                Zone.Clear()
                Dim sondaggio As New ClassSondaggio
                sondaggio.XMLImport(rootelement)
                ' The imported survey is wrapped in a new zone named with the translated label,
                ' because the project only holds zones at its top level.
                Dim Nuovazona As New ClassZona(ClassTranslate.Translate().Lr(5028, "Zona"))
                Nuovazona.Sondaggi.Add(sondaggio)
                Zone.Add(Nuovazona)

            Else
                ' Zone is cleared only inside the recognised branches, so an unknown root leaves
                ' the current project unchanged.
                MessageBox.Show("File not valid", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return False
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Writes every zone under a PROGETTO root to a file chosen by the user; returns True only
    ''' after a successful save.
    ''' </summary>
    Function XmlExport() As Boolean
        Dim xDocument As Xml.XmlDocument
        Dim Root As Xml.XmlElement

        XmlExport = False
        xDocument = New Xml.XmlDocument
        ' PROGETTO is the same root name that XMLImport reads as a full project.
        xDocument.LoadXml("<PROGETTO></PROGETTO>")
        Root = xDocument.DocumentElement
        For i = 0 To Zone.Count - 1
            Zone(i).XmlExport(xDocument, Root)
        Next
        Dim SaveFileXML As New SaveFileDialog
        SaveFileXML.FileName = ""
        SaveFileXML.Filter = "XML (*.xml)|*.xml"
        ' The document is built before the dialog opens; if the user cancels, nothing is written
        ' and the function returns False.
        If (SaveFileXML.ShowDialog() = DialogResult.OK) Then
            xDocument.Save(SaveFileXML.FileName)
            XmlExport = True
        End If

    End Function

End Class
