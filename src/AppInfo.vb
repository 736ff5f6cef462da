''' <summary>
''' Text for the main form's header.
''' </summary>
Friend NotInheritable Class AppInfo

    Friend Shared Function PrivateLoadInformazioni() As String
        Return VersionInfo.FormatFullVersion()
    End Function

End Class
