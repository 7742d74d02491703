Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.Reflection
Imports CVSoil

''' <summary>
''' Answers, in order, the modal windows that a job opens on Mono: a file dialog gets the given
''' path (or Cancel when the answer is ""), a message box gets the named DialogResult. What the
''' dialogs showed is kept for the asserts.
''' </summary>
Friend Class DialogAnswers
    Implements IDisposable

    Private ReadOnly answers As Queue(Of String)
    Private WithEvents timer As New Timer With {.Interval = 50}
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Folders As New List(Of String)

    Friend Sub New(ParamArray answers() As String)
        Me.answers = New Queue(Of String)(answers)
        timer.Start()
    End Sub

    Friend ReadOnly Property Left As Integer
        Get
            Return answers.Count
        End Get
    End Property

    Private Shared Function Field(o As Object, name As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            Dim f = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        End While
        Return Nothing
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse answers.Count = 0 Then Continue For
            Select Case f.GetType().Name
                Case "DialogForm"
                    Dim dialog = CType(Field(f, "owner"), FileDialog)
                    Folders.Add(dialog.InitialDirectory)
                    Dim answer = answers.Dequeue()
                    If answer.Length = 0 Then
                        CType(Field(dialog, "cancelButton"), Button).PerformClick()
                    Else
                        CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = answer
                        CType(Field(dialog, "openSaveButton"), Button).PerformClick()
                    End If
                Case "MessageBoxForm"
                    Messages.Add(CStr(Field(f, "msgbox_text")))
                    f.DialogResult = CType([Enum].Parse(GetType(DialogResult), answers.Dequeue()), DialogResult)
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class

''' <summary>
''' The main window as the program starts it, and a project built the way the program builds one.
''' </summary>
Friend Module FileJobHelpers

    Friend Function StartMainForm() As MDIParent1
        Dim f As MDIParent1 = CVSoil.My.MyProject.Forms.MDIParent1
        f.Show()
        Application.DoEvents()
        ClassPub.ElencoErrori.Clear()
        Return f
    End Function

    Friend Sub CloseMainForm(f As MDIParent1)
        Progetto.FileModificato = False
        f.Close()
    End Sub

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
