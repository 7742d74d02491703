Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.Reflection
Imports CVSoil

''' <summary>
''' Answers, in order, the modal windows that a job opens, from a timer that ticks inside their
''' loops; a window with no answer left is closed. An answer is an action on the window (of the
''' window's type) or a text: a file dialog takes it as the chosen path ("" cancels it), another
''' window as the name of its DialogResult. The titles, the texts of the message boxes (read from
''' Mono's box) and the folders the file dialogs start in are kept; an answer that fails closes its
''' window and fails the test when the answers are disposed.
''' </summary>
Friend NotInheritable Class Risposte
    Implements IDisposable

    Private ReadOnly _risposte As New Queue(Of [Delegate])
    Private ReadOnly _visti As New List(Of Form)
    Private ReadOnly _timer As New Timer With {.Interval = 50}
    Private _errore As Exception
    Public ReadOnly Titoli As New List(Of String)
    Public ReadOnly Testi As New List(Of String)
    Public ReadOnly Cartelle As New List(Of String)

    Public Sub New(ParamArray risposte() As Object)
        For Each a In risposte
            Dim testo = TryCast(a, String)
            _risposte.Enqueue(If(testo Is Nothing, CType(a, [Delegate]), New Action(Of Form)(Sub(w) Rispondi(w, testo))))
        Next
        AddHandler _timer.Tick, AddressOf Tick
        _timer.Start()
    End Sub

    ''' <summary>The answers not used yet.</summary>
    Public ReadOnly Property Rimaste As Integer
        Get
            Return _risposte.Count
        End Get
    End Property

    ''' <summary>A text answer: the path in Mono's file dialog (or its Cancel), else the DialogResult of that name.</summary>
    Friend Shared Sub Rispondi(w As Form, testo As String)
        If w.GetType().Name <> "DialogForm" Then
            w.DialogResult = CType([Enum].Parse(GetType(DialogResult), testo), DialogResult)
            Return
        End If
        Dim dialog = Campo(w, "owner")
        If testo.Length = 0 Then
            CType(Campo(dialog, "cancelButton"), Button).PerformClick()
        Else
            CType(Campo(dialog, "fileNameComboBox"), ComboBox).Text = testo
            CType(Campo(dialog, "openSaveButton"), Button).PerformClick()
        End If
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each w As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not w.Modal OrElse Not w.Visible OrElse _visti.Contains(w) Then Continue For
            _visti.Add(w)
            Titoli.Add(w.Text)
            Select Case w.GetType().Name
                Case "MessageBoxForm" : Testi.Add(CStr(Campo(w, "msgbox_text")))
                Case "DialogForm" : Cartelle.Add(CType(Campo(w, "owner"), FileDialog).InitialDirectory)
            End Select
            If _risposte.Count = 0 Then
                w.Close()
                Continue For
            End If
            Try
                _risposte.Dequeue().DynamicInvoke(w)
            Catch ex As Exception
                If _errore Is Nothing Then _errore = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
                w.Close()
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
        If _errore IsNot Nothing Then Throw New Exception(_errore.Message, _errore)
    End Sub

End Class

