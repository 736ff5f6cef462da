' Builds the application's folder and file paths, its service address, its settings reads and
' writes, and its window titles from resource strings and the settings store. Each data-folder
' path chooses between two roots. It uses the custom folder from settings only when
' LicenseManager.HasFeatureFlag32 is true and the stored value is not blank; otherwise it uses a
' default under the user's Personal folder. GetDataFolder, GetDatabaseDirectory and
' GetDocumentsRoot each repeat that test on their own. The license helpers build a new
' LicenseChecker from the database name and license file path on every call. Several members
' return fixed values (no cloud service, local license valid, schema version 2, item limit 10), so
' the branches that test them always take the same path.
Imports System.IO

Friend NotInheritable Class AppPaths

    Friend Shared Function GetCompanyName() As String
        Return ResourceStrings.LookupString(-270344938)
    End Function

    Friend Shared Function GetStoredServer() As String
        Return SettingsStore.GetSettings().getValue(ResourceStrings.LookupString(-270344897), String.Empty, GetDefaultSettingsKey())
    End Function

    Public Shared Function GetProductCode() As String
        Return ResourceStrings.LookupString(-270344866)
    End Function

    ''' <summary>
    ''' Fills one of two URI templates with the stored server, the full version text and the current
    ''' license status. UsesCloudService returns False, so the second template is the one used. The
    ''' Uri constructor throws UriFormatException if the result is not a valid URI.
    ''' </summary>
    Public Shared Function GetServiceUri() As Uri

        If UsesCloudService() Then
            GetServiceUri = New Uri(String.Format(ResourceStrings.LookupString(-270344864), GetStoredServer(), VersionInfo.FormatFullVersion(), LicenseManager.GetLicenseStatus()))
        Else
            GetServiceUri = New Uri(String.Format(ResourceStrings.LookupString(-270344793), GetStoredServer(), VersionInfo.FormatFullVersion(), LicenseManager.GetLicenseStatus()))
        End If

    End Function

    ''' <summary>
    ''' Only Valid, ValidOffline and Trial pass the first test, and those are then gated on
    ''' IsLocalLicenseValid, which returns True. In effect those three statuses give True and every
    ''' other status gives False. Any exception also gives False.
    ''' </summary>
    Friend Shared Function IsStatusAllowed(ByVal status As LicenseResult) As Boolean

        Try
            Dim allowed As Boolean = status = LicenseResult.Valid OrElse status = LicenseResult.ValidOffline OrElse status = LicenseResult.Trial
            If allowed Then
                IsStatusAllowed = IsLocalLicenseValid()
            Else
                IsStatusAllowed = allowed
            End If
        Catch ex As Exception
            IsStatusAllowed = False
        End Try

    End Function

    ''' <summary>
    ''' True when the checker rejects the formatted last-check date under the CheckDate flag. If the
    ''' stored date cannot be parsed, the exception from GetLastCheckDate reaches the caller.
    ''' </summary>
    Friend Shared Function IsUpdateRequired() As Boolean
        Dim checker As New LicenseChecker(GetDatabaseName(), LicenseManager.LicenseFilePath)
        Return Not checker.IsValid(FormatLastCheckDate(), ValidationFlag.CheckDate)
    End Function

    Friend Shared Function GetDatabaseName() As String
        Return ResourceStrings.LookupString(-270344729)
    End Function

    Friend Shared Function GetStartupConfigPath() As String
        Return Path.Combine(Application.StartupPath, ResourceStrings.LookupString(-270347775))
    End Function

    Friend Shared Function GetLastCheckDate() As DateTime
        Dim checker As New LicenseChecker(GetDatabaseName(), LicenseManager.LicenseFilePath)
        ' DateTime.Parse uses the current culture, so the stored text must be in a form that
        ' culture accepts; otherwise FormatException propagates.
        Return DateTime.Parse(checker.ReadValue(ResourceStrings.LookupString(-270347760)))
    End Function

    Friend Shared Function FormatLastCheckDate() As String
        ' Converts to UTC before applying the format pattern. A parsed value of unspecified kind
        ' is treated as local time by ToUniversalTime.
        Return Format(GetLastCheckDate().ToUniversalTime(), ResourceStrings.LookupString(-270347743))
    End Function

    Friend Shared Function GetStoredLastResponse() As String
        Dim checker As New LicenseChecker(GetDatabaseName(), LicenseManager.LicenseFilePath)
        Return checker.ReadValue(ResourceStrings.LookupString(-270347705))
    End Function

    Friend Shared Function IsLocalLicenseValid() As Boolean
        Return True
    End Function

    Public Shared Function UsesCloudService() As Boolean
        Return False
    End Function

