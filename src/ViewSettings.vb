''' <summary>
''' Exception carrying a fixed message meaning the display settings are invalid.
''' </summary>
Public NotInheritable Class ViewSettings
    Inherits AppException

    Public Sub New()
        MyBase.New("Impostazioni di visualizzazione non valide.")
    End Sub

End Class
