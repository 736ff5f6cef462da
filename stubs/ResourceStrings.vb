' Stand-in for the program's hidden-string table: each lookup gives back its id as text, so
' folder, file, section, key and resource names are those ids. Nothing is decoded.
Public NotInheritable Class ResourceStrings

    Public Shared Function LookupString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
