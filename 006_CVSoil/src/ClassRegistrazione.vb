' Decides the licence level of the running copy and enforces it through a shared licence object,
' which must be assigned to LicenzaGPA_WP before any method here is called. VersioneGPA_WP maps
' the object's status to an EVersion value; VersioneDiprovaGPA_WP uses it to block saving in DEMO
' or TRIAL. LimiteSuperato keeps a save counter in the registry for unactivated copies.
' MostraFinestraAttivazioneGPA_WP and MostraAbout show the licence windows unless
' NascondiInfoLicenza finds a marker file. The class also holds RC2 encrypt/decrypt helpers and a
' random code generator.
Imports System.IO
Imports System.Security.Cryptography
Imports Geostru.Translation

Public Class ClassRegistrazione

    ''' <summary>
    ''' Each member is a distinct single bit (64, 128, 256, 512, 1024), so values can be combined as
    ''' flags; VersioneGPA_WP returns only FULL, TRIAL or DEMO.
    ''' </summary>
    Public Enum EVersion

        DEMO = 1 << 6

        BASIC = 1 << 7

        FULL = 1 << 8

        TRIAL = 1 << 9

        LITE = 1 << 10

    End Enum

    Public Shared URLPATH As String = "geostru_username.conf"

    ''' <summary>
    ''' Shared by every method below, and Nothing until the caller assigns it.
    ''' </summary>
    Public Shared LicenzaGPA_WP As GeostruLicenseWP.Class_WPActivation

    ''' <summary>
    ''' Set only by MostraFinestraAttivazioneGPA_WP: True when the trial countdown has reached zero,
    ''' False when the licence check reports 0.
    ''' </summary>
    Public Shared DEMO As Boolean

    Public Shared Function LimiteSuperato(ByVal pr As String) As Boolean

        Dim keyValue As Integer
        Dim idx_set As Short
        Dim limitexpired As Boolean
        Dim superato As Boolean

        ' idx_set is read only after this call, which is its sole source of a value.
        LicenzaGPA_WP.CheckUpdateUserCor("", idx_set, False, False)

        ' Treated as unactivated when the activation code is shorter than 3 characters or the
        ' email has no "@"; Or evaluates both sides.
        limitexpired = LicenzaGPA_WP.ActivationCode.Length < 3 Or LicenzaGPA_WP.Email.Contains("@") = False

        superato = False

        ' With "salva" the function only counts and always returns False; any other pr value only
        ' reads the counter.
        If pr = "salva" Then
            If idx_set Then
                If limitexpired = True Then

                    ' The missing-key default 0 makes the first counted save store 1.
                    keyValue = CInt(Val(GetSetting(ClassPub.Aggiornamenti.KeyReg, "Preferenze", "tombola2", 0)))

                    keyValue = keyValue + 1

                    ' aggiorno il database
                    SaveSetting(ClassPub.Aggiornamenti.KeyReg, "Preferenze", "tombola2", keyValue)

                End If
            End If

        ElseIf limitexpired = True Then

            ' Strictly greater than 10: a stored count of 10 returns False, 11 returns True.
            superato = Val(GetSetting(ClassPub.Aggiornamenti.KeyReg, "Preferenze", "tombola2", 0)) > 10

        End If

        Return superato

    End Function

    ''' <summary>
    ''' Versione di prova
    ''' </summary>
    Public Shared Function VersioneDiprovaGPA_WP(ByVal messaggio As String) As Boolean

        Dim idx_set As Boolean
        Dim lng As String = ClassTranslate.Translate().CurrentLanguage
        Dim Versione As EVersion

        idx_set = False

        Versione = VersioneGPA_WP()

        ' Only DEMO and TRIAL block saving; FULL passes with a False result and no notification.
        If Versione = EVersion.DEMO Or Versione = EVersion.TRIAL Then

            ' A caller-supplied message is used as is; otherwise one is chosen by the current
            ' language, with Italian for any unmatched code.
            If String.IsNullOrWhiteSpace(messaggio) Then

#Region "Translate"
                If lng = "en" Then

                    messaggio = "This demo version license does not enable saving."

                ElseIf lng = "es" Then

                    messaggio = "Esta versione della licencia de prueba no permite guardar "

                ElseIf lng = "LANGUAGE_CODE_PLACEHOLDER" Then

                    messaggio = "DEMO_SAVE_MESSAGE_PLACEHOLDER"

                Else

                    messaggio = "Non é possibile salvare, questa versione è una demo!"

                End If
