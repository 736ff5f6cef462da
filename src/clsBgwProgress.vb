Namespace synoTro

    ''' <summary>
    ''' State that the sync worker hands to the UI thread through ReportProgress.
    ''' </summary>
    Public NotInheritable Class clsBgwProgress

        Public idArticolo As String
        Public desArticolo As String
        Public risultato As String
        Public statoLavoro As String
        Public ex As Exception

        Public Sub New(ByVal statoLavoro As String)
            Me.statoLavoro = statoLavoro
        End Sub

        Public Sub New(ByVal idArticolo As String, ByVal desArticolo As String, ByVal risultato As String)
            Me.idArticolo = idArticolo
            Me.desArticolo = desArticolo
            Me.risultato = risultato
        End Sub

    End Class

End Namespace
