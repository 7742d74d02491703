' Builds a non-modal promotional strip: a panel holding a docked four-column table with an icon, a
' one-line title and body, an action button and a close button. Its text and icon come from Promo,
' the action button opens the promo link, and the close button records the product key as shown
' before removing and disposing the bar. Sizes start in logical 96-dpi units and are rescaled to
' device pixels once the handle exists, while OnPaint draws the accent stripe and bottom border on
' every repaint.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

Namespace DormetoAI
Public Class AIPromoInfoBar
    Inherits Panel

    ''' <summary>Mono lacks Control.LogicalToDeviceUnits: logical units (96 dpi) to pixels of this screen.</summary>
    Private Shadows Function LogicalToDeviceUnits(ByVal value As Integer) As Integer
        Using g As Graphics = Me.CreateGraphics()
            ' CInt rounds half to even, e.g. 46 at 120 dpi gives 57.5, which becomes 58, and 24 at
            ' 144 dpi gives 36.
            Return CInt(value * g.DpiX / 96)
        End Using
    End Function

    ' ---------------------------------------------------------------
    ' AIPromoInfoBar — Friendlier promo box (light blue card with left accent stripe)
    ' Non-modal.
    ' Default height scaled DPI-aware in OnHandleCreated.
    ' ---------------------------------------------------------------

    Private Const BASE_HEIGHT As Integer = 46
    Private Const BASE_ICON As Integer = 24
    Private Const BASE_STRIPE As Integer = 4

    ''' <summary>
    ''' Palette shared by every instance; CAccent fills both the action button and the painted
    ''' stripe so they match.
    ''' </summary>
    Private Shared ReadOnly CBackground As Color = Color.FromArgb(235, 243, 252)
    Private Shared ReadOnly CBorder As Color = Color.FromArgb(199, 224, 244)
    Private Shared ReadOnly CAccent As Color = Color.FromArgb(15, 108, 189)
    Private Shared ReadOnly CAccentHover As Color = Color.FromArgb(17, 94, 163)
    Private Shared ReadOnly CTitle As Color = Color.FromArgb(32, 31, 30)
    Private Shared ReadOnly CBody As Color = Color.FromArgb(66, 66, 66)

    ''' <summary>
    ''' Kept as a field because OnHandleCreated resizes the icon after construction.
    ''' </summary>
    Private ReadOnly _pic As PictureBox
    ''' <summary>
    ''' Key written by MarkShown when the user dismisses the bar.
    ''' </summary>
    Private ReadOnly _productKey As String

    Public Sub New(productKey As String)
        _productKey = productKey

        Me.BackColor = CBackground
        Me.Height = BASE_HEIGHT
        ' The 14-pixel left padding keeps the docked grid clear of the stripe painted from x = 0.
        Me.Padding = New Padding(14, 4, 6, 8)

        ' Texts are read once here, so later override or language changes do not alter a bar that
        ' already exists.
        Dim t = Promo.Strings()

        ' Icon image — single compact icon
        _pic = New PictureBox() With {
            .SizeMode = PictureBoxSizeMode.Zoom,
            .Width = BASE_ICON, .Height = BASE_ICON,
            .Margin = New Padding(2, 2, 6, 2),
            .Anchor = AnchorStyles.None
        }
        ' Icon can return Nothing, in which case the picture box stays empty but keeps its column
        ' width.
        _pic.Image = Promo.Icon()

        Dim lblTitle As New Label() With {
            .AutoSize = True,
            .Text = t.Title,
            .Font = New Font(Font, FontStyle.Bold),
            .ForeColor = CTitle,
            .Margin = New Padding(0, 0, 6, 0)
        }

        Dim lblBody As New Label() With {
            .AutoSize = True,
            .Text = t.Body,
            .ForeColor = CBody,
            .Margin = New Padding(0)
        }

        ' Horizontal grid: icon / text / CTA / dismiss
        Dim grid As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 4, .RowCount = 1,
            .BackColor = Color.Transparent,
            .Margin = New Padding(0)
        }
        ' Only column 1 takes a percentage, so it absorbs all spare width and pushes the two
        ' buttons to the right edge.
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))

        grid.Controls.Add(_pic, 0, 0)

        ' Text row (title + body) as FlowLayoutPanel anchored left
        Dim textFlow As New FlowLayoutPanel() With {
            .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = False,
            .AutoSize = True,
            .BackColor = Color.Transparent,
            .Margin = New Padding(0),
            .Anchor = AnchorStyles.Left
        }
        textFlow.Controls.Add(lblTitle)
        textFlow.Controls.Add(lblBody)
        grid.Controls.Add(textFlow, 1, 0)

        Dim btnOpen As New Button() With {
            .Text = t.OpenLabel,
            .AutoSize = True,
            .FlatStyle = FlatStyle.Flat,
            .BackColor = CAccent,
            .ForeColor = Color.White,
            .Padding = New Padding(10, 2, 10, 2),
            .Margin = New Padding(4, 2, 4, 2),
            .Cursor = Cursors.Hand,
            .UseVisualStyleBackColor = False,
            .Anchor = AnchorStyles.None
        }
        btnOpen.FlatAppearance.BorderSize = 0
        btnOpen.FlatAppearance.MouseOverBackColor = CAccentHover
        ' OpenSite catches its own failures, so a click never throws out of this handler.
        AddHandler btnOpen.Click, Sub() Promo.OpenSite()
        grid.Controls.Add(btnOpen, 2, 0)

        Dim btnX As New Button() With {
            .Text = ChrW(&HD7), ' multiplication sign as clean "×"
            .Width = 26,
            .FlatStyle = FlatStyle.Flat,
            .ForeColor = Color.FromArgb(97, 97, 97),
            .Margin = New Padding(0, 2, 0, 2),
            .Cursor = Cursors.Hand,
            .Anchor = AnchorStyles.None
        }
        btnX.FlatAppearance.BorderSize = 0
        btnX.FlatAppearance.MouseOverBackColor = Color.FromArgb(212, 228, 244)
        Dim tt As New ToolTip()
        tt.SetToolTip(btnX, t.DismissLabel)
        ' The flag is written before Dismiss disposes the bar, so ShouldShow returns False
        ' afterwards even if removal then fails.
        AddHandler btnX.Click, Sub()
                                   MarkShown(_productKey)
                                   Dismiss()
                               End Sub
        grid.Controls.Add(btnX, 3, 0)

        Me.Controls.Add(grid)
    End Sub

    ''' <summary>Called after handle creation: scales the default height and icon size to the current DPI.</summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' Any failure in scaling is swallowed, leaving the unscaled base height and icon size.
        Try
            Me.Height = Me.LogicalToDeviceUnits(BASE_HEIGHT)

            Dim iconPx As Integer = Me.LogicalToDeviceUnits(BASE_ICON)
            _pic.Width = iconPx
            _pic.Height = iconPx
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Try
            ' Strong left accent stripe
            Dim stripePx As Integer = Me.LogicalToDeviceUnits(BASE_STRIPE)
            Using brush As New SolidBrush(CAccent)
                ' The stripe spans the current Height, so it follows the rescaled height set in
                ' OnHandleCreated.
                e.Graphics.FillRectangle(brush, 0, 0, stripePx, Me.Height)
            End Using
            ' Bottom border
            Using pen As New Pen(CBorder)
                ' Drawing at Height - 1 puts the border on the last visible pixel row.
                e.Graphics.DrawLine(pen, 0, Me.Height - 1, Me.Width, Me.Height - 1)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Removal from the parent comes first so the host's layout reflows, then disposal frees the
    ''' handle and child controls; errors are swallowed.
    ''' </summary>
    Private Sub Dismiss()
        Try
            Dim host = Me.Parent
            If host IsNot Nothing Then host.Controls.Remove(Me)
            Me.Dispose()
        Catch
        End Try
    End Sub
End Class
End Namespace