#End Region

            End If

            GeostruNotification.Notifica(messaggio, 2500)
            idx_set = True

        End If

        Return idx_set

    End Function

    Public Shared Function VersioneGPA_WP() As EVersion

        Dim update As Short
        Dim Versione As EVersion

        LicenzaGPA_WP.CheckUpdateUserCor("", update, False, False)

        Try
            ' A status of exactly 1 means FULL; any other value falls through to the trial checks.
            If update = 1 Then
                Versione = EVersion.FULL
            Else

                ' A trial with CountDown 0 or below counts as DEMO, so an expired trial still
                ' blocks saving.
                If LicenzaGPA_WP.trial = True And LicenzaGPA_WP.CountDown > 0 Then
                    Versione = EVersion.TRIAL

                Else
                    Versione = EVersion.DEMO
                End If
            End If
        Catch ex As Exception

            ' A failure while reading the licence object is treated as TRIAL, which
            ' VersioneDiprovaGPA_WP still blocks.
            Versione = EVersion.TRIAL

        End Try

        Return Versione

    End Function


    Private Shared Function Decrypt(ByVal CipherText As Byte(), ByVal Key As String) As String
        Dim RC2 As RC2
        Dim TDESspec As System.Security.Cryptography.CspParameters
        Dim keyIV() As Byte
        Dim keyMaterial() As Byte
        Dim Decryptor As ICryptoTransform
        Dim PlainText() As Byte
        Dim KD As PasswordDeriveBytes
        Dim clear As String = "KEY_CONTAINER_PLACEHOLDER"

        TDESspec = New System.Security.Cryptography.CspParameters(1, clear)

        KD = New PasswordDeriveBytes(Key, Nothing, "RC2", 1, TDESspec)

        ' Derive the Decryption Key and IV from the Encryption Key 
        keyIV = New Byte(7) {}
        ' The 8-byte IV buffer matches RC2's 64-bit block size.
        keyMaterial = KD.CryptDeriveKey("RC2", "MD5", 0, keyIV)

        RC2 = RC2.Create()
        RC2.Key = keyMaterial
        RC2.IV = keyIV

        ' decrypt and return string from encrypted buffer 
        Decryptor = RC2.CreateDecryptor()
        ' The last byte of the input is left out, matching the extra byte Encrypt appends to its
        ' output.
        PlainText = Decryptor.TransformFinalBlock(CipherText, 0, CipherText.Length - 1)


        Return System.Text.UTF8Encoding.ASCII.GetString(PlainText)

    End Function

    Private Shared Function Encrypt(ByVal TextString As String, ByVal Key As String) As String
        Dim RC2 As RC2
        Dim TDESspec As System.Security.Cryptography.CspParameters
        Dim Encryptor As ICryptoTransform
        Dim keyIV() As Byte
        Dim keyMaterial() As Byte
        Dim KD As PasswordDeriveBytes

        Dim clear As String = "KEY_CONTAINER_PLACEHOLDER"

        Dim PlainText() As Byte
        Dim CipherText As Byte()

        TDESspec = New System.Security.Cryptography.CspParameters(1, clear)

        KD = New PasswordDeriveBytes(Key, Nothing, "MD5", 1, TDESspec)

        ' Derive the Encryption Key and IV from the Encryption Key 
        keyIV = New Byte(7) {}
        keyMaterial = KD.CryptDeriveKey("RC2", "SHA1", 0, keyIV)


        RC2 = RC2.Create()
        RC2.Key = keyMaterial
        RC2.IV = keyIV

        ' Create the encryptor
        Encryptor = RC2.CreateEncryptor()


        PlainText = System.Text.UTF8Encoding.ASCII.GetBytes(TextString)
        ' Grows the buffer by one zero byte; the transform below passes Length - 1 and so covers
        ' only the original text bytes.
        ReDim Preserve PlainText(PlainText.Length)

        CipherText = Encryptor.TransformFinalBlock(PlainText, 0, PlainText.Length - 1)

        ' Appends one zero byte after the ciphertext, which Decrypt drops before decrypting.
        ReDim Preserve CipherText(CipherText.Length)

        ' Write out the encrypted value as a Base64 string 
        Return (Convert.ToBase64String(CipherText))


    End Function

    Private Shared Function CodiceHardware() As String

        Dim CodStatico() As Byte = System.Text.Encoding.ASCII.GetBytes("HARDWARE_CODE_PLACEHOLDER")

        Return System.Text.Encoding.ASCII.GetString(CodStatico)

    End Function

    Private Shared Function GenerateCode(ByVal n As Integer) As String

        Dim C, S As String
        Dim Lung As Long
        Dim Progr As Long
        Dim Aleat As Single

        Randomize()

        C = "01234133567875093854364356345TY58459058QWERTYUIOP9808765ASDFGHjkl458435743jhgfjghjggggkjhgfjvgjQWERTYUIOPPLJSDJFLDSJFLDSKJF"
        ' The pool is the base string followed by its uppercase copy and a fixed tail, so
        ' characters occurring more often in it are picked more often.
        C = C & UCase(C) & "l2289385639443kjdfhjldfkjksjfhsdkjfhskjcjszc"

        S = ""

        Lung = n

        For Progr = 1 To Lung
            ' Rnd returns a value in [0, 1), so with a pool of length L the index runs from 1 to
            ' L, matching Mid's 1-based positions; e.g. Rnd 0.999 with L 300 gives 300.
            Aleat = Int(Rnd() * Len(C) + 1)
            S = S & Mid(C, CInt(Aleat), 1)
        Next

        GenerateCode = S

    End Function

    Public Shared Function NascondiInfoLicenza() As Boolean


