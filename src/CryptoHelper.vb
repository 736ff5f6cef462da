Imports System.Security.Cryptography

Friend NotInheritable Class CryptoHelper

    ''' <summary>
    ''' SHA-1 of the file as a hex string, built as the program's other hashes are.
    ''' </summary>
    Friend Shared Function ComputeFileHash(ByVal filePath As String) As String
        Using sha As New SHA1CryptoServiceProvider
            Return BitConverter.ToString(sha.ComputeHash(AssemblyLoader.ReadFileBytes(filePath))).Replace(ResourceStrings.LookupString(-270349862), String.Empty)
        End Using
    End Function

End Class
