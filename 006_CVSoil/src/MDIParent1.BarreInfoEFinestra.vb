' Manages two optional information bars stacked under the ribbon of the main window (an AI promo
' and a maintenance notice), along with the window icon, license expiry checks, cleanup on
' closing, splitter painting and the initial empty project. Both bar routines follow the same
' pattern: remove any bar of that type, ask a helper whether to show it, then add it with top
' docking and reorder it so it sits right below the ribbon. Failures in bars, icon and closing are
' swallowed so they never stop the form. The two project-setup routines each build a new project
' holding one default area and load it into the tree.
Imports System.IO
Imports CVSoil.DormetoAI ' aggiunta per AI
Imports CVSoil.DormetoMaintenance
Imports C1.Win.FlexGrid
Imports C1.Win.List
Imports Dormeto.GeneralTypes
Imports Geostru.Translation
Imports GeostruLicenseWP

Partial Public Class MDIParent1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on form load so the promo bar can appear as soon as the window opens.
    ''' </summary>
    Private Sub MDIParent1_AddAIPromoIfNeeded(sender As Object, e As EventArgs) Handles Me.Load
        AddAIPromoIfNeeded()
    End Sub

    ''' <summary>
    ''' Remove-then-add lets this run again at any time, as the ribbon text box does, while leaving
    ''' at most one promo bar. Any exception is ignored so that a promo failure cannot block the
    ''' form.
    ''' </summary>
    Private Sub AddAIPromoIfNeeded()
        Try
            ' Remove any existing promo info bar to avoid duplicates
            For i As Integer = Me.Controls.Count - 1 To 0 Step -1
                If TypeOf Me.Controls(i) Is AIPromoInfoBar Then
                    Dim lOldPromo As Control = Me.Controls(i)
                    Me.Controls.Remove(lOldPromo)
                    lOldPromo.Dispose()
                End If
            Next
            ' Check if the toolbar should be shown (4 weeks cycle)
            If Not Promo.ShouldShow(KEY_AI_ASSISTANT) Then
                Return
            End If

            Dim lPromoBar As Control = Promo.CreateInfoBar(KEY_AI_ASSISTANT)
            ' Position toolbar correctly
            lPromoBar.Dock = DockStyle.Top
            Me.Controls.Add(lPromoBar)
            ' The ribbon goes to the last child index. WinForms docks children from the highest
            ' index down, so the ribbon claims the top edge first.
            C1Ribbon1.SendToBack()
            ' For example, with 5 children the ribbon is at 4 and the bar is moved to 3, so it
            ' docks directly under the ribbon and above the rest of the content.
            Me.Controls.SetChildIndex(lPromoBar, Me.Controls.Count - 2)

        Catch
            ' Non critico
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every key press but acts only on Enter. The text is trimmed and upper-cased, so
    ''' either keyword matches in any case. Other text is left untouched in the box.
    ''' </summary>
    Private Sub RibbonTextBox1_KeyPressPromo(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles RibbonTextBox1.KeyPress
        ' Secret command: resets the AI toolbar flag and shows the toolbar again
        Try
            If e.KeyChar <> ChrW(13) Then Return

            Dim cmd As String = RibbonTextBox1.Text.Trim().ToUpperInvariant()
            If cmd = "TESTMITO" OrElse cmd = "REMOVEMITO" Then
                Promo.ResetFlag(KEY_AI_ASSISTANT)
                AddAIPromoIfNeeded()
                RibbonTextBox1.Text = ""
            End If
        Catch
        End Try
    End Sub

    Private Sub MDIParent1_AddMaintenanceIfNeeded(sender As Object, e As EventArgs) Handles Me.Load
        AddMaintenanceIfNeeded()
    End Sub
    ''' <summary>
    ''' The icon path is the startup folder combined with the shared resources prefix plus the file
    ''' name. If the file is missing or cannot be loaded, the default icon stays.
    ''' </summary>
    Private Sub SetIcon(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Dim iconPath As String = Path.Combine(Application.StartupPath, PATHSHARERESOURCES & "dormeto.ico")
            If File.Exists(iconPath) Then
                Me.Icon = New Icon(iconPath)
            End If

        Catch
            ' Resta l'icona di default, se qualcosa va storto
        End Try
    End Sub
    ''' <summary>
    ''' Same remove-then-add pattern as the promo bar. Here, whether the bar is shown and what it
    ''' contains depend on the license expiration date.
    ''' </summary>
    Private Sub AddMaintenanceIfNeeded()
        Try
            ' Remove any existing maintenance info bar to avoid duplicates
            For i As Integer = Me.Controls.Count - 1 To 0 Step -1
                If TypeOf Me.Controls(i) Is MaintenanceInfoBar Then
                    Dim lOldMaintenance As Control = Me.Controls(i)
                    Me.Controls.Remove(lOldMaintenance)
                    lOldMaintenance.Dispose()
                End If
            Next

            ' Check if the toolbar should be shown (4 weeks cycle)
            Dim lExpiration As DateTime
            Dim lLicenza As Class_WPActivation = ClassRegistrazione.LicenzaGPA_WP
            If lLicenza Is Nothing Then Return

            ' If the expiration date cannot be read, no bar is shown, rather than one with an
            ' unknown date.
            Try
                lExpiration = lLicenza.ExpirationDateReturnedActivation
            Catch
                Return
            End Try

            If Not Maintenance.ShouldShow(KEY_MAINTENANCE_GPA, lExpiration) Then
                Return
            End If

            Dim lMaintenanceBar As Control = Maintenance.CreateInfoBar(KEY_MAINTENANCE_GPA, lExpiration)
            ' Position toolbar correctly
            lMaintenanceBar.Dock = DockStyle.Top
            Me.Controls.Add(lMaintenanceBar)
            C1Ribbon1.SendToBack()
            ' Whichever of the two bars is added last lands at Count-2, directly under the ribbon,
            ' and the earlier bar moves one index down, below it.
            Me.Controls.SetChildIndex(lMaintenanceBar, Me.Controls.Count - 2)

        Catch
            ' Non critico
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when Maintenance.IsExpired reports the date as expired, after the
    ''' expired-feature message has been shown. A missing license, an unreadable date, a date not
    ''' expired or any exception all give False.
    ''' </summary>
    Friend Function Licensed() As Boolean
        Try
            Dim lLicenza As Class_WPActivation = ClassRegistrazione.LicenzaGPA_WP

            If lLicenza Is Nothing Then Return False
            Dim dataAttuale As Date
            Try
                dataAttuale = lLicenza.ExpirationDateReturnedActivation
            Catch
                Return False
            End Try
            If Maintenance.IsExpired(KEY_MAINTENANCE_GPA, dataAttuale) Then
                Maintenance.ShowExpiredFeatureMessage(Me, dataAttuale)
            Else
                Return False
            End If
            Return True

        Catch
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Saves the latest edits, removes the project, then asks about unsaved changes. After that it
    ''' disposes the open editor, empties both split panels and records the end of use. Exceptions
    ''' are swallowed so the window can still close.
    ''' </summary>
    Private Sub MDIParent1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            SalvaUltimeModifiche(False)
LabelAA:            '-----Eliminazione oggetto clsProgetto
            RemoveProgetto()

            If Progetto.FileModificato Then
                Dim lDrSalva As Integer
                VerificaModifiche(lDrSalva)

                ' A positive answer cancels closing, and Exit Try skips every later cleanup step,
                ' so the editor and panels stay usable.
                If lDrSalva > 0 Then
                    e.Cancel = True
                    Exit Try
                End If
            End If

            '------Chiusura controlli aperti
            If OpenedControl IsNot Nothing Then
                ' Exact type comparison, so a subclass of these controls skips these branches and
                ' reaches only the plain Dispose below.
                If OpenedControl.GetType Is GetType(ControlSondaggio) Then
                    CType(OpenedControl, ControlSondaggio).Dispose()
                ElseIf OpenedControl.GetType Is GetType(ControlSondaggioDatiGen) Then
                    CType(OpenedControl, ControlSondaggioDatiGen).ControlWebBrowser1.Dispose()
                    CType(OpenedControl, ControlSondaggioDatiGen).Dispose()
                ElseIf OpenedControl.GetType Is GetType(ControlZona) Then
                    CType(OpenedControl, ControlZona).ControlWebBrowser1.Dispose()
                    CType(OpenedControl, ControlZona).Dispose()
                End If
            End If

            If OpenedControl IsNot Nothing Then OpenedControl.Dispose()
            OpenedControl = Nothing
            SplitContainer1.Panel1.Controls.Clear()
            SplitContainer1.Panel2.Controls.Clear()

            ClassPub.RegisterUseEnd()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Forwards every size change to the resize handler so the layout follows the window.
    ''' </summary>
    Private Sub MDIParent1_SizeChange(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        'per modificare le dimensioni al CVSoil.vb
        MDIParent1_Resize(sender, e)
    End Sub

    ''' <summary>
    ''' Disegna il separatore tra l'albero e l'editor nei colori del contenitore.
    ''' </summary>
    Private Sub SplitContainer1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles SplitContainer1.Paint
        ' Fills the splitter gap with the container background and draws one vertical line at its
        ' left edge. Brush and pen are released by Using.
        Dim r As Rectangle = SplitContainer1.SplitterRectangle
        Using b As New SolidBrush(SplitContainer1.BackColor), p As New Pen(SplitContainer1.ForeColor)
            e.Graphics.FillRectangle(b, r)
            e.Graphics.DrawLine(p, r.Left, r.Top, r.Left, r.Bottom)
        End Using
    End Sub

    ''' <summary>
    ''' The form is hidden while a new project with one default area is built and loaded into the
    ''' tree. DoEvents runs before the setup and again after the form is shown, so pending messages
    ''' get handled.
    ''' </summary>
    Private Sub InitWith_ClassProgetto()
        Dim lZona As ClassZona
        Me.Visible = False
LabelAA:
        System.Windows.Forms.Application.DoEvents()
LabelBB1:
        RibbonMDIProgressBar1.Visible = False
LabelJJ:        '-------------------------------------------------
        RibbonStatusDescription.Text = ClassTranslate.Translate().Lr(914, "Default areas added")

        RibbonButtonAggiornamento.Text = "Aggiforna " & System.Windows.Forms.Application.ProductName _
            & " " & System.Windows.Forms.Application.ProductVersion
OK:
        '--------Crea nuovo clsProgetto
        Progetto = New ClassProgetto()
        '--------Crea nuova zona
        lZona = New ClassZona(ClassTranslate.Translate().Lr(5028, "New Area"))
        '--------Associa la zona a clsProgetto
        Progetto.AddZona(lZona)

LabelGG:        '------Visualizzo progetto in TreeView
        ' The tree is filled only after the area is added, so it shows the project with its
        ' default area.
        Progetto.ToTreeView(TreeView1)
LabelA:
        Me.Text = System.Windows.Forms.Application.ProductName 'Impostazioni form

        Me.Visible = True
EndLabel:
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Same project setup as the routine above, but without DoEvents. Visible is never set back to
    ''' True here, so the form stays hidden when this returns.
    ''' </summary>
    Private Sub InitClickOnce_ClassProgetto()
        Dim lZona As ClassZona
        Me.Visible = False
LabelAA:
        RibbonMDIProgressBar1.Visible = False
LabelH:
        RibbonStatusDescription.Text = "Inizializzazione senza progetto"

        RibbonButtonAggiornamento.Text = "Aggiorna " & System.Windows.Forms.Application.ProductName _
            & " " & System.Windows.Forms.Application.ProductVersion
OK:
        '--------Crea nuovo clsProgetto
        Progetto = New ClassProgetto()
        '--------Crea nuova zona
        lZona = New ClassZona(ClassTranslate.Translate().Lr(5028, "New Area"))
        '--------Associa la zona a clsProgetto
        Progetto.AddZona(lZona)

LabelGG:        '------Visualizzo progetto in TreeView
        Progetto.ToTreeView(TreeView1)
LabelA:
        Me.Text = System.Windows.Forms.Application.ProductName 'Impostazioni form

    End Sub

End Class
