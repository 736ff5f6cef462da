' Reads and writes SMTP settings in the "MailSettings" section of the shared settings store, and
' turns them into a configured Chilkat MailMan. Each getter supplies a default when its key is
' missing: an empty host, port 25, or enum value 0. Setters store every value as text, and enums
' are stored through their integer value. CreateMailer checks IsConfigured first. It then copies
' the host, port, auth method name, security mode and optional credentials onto a new mailer.
Partial Friend NotInheritable Class MailSettings

    Private Const MAIL_SETTINGS_SECTION As String = "MailSettings"

    Friend Shared Function CreateMailer() As Chilkat.MailMan

        ' When the check fails, the error goes to the error handler and Nothing is returned, so
        ' callers must test for Nothing before sending.
        If MailSettings.IsConfigured = False Then
            Dim error_handler = New synoTro.clsErrorHandler("Condizioni minime per inviare eMail non rispettate", Nothing, "GetMailMan")
            error_handler.handleError(True)
            Return Nothing
        End If

        Dim mailman = New Chilkat.MailMan()

        mailman.SmtpHost = MailSettings.GetSmtpHost()
        mailman.SmtpPort = MailSettings.GetSmtpPort()
        ' The stored numeric auth kind is mapped to the mechanism name string that Chilkat
        ' expects, and unrecognised values become "LOGIN".
        mailman.SmtpAuthMethod = MailSettings.GetAuthMethodName(MailSettings.GetAuthMode())
        Dim conn_security As MailSecurityMode = MailSettings.GetSecurityMode()
        ' Any other security mode sets neither flag, so the mailer keeps its default unencrypted
        ' connection.
        Select Case conn_security
            Case MailSecurityMode.STARTTLS
                mailman.StartTLS = True
            Case MailSecurityMode.TLS
                mailman.SmtpSsl = True
        End Select

        ' Credentials are applied only when a username is stored, so a password saved without a
        ' username is never used.
        If String.IsNullOrWhiteSpace(MailSettings.GetUsername()) = False Then
            mailman.SmtpUsername = MailSettings.GetUsername()
            mailman.SmtpPassword = MailSettings.GetPassword()
        End If


        Return mailman
    End Function


    ''' <summary>
    ''' The port test cannot fail because CStr of an Integer always gives a non-empty string (25
    ''' becomes "25"), so the result depends on the host alone.
    ''' </summary>
    Friend Shared Function IsConfigured() As Boolean

        '' controllo indirizzo
        If String.IsNullOrWhiteSpace(GetSmtpHost()) Then
            Return False
        End If

        '' controllo porta
        If String.IsNullOrWhiteSpace(CStr(GetSmtpPort())) Then
            Return False
        End If

        Return True
    End Function

    Friend Shared Function GetSmtpHost() As String
        Return SettingsStore.GetSettings().getValue("SmtpHost", String.Empty, MAIL_SETTINGS_SECTION)
    End Function

    Friend Shared Sub SetSmtpHost(ByVal pHost As String)
        SettingsStore.GetSettings().setValue("SmtpHost", pHost, MAIL_SETTINGS_SECTION)
    End Sub

    Friend Shared Function GetSmtpPort() As Integer
        ' Returns 25 when no port has been saved.
        Return SettingsStore.GetSettings().getValue("SmtpPort", 25, MAIL_SETTINGS_SECTION)
    End Function

    Friend Shared Sub SetSmtpPort(ByVal pPort As Integer)
        SettingsStore.GetSettings().setValue("SmtpPort", CStr(pPort), MAIL_SETTINGS_SECTION)
    End Sub

    Friend Shared Function GetSecurityMode() As MailSecurityMode
        ' A missing value reads as 0 and is cast straight to the enum, so numbers outside its
        ' members pass through unchanged.
        Return CType(SettingsStore.GetSettings().getValue("SmtpConnectionSecurity", 0, MAIL_SETTINGS_SECTION), MailSecurityMode)
    End Function

    Friend Shared Sub SetSecurityMode(ByVal pConnectionSecurity As MailSecurityMode)
        ' Stored as integer text, so member value 2 is saved as "2", the form GetSecurityMode
        ' reads back.
        SettingsStore.GetSettings().setValue("SmtpConnectionSecurity", CStr(CInt(pConnectionSecurity)), MAIL_SETTINGS_SECTION)
    End Sub

    Friend Shared Function GetAuthMode() As SmtpAuthKind
        Return CType(SettingsStore.GetSettings().getValue("SmtpAuthMethod", 0, MAIL_SETTINGS_SECTION), SmtpAuthKind)
    End Function

    Friend Shared Sub SetAuthMode(ByVal pSmtpAuthMethod As SmtpAuthKind)
        SettingsStore.GetSettings().setValue("SmtpAuthMethod", CStr(CInt(pSmtpAuthMethod)), MAIL_SETTINGS_SECTION)
    End Sub

    ''' <summary>
    ''' Case Else covers numeric values that match no defined member, which keeps CreateMailer from
    ''' ever getting an empty method name.
    ''' </summary>
    Friend Shared Function GetAuthMethodName(ByVal pSmtpAuthMethod As SmtpAuthKind) As String

        Select Case pSmtpAuthMethod
            Case SmtpAuthKind.LOGIN
                Return "LOGIN"
            Case SmtpAuthKind.CRAM_MD5
                Return "CRAM-MD5"
            Case SmtpAuthKind.NTLM
                Return "NTLM"
            Case SmtpAuthKind.PLAIN
                Return "PLAIN"
            Case SmtpAuthKind.XOAUTH2
                Return "XOAUTH2"
            Case Else
                Return "LOGIN"
        End Select

    End Function

    Friend Shared Function GetUsername() As String
        Return SettingsStore.GetSettings().getValue("SmtpUsername", String.Empty, MAIL_SETTINGS_SECTION)
    End Function

    Friend Shared Sub SetUsername(ByVal pSmtpUsername As String)
        Dim oSettings As caltevex.com.DNSettings = SettingsStore.GetSettings()
        ' Null, empty and whitespace names are all stored as an empty string, which CreateMailer
        ' treats as no authentication.
        If String.IsNullOrWhiteSpace(pSmtpUsername) Then
            pSmtpUsername = String.Empty
        End If
        oSettings.setValue("SmtpUsername", pSmtpUsername, MAIL_SETTINGS_SECTION)
    End Sub

    Friend Shared Function GetPassword() As String
        Return SettingsStore.GetSettings().getValue("SmtpPassword", String.Empty, MAIL_SETTINGS_SECTION)
    End Function

    Friend Shared Sub SetPassword(ByVal pSmtpPassword As String)
        Dim oSettings As caltevex.com.DNSettings = SettingsStore.GetSettings()
        ' Blank passwords are stored as an empty string, in the same way as usernames.
        If String.IsNullOrWhiteSpace(pSmtpPassword) Then
            pSmtpPassword = String.Empty
        End If
        oSettings.setValue("SmtpPassword", pSmtpPassword, MAIL_SETTINGS_SECTION)
    End Sub
End Class
