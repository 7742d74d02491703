' Decides when to show a maintenance-renewal banner for a product, builds its localized text, and
' supplies the WinForms banner itself, keeping its state under the current user's registry hive.
' Every check flows through DaysLeft, which measures the expiry against a per-product reference
' date that GetFirstSeenExpired stores on first use and never moves forward, so the day count
' stays fixed until ResetFlag deletes that value. StateId maps the day count to a tier id, and
' ShouldShow compares that id with the tier MarkDismissed last recorded in a separate registry
' key, so a dismissal hides the banner only until the tier changes. MaintenanceInfoBar reads the
' day count and the BuildText output once in its constructor, and wires Renew to OpenRenew and the
' close button to MarkDismissed. IsExpired, ShowExpiredFeatureMessage and BlockText cover features
' that are blocked after expiry. Registry and UI failures are swallowed throughout, so callers get
' defaults rather than exceptions.
Imports Microsoft.Win32

Namespace DormetoMaintenance

    Public Module Maintenance

        ''' <summary>
        ''' Holds the per-product reference date values; dismissal tiers live in the sibling key
        ''' Software\Dormeto\MaintenanceDismiss, which ResetFlag does not clear.
        ''' </summary>
        Private Const REG_PATH As String = "Software\Dormeto\Maintenance"
        ''' <summary>
        ''' Upper bound of the pre-expiry window in days; StateId also subtracts it when numbering
        ''' post-expiry tiers.
        ''' </summary>
        Private Const WARN_DAYS_BEFORE As Integer = 30
        ''' <summary>
        ''' Length in days of each post-expiry tier after the first 30 days past expiry, so a
        ''' dismissed banner becomes showable again every 60 days of day count.
        ''' </summary>
        Private Const PERIODIC_DAYS As Integer = 60
        ''' <summary>
        ''' Opened by OpenRenew through the shell, both from the banner's Renew button and from a
        ''' Yes answer in the expired-feature dialog.
        ''' </summary>
        Private Const RENEW_URL As String = "https://www.renewal.example"

        '----------------------------------------------------------------------------------------------------------
        '  Language resolution (single source for every message / title)
        '----------------------------------------------------------------------------------------------------------
