' Shows one recent file as a ribbon list entry, made of the file name, a pin toggle after it and
' the full path as tooltip. Clicking the entry passes the full path and False to the load delegate
' given by the owner. Pinned reports the toggle's current pressed state.
Imports C1.Win.Ribbon
Imports System.IO

Public Class RecentDocumentItem
    Inherits RibbonListItem

    Private ReadOnly label As RibbonLabel
    WithEvents pin As RibbonToggleButton
    Private ReadOnly fullFileName_Renamed As String

    Private ReadOnly loadDocument As RecentDocument.LoadDocumentDelegate

    Public Sub New(fullFileName_Renamed As String, pinned As Boolean, loadDocument As RecentDocument.LoadDocumentDelegate)
        Me.fullFileName_Renamed = fullFileName_Renamed
        Me.loadDocument = loadDocument

        ' FileInfo.Name keeps only the last path segment, so "C:\Data\prova.dat" is shown as
        ' "prova.dat".
        Dim fileName = (New FileInfo(fullFileName_Renamed)).Name

        label = New RibbonLabel(fileName)
        pin = New RibbonToggleButton()
        ' The toggle starts in the pinned state passed in, and Pinned reads it back from the same
        ' button.
        pin.Pressed = pinned
        SetPinned()

        Items.Add(label)
        Items.Add(pin) 'posizionarlo dopo label
        ToolTip = fullFileName_Renamed

    End Sub

    Private Sub pin_PressedChanged(sender As System.Object, e As System.EventArgs) Handles pin.PressedChanged
        SetPinned()
    End Sub

    Private Sub [RibbonItemClick](sender As Object, e As EventArgs) Handles Me.Click
        loadDocument(FullFileName, False)
    End Sub

    Private Sub SetPinned()
        Dim isPinned = pin.Pressed
    End Sub

    Public ReadOnly Property FullFileName() As String
        Get
            Return fullFileName_Renamed
        End Get
    End Property

    Public ReadOnly Property Pinned() As Boolean
        Get
            Return pin.Pressed
        End Get
    End Property

End Class
