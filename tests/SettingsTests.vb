''' <summary>
''' Tests the static settings helpers against real storage. MailSettings setters feed CreateMailer,
''' which builds a Chilkat.MailMan from the stored values; without a host it returns Nothing after
''' raising a dialog, whose caption AnswerDialogs collects. DNSettings is checked against a file in
''' a fresh temp folder. AppPaths, VersionInfo and clsErrorHandler read and write the application's
''' shared settings and data folders. Some assertions depend on the state a test starts in, such as
''' auto-update being on before it is switched off.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub MailSettings_StoredValuesBuildTheMailer()
        MailSettings.SetSmtpHost("smtp.example.test")
        MailSettings.SetSmtpPort(587)
        MailSettings.SetAuthMode(MailSettings.SmtpAuthKind.CRAM_MD5)
        MailSettings.SetSecurityMode(MailSettings.MailSecurityMode.STARTTLS)
        MailSettings.SetUsername("shop")
        MailSettings.SetPassword("secret")

        Dim mailer As Chilkat.MailMan = MailSettings.CreateMailer()

        ' The stored port is read back from MailSettings as well as from the built mailer.
        Assert.Equal(587, MailSettings.GetSmtpPort())
        Assert.Equal("smtp.example.test", mailer.SmtpHost)
        Assert.Equal(587, mailer.SmtpPort)
        ' The CRAM_MD5 enum value maps to the SMTP mechanism name with a hyphen.
        Assert.Equal("CRAM-MD5", mailer.SmtpAuthMethod)
        ' STARTTLS turns on StartTLS and leaves implicit SSL off; the next test shows TLS doing
        ' the reverse.
        Assert.True(mailer.StartTLS)
        Assert.False(mailer.SmtpSsl)
        Assert.Equal("shop", mailer.SmtpUsername)
        Assert.Equal("secret", mailer.SmtpPassword)
    End Sub

    <Fact>
    Public Sub MailSettings_TlsWithoutUserSendsNoCredentials()
        MailSettings.SetSmtpHost("smtp.example.test")
        MailSettings.SetSecurityMode(MailSettings.MailSecurityMode.TLS)
        ' A username of blanks counts as no user, so the password set next is not passed on
        ' either.
        MailSettings.SetUsername("  ")
        MailSettings.SetPassword("secret")

        Dim mailer As Chilkat.MailMan = MailSettings.CreateMailer()

        Assert.True(mailer.SmtpSsl)
        Assert.False(mailer.StartTLS)
        Assert.True(String.IsNullOrEmpty(mailer.SmtpUsername))
        Assert.True(String.IsNullOrEmpty(mailer.SmtpPassword))
        ' An undefined enum value, here 99, falls back to the LOGIN mechanism name.
        Assert.Equal("LOGIN", MailSettings.GetAuthMethodName(CType(99, MailSettings.SmtpAuthKind)))
    End Sub

    <Fact>
    Public Sub MailSettings_WithoutHostReportsAndGivesNothing()
        MailSettings.SetSmtpHost("")
        Dim mailer As Chilkat.MailMan = Nothing

        ' The assignment runs inside the lambda so that any dialog raised during CreateMailer is
        ' answered and its caption captured.
        Dim captions As List(Of String) = AnswerDialogs(Sub() mailer = MailSettings.CreateMailer())

        Assert.Null(mailer)
        Assert.Equal({"Condizioni minime per inviare eMail non rispettate"}, captions)
    End Sub

    <Fact>
    Public Sub DNSettings_KeepsKeysApartBySectionAndGivesTheDefaultWhenMissing()
        ' The new Guid folder does not exist yet, so each run starts with an empty settings file
        ' in an unused directory.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString(), "settings.ini")
        Dim settings As New caltevex.com.DNSettings(file)

        settings.setValue("Key", "one", "A")
        settings.setValue("Key", "two", "B")
        settings.setValue("Key", "uno", "A")

        ' Writing Key again in section A replaces "one", while section B keeps its own value.
        Assert.Equal("uno", settings.getValue("Key", "none", "A"))
        Assert.Equal("two", settings.getValue("Key", "none", "B"))
        ' A key that is missing returns the supplied default with its type, here the integer 7.
        Assert.Equal(7, settings.getValue("Other", 7, "A"))
        ' Three writes leave four lines, because the rewrite in section A replaces its entry
        ' instead of adding one.
        Assert.Equal(4, IO.File.ReadAllLines(file).Length)
    End Sub

    <Fact>
    Public Sub AppPaths_DocumentPathsAndFlags()
        Dim path As String = AppPaths.GetDocumentPath("bolla", AppPaths.DocumentType.DDT)
        Dim ext As String = ResourceStrings.LookupString(-270347656)

        ' GetDocumentPath places the file under a subfolder named after the document type and
        ' appends the looked-up string to the name.
        Assert.Equal(IO.Path.Combine(AppPaths.GetDocumentsRoot(), "DDT", "bolla" & ext), path)
        ' Building the path also creates its folder.
        Assert.True(IO.Directory.Exists(IO.Path.GetDirectoryName(path)))
        ' A name that already ends in that string is not given it a second time.
        Assert.Equal(path, AppPaths.GetDocumentPath("bolla" & ext, AppPaths.DocumentType.DDT))
        Assert.StartsWith(AppPaths.GetPersonalDataFolder(), path)

        Assert.True(AppPaths.IsAutoUpdateEnabled())
        AppPaths.SetAutoUpdateEnabled(False)
        Assert.False(AppPaths.IsAutoUpdateEnabled())
        Assert.False(AppPaths.IsDiagnosticsEnabled())
        AppPaths.SetDiagnosticsEnabled(True)
        Assert.True(AppPaths.IsDiagnosticsEnabled())

        Dim custom As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        AppPaths.SetCustomDataFolder(custom)
        ' A custom folder that does not exist is not created, and GetDataFolder stays on the
        ' personal folder.
        Assert.False(IO.Directory.Exists(custom))
        Assert.Equal(AppPaths.GetPersonalDataFolder(), AppPaths.GetDataFolder())
    End Sub

    <Fact>
    Public Sub VersionInfo_StoredOnceAndOverwrittenBySaveVersion()
        SettingsStore.GetSettings().setValue("Version", "0.0.0.1", AppPaths.GetDefaultSettingsKey())
        ' VersionInfo reports whatever version text is stored under the default settings key.
        Assert.Equal("0.0.0.1", New VersionInfo().GetVersionText())

        ' SaveVersion overwrites the stored text with FormatFullVersion.
        VersionInfo.SaveVersion()

        Assert.Equal(VersionInfo.FormatFullVersion(), New VersionInfo().GetVersionText())
        Assert.Equal(VersionInfo.ParseVersion(), Version.Parse(AppInfo.PrivateLoadInformazioni()))
    End Sub

    <Fact>
    Public Sub ErrorHandler_AppendsEachEntryToItsLog()
        ' A Guid as the log name gives the handler a log file no other test writes to.
        Dim handler As New synoTro.clsErrorHandler("Titolo", New InvalidOperationException("guasto"), "dettaglio") With {.Log = Guid.NewGuid().ToString()}

        handler.handleErrorSilently()
        handler.handleErrorSilently()

        Dim lines() As String = IO.File.ReadAllLines(handler.GetLogFilePath())
        ' Each silent call appends one line rather than rewriting the file.
        Assert.Equal(2, lines.Length)
        ' An entry holds the title, the detail and the exception text, separated by tabs.
        Assert.Contains("Titolo" & vbTab & "dettaglio" & vbTab & "System.InvalidOperationException: guasto", lines(1))
        Assert.StartsWith(AppPaths.GetAppDataPath(""), handler.GetLogFilePath())
    End Sub

End Class