#Region " Setting Aree "

    Friend Shared Function GetPersonalDataFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ResourceStrings.LookupString(-270350136), GetCompanyName())
    End Function

    ''' <summary>
    ''' Without the feature flag this reports empty even if a value is stored, which makes every
    ''' path builder fall back to the personal data folder.
    ''' </summary>
    Friend Shared Function GetCustomDataFolder() As String
        If LicenseManager.HasFeatureFlag32() Then
            GetCustomDataFolder = SettingsStore.GetSettings().getValue(ResourceStrings.LookupString(-270347683), String.Empty, GetDefaultSettingsKey())
        Else
            GetCustomDataFolder = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Creates a non-blank folder before storing it, so the path builders point at an existing
    ''' directory. A blank value skips creation but is still stored, which clears the custom folder.
    ''' If CreateDirectory throws, for example on an invalid path, nothing is saved. Without the
    ''' flag the call does nothing.
    ''' </summary>
    Friend Shared Sub SetCustomDataFolder(ByVal toSet As String)

        If LicenseManager.HasFeatureFlag32() Then
            If Not String.IsNullOrWhiteSpace(toSet) Then
                If Not Directory.Exists(toSet) Then
                    Directory.CreateDirectory(toSet)
                End If
            End If

            SettingsStore.GetSettings().setValue(ResourceStrings.LookupString(-270347683), toSet, GetDefaultSettingsKey())
        End If

    End Sub

    ''' <summary>
    ''' Unlike GetDatabaseDirectory, this always uses the personal data folder, even when a custom
    ''' folder is set.
    ''' </summary>
    Friend Shared Function GetDatabaseFilePath() As String
        Return Path.Combine(GetPersonalDataFolder(), ResourceStrings.LookupString(-270350123))
    End Function

    Friend Shared Function GetDataFolder() As String
        ' Utilizzo il path Custom se impostato altrimenti restituisco il default.
        If LicenseManager.HasFeatureFlag32() AndAlso Not String.IsNullOrWhiteSpace(GetCustomDataFolder()) Then
            GetDataFolder = GetCustomDataFolder()
        Else
            GetDataFolder = GetPersonalDataFolder()
        End If
    End Function

    ''' <summary>
    ''' Makes the same choice as GetDataFolder. GetCustomDataFolder is read twice, once for the test
    ''' and once for the path.
    ''' </summary>
    Friend Shared Function GetDatabaseDirectory() As String
        If LicenseManager.HasFeatureFlag32() AndAlso Not String.IsNullOrWhiteSpace(GetCustomDataFolder()) Then
            GetDatabaseDirectory = Path.Combine(GetCustomDataFolder(), ResourceStrings.LookupString(-270350123))
        Else
            GetDatabaseDirectory = Path.Combine(GetPersonalDataFolder(), ResourceStrings.LookupString(-270350123))
        End If
    End Function

#End Region

