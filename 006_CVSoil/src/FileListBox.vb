' A ListBox that lists the bare file names of the files in one folder that match a wildcard
' pattern. The constructor and the setters for Path, Filter and Pattern store the new value and
' then reload the list through LoadItems. Refresh reloads the list on demand in the same way.
' Filter and Pattern share one field.
Imports System.Windows.Forms
Imports System.IO
Public Class FileListBox

    Inherits ListBox
    Private m_path As String
    Private m_filter As String

    Public Sub New(Path As String, Filter As String)
        m_path = Path
        m_filter = Filter
        ' The folder is read during construction, so an invalid pattern or an unreadable folder
        ' makes New throw.
        LoadItems()
    End Sub

    Private Sub LoadItems()
        ' When the folder is missing the list is cleared, as Refresh does.
        If Directory.Exists(m_path) Then
            Dim fname As String
            Dim results As String()
            Dim cnt As Integer
            ' BeginUpdate stops repainting during the reload, and EndUpdate in the Finally block
            ' resumes it even if GetFiles throws.
            BeginUpdate()
            Try
                Items.Clear()
                cnt = 0
                ' GetFiles returns full paths, so "folder\a.txt" is added as "a.txt".
                results = Directory.GetFiles(m_path, m_filter)
                While cnt < results.Length
                    fname = results(cnt)
                    Items.Add(System.IO.Path.GetFileName(fname))
                    cnt += 1
                End While
            Finally
                Me.EndUpdate()
            End Try
        Else
            Items.Clear()
        End If
    End Sub

    Public Property Path() As String
        Get
            Return m_path
        End Get
        Set(value As String)
            m_path = value
            LoadItems()
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return m_filter
        End Get
        Set(value As String)
            m_filter = value
            LoadItems()
        End Set
    End Property

    ''' <summary>
    ''' Pattern is an alias for Filter.
    ''' </summary>
    Public Property Pattern() As String
        Get
            Return m_filter
        End Get
        Set(value As String)
            m_filter = value
            LoadItems()
        End Set
    End Property

    ''' <summary>
    ''' Shadows only hides Control.Refresh, so a call made through a ListBox or Control reference
    ''' repaints the control and does not reload it.
    ''' </summary>
    Public Shadows Sub Refresh()
        Dim fname As String
        Dim results As String()
        Dim cnt As Integer
        BeginUpdate()
        Try
            Items.Clear()
            cnt = 0
            If Directory.Exists(m_path) Then
                results = Directory.GetFiles(m_path, m_filter)
                While cnt < results.Length
                    fname = results(cnt)
                    Items.Add(System.IO.Path.GetFileName(fname))
                    cnt += 1
                End While
            End If
        Finally
            EndUpdate()
        End Try
    End Sub

End Class
