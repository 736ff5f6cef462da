Imports Mono.Data.Sqlite

''' <summary>
''' Tests startup through StartProgram, which returns the captions of the dialogs shown on the way.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_CreatesTheLogDatabaseAndEndsAtTheLicenceMessage()
        Dim captions As List(Of String) = StartProgram()

        Assert.Equal({"Licensing"}, captions)
        Assert.True(IO.File.Exists(DatabaseLocation.GetDatabaseFile()))
        Using connection As New SqliteConnection("Data Source=" & DatabaseLocation.GetDatabaseFile())
            connection.Open()
            ' sqlite_master lists the ecLog table once the start has run.
            Assert.Equal(1L, Scalar(connection, "SELECT COUNT(*) FROM sqlite_master WHERE name = 'ecLog'"))
        End Using
        ' A handler built with no title or exception is used only to find the default log file.
        Assert.Contains("Bundle non inizializzato", IO.File.ReadAllText(New synoTro.clsErrorHandler("", Nothing).GetLogFilePath()))
    End Sub

    <Fact>
    Public Sub StartedAgain_OpensTheExistingDatabaseWithoutRecreatingIt()
        StartProgram()
        Using session As New DevExpress.Xpo.Session()
            ' A marker row is saved so that a recreated database would show up as a lost row.
            Dim marker As New eComSyncDb.syncDb.ecLog(session) With {.idArticolo = "marker"}
            marker.Save()
        End Using

        ' SetupXpoDefaultDB is private and static, so it is reached through reflection.
        Dim captions As List(Of String) = AnswerDialogs(Sub() GetType(Bootstrapper).GetMethod("SetupXpoDefaultDB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing))

        Assert.Empty(captions)
        Using session As New DevExpress.Xpo.Session()
            ' The UPDATE changes no value and is used to count rows; a count of 1 proves the
            ' marker survived.
            Assert.Equal(1, session.ExecuteNonQuery("UPDATE ecLog SET risultato = risultato WHERE idArticolo = 'marker'"))
        End Using
    End Sub

    <Fact>
    Public Sub LicenceCalls_RefuseAfterInitializeLoadedTheEmbeddedParts()
        StartProgram()

        Assert.StartsWith(IO.Path.GetTempPath(), LicenseManager.LicenseFilePath)
        Assert.True(IO.File.Exists(LicenseManager.LicenseFilePath))
        ' Initialization records the assembly that contains LicenseChecker with AssemblyLoader.
        Assert.NotNull(AssemblyLoader.GetLoadedAssembly(GetType(LicenseChecker).Assembly.FullName))
        Assert.Equal(LicenseManager.LicenseStatus.NO_LICENSE, LicenseManager.GetLicenseStatus())
        Assert.False(LicenseManager.HasFeatureFlag512())
        Assert.False(LicenseManager.HasValidLicense())
        ' ShowLicenseStatus raises exactly one dialog, whose caption is the looked-up resource
        ' string.
        Assert.Equal({ResourceStrings.LookupString(-270341327)}, AnswerDialogs(AddressOf LicenseManager.ShowLicenseStatus))
    End Sub

    <Fact>
    Public Sub AssemblyLoader_MissingResourceThrowsBeforeWritingAnything()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), ResourceStrings.LookupString(-270349870))
        ' Files already in the extraction folder are counted so that the test can check that
        ' nothing is added.
        Dim before As Integer = If(IO.Directory.Exists(folder), IO.Directory.GetFiles(folder).Length, 0)

        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() AssemblyLoader.LoadEmbeddedAssembly("no-such-resource", "no-such.dll"))

        ' The failure message begins with the name of the missing resource.
        Assert.StartsWith("no-such-resource", ex.Message)
        Assert.Equal(before, If(IO.Directory.Exists(folder), IO.Directory.GetFiles(folder).Length, 0))
        ' A failed load leaves nothing registered under that name.
        Assert.Null(AssemblyLoader.GetLoadedAssembly("no-such-resource"))
    End Sub

End Class