#Region "## LETTURA DELLE INFORMAZIONI"

        'vengono lette le informazioni per gestire il rilascio della licenza

        'determinazione delle caratteristiche della versione installata

        NascondiInfoLicenza = False

        Dim stato As Short

        Dim bb, a As Boolean

        LicenzaGPA_WP.CheckUpdateUserCor("", stato, bb, a)

        ' Licence details are hidden only when the status is 1 and lic.dll exists in the startup
        ' folder; both conditions are needed.
        If stato = 1 Then
            If File.Exists(Application.StartupPath & "\lic.dll") = True Then
                NascondiInfoLicenza = True
            End If
        End If

#End Region

    End Function

    Public Shared Sub MostraAbout()

        ' The about window is shown only when licence details are not hidden.
        If NascondiInfoLicenza() Then

        Else
            LicenzaGPA_WP.ShowAbout(LicenzaGPA_WP, 1)
        End If

    End Sub

    Public Shared Sub MostraFinestraAttivazioneGPA_WP(ByVal lng As String)

        Const BENVENUTO As String = "Welcome to CVSoil" & ".<br>"
        Const FINE_DEMO As String = "Demo Period Ended<br> This demo version license does not enable saving projects. To save projects you need an activation key." & Chr(13) &
                                    "Purchase a valid license by requesting it via : " & Chr(13) &
                                    "Website Form <br>" & Chr(13) &
                                    "www.example-vendor.example <br>" & Chr(13) &
                                    "Email box <br>" & Chr(13) &
                                    "sales@example-vendor.example <br>" & Chr(13) &
                                    "or contact a Sales Partner in Your Country "

        Dim f As String
        Dim fineDemo As String
        Dim daAggiornare As Short
        Dim primoAvvio, sottoscorte As Boolean
        Dim Cont As Integer

        ' An empty lng falls back to the current UI language; codes not listed below keep the
        ' English texts.
        If lng.Length = 0 Then lng = ClassTranslate.Translate().CurrentLanguage

        f = BENVENUTO

#Region "Translate"
        fineDemo = FINE_DEMO

        Dim lingua As String = lng

        Select Case lingua
            Case "es"
                f = "Bienvenido a Pali Studio Suite." & "<BR>"
                fineDemo = "DEMO_ENDED_MESSAGE_PLACEHOLDER"

            Case "en"
                f = BENVENUTO
                fineDemo = FINE_DEMO

            Case "LANGUAGE_CODE_PLACEHOLDER_2"
                f = BENVENUTO
                fineDemo = FINE_DEMO

            Case "LANGUAGE_CODE_PLACEHOLDER_3"
                f = BENVENUTO
                fineDemo = FINE_DEMO

        End Select
#End Region

        If Not NascondiInfoLicenza() Then

            ' A set trial flag is cleared and the licence re-checked with -1 before the activation
            ' window opens.
            If LicenzaGPA_WP.trial Then
                LicenzaGPA_WP.trial = False

                daAggiornare = -1

                LicenzaGPA_WP.CheckUpdateUserCor("", daAggiornare, primoAvvio, sottoscorte)
            End If

            LicenzaGPA_WP.ShowWindowActivation(Application.ProductName, LicenzaGPA_WP)

            ' The countdown is read after the activation window closes, so it reflects any
            ' activation done there.
            Cont = LicenzaGPA_WP.CountDown

            LicenzaGPA_WP.CheckUpdateUserCor("", daAggiornare, primoAvvio, sottoscorte)

            ' A status of 0 after the window marks the copy as trial and clears DEMO; other values
            ' leave both unchanged.
            If daAggiornare = 0 Then
                LicenzaGPA_WP.trial = True
                DEMO = False
            End If

            If LicenzaGPA_WP.trial Then
                ' A positive countdown shows the welcome text with the remaining count; zero or
                ' less sets DEMO and shows the end-of-demo text.
                If Cont > 0 Then
                    f = f & "<br> GiorniXX " & Cont.ToString
                    MessageBox.Show(f, "CVSoil", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else

                    DEMO = True

                    MessageBox.Show(fineDemo, "CVSoil", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
            End If

            ' The email is saved whenever the window path runs, whatever the activation result.
            SaveSetting(ClassPub.Aggiornamenti.KeyReg, ClassPub.Aggiornamenti.KeySectionSettings, "Email", LicenzaGPA_WP.Email)

        End If

    End Sub

End Class
