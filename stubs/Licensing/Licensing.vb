' Stand-in for the licence server's client library. It can reach no licence server, so it always
' refuses: no result is Valid, ValidOffline or Trial, IsValid is False and nothing is stored.

Public Enum LicenseResult
    LIC_NOK = 0
    Valid
    ValidOffline
    Trial
    LIC_ERR
    LIC_NOT_FOUND
    LIC_DISATTIVATA
End Enum

Public Enum ValidationFlag
    CheckDate
End Enum

Public NotInheritable Class LicenseChecker

    Public Sub New(ByVal productName As String, ByVal licenseFilePath As String)
    End Sub

    ''' <summary>
    ''' No server answers, so no licence is found.
    ''' </summary>
    Public Function Verify(ByVal timeoutSeconds As UInteger, ByVal retries As UInteger, ByVal allowOffline As Boolean, ByVal allowTrial As Boolean) As LicenseResult
        Return LicenseResult.LIC_NOT_FOUND
    End Function

    Public Function _Check_license(Optional ByVal timeoutSeconds As Integer = 0, Optional ByVal graceDays As Integer = 0, Optional ByVal allowOffline As Boolean = False, Optional ByVal allowTrial As Boolean = False) As LicenseResult
        Return LicenseResult.LIC_NOT_FOUND
    End Function

    Public Function _readDescription(ByVal key As String) As String
        Return String.Empty
    End Function

    Public Function ReadValue(ByVal key As String) As String
        Return String.Empty
    End Function

    Public Function IsValid(ByVal value As String, ByVal flag As ValidationFlag) As Boolean
        Return False
    End Function

End Class
