''' <summary>
''' Event arguments carrying one Payload, stored by SetItem and returned unchanged by GetItem.
''' </summary>
Public NotInheritable Class ItemEventArgs

    Inherits System.EventArgs

    Private _Item As Payload

    Public Function GetItem() As Payload

        Return _Item

    End Function

    Public Sub SetItem(ByVal item As Payload)

        _Item = item

    End Sub

End Class