#Region " Documenti Folders "

    ''' <summary>
    ''' Appends two fixed resource segments below whichever data root applies. GetDocumentPath adds
    ''' one more subfolder per document type under this.
    ''' </summary>
    Friend Shared Function GetDocumentsRoot() As String
        If LicenseManager.HasFeatureFlag32() AndAlso Not String.IsNullOrWhiteSpace(GetCustomDataFolder()) Then
            GetDocumentsRoot = Path.Combine(GetCustomDataFolder(), ResourceStrings.LookupString(-270347666), ResourceStrings.LookupString(-270347675))
        Else
            GetDocumentsRoot = Path.Combine(GetPersonalDataFolder(), ResourceStrings.LookupString(-270347666), ResourceStrings.LookupString(-270347675))
        End If
    End Function

    ''' <summary>
    ''' Adds the resource suffix when fileName lacks it, then places the file in a subfolder named
    ''' after the enum member. For example, DocumentType.FATTURA with name "A1" gives
    ''' root\FATTURA\A1 plus the suffix. EndsWith is case-sensitive, so a suffix in different case
    ''' is appended again. A null fileName throws. Only the folder is created, not the file.
    ''' </summary>
    Friend Shared Function GetDocumentPath(ByVal fileName As String, ByVal doc As DocumentType) As String

        If Not fileName.EndsWith(ResourceStrings.LookupString(-270347656)) Then
            fileName &= ResourceStrings.LookupString(-270347656)
        End If

        Dim baseDir As String = Path.Combine(GetDocumentsRoot(), doc.ToString())
        Dim filePath As String = Path.Combine(baseDir, fileName)

        If Not Directory.Exists(baseDir) Then
            Directory.CreateDirectory(baseDir)
        End If

        GetDocumentPath = filePath

    End Function

#End Region

#Region " File di Sistema "

    ''' <summary>
    ''' Always under the personal data folder, whatever the custom folder setting.
    ''' </summary>
    Public Shared Function GetSettingsFilePath() As String
        Return Path.Combine(GetPersonalDataFolder(), ResourceStrings.LookupString(-270347636))
    End Function

    Friend Shared Function GetDatabaseFileName() As String
        Return ResourceStrings.LookupString(-270347621)
    End Function

    Friend Shared Function GetDatabaseFullPath() As String
        Return Path.Combine(GetDatabaseDirectory(), GetDatabaseFileName())
    End Function

    Friend Shared Function GetAppDataRoot() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ResourceStrings.LookupString(-270347616))
    End Function

    Friend Shared Function GetAppDataSubfolder() As String
        Return Path.Combine(GetAppDataRoot(), ResourceStrings.LookupString(-270347557))
    End Function

    ''' <summary>
    ''' A blank subFolder returns the fixed folder itself; otherwise subFolder is appended one level
    ''' below it.
    ''' </summary>
    Friend Shared Function GetAppDataPath(ByVal subFolder As String) As String
        If String.IsNullOrWhiteSpace(subFolder) Then
            GetAppDataPath = Path.Combine(GetAppDataRoot(), ResourceStrings.LookupString(-270347537))
        Else
            GetAppDataPath = Path.Combine(GetAppDataRoot(), ResourceStrings.LookupString(-270347537), subFolder)
        End If
    End Function

#End Region

#Region " Titoli "

    ''' <summary>
    ''' Right(s, Len(s) - 5) drops the first five characters of the settings path, so a 12-character
    ''' path keeps its last 7. A path shorter than five characters gives a negative length, and
    ''' Right throws ArgumentException. Blank text appends a fixed suffix; otherwise the trimmed
    ''' path and the text go through a format template.
    ''' </summary>
    Public Shared Function GetTitleText(ByVal text As String) As String
        If String.IsNullOrWhiteSpace(text) Then
            GetTitleText = Right(SettingsStore.GetSettingsPath(), Len(SettingsStore.GetSettingsPath()) - 5) & ResourceStrings.LookupString(-270347522)
        Else
            GetTitleText = String.Format(ResourceStrings.LookupString(-270347536), Right(SettingsStore.GetSettingsPath(), Len(SettingsStore.GetSettingsPath()) - 5), text)
        End If
    End Function

    ''' <summary>
    ''' Same prefix rule as GetTitleText, with its own suffix and template.
    ''' </summary>
    Public Shared Function GetHelpTitle(ByVal text As String) As String
        If String.IsNullOrWhiteSpace(text) Then
            GetHelpTitle = Right(SettingsStore.GetSettingsPath(), Len(SettingsStore.GetSettingsPath()) - 5) & ResourceStrings.LookupString(-270347491)
        Else
            GetHelpTitle = String.Format(ResourceStrings.LookupString(-270347477), Right(SettingsStore.GetSettingsPath(), Len(SettingsStore.GetSettingsPath()) - 5), text)
        End If
    End Function

