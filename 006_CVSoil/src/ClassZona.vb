''' <summary>
''' Holds one zone's data and moves it between memory, copies and XML: a named area with a
''' description, client, site and test staff details, an optional image, drawing objects and a
''' collection of ClassSondaggio soundings. The constructor and both imports draw a fresh ID from
''' Progetto.NextID, while Copy keeps the source ID, so a copy and its original share one ID. Both
''' XmlExport overloads write the same child elements. One wraps them in a "root" element under a
''' parent the caller supplies. The other puts them under a "sounding" document root saved to a .zo
''' file, which the parameterless XmlImport reads back after checking that root name. ID, Imm,
''' Stampa and OggettiDisegno never go into the XML, and setParametriSondaggioRiepilogo decides
''' which parameters summary soundings mark as selected.
''' </summary>
<Serializable()> Public Class ClassZona

    ''' <summary>
    ''' Identificativo univoco della zona
    ''' </summary>
    Friend ID As Long

    ''' <summary>
    ''' Nome della zona
    ''' </summary>
    Friend Nome As String

    ''' <summary>
    ''' Descrizione della zona. 
    ''' Viene associata una "zona" per rappresentare un'area avente caratteristiche omogeneee
    ''' </summary>
    Friend Descrizione As String

    ''' <summary>
    ''' Collezione di sondaggi appartenenti alla zona
    ''' </summary>
    Friend Sondaggi As ObjectModel.Collection(Of ClassSondaggio)

    ''' <summary>
    ''' Job details for the zone; all start as empty strings and are written and read under English
    ''' tag names (client, worksite, address, country, testofficer, testdirector, note, email).
    ''' </summary>
    Friend Committente As String
    Friend Cantiere As String
    Friend Indirizzo As String
    Friend Nazione As String
    Friend OperatoreProva As String
    Friend ResponsabileProva As String
    Friend Note As String
    ''' <summary>
    ''' Optional image; it stays Nothing until set elsewhere, Copy deep-clones it, and it is not
    ''' part of the XML.
    ''' </summary>
    Friend Imm As Image
    ''' <summary>
    ''' Print flag; the constructor sets it to True, Copy carries it over, and neither import
    ''' touches it.
    ''' </summary>
    Friend Stampa As Boolean
    Friend email As String
    ''' <summary>
    ''' Lista degli oggetti grafici in piante
    ''' </summary>
    Friend OggettiDisegno As ArrayList

    ''' <summary>
    ''' Each new zone takes the next value from Progetto.NextID, so any construction, including the
    ''' one inside Copy, advances that counter. Every string field is set to empty and both lists
    ''' are created, so callers can read or append without null checks.
    ''' </summary>
    Public Sub New(Nome As String)
        '
        'Abilito la stampa
        '
        Stampa = True

        '
        'Alloco l'identificativo univoco
        '
        ID = CLng(Progetto.NextID)

        Me.Nome = Nome

        Descrizione = ""

        Sondaggi = New ObjectModel.Collection(Of ClassSondaggio)

        Committente = ""
        Cantiere = ""
        Indirizzo = ""
        Nazione = ""
        OperatoreProva = ""
        ResponsabileProva = ""
        Note = ""

        email = ""

        ' The drawing-object list is untyped, so its entries are held as Object.
        OggettiDisegno = New ArrayList

    End Sub
    ''' <summary>
    ''' Soundings are copied one by one through ClassSondaggio.Copy and the image is cloned, but
    ''' drawing objects are added by reference, so both zones share the same drawing-object
    ''' instances in separate lists.
    ''' </summary>
    Public Function Copy() As ClassZona

        Dim Zona As ClassZona
        Dim i As Integer

        Zona = New ClassZona(Me.Nome)

        With Zona

            ' Overwrites the ID the constructor just allocated, so the copy carries the source's
            ' ID.
            .ID = Me.ID
            .Descrizione = Me.Descrizione

            For i = 0 To Me.Sondaggi.Count - 1
                Zona.Sondaggi.Add(Me.Sondaggi(i).Copy)
            Next i

            .Committente = Me.Committente
            .Cantiere = Me.Cantiere
            .Note = Me.Note
            .ResponsabileProva = Me.ResponsabileProva
            .Nazione = Me.Nazione
            .OperatoreProva = Me.OperatoreProva
            .Indirizzo = Me.Indirizzo
            If Not Me.Imm Is Nothing Then
                .Imm = CType(Me.Imm.Clone, Image)
            End If
            .Stampa = Me.Stampa

            '
            'Alloco la memoria per questo nuovo tipo di strumenti
            '
            Zona.OggettiDisegno = New ArrayList
            ' A missing source list is replaced by an empty one on the source zone itself, and the
            ' copy's list then stays empty.
            If Me.OggettiDisegno Is Nothing Then
                Me.OggettiDisegno = New ArrayList
            Else
                For i = 0 To Me.OggettiDisegno.Count - 1
                    Zona.OggettiDisegno.Add(Me.OggettiDisegno(i))
                Next i
            End If
            .email = Me.email

        End With

        Return Zona

    End Function
    ''' <summary>
    ''' Se il sondaggio è un riepilogo, vengono attivati tutti i parametri del sondaggio riepilogo da stampare nei buchi
    ''' </summary>
    Public Sub setParametriSondaggioRiepilogo()
        ' For each summary sounding, every parameter of its first stratum is first selected, then
        ' deselected wherever a non-summary sounding has an unselected parameter with the same
        ' Name and Symbol in its first stratum. Example: summary has A and B; sounding 1 has A
        ' selected and B not; sounding 2 has both selected; result: A stays selected, B is
        ' deselected. When a summary exists, every sounding must have at least one stratum, since
        ' Stratigrafia(0) is read from each.
        For Each Sondaggio In Sondaggi
            If Sondaggio.IsRiepilogo Then
                For Each parametro In Sondaggio.Stratigrafia(0).Parametri
                    parametro.Selected = True
                Next parametro

                For Each sondaggioNoRiepilogo In Sondaggi
                    If Not sondaggioNoRiepilogo.IsRiepilogo Then
                        For Each parametro In sondaggioNoRiepilogo.Stratigrafia(0).Parametri
                            If Not parametro.Selected Then
                                For Each parametroDaAttivare In Sondaggio.Stratigrafia(0).Parametri
                                    ' Both Name and Symbol must match; a parameter sharing only
                                    ' one of them leaves the summary's entry selected.
                                    If parametroDaAttivare.Name = parametro.Name AndAlso parametroDaAttivare.Symbol = parametro.Symbol Then
                                        parametroDaAttivare.Selected = False
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills the zone from an already parsed element without checking that element's name. Children
    ''' are matched by tag, unknown tags are ignored, and fields whose tags are absent keep their
    ''' current values.
    ''' </summary>
    Public Sub XmlImport(Node As Xml.XmlElement)

        For Each Nodo As Xml.XmlNode In Node.ChildNodes

            Dim tmpTAG As String
            tmpTAG = Nodo.Name
            Select Case tmpTAG

                ' The zone name is stored under the tag "untitled", the same tag both exports
                ' write.
                Case "untitled"
                    Nome = Nodo.InnerText

                Case "description"
                    Descrizione = Nodo.InnerText
                ' Each child of "boreroles" becomes a new ClassSondaggio appended after any
                ' soundings already held; the list is not cleared, so importing into a populated
                ' zone accumulates soundings.
                Case "boreroles"
                    For Each subnode As Xml.XmlNode In Nodo.ChildNodes

                        Dim sondaggio As New ClassSondaggio
                        sondaggio.XMLImport(subnode)
                        Sondaggi.Add(sondaggio)

                    Next subnode

                Case "client"
                    Committente = Nodo.InnerText
                Case "worksite"
                    Cantiere = Nodo.InnerText
                Case "country"
                    Nazione = Nodo.InnerText
                Case "address"
                    Indirizzo = Nodo.InnerText
                Case "testofficer"
                    OperatoreProva = Nodo.InnerText
                Case "email"
                    email = Nodo.InnerText
                Case "testdirector"
                    ResponsabileProva = Nodo.InnerText
                Case "note"
                    Note = Nodo.InnerText

            End Select

        Next Nodo

        '
        'Alloco l'identificativo univoco
        '
        ID = CLng(Progetto.NextID)

    End Sub

    ''' <summary>
    ''' Importa da XML
    ''' </summary>
    ''' <returns>True se l'operazione va a buon fine</returns>
    Public Function XmlImport() As Boolean

        ' Returns False when the user cancels the dialog or the root element is not "sounding" in
        ' any letter case, and True only after the children have been read.
        XmlImport = False

        Dim dlg As New OpenFileDialog
        dlg.FileName = ""
        dlg.Filter = "Zones file (*.zo)|*.zo"

        If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Function

        Dim doc As New Xml.XmlDocument

        doc.Load(dlg.FileName)

        Dim Node As Xml.XmlElement

        Node = doc.DocumentElement

        '
        'Controllo il nome dell'elemento radice
        '
        If Node.Name.ToLower <> "sounding" Then
            ' The error is shown before returning False, and the zone is left unchanged.
            MessageBox.Show("ERROR 230 File did not contain data", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End If

        ' Same tag handling as XmlImport(Node); a tag added or renamed in one loop has to be
        ' changed in the other and in both exports.
        For Each Nodo As Xml.XmlNode In Node.ChildNodes

            Dim tmpTAG As String
            tmpTAG = Nodo.Name
            Select Case tmpTAG

                Case "untitled"
                    Nome = Nodo.InnerText

                Case "description"
                    Descrizione = Nodo.InnerText
                Case "boreroles"
                    For Each subnode As Xml.XmlNode In Nodo.ChildNodes

                        Dim sondaggio As New ClassSondaggio
                        sondaggio.XMLImport(subnode)
                        Sondaggi.Add(sondaggio)

                    Next subnode

                Case "client"
                    Committente = Nodo.InnerText
                Case "worksite"
                    Cantiere = Nodo.InnerText
                Case "country"
                    Nazione = Nodo.InnerText
                Case "address"
                    Indirizzo = Nodo.InnerText
                Case "testofficer"
                    OperatoreProva = Nodo.InnerText
                Case "email"
                    email = Nodo.InnerText
                Case "testdirector"
                    ResponsabileProva = Nodo.InnerText
                Case "note"
                    Note = Nodo.InnerText

            End Select

        Next Nodo

        '
        'Alloco l'identificativo univoco
        '
        ID = CLng(Progetto.NextID)

        ' The file carries no ID, so just before this the zone received a fresh one from
        ' Progetto.NextID.
        Return True

    End Function
    ''' <summary>
    ''' Appends one "root" element to Parent holding the zone's fields and soundings; doc must be
    ''' the document that owns Parent, because every element is created from doc.
    ''' </summary>
    Public Sub XmlExport(ByRef doc As Xml.XmlDocument, ByRef Parent As Xml.XmlElement)

        '
        'Anagrafica delle commessa
        '
        Dim tmpNodo As Xml.XmlElement
        tmpNodo = doc.CreateElement("untitled")
        tmpNodo.InnerText = Nome

        Dim tmpCdata As Xml.XmlElement
        ' The wrapper is named "root" here, while the file-level export writes the same children
        ' directly under "sounding".
        tmpCdata = doc.CreateElement("root")
        Dim tmpNodoRoot As Xml.XmlElement
        tmpNodoRoot = doc.CreateElement("description")
        tmpNodoRoot.InnerText = Descrizione

        '
        'Sondaggi della zona
        '
        Dim tmpboreroles As Xml.XmlElement
        tmpboreroles = doc.CreateElement("boreroles")

        For i As Integer = 0 To Sondaggi.Count - 1
            ' Each sounding writes itself into boreroles; with no soundings an empty boreroles
            ' element is still written.
            Sondaggi(i).XmlExport(doc, tmpboreroles)
        Next i

        Dim tmpclient As Xml.XmlElement
        tmpclient = doc.CreateElement("client")
        tmpclient.InnerText = Committente

        Dim tmpworksite As Xml.XmlElement
        tmpworksite = doc.CreateElement("worksite")
        tmpworksite.InnerText = Cantiere

        Dim tmpcountry As Xml.XmlElement
        tmpcountry = doc.CreateElement("country")
        tmpcountry.InnerText = Nazione

        Dim tmpaddress As Xml.XmlElement
        tmpaddress = doc.CreateElement("address")
        tmpaddress.InnerText = Indirizzo


        Dim tmpemail As Xml.XmlElement
        tmpemail = doc.CreateElement("email")
        tmpemail.InnerText = email

        Dim tmptestofficer As Xml.XmlElement
        tmptestofficer = doc.CreateElement("testofficer")
        tmptestofficer.InnerText = OperatoreProva


        Dim tmptestdirector As Xml.XmlElement
        tmptestdirector = doc.CreateElement("testdirector")
        tmptestdirector.InnerText = ResponsabileProva

        Dim tmpnote As Xml.XmlElement
        tmpnote = doc.CreateElement("note")
        tmpnote.InnerText = Note

        '
        'Creazione del documento
        '
        tmpCdata.AppendChild(tmpNodo)
        tmpCdata.AppendChild(tmpNodoRoot)
        tmpCdata.AppendChild(tmpboreroles)
        tmpCdata.AppendChild(tmpclient)
        tmpCdata.AppendChild(tmpworksite)
        tmpCdata.AppendChild(tmpaddress)
        tmpCdata.AppendChild(tmpcountry)
        tmpCdata.AppendChild(tmptestofficer)
        tmpCdata.AppendChild(tmpemail)
        tmpCdata.AppendChild(tmptestdirector)
        tmpCdata.AppendChild(tmpnote)

        Parent.AppendChild(tmpCdata)

    End Sub

    ''' <summary>
    ''' The whole document is built before the save dialog opens, so every sounding's export runs
    ''' even if the user then cancels. Returns False on cancel and True after doc.Save.
    ''' </summary>
    Public Function XmlExport() As Boolean

        Dim doc As Xml.XmlDocument = New Xml.XmlDocument
        ' "sounding" is the root name the parameterless XmlImport checks for when it reads a .zo
        ' file.
        doc.LoadXml("<sounding></sounding>")

        Dim Node As Xml.XmlElement
        Node = doc.DocumentElement

        '
        'Anagrafica delle commessa
        '
        Dim tmpNodo As Xml.XmlElement
        tmpNodo = doc.CreateElement("untitled")
        tmpNodo.InnerText = Nome

        Dim tmpNodoRoot As Xml.XmlElement
        tmpNodoRoot = doc.CreateElement("description")
        tmpNodoRoot.InnerText = Descrizione

        '
        'Sondaggi della zona
        '
        Dim tmpboreroles As Xml.XmlElement
        tmpboreroles = doc.CreateElement("boreroles")

        For i As Integer = 0 To Sondaggi.Count - 1
            Sondaggi(i).XmlExport(doc, tmpboreroles)
        Next i

        Dim tmpclient As Xml.XmlElement
        tmpclient = doc.CreateElement("client")
        tmpclient.InnerText = Committente

        Dim tmpworksite As Xml.XmlElement
        tmpworksite = doc.CreateElement("worksite")
        tmpworksite.InnerText = Cantiere

        Dim tmpcountry As Xml.XmlElement
        tmpcountry = doc.CreateElement("country")
        tmpcountry.InnerText = Nazione

        Dim tmpaddress As Xml.XmlElement
        tmpaddress = doc.CreateElement("address")
        tmpaddress.InnerText = Indirizzo

        Dim tmptestofficer As Xml.XmlElement
        tmptestofficer = doc.CreateElement("testofficer")
        tmptestofficer.InnerText = OperatoreProva

        Dim tmpemail As Xml.XmlElement
        tmpemail = doc.CreateElement("email")
        tmpemail.InnerText = email

        Dim tmptestdirector As Xml.XmlElement
        tmptestdirector = doc.CreateElement("testdirector")
        tmptestdirector.InnerText = ResponsabileProva

        Dim tmpnote As Xml.XmlElement
        tmpnote = doc.CreateElement("note")
        tmpnote.InnerText = Note

        '
        'Creazione del documento
        '
        Node.AppendChild(tmpNodo)
        Node.AppendChild(tmpNodoRoot)
        Node.AppendChild(tmpboreroles)
        Node.AppendChild(tmpclient)
        Node.AppendChild(tmpworksite)
        Node.AppendChild(tmpaddress)
        Node.AppendChild(tmpcountry)
        Node.AppendChild(tmptestofficer)
        Node.AppendChild(tmpemail)
        Node.AppendChild(tmptestdirector)
        Node.AppendChild(tmpnote)

        '
        'Apro il file di dialogo
        '
        Dim dlg As New SaveFileDialog

        dlg.Filter = "Zones file (*.zo)|*.zo"
        dlg.FileName = ""

        If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Function

        ' Only the file is written; no field of the zone changes here.
        doc.Save(dlg.FileName)

        XmlExport = True

    End Function

End Class
