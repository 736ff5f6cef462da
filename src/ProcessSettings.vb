''' <summary>
''' Exception carrying a fixed message meaning the process settings are invalid.
''' </summary>
Public NotInheritable Class ProcessSettings
    Inherits AppException

    Public Sub New()
        MyBase.New("Impostazioni del processo non valide.")
    End Sub

End Class
