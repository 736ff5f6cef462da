''' <summary>
''' Exception carrying a fixed message meaning the product settings are invalid.
''' </summary>
Public NotInheritable Class ProductSettings
    Inherits AppException

    Public Sub New()
        MyBase.New("Impostazioni del prodotto non valide.")
    End Sub

End Class
