Imports DevExpress.Xpo

Namespace eComSyncDb.syncDb

    ''' <summary>
    ''' Base of the local log database's persistent classes; its assembly holds all of them.
    ''' </summary>
    Public MustInherit Class BASE_ALL
        Inherits XPObject

        Public Sub New(ByVal session As Session)
            MyBase.New(session)
        End Sub

    End Class

    ''' <summary>
    ''' One result of the sync pass, shown in the main form's grid.
    ''' </summary>
    Public Class ecLog
        Inherits BASE_ALL

        Public Sub New(ByVal session As Session)
            MyBase.New(session)
            dadLog = DateTime.Now
        End Sub

        Public Property dadLog As DateTime
        Public Property idArticolo As String
        Public Property Descrizione As String
        Public Property risultato As String
        Public Property logEsteso As String

    End Class

End Namespace
