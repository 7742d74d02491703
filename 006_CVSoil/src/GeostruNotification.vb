' Shows a short desktop notification: a borderless form with a coloured title strip above the
' message text, placed near the bottom-right corner of the primary screen's working area. Notifica
' plays the system exclamation sound and builds the form on the caller's thread. It then starts a
' separate thread that shows the form and widens it from zero in 40-pixel steps, keeping its right
' edge fixed so it slides in. That thread waits for the requested time while pumping messages,
' then closes the form. Clicking the title or the text closes it early.
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Classe custum per le notifiche sul desktop
''' </summary>
Public Class GeostruNotification

    ''' <summary>
    ''' Form gestione notifiche
    ''' </summary>
    Private Class CustomNotification
        Inherits Form

        Public Sub New(testo As String)
            Me.Font = New Font(Translation.bd(12255), 9)

            Me.Size = New Size(500, 100)
            Me.StartPosition = FormStartPosition.Manual
            Me.FormBorderStyle = FormBorderStyle.None
            Me.DoubleBuffered = True

            Dim screenWidth As Integer = Screen.PrimaryScreen.WorkingArea.Width
            Dim screenHeight As Integer = Screen.PrimaryScreen.WorkingArea.Height
            ' Puts the right edge on the working-area right edge and the bottom 50 pixels above
            ' the working-area bottom; with a 1920x1040 working area the location is (1420, 890).
            Me.Location = New Point(screenWidth - Me.Width, screenHeight - Me.Height - 50)

            Dim tableRoot As New TableLayoutPanel
            With tableRoot
                ' The table keeps at least 500x100, so while the form's width is animated the
                ' contents are clipped rather than reflowed.
                .MinimumSize = Me.Size
                .ColumnCount = 1
                .RowCount = 2
                .RowStyles.Clear()
                ' The title strip gets a fixed 30 pixels and the message row takes the rest of the
                ' height.
                .RowStyles.Add(New RowStyle(SizeType.Absolute, 30))
                .RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                .Margin = New Padding(0)
                .CellBorderStyle = TableLayoutPanelCellBorderStyle.Single
            End With


            Dim lblX As New Label
            With lblX
                .Text = Translation.bd(9735)
                .BackColor = Color.CornflowerBlue
                .ForeColor = Color.White
                .TextAlign = ContentAlignment.MiddleLeft
                .Padding = New Padding(5)
                .Margin = New Padding(0)
            End With
            tableRoot.Controls.Add(lblX, 0, 0)
            lblX.Dock = DockStyle.Fill


            Dim lblTesto As New Label
            With lblTesto
                .Text = testo
                .Padding = New Padding(10)
                .TextAlign = ContentAlignment.MiddleLeft
            End With
            tableRoot.Controls.Add(lblTesto, 0, 1)
            lblTesto.Dock = DockStyle.Fill

            Me.Controls.Add(tableRoot)
            tableRoot.Dock = DockStyle.Fill

            ' The two labels fill the whole table, so a click anywhere on the notification closes
            ' it.
            AddHandler lblX.Click, AddressOf RisultatoClick
            AddHandler lblTesto.Click, AddressOf RisultatoClick
        End Sub

        Private Sub RisultatoClick(sender As Object, e As EventArgs)
            Me.Close()
        End Sub
    End Class


    ''' <summary>
    ''' durataNotifica is how many milliseconds the form stays fully open after the slide-in; it
    ''' defaults to 2500.
    ''' </summary>
    Public Shared Sub Notifica(testo As String, Optional durataNotifica As Integer = 2500)
        System.Media.SystemSounds.Exclamation.Play()

        Dim notificationForm As New CustomNotification(testo)

        Dim slideThread As New Threading.Thread(
                Sub()

                    notificationForm.Visible = False
                    notificationForm.Show()

                    notificationForm.TopMost = True
                    Dim originalWidth As Integer = notificationForm.Width

                    ' The left edge is first moved to this right edge, so the form starts just
                    ' past the right side of its final place.
                    Dim screenRight As Integer = notificationForm.Location.X + originalWidth
                    notificationForm.Location =
                    New Point(screenRight, notificationForm.Location.Y)

                    ' The form begins as a zero-width strip at screenRight before it becomes
                    ' visible.
                    notificationForm.Invoke(New MethodInvoker(Sub() notificationForm.Width = 0))

                    notificationForm.Visible = True

                    Dim slideSpeed As Integer = 40

                    Dim currentWidth = 0
                    ' Each pass adds 40 pixels, capped at originalWidth, and moves the left edge
                    ' to screenRight minus the width; for 500 pixels that is 13 passes, with the
                    ' last one going from 520 down to 500.
                    While currentWidth < originalWidth

                        Threading.Thread.Sleep(5)
                        notificationForm.Width = currentWidth + slideSpeed
                        If notificationForm.Width > originalWidth Then
                            notificationForm.Width = originalWidth
                        End If


                        notificationForm.Location =
                        New Point(screenRight - notificationForm.Width, notificationForm.Location.Y)

                        Application.DoEvents()
                        currentWidth += slideSpeed
                    End While

                    ' The sleep runs on its own thread so this one can keep calling DoEvents,
                    ' which lets clicks still close the form during the wait.
                    Dim waitThread As New Threading.Thread(Sub() Threading.Thread.Sleep(durataNotifica))
                    waitThread.Start()
                    While waitThread.IsAlive
                        Application.DoEvents()
                        Continue While
                    End While

                    notificationForm.Close()
                End Sub)

        slideThread.Start()

    End Sub

End Class
