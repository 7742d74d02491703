' Declares part of a Windows Forms form class: an image list, a tooltip and a status-bar label,
' declared WithEvents so that Handles clauses can bind their events.
Imports System.ComponentModel
Imports System.Text.Json
Imports System.Windows.Forms

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1.Win.Command
Imports C1.Win.Ribbon
Imports C1.Win.SuperTooltip
Imports Geostru.Report
Imports Geostru.Updater

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

#Region " Component Designer generated code "

    Private WithEvents ImageList1 As System.Windows.Forms.ImageList
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Private, so code outside this class cannot set the status text directly.
    ''' </summary>
    Private WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel

#End Region

End Class