#Region "Language"

        ''' <summary>
        ''' Every caller of the text builders goes through this, so a blank result or any exception
        ''' from the translation layer yields "EN" rather than the Dutch default branch of BuildText
        ''' and BlockText.
        ''' </summary>
        Public Function CurrentLang() As String
            Try
                Dim l As String = Geostru.Translation.ClassTranslate.Translate().CurrentLanguage
                ' Trimming and upper-casing here lets a value such as " it " match the "IT" case
                ' in BuildText and BlockText.
                If Not String.IsNullOrWhiteSpace(l) Then Return l.Trim().ToUpperInvariant()
            Catch
            End Try
            Return "EN"
        End Function

#End Region  ' Language

        '----------------------------------------------------------------------------------------------------------
        '  Registry store (HKCU):
        '    - a date value per product = first day it was seen.
        '----------------------------------------------------------------------------------------------------------
#Region "Registry store"

        ''' <summary>
        ''' Returns the reference date that DaysLeft measures against and writes it back on every
        ''' call. A stored date on or before today wins; otherwise today is used. Because a usable
        ''' stored date is always kept, the value fixed on first use stays the same on later days.
        ''' On a registry failure the empty Catch leaves today as the result.
        ''' </summary>
        Private Function GetFirstSeenExpired(ByVal productKey As String) As Date
            Dim today As Date = Date.Today
            Dim closing As Date = today
            Try
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(REG_PATH)
                    If key IsNot Nothing Then
                        Dim o As Object = key.GetValue(productKey & "__firstSeenExp")
                        If o IsNot Nothing Then
                            Dim d As Date
                            ' A value that fails to parse, or that parses to a date later than
                            ' today, is ignored, and today replaces it when the value is written
                            ' back below.
                            If Date.TryParse(o.ToString(), d) AndAlso d <= today Then closing = d
                        End If
                    End If
                End Using
                ' CreateSubKey opens the key for writing and creates it when missing; the write
                ' happens even when the value was already present, rewriting the same date in
                ' yyyy-MM-dd form.
                Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(REG_PATH)
                    key.SetValue(productKey & "__firstSeenExp", closing.ToString("yyyy-MM-dd"), RegistryValueKind.String)
                End Using
            Catch
            End Try
            Return closing
        End Function

        Public Function DaysLeft(ByVal productKey As String, ByVal expiry As Date) As Integer
            ' Whole-day difference between the expiry and the stored reference date: positive
            ' means days remain, zero or negative means expired. Example: a reference stored 10
            ' days before expiry gives 10, and later calls keep returning 10 because the reference
            ' never advances. Each call also creates or rewrites the reference value.
            Return (expiry.Date - GetFirstSeenExpired(productKey).Date).Days
        End Function

#End Region  ' Registry store

        '----------------------------------------------------------------------------------------------------------
        '  ShouldShow - when can the maintenance popup be displayed.
        '   - expiry not set (<= 2020-01-01)  -> No
        '   - expiry date is today            -> No
        '   - DaysLeft > +30                  -> No  (renewal period not started)
        '   - otherwise                       -> Yes, if the state id differs from the one last dismissed
        '----------------------------------------------------------------------------------------------------------
#Region "ShouldShow"

        ''' <summary>Stable ID representing the current "state" of the banner. A change in ID => the popup becomes showable again.</summary>
        Private Function StateId(ByVal d As Integer) As String
            ' Above 30 days left there is no tier, and ShouldShow reads an empty id as "do not
            ' show".
            If d > WARN_DAYS_BEFORE Then Return ""
            ' Day counts from 1 to 30 share one tier, so a dismissal in this window lasts until
            ' the count leaves it.
            If d > 0 Then Return "tier_preexpiry"
            ' The expiry day and the first 30 days after it (d from 0 to -30) form one tier; this
            ' literal has the same value as WARN_DAYS_BEFORE.
            If d >= -30 Then Return "tier_expiry"
            ' Numbers 60-day blocks after the grace period using integer division: d = -31 gives
            ' (31-31)\60 = 0 and d = -90 gives 59\60 = 0, both tier_post0; d = -91 gives 60\60 =
            ' 1, tier_post1.
            Dim k As Integer = ((-d - WARN_DAYS_BEFORE - 1) \ PERIODIC_DAYS)
            Return "tier_post" & k
        End Function

        ''' <summary>
        ''' True only when the tier for the current day count is non-empty and differs from the tier
        ''' last stored by MarkDismissed. Any exception gives False, so on failure the popup stays
        ''' hidden.
        ''' </summary>
        Public Function ShouldShow(ByVal productKey As String, ByVal expiry As Date) As Boolean
            Try
                ' An expiry at or before the cut-off in this line counts as unset, which includes
                ' the default Date value.
                If DateTime.Compare(expiry, New Date(2020, 1, 1)) <= 0 Then Return False
                ' Compares against today's calendar date, not the stored reference, so on the
                ' expiry day itself the popup is suppressed whatever DaysLeft returns.
                If DateTime.Compare(expiry.Date, Date.Today) = 0 Then Return False
                ' DaysLeft also writes the reference date, so the first ShouldShow call for a
                ' product fixes it.
                Dim newTier As String = StateId(DaysLeft(productKey, expiry))
                If newTier = "" Then Return False
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Dormeto\MaintenanceDismiss")
                    ' No dismissal key yet means nothing was ever dismissed, so the popup shows.
                    If key Is Nothing Then Return True
                    Dim v As Object = key.GetValue(productKey & "__lastDismissedTier")
                    If v Is Nothing Then Return True
                    ' Ordinal string comparison; the Using block disposes the key before the
                    ' result is returned.
                    Return v.ToString() <> newTier
                End Using
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Records the tier current at the moment of dismissal, computed the same way as in
        ''' ShouldShow, so ShouldShow returns False until StateId yields a different id. No expiry
        ''' guards are applied here; an empty id stored with more than 30 days left never matches a
        ''' later non-empty tier.
        ''' </summary>
        Public Sub MarkDismissed(ByVal productKey As String, ByVal expiry As Date)
            Try
                Dim userTier As String = StateId(DaysLeft(productKey, expiry))
                ' CreateSubKey creates the dismissal key on the first dismissal; failures are
                ' swallowed, leaving the previously stored tier in place.
                Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Dormeto\MaintenanceDismiss")
                    key.SetValue(productKey & "__lastDismissedTier", userTier, RegistryValueKind.String)
                End Using
            Catch
            End Try
        End Sub

        '----------------------------------------------------------------------------------------------------------
        '  ResetFlag - removes the 'product__dismissed' and 'product__firstSeenExp' values
        '  from HKCU\Software\Dormeto\Maintenance.
        '----------------------------------------------------------------------------------------------------------
        Public Sub ResetFlag(ByVal productKey As String)
            Try
                ' Opened writable (second argument True), which DeleteValue requires; a missing
                ' key leaves nothing to delete.
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Dormeto\Maintenance", True)
                    If key IsNot Nothing Then
                        ' False suppresses the exception when the value is absent. After the
                        ' reference date is deleted, the next DaysLeft call stores today as the
                        ' new reference; the dismissed tier under MaintenanceDismiss is left in
                        ' place.
                        key.DeleteValue(productKey & "__dismissed", False)
                        key.DeleteValue(productKey & "__firstSeenExp", False)
                    End If
                End Using
            Catch
            End Try
        End Sub

#End Region  ' ShouldShow

        '----------------------------------------------------------------------------------------------------------
        '  Renewal / opening the renewal URL
        '----------------------------------------------------------------------------------------------------------
#Region "Renew"

        Public Sub OpenRenew()
            Try
                ' UseShellExecute = True makes the shell open the URL with its default handler,
                ' because a web address is not an executable; any launch failure is ignored.
                Process.Start(New ProcessStartInfo(RENEW_URL) With {.UseShellExecute = True})
            Catch
            End Try
        End Sub

#End Region  ' Renew

        '----------------------------------------------------------------------------------------------------------
        '  CreateInfoBar - factory for the embedded form-level banner.
        '----------------------------------------------------------------------------------------------------------
#Region "CreateInfoBar"

        ''' <summary>Crea la barra informativa (non modale) da inserire in un form. Lingua risolta internamente.</summary>
        Public Function CreateInfoBar(ByVal productKey As String, ByVal expiry As Date) As Control
            ' Nothing here consults ShouldShow, so the bar is built whatever the dismissal state.
            ' Building it calls DaysLeft, which stores the reference date.
            Return New MaintenanceInfoBar(productKey, expiry)
        End Function

