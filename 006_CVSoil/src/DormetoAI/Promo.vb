' Gathers the state and services behind the promo bar: texts chosen by a language code, product
' overrides for body, link and language, opening the link, a per-user shown flag for each product
' key, the embedded icon, and a factory for the bar. Overrides live in module fields, so they
' apply to every bar created later in the process and must be set before CreateInfoBar to take
' effect. ShouldShow and MarkShown share one HKCU subkey holding one value per product key, and
' ResetFlag deletes that value so the bar qualifies again.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Geostru.Translation

Namespace DormetoAI

Public Module Promo

    ' ---------------------------------------------------------------
    ' Single-campaign AI promotion. UTM is hardcoded in Promo.Url().
    ' ---------------------------------------------------------------

    Public Const CURRENT_CAMPAIGN As Integer = 1
    Private Const REG_PATH As String = "Software\Dormeto\AIPromo" ' HKCU

    ' ------------------------------
    ' Localized strings
    ' ------------------------------

    Public Structure PromoText
        Public Title As String
        Public Body As String
        Public OpenLabel As String
        Public DismissLabel As String
    End Structure

    ' Override for Body (set by the host product).
    ' Nothing = use the built-in text for the language.
    Private _bodyOverride As String = Nothing

    ''' <summary>
    ''' A blank argument leaves the built-in value in effect, because Strings and Url test with
    ''' IsNullOrWhiteSpace; each call replaces both overrides.
    ''' </summary>
    Public Sub SetProductPromo(body As String, url As String)
        _bodyOverride = body
        _urlOverride = url
    End Sub

    ' Override for language. Bypasses the current language of ClassTranslate.
    ' Host calls SetProductLang("IT"); Strings() uses it.
    Private _langOverride As String = Nothing

    Public Sub SetProductLang(lang As String)
        ' Normalizes, e.g. " it " becomes "IT"; a blank value clears the override.
        _langOverride = If(String.IsNullOrWhiteSpace(lang), Nothing, lang.Trim().ToUpperInvariant())
    End Sub

    ''' <summary>
    ''' Precedence: override, then the translator's current language trimmed and upper-cased, then
    ''' "EN" when that is blank or the lookup throws.
    ''' </summary>
    Private Function CurrentLang() As String
        If Not String.IsNullOrWhiteSpace(_langOverride) Then Return _langOverride
        Try
            Dim l As String = ClassTranslate.Translate().CurrentLanguage
            If Not String.IsNullOrWhiteSpace(l) Then Return l.Trim.ToUpperInvariant
        Catch
        End Try
        Return "EN"
    End Function

    ' Override for URL (set via SetProductPromo).
    Private _urlOverride As String = Nothing

    Public Function Lang() As String
        Return CurrentLang()
    End Function

    Public Function Url() As String
        ' A non-blank override replaces the built-in link entirely, including its tracking query.
        If Not String.IsNullOrWhiteSpace(_urlOverride) Then Return _urlOverride
        ' UTM inline.
        Return "https://www.dormeto.eu/geologia-idrogeologia-geotecnica-sismologia/ai-overview?utm_source=cvsoil&utm_medium=software&utm_campaign=ai-overview-promo"
    End Function

    Public Sub OpenSite()
        Try
            ' UseShellExecute True hands the link to the shell so the default browser opens it
            ' instead of treating it as an executable path.
            Dim psi As New ProcessStartInfo(Url()) With {.UseShellExecute = True}
            Process.Start(psi)
        Catch ex As Exception
            ' The inner Try keeps a failure to show the message box from escaping into the click
            ' handler.
            Try
                MessageBox.Show("Impossibile aprire il browser.$" & ex.Message, "Promo AI", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch
            End Try
        End Try
    End Sub

    Public Function Strings() As PromoText
        ' Body priority: 1) product override  2) built-in text for the language
        Dim t As PromoText = StringsFor(CurrentLang())
        ' The override replaces the whole Body, including the disclaimer StringsFor already
        ' appended.
        If Not String.IsNullOrWhiteSpace(_bodyOverride) Then t.Body = _bodyOverride
        Return t
    End Function

    ' Returns the strings for a language code.
    Public Function StringsFor(lang As String) As PromoText
        Dim t As New PromoText

        ' If(lang, "") turns Nothing into an empty string, which matches no case and lands in
        ' Else.
        Select Case If(lang, "").ToUpperInvariant
            Case "_promo_2252c695"

                t.Title = "Dormeto AI"
                t.Body = "Boost your efficiency with Dormeto AI tools."
                t.OpenLabel = "Open the Dormeto AI site"
                t.DismissLabel = "Dismiss"

            Case "_promo_8e9f0630"

                t.Title = "Dormeto AI"
                t.Body = "Potenz lhre Arbeit mit Dormeto AI Tools."
                t.OpenLabel = "AI Website oeffnen"
                t.DismissLabel = "Schliessen "

            Case "_promo_57dd8ec3"

                t.Title = "Dormeto AI"
                t.Body = "Potencie su trabajo con las herramientas Dormeto AI."
                t.OpenLabel = "Abrir sitio Dormeto AI"
                t.DismissLabel = "Cerrar"

            Case "_promo_4c2e91d0"

                t.Title = "Dormeto AI"
                t.Body = "Potenzia il tuo lavoro con gli strumenti Dormeto AI."
                t.OpenLabel = "Apri il sito Dormeto AI"
                t.DismissLabel = "Chiudi"

            ' Any code not matched above, including empty, gets these default texts.
            Case Else
                t.Title = "Dormeto AI"
                t.Body = "Energize your geological work with Dormeto AI."
                t.OpenLabel = "Open the Dormeto AI site"
                t.DismissLabel = "Dismiss"

        End Select

        ' Disclaimer AI generato, sempre appeso
        t.Body &= " AI generated. Verify results."

        Return t
    End Function

    ' ------------------------------
    ' Persistence: "shown" flag HKCU (1 value per product)
    ' ------------------------------

    Public Function ShouldShow(productKey As String) As Boolean
        ' A missing subkey or value means show; an integer shows only below 1, e.g. 0 or -3 show
        ' and 1 hides; a non-numeric value shows; any exception hides the bar.
        Try
            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(REG_PATH)
                If k Is Nothing Then Return True
                Dim shownVal = k.GetValue(productKey)
                Dim shown As Integer
                If shownVal Is Nothing Then
                    Return True
                ElseIf Integer.TryParse(shownVal.ToString(), shown) Then
                    Return shown < 1
                Else
                    Return True
                End If
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Sub MarkShown(productKey As String)
        Try
            ' CreateSubKey opens the subkey or creates it, and the DWord 1 written here is what
            ' ShouldShow reads as shown.
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(REG_PATH)
                k.SetValue(productKey, 1, RegistryValueKind.DWord)
            End Using
        Catch
            ' Silent failure
        End Try
    End Sub

    Public Sub ResetFlag(productKey As String)
        Try
            ' Opened writable; DeleteValue with False does not throw when the value is absent, and
            ' a missing subkey is skipped.
            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(REG_PATH, True)
                If k IsNot Nothing Then k.DeleteValue(productKey, False)
            End Using
        Catch
        End Try
    End Sub

    ' ------------------------------
    ' Icon (embedded Resources)
    ' ------------------------------

    Public Function Icon() As Image
        Try
            Dim asm = Reflection.Assembly.GetExecutingAssembly()
            ' Returns Nothing when no resource has exactly this name.
            Using stream = asm.GetManifestResourceStream("icon.png")
                If stream Is Nothing Then Return Nothing
                Using img = Image.FromStream(stream)
                    ' Image.FromStream needs its stream open for the image's lifetime, so the
                    ' pixels are copied into a new Bitmap before both are disposed; the caller
                    ' owns the returned copy.
                    Return New Bitmap(img)
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ' ------------------------------
    ' Info bar factory (for product hosts)
    ' ------------------------------

    Public Function CreateInfoBar(productKey As String) As Control
        ' Each call builds a new bar and does not consult ShouldShow itself.
        Return New AIPromoInfoBar(productKey)
    End Function


End Module
End Namespace
