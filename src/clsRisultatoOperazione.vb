Namespace synoTro

    ''' <summary>
    ''' The portal's reply to an operation; ex is kept locally and not serialised.
    ''' </summary>
    Public NotInheritable Class clsRisultatoOperazione

        Public portalResult As String

        <Newtonsoft.Json.JsonIgnore>
        Public ex As Exception

    End Class

End Namespace