#End Region  ' CreateInfoBar

        '----------------------------------------------------------------------------------------------------------
        '  IsExpired / ShowExpiredFeatureMessage - aggiornamento / "Estrai 3D" bloccati a licenza scaduta.
        '----------------------------------------------------------------------------------------------------------
#Region "IsExpired / ShowExpiredFeatureMessage"

        ''' <summary>True se la versione è scaduta (expiry valorizzata, non oggi, e DaysLeft &lt; 0).</summary>
        Public Function IsExpired(ByVal productKey As String, ByVal expiry As Date) As Boolean
            ' Same unset-expiry and expiry-day guards as ShouldShow, so on the expiry day this
            ' reports not expired.
            If DateTime.Compare(expiry, New Date(2020, 1, 1)) <= 0 Then Return False
            If DateTime.Compare(expiry.Date, Date.Today) = 0 Then Return False
            ' Strictly negative, so a day count of 0 is not expired here even though StateId
            ' places 0 in tier_expiry and the banner uses its expired style and text for it.
            Return DaysLeft(productKey, expiry) < 0
        End Function

        ''' <summary>
        ''' Shows a Yes/No warning owned by owner, and Yes opens the renewal URL. It does not call
        ''' IsExpired itself, and any error, including a failed dialog, is swallowed.
        ''' </summary>
        Public Sub ShowExpiredFeatureMessage(ByVal owner As IWin32Window, ByVal expiry As Date)
            Try
                Dim t As MaintText = BlockText(CurrentLang(), expiry)
                If MessageBox.Show(owner, t.Body, t.Title,
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Warning) =
                   DialogResult.Yes Then OpenRenew()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Carries the strings for one message; BlockText fills only Title and Body, while
        ''' BuildText fills all four fields.
        ''' </summary>
        Public Structure MaintText
            Public Title As String
            Public Body As String
            Public RenewLabel As String
            Public DismissTip As String
        End Structure

        ''' <summary>
        ''' Picks the localized title and body for a blocked feature. lang may be Nothing, and any
        ''' unmatched code, including an empty one, falls to the Dutch Case Else text. The expiry is
        ''' formatted with the current culture's short date pattern, not the chosen language's.
        ''' </summary>
        Public Function BlockText(ByVal lang As String, ByVal expiry As Date) As MaintText
            Dim r As New MaintText
            Dim e As String = expiry.ToShortDateString()
            Dim nl As String = vbCrLf
            ' Upper-casing makes the match case-insensitive, but unlike CurrentLang this does not
            ' trim.
            Dim lng As String = If(lang, "").ToUpperInvariant()
            Select Case lng
                Case "EN"
                    r.Title = "Version updates expired"
                    r.Body = "The Dormeto Soil license for this version expired on " & e & "." & nl &
                             "Version updates - and the ""Estrai 3D"" volume extraction - are not available. Would you like to contact us about renewing your maintenance?"
                Case "FR"
                    r.Title = "Mises à jour de la version expirées"
                    r.Body = "La licence Dormeto Soil de cette version a expiré le " & e & "." & nl &
                             "Les mises à jour et l'extraction de volume ""Estrai 3D"" ne sont pas disponibles. Voulez-vous nous contacter pour le renouvellement de votre maintenance ?"
                Case "DE"
                    r.Title = "Versionsupdates abgelaufen"
                    r.Body = "Die Dormeto Soil Lizenz dieser Version ist abgelaufen am " & e & "." & nl &
                             "Versionsupdates und das 3D-Volumenextraktions ""Estrai 3D"" Tool sind nicht verfügbar. Möchten Sie uns bezüglich der Erneuerung Ihrer Wartung kontaktieren?"
                Case "ES"
                    r.Title = "Actualizaciones de versión caducadas"
                    r.Body = "La licencia Dormeto Soil de esta versión caducó el " & e & "." & nl &
                             "Las actualizaciones y la extracción de volúmenes 3D ""Estrai 3D"" no están disponibles. ¿Desea contactarnos para renovar su mantenimiento?"
                Case "IT"
                    r.Title = "Aggiornamenti di versione scaduti"
                    r.Body = "La licenza Dormeto Soil di questa versione è scaduta il " & e & "." & nl &
                             "Gli aggiornamenti di versione e l'estrazione di volumi ""Estrai 3D"" non sono disponibili. Desidera contattarci per il rinnovo della manutenzione?"
                Case Else
                    r.Title = "Versieupdates verlopen"
                    r.Body = "De Dormeto Soil-licentie voor deze versie verliep op " & e & "." & nl &
                             "Versieupdates - en de volume-extractie van ""Estrai 3D"" - zijn niet beschikbaar. Wilt u contact met ons opnemen over het verlengen van uw onderhoud?"
            End Select
            Return r
        End Function

