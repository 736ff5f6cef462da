Imports System.Net

Namespace synoTro

    ''' <summary>
    ''' The portal's Articolo/updateStock call: its fields are posted as JSON to the portal address
    ''' stored in the settings file.
    ''' </summary>
    Public NotInheritable Class clsS_Articolo_updateStock

        Public idArticolo As Guid
        Public stock1 As Decimal
        Public stock2 As Decimal
        Public stockResiduo As Decimal

        Public Sub New(ByVal idArticolo As Guid, ByVal stock1 As Decimal, ByVal stock2 As Decimal, ByVal stockResiduo As Decimal)
            Me.idArticolo = idArticolo
            Me.stock1 = stock1
            Me.stock2 = stock2
            Me.stockResiduo = stockResiduo
        End Sub

        ''' <summary>
        ''' Returns the reply text; a network failure throws.
        ''' </summary>
        Public Function aggiorna() As String
            Dim portalUrl As String = SettingsStore.GetSettings().getValue("PortalUrl", String.Empty, nf_getCConnect.SYNC_SECTION)
            Using client As New WebClient()
                client.Encoding = Text.Encoding.UTF8
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                Return client.UploadString(New Uri(New Uri(portalUrl), "Articolo/updateStock"), Newtonsoft.Json.JsonConvert.SerializeObject(Me))
            End Using
        End Function

    End Class

End Namespace
