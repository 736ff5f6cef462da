' Builds the SQLite connection string for the local database file. The file sits in a data
' subfolder under the user's Personal folder, named with the assembly's product name. These paths
' never use AppPaths' custom data folder.
Imports System.IO

Public NotInheritable Class DatabaseLocation

    Friend Shared Function GetConnectionString() As String
        Return DevExpress.Xpo.DB.SQLiteConnectionProvider.GetConnectionString(GetDatabaseFile())
    End Function

    Friend Shared Function GetProductDataFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ResourceStrings.LookupString(-270350136), My.Application.Info.ProductName)
    End Function

    Friend Shared Function GetDataDirectory() As String
        Return Path.Combine(GetProductDataFolder(), ResourceStrings.LookupString(-270350123))
    End Function

    Friend Shared Function GetDatabaseFile() As String
        Return Path.Combine(GetDataDirectory(), GetDatabaseFileNameConst())
    End Function

    Friend Shared Function GetDatabaseFileNameConst() As String
        Return ResourceStrings.LookupString(-270350104)
    End Function

End Class