#End Region

#Region " Impostazioni "

    Public Shared Function GetDefaultSettingsKey() As String
        Return ResourceStrings.LookupString(-270344884)
    End Function

    Friend Shared Function GetStatusKey() As String
        Return ResourceStrings.LookupString(-270347472)
    End Function

    ''' <summary>
    ''' The default passed is True, so a missing entry reads as enabled. The third argument is a
    ''' separate resource string rather than GetDefaultSettingsKey.
    ''' </summary>
    Friend Shared Function IsAutoUpdateEnabled() As Boolean
        Dim settings As caltevex.com.DNSettings = SettingsStore.GetSettings()
        Dim enabled As Boolean = True
        enabled = settings.getValue(ResourceStrings.LookupString(-270347426), enabled, ResourceStrings.LookupString(-270347414))
        Return enabled
    End Function

    ''' <summary>
    ''' Stores the Boolean as the text "True" or "False" via CStr, under the same name and third
    ''' argument that IsAutoUpdateEnabled reads.
    ''' </summary>
    Friend Shared Sub SetAutoUpdateEnabled(ByVal value As Boolean)
        SettingsStore.GetSettings().setValue(ResourceStrings.LookupString(-270347426), CStr(value), ResourceStrings.LookupString(-270347414))
    End Sub

    ''' <summary>
    ''' The default is False, so a missing entry reads as disabled.
    ''' </summary>
    Public Shared Function IsDiagnosticsEnabled() As Boolean
        Dim settings As caltevex.com.DNSettings = SettingsStore.GetSettings()
        Dim enabled As Boolean = False
        enabled = settings.getValue(ResourceStrings.LookupString(-270347408), enabled, GetDefaultSettingsKey())
        Return enabled
    End Function

    Public Shared Sub SetDiagnosticsEnabled(ByVal value As Boolean)
        SettingsStore.GetSettings().setValue(ResourceStrings.LookupString(-270347408), CStr(value), GetDefaultSettingsKey())
    End Sub

    Public Shared Function GetCurrencyDecimalSeparator() As String
        Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
    End Function

    ''' <summary>
    ''' Puts the resource prefix before the schema version, so the tag always ends in "2".
    ''' </summary>
    Public Shared Function GetVersionTag() As String
        Return ResourceStrings.LookupString(-270347386) & GetSchemaVersion().ToString()
    End Function

    Public Shared Function GetSchemaVersion() As Integer
        Return 2
    End Function

    Public Shared Function GetMaxItemCount() As Integer
        Return 10
    End Function

#End Region

#Region " Help "

    ''' <summary>
    ''' The path is absolute under the startup folder, so the Uri becomes a file URI.
    ''' </summary>
    Public Shared Function GetLocalHelpUri() As Uri
        Dim helpPath As String = Path.Combine(Application.StartupPath, ResourceStrings.LookupString(-270347362), ResourceStrings.LookupString(-270347371))
        Return New Uri(helpPath)
    End Function

#End Region

    ''' <summary>
    ''' The Guid constructor throws FormatException if the resource text is not in a GUID format.
    ''' </summary>
    Public Shared Function GetApplicationGuid() As Guid
        Return New Guid(ResourceStrings.LookupString(-270347358))
    End Function

    ''' <summary>
    ''' GetDocumentPath uses the member names verbatim as subfolder names, so renaming a member
    ''' changes where that type's files are stored and looked up.
    ''' </summary>
    Friend Enum DocumentType As Integer
        ARTICOLI
        FATTURA
        CLIENTI
        DDT
        BUONO
        INFORMATIVA
        STATIS
        SCONTRINO
        PREVENTIVO
        CONTRATTO
        SCONTRINO_DI_CORTESIA
        GIFT_CARD
        BUONO_RITIRO
        SCHEDA_RIPARAZIONE
        RIPARAZIONE_ETICHETTE
    End Enum

End Class
