''' <summary>
''' The running application, whose Info gives the version.
''' </summary>
Friend NotInheritable Class AppInstances

    Friend Shared Function GetSplashForm() As My.MyApplication
        Return My.Application
    End Function

End Class
