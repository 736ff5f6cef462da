''' <summary>
''' Two sealed AppException subclasses whose parameterless constructors pass a fixed looked-up
''' message to the base constructor.
''' </summary>
Public NotInheritable Class StandardIdentity : Inherits AppException
    Public Sub New()
        MyBase.New(ResourceStrings.LookupString(-270350612))
    End Sub
End Class

Public NotInheritable Class ExtendedIdentity : Inherits AppException
    Public Sub New()
        MyBase.New(ResourceStrings.LookupString(-270350441))
    End Sub
End Class