#End Region  ' IsExpired / ShowExpiredFeatureMessage

#Region "Build text"

        ''' <summary>Builds the banner text in the user's language.
        '''   d &gt; 0: pre-expiry (days left and expiry date).
        '''   otherwise: maintenance expired.
        ''' </summary>
        Public Function BuildText(ByVal lang As String, ByVal d As Integer, ByVal expiry As Date) As MaintText
            ' A structure variable, so all four fields start as Nothing; each branch below sets
            ' every one of them.
            Dim r As MaintText
            Dim e As String = expiry.ToShortDateString()
            ' Same threshold as MaintenanceInfoBar's isWarn. d > 0 picks the "expiring" wording
            ' with {0} = d and {1} = the formatted expiry, so d = 12 gives "expiring in 12 days".
            ' d of 0 or less picks the "expired" wording, which uses only {0} = the expiry.
            Dim ops As Boolean = d > 0
            ' Nothing is treated as empty, and any code without a matching case gets the Dutch
            ' texts in Case Else.
            Select Case If(lang, "").ToUpperInvariant()
                Case "EN"
                    r.RenewLabel = "Renew"
                    r.DismissTip = "Click to hide until the expiration date"
                    If ops Then
                        r.Title = "Maintenance expiring soon"
                        r.Body = String.Format(
                            "Your maintenance is expiring in {0} days. Unfortunately your maintenance will expire on {1} and after that date:" & vbCrLf &
                            "- existing digital files and documents will remain accessible;" & vbCrLf &
                            "- future updates will be blocked (it will not be possible to install service releases or updates); " & vbCrLf &
                            "- access to the support service will be suspended. ", d, e)
                    Else
                        r.Title = "Maintenance expired"
                        r.Body = String.Format(
                            "Unfortunately your maintenance expired on {0} and all products of the same licence becomes unusable because your software is no more compatible with this current version of web service.", e)
                    End If
                Case "FR"
                    r.RenewLabel = "Renouveler"
                    r.DismissTip = "Remind me the next time"
                    If ops Then
                        r.Title = "la maintenance expire bientôt"
                        r.Body = String.Format(
                            "Votre abonnement expire dans {0} jours. Malheureusement, votre maintenance expire le {1} et à partir de cette date :" & vbCrLf &
                            "- les soumissions numériques aux organismes de contrôle ne seront plus possible;" & vbCrLf &
                            "- les fichiers numériques de votre archive seront accessibles;" & vbCrLf &
                            "- les mises à jour seront bloquées (les patchs et les mises à jour ne seront pas disponibles)." & vbCrLf &
                            "- l'accès au service d'assistance sera suspendu.", d, e)
                    Else
                        r.Title = "La maintenance a expiré"
                        r.Body = String.Format(
                            "Malheureusement votre maintenance arrivée à terme le {0}, toutes les licences deviennent inutilisables, attendu qui nest plus à jour avec le serveur.", e)
                    End If
                Case "DE"
                    r.RenewLabel = "Verlängern"
                    r.DismissTip = "Click to hide till the expiration date"
                    If ops Then
                        r.Title = "Wartung bald ablaufen"
                        r.Body = String.Format(
                            "Ihre Wartung läuft in {0} Tagen ab. Leider wird Ihre Wartung am {1} ablaufen und ab diesem Datum:" & vbCrLf &
                            "- Digitale Einreichungen an Kontrollbehörden sind nicht mehr möglich;" & vbCrLf &
                            "- die digitalen Dateien Ihres Archivs bleiben abrufbar;" & vbCrLf &
                            "- Updates sind blockiert (Patches und Updates sind nicht verfügbar);" & vbCrLf &
                            "- der Zugang zum Support-Service wird gesperrt.", d, e)
                    Else
                        r.Title = "Wartung abgelaufen"
                        r.Body = String.Format(
                            "Leider ist Ihre Wartung am {0} abgelaufen, und alle Lizenzen werden unbrauchbar, da Sie nicht mehr mit dem Server synchronisiert sind.", e)
                    End If
                Case "ES"
                    r.RenewLabel = "Renovar"
                    r.DismissTip = "Click to hide till the expiration date"
                    If ops Then
                        r.Title = "Mantenimiento a punto de caducar"
                        r.Body = String.Format(
                            "Su mantenimiento caducará en {0} días. Lamentablemente su mantenimiento expirará el {1} y a partir de ese día:" & vbCrLf &
                            "- las entregas digitales a las autoridades de control ya no estarán disponibles;" & vbCrLf &
                            "- los archivos digitales de su archivo serán accesibles;" & vbCrLf &
                            "- las actualizaciones estarán bloqueadas (los parches y las actualizaciones no estarán disponibles);" & vbCrLf &
                            "- el acceso al servicio de asistencia se suspenderá.", d, e)
                    Else
                        r.Title = "Mantenimiento caducado"
                        r.Body = String.Format(
                            "Por desgracia, tu mantenimiento expiró el {0} y todas las licencias del mismo producto se vuelven inutilizables porque tu software ya no es compatible con esta versión actual del servicio web.", e)
                    End If
                Case "IT"
                    r.RenewLabel = "Renouveler"
                    r.DismissTip = "Remind me the next time"
                    If ops Then
                        r.Title = "Manutenzione in scadenza"
                        r.Body = String.Format(
                            "La sua manutenzione scade tra {0} giorni. Purtroppo la manutenzione scadrà il {1} e da quella data:" & vbCrLf &
                            "- i file digitali del suo archivio resteranno accessibili;" & vbCrLf &
                            "- gli aggiornamenti saranno bloccati (patch e aggiornamenti non saranno disponibili);" & vbCrLf &
                            "- l'accesso al servizio di assistenza sarà sospeso.", d, e)
                    Else
                        r.Title = "Manutenzione scaduta"
                        r.Body = String.Format(
                            "Purtroppo la sua manutenzione è scaduta il {0} e tutte le licenze dello stesso prodotto diventano inutilizzabili perché il software non è più compatibile con la versione attuale del servizio web.", e)
                    End If
                Case Else
                    r.RenewLabel = "Verlengen"
                    r.DismissTip = "Click to hide till the expiration date"
                    If ops Then
                        r.Title = "Onderhoud"
                        r.Body = String.Format(
                            "Uw onderhoudsabonnement verloopt over {0} dagen. Helaas verloopt uw onderhoud op {1} en vanaf die datum:" & vbCrLf &
                            "- zijn digitale inzendingen aan controle autoriteiten niet langer beschikbaar;" & vbCrLf &
                            "- zijn de digitale bestanden in uw archief toegankelijk;" & vbCrLf &
                            "- zijn updates geblokkeerd (patches en updates zijn niet beschikbaar);" & vbCrLf &
                            "- wordt de toegang tot de helpservice opgeschort.", d, e)
                    Else
                        r.Title = "Onderhoud verlopen"
                        r.Body = String.Format(
                            "Helaas is uw onderhoud verlopen op {0}. Alle licenties van hetzelfde product worden onbruikbaar, omdat uw software niet meer compatibel is met de nieuwste webservice.", e)
                    End If
            End Select
            Return r
        End Function

