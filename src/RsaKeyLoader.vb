''' <summary>
''' Builds a Chilkat Rsa from the embedded PEM public key, which is read as UTF-8 and converted to
''' XML for import. Any load or import failure throws a generic "service unavailable" exception.
''' </summary>
Public NotInheritable Class RsaKeyLoader

    Friend Shared Function LoadPublicKey() As Chilkat.Rsa

        Dim oRsa = New Chilkat.Rsa()


        Dim key = New Chilkat.PublicKey()

        If key.LoadOpenSslPem(System.Text.Encoding.UTF8.GetString(EmbeddedResources.secure_pubkey())) = False Then
            Throw New System.Exception("Servizio non disponibile.")
        End If

        oRsa.EncodingMode = "hex"


        Dim pubkeyXml As String = key.GetXml()

        If oRsa.ImportPublicKey(pubkeyXml) = False Then
            Throw New System.Exception("Servizio non disponibile.")
        End If

        Return oRsa

    End Function

End Class
