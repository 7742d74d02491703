Imports System.Collections.Specialized
Imports C1.Win.Ribbon

''' <summary>
''' Elenco dei documenti recenti nel menu applicazione: un RecentDocumentItem per file, il più
''' recente in cima. Update porta un file in cima e salva l'elenco.
''' </summary>
Public Class RecentDocument

    Public Delegate Sub LoadDocumentDelegate(NomeFile As String, Opzione As Boolean)

    Private Const MAX_DOCUMENTI As Integer = 10

    Private ReadOnly items As RibbonItemCollection
    Private ReadOnly files As StringCollection
    Private ReadOnly loadDocument As LoadDocumentDelegate

    Public Sub New(items As RibbonItemCollection, files As StringCollection, loadDocument As LoadDocumentDelegate)
        Me.items = items
        Me.files = If(files, New StringCollection)
        Me.loadDocument = loadDocument
        Riempi()
    End Sub

    Public Sub Update(NomeFile As String)
        If String.IsNullOrEmpty(NomeFile) Then Exit Sub
        files.Remove(NomeFile)
        files.Insert(0, NomeFile)
        While files.Count > MAX_DOCUMENTI
            files.RemoveAt(files.Count - 1)
        End While
        RecentFile = files
        SaveRecentFile()
        Riempi()
    End Sub

    Private Sub Riempi()
        items.Clear()
        For Each NomeFile As String In files
            items.Add(New RecentDocumentItem(NomeFile, False, loadDocument))
        Next
    End Sub

End Class
