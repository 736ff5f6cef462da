''' <summary>
''' The item carried by ItemEventArgs.
''' </summary>
Public NotInheritable Class Payload
End Class