#End Region

    End Module

    ''' <summary>
    ''' Non-modal banner panel. The constructor picks its palette and text once from the day count
    ''' and arranges its children in a four-column table. OnPaint adds an accent stripe on the left
    ''' and a border line at the bottom. The close button records the dismissal, then removes the
    ''' bar from its parent.
    ''' </summary>
    Public Class MaintenanceInfoBar
        Inherits Panel

        ''' <summary>Mono lacks Control.LogicalToDeviceUnits: logical units (96 dpi) to pixels of this screen.</summary>
        Private Shadows Function LogicalToDeviceUnits(ByVal value As Integer) As Integer
            Using g As Graphics = Me.CreateGraphics()
                ' Scales by horizontal DPI only. At 120 DPI, BASE_HEIGHT 46 gives 46*120/96 =
                ' 57.5, which CInt rounds to 58, and BASE_STRIPE 4 gives 5. Each call creates and
                ' disposes its own Graphics object.
                Return CInt(value * g.DpiX / 96)
            End Using
        End Function

        ''' <summary>
        ''' Logical (96 DPI) height of the bar; the constructor applies it unscaled and
        ''' OnHandleCreated rescales it.
        ''' </summary>
        Private Const BASE_HEIGHT As Integer = 46
        ''' <summary>
        ''' Logical width of the accent stripe drawn by OnPaint.
        ''' </summary>
        Private Const BASE_STRIPE As Integer = 4

        ''' <summary>
        ''' Warning palette, used while days remain; the three Err colors below are used once
        ''' DaysLeft is 0 or less.
        ''' </summary>
        Private Shared ReadOnly CWarnBg As Color = Color.FromArgb(255, 244, 206)
        Private Shared ReadOnly CWarnBorder As Color = Color.FromArgb(246, 224, 150)
        Private Shared ReadOnly CWarnAccent As Color = Color.FromArgb(202, 128, 0)
        Private Shared ReadOnly CErrBg As Color = Color.FromArgb(253, 231, 233)
        Private Shared ReadOnly CErrBorder As Color = Color.FromArgb(240, 199, 203)
        Private Shared ReadOnly CErrAccent As Color = Color.FromArgb(196, 43, 28)
        Private Shared ReadOnly CTitle As Color = Color.FromArgb(32, 31, 30)
        Private Shared ReadOnly CBody As Color = Color.FromArgb(66, 66, 66)

        Private ReadOnly _productKey As String
        Private ReadOnly _expiry As Date
        ''' <summary>
        ''' Chosen in the constructor and read by OnPaint on every repaint.
        ''' </summary>
        Private ReadOnly _accent As Color
        Private ReadOnly _border As Color

        ''' <summary>
        ''' Reads DaysLeft once, so the palette and text reflect the day count at construction and
        ''' do not update while the bar is shown.
        ''' </summary>
        Public Sub New(ByVal productKey As String, ByVal expiry As Date)
            _productKey = productKey
            _expiry = expiry
            Dim d As Integer = Maintenance.DaysLeft(productKey, expiry)
            ' Same threshold as the pre-expiry branch of BuildText, so colors and wording stay in
            ' step.
            Dim isWarn As Boolean = (d > 0)
            Dim t As Maintenance.MaintText = Maintenance.BuildText(Maintenance.CurrentLang(), d, expiry)
            If isWarn Then
                Me.BackColor = CWarnBg : _accent = CWarnAccent : _border = CWarnBorder
            Else
                Me.BackColor = CErrBg : _accent = CErrAccent : _border = CErrBorder
            End If
            ' The left padding of 14 leaves room for the stripe painted in OnPaint, and the docked
            ' table fills the rest of the client area.
            Me.Padding = New Padding(14, 4, 6, 6)
            Dim lay As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 4, .RowCount = 1,
            .BackColor = Color.Transparent, .Margin = New Padding(0)}
            ' Column 1 takes all width left after the auto-sized icon, Renew and close columns, so
            ' long text is cut short rather than pushing the buttons off.
            lay.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            lay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            lay.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            lay.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            Dim icon As New Label() With {
            .AutoSize = True, .Text = ChrW(&H26A0), .Font = New Font(Me.Font.FontFamily, 13, FontStyle.Bold),
            .ForeColor = _accent, .Margin = New Padding(0, 0, 8, 0), .Anchor = AnchorStyles.None}
            Dim renewBtn As New Button() With {
            .Text = t.RenewLabel, .AutoSize = True, .FlatStyle = FlatStyle.Flat,
            .BackColor = _accent, .ForeColor = Color.White,
            .Padding = New Padding(10, 2, 10, 2), .Margin = New Padding(4, 2, 4, 2),
            .Cursor = Cursors.Hand, .UseVisualStyleBackColor = False, .Anchor = AnchorStyles.None}
            renewBtn.FlatAppearance.BorderSize = 0
            AddHandler renewBtn.Click, Sub() Call OpenRenew()
            ' Logical height only; OnHandleCreated replaces it with the DPI-scaled value.
            Me.Height = BASE_HEIGHT
            Dim dismissBtn As New Button() With {
             .Text = ChrW(&HD7), .Width = 26, .FlatStyle = FlatStyle.Flat,
             .ForeColor = Color.FromArgb(97, 97, 97), .Margin = New Padding(0, 2, 0, 2),
             .Cursor = Cursors.Hand, .Anchor = AnchorStyles.None}
            Dim tip As New ToolTip()
            tip.SetToolTip(dismissBtn, t.DismissTip)
            ' The tier is recorded first, then the bar removes and disposes itself; both calls
            ' swallow their own errors, so a click attempts both steps.
            AddHandler dismissBtn.Click, Sub()
                                             ' Persistente: registra il livello corrente come chiuso
                                             Call Maintenance.MarkDismissed(_productKey, _expiry)
                                             Call CloseBar()
                                         End Sub
            ' Title and body share one label, separated by a line feed. AutoEllipsis cuts text
            ' that does not fit the fixed height, and the tooltip set below shows the full text on
            ' hover.
            Dim msg As New Label() With {
            .Dock = DockStyle.Fill,
            .AutoEllipsis = True,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Text = t.Title & Chr(10) & t.Body,
            .ForeColor = CTitle,
            .Margin = New Padding(0)}
            Dim tip2 As New ToolTip()
            tip2.SetToolTip(msg, t.Title & vbCrLf & t.Body)
            dismissBtn.FlatAppearance.BorderSize = 0
            ' Cells are given as column then row: icon, message, Renew and close occupy columns 0
            ' to 3 of the single row.
            lay.Controls.Add(icon, 0, 0)
            lay.Controls.Add(msg, 1, 0)
            lay.Controls.Add(renewBtn, 2, 0)
            lay.Controls.Add(dismissBtn, 3, 0)
            Me.Controls.Add(lay)
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            Try
                ' Runs once the handle exists, so the DPI scaling can read the screen; if scaling
                ' throws, the logical height from the constructor stays.
                Me.Height = Me.LogicalToDeviceUnits(BASE_HEIGHT)
            Catch
            End Try
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Try
                ' Recomputed on every paint, so each repaint creates and disposes a Graphics
                ' object.
                Dim stripeW As Integer = Me.LogicalToDeviceUnits(BASE_STRIPE)
                Using ab As New SolidBrush(_accent)
                    ' The stripe spans the full height at the left edge, inside the padding area
                    ' kept free in the constructor.
                    e.Graphics.FillRectangle(ab, 0, 0, stripeW, Me.Height)
                End Using
                Using p As New Pen(_border)
                    ' Height - 1 is the last visible pixel row, so the border line stays inside
                    ' the client area.
                    e.Graphics.DrawLine(p, 0, Me.Height - 1, Me.Width, Me.Height - 1)
                End Using
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Removing the bar from its parent first lets the parent's layout reclaim the space;
        ''' Dispose then releases the panel and its child controls. Errors are ignored, so a failed
        ''' close can leave the bar in place.
        ''' </summary>
        Private Sub CloseBar()
            Try
                Dim p As Control = Me.Parent
                If p IsNot Nothing Then
                    p.Controls.Remove(Me)
                End If
                Me.Dispose()
            Catch
            End Try
        End Sub

    End Class

End Namespace
