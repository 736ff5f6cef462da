''' <summary>
''' Base exception that carries only a message. The two sealed subclasses take no arguments, and
''' each passes its own fixed resource string as the message.
''' </summary>
Public Class AppException
    Inherits System.Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class

Public NotInheritable Class SettingsException
    Inherits AppException

    Public Sub New()
        MyBase.New(ResourceStrings.LookupString(-270350089))
    End Sub

End Class

Public NotInheritable Class UpdateException
    Inherits AppException

    Public Sub New()
        MyBase.New(ResourceStrings.LookupString(-270350779))
    End Sub

End Class
