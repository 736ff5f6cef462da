''' <summary>
''' Exposes the assembly version as text and as a System.Version, and keeps a "Version" entry in the
''' default settings section. The constructor loads that text and fills in the current version when
''' it is blank. SaveVersion always overwrites it.
''' </summary>
Public NotInheritable Class VersionInfo

    Private _versionText As String

    Friend Sub New()
        Dim oSettings As caltevex.com.DNSettings = SettingsStore.GetSettings()
        _versionText = oSettings.getValue("Version", String.Empty, AppPaths.GetDefaultSettingsKey())
        ' A missing or blank stored version is replaced and saved at once, so later instances read
        ' it back from settings.
        If String.IsNullOrWhiteSpace(_versionText) Then
            _versionText = FormatFullVersion()
            oSettings.setValue("Version", _versionText, AppPaths.GetDefaultSettingsKey())
        End If
    End Sub

    Friend Shared Function ParseVersion() As System.Version
        Return System.Version.Parse(FormatFullVersion())
    End Function

    Friend Shared Function FormatFullVersion() As String
        Return String.Format("{0}.{1}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
    End Function

    Friend Shared Function FormatShortVersion() As String
        Return String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
    End Function

    Friend Shared Sub SaveVersion()
        SettingsStore.GetSettings().setValue("Version", FormatFullVersion(), AppPaths.GetDefaultSettingsKey())
    End Sub

    Public Function GetVersionText() As String
        Return _versionText
    End Function

    ''' <summary>
    ''' Changes only the in-memory text and does not save it to settings.
    ''' </summary>
    Public Sub SetVersionText(ByVal value As String)
        _versionText = value
    End Sub

End Class