''' <summary>
''' Tests that each run in the main window as the program starts it (StartMainForm); after each test
''' the window is closed (CloseMainForm) and the temporary files that the test took are deleted.
''' </summary>
Public MustInherit Class MainFormTests
    Implements IDisposable

    Protected ReadOnly f As MDIParent1 = StartMainForm()
    Private ReadOnly files As New List(Of String)

    ''' <summary>A temporary file name (TempFile), deleted after the test.</summary>
    Protected Function Temp(extension As String) As String
        Dim file = TempFile(extension)
        files.Add(file)
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not f.IsDisposed Then CloseMainForm(f)
        files.ForEach(AddressOf IO.File.Delete)
    End Sub

End Class

''' <summary>
''' The main window as the program starts it, and a project built the way the program builds one.
''' </summary>
Friend Module FileJobHelpers

    ''' <summary>
    ''' The main window, started; the windows of the start (the activation window of the unlicensed
    ''' copy, its DEMO message) take the answers given, else they are closed.
    ''' </summary>
    Friend Function StartMainForm(ParamArray risposte() As Object) As MDIParent1
        Dim f As MDIParent1 = CVSoil.My.MyProject.Forms.MDIParent1
        Using New Risposte(risposte)
            f.Show()
            Application.DoEvents()
        End Using
        ClassPub.ElencoErrori.Clear()
        Return f
    End Function

    ''' <summary>
    ''' Closes the windows that the test left open, then the main window without the save prompts of
    ''' the open editor and of the project, and drops the errors collected meanwhile.
    ''' </summary>
    Friend Sub CloseMainForm(f As MDIParent1)
        For Each w In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot f).ToList()
            w.Close()
        Next
        Module_PreClickOnce.OpenedControl = Nothing
        Progetto.FileModificato = False
        f.Close()
        ClassPub.ElencoErrori.Clear()
    End Sub

    ''' <summary>The field of that name (private ones too, also of a base class), or Nothing.</summary>
    Friend Function Campo(o As Object, nome As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            Dim f = t.GetField(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        End While
        Return Nothing
    End Function

    ''' <summary>The property of that name (private ones too: the form's WithEvents controls).</summary>
    Friend Function Membro(o As Object, nome As String) As Object
        Return o.GetType().GetProperty(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Friend Function TempFile(extension As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "cvsoil-" & Guid.NewGuid().ToString("N") & extension)
    End Function

    ''' <summary>
    ''' Two zones: the first with two boreholes, the second with one; each borehole has two layers
    ''' whose friction angle and NSPT hold measurements (up to four), calculated.
    ''' </summary>
    Friend Function SampleProject(Optional measures As Integer = 4) As ClassProgetto
        Progetto = New ClassProgetto
        For z = 1 To 2
            Dim zona As New ClassZona("Zone " & z)
            zona.Committente = "Client " & z
            zona.Indirizzo = "Street " & z
            zona.Note = "Note " & z
            For b = 1 To 3 - z
                Dim s As New ClassSondaggio("BH " & z & "." & b)
                s.Latitudine = 41.5F + b
                s.Longitudine = 12.25F
                s.Profondita = 10 + b
                s.Falda = 1
                s.Descrizione = "Borehole " & b
                s.Stratigrafia(0) = New ClassStrato
                s.Stratigrafia(0).AggiungiTuttiParametri()
                For l = 1 To 2
                    Dim st As New ClassStrato("Layer " & l)
                    st.AggiungiTuttiParametri()
                    st.Spessore = 1.5F * l
                    st.colore = Color.FromArgb(200, 100 + l, 50).ToArgb()
                    For Each i In {0, 8}
                        Dim p = st.Parametri(i)
                        p.Selected = True
                        p.Misure = New Single() {0, 28 + l, 30.5F, 31 + b, 29.25F + z}.Take(measures + 1).ToArray()
                        p.Calcola()
                    Next
                    s.AddStrato(st)
                Next
                zona.Sondaggi.Add(s)
            Next
            Progetto.AddZona(zona)
        Next
        Return Progetto
    End Function

    ''' <summary>
    ''' The data of a project, zone by zone, as text (IDs and pictures left out).
    ''' </summary>
    Friend Function Describe(p As ClassProgetto) As String
        Dim sb As New System.Text.StringBuilder
        For Each z In p.Zone
            sb.AppendLine(String.Join("|", z.Nome, z.Descrizione, z.Committente, z.Cantiere, z.Indirizzo, z.Nazione, z.Note, z.email))
            For Each s In z.Sondaggi
                sb.AppendLine(String.Join("|", s.Nome, s.Descrizione, s.Latitudine, s.Longitudine, s.Altitudine, s.Profondita, s.Falda, s.Note, s.Data, s.TipoProva, s.CategoriaSuolo, s.IsRiepilogo))
                For l = 1 To UBound(s.Stratigrafia)
                    Dim st = s.Stratigrafia(l)
                    sb.AppendLine(String.Join("|", st.Nome, st.Descrizione, st.Spessore, st.colore, st.Parametri.Count))
                    For Each par In st.Parametri.Where(Function(x) x.Selected)
                        sb.AppendLine(String.Join("|", par.Type, par.TipoElaborazione, par.TipoRisultato, String.Join(";", par.Misure), par.Media, par.Devstandard, par.ValoreCaratteristico))
                    Next
                Next
            Next
        Next
        Return sb.ToString()
    End Function

End Module
