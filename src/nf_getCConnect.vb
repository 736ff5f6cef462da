Namespace synoTro

    ''' <summary>
    ''' Gives the shop database's OLE DB connection string, stored in the settings file.
    ''' </summary>
    Public NotInheritable Class nf_getCConnect

        Friend Const SYNC_SECTION As String = "Sync"

        Public Property ENT As Boolean

        Public Function ADO_CNSTR() As String
            Return SettingsStore.GetSettings().getValue("ShopConnectionString", String.Empty, SYNC_SECTION)
        End Function

    End Class

End Namespace
