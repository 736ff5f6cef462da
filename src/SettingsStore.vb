''' <summary>
''' The program's settings file, at AppPaths.GetSettingsFilePath.
''' </summary>
Friend NotInheritable Class SettingsStore

    Friend Shared Function GetSettingsPath() As String
        Return AppPaths.GetSettingsFilePath()
    End Function

    Friend Shared Function GetSettings() As caltevex.com.DNSettings
        Return New caltevex.com.DNSettings(GetSettingsPath())
    End Function

End Class
