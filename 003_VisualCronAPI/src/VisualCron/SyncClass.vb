Namespace VisualCron

<Serializable()>
Public Class SyncClass

    Public Enum SyncT
        All
    End Enum

    Dim objSyncType As SyncClass.SyncT

    Public Property SyncType() As SyncClass.SyncT
        Get
            Return Me.objSyncType
        End Get
        Set(ByVal Value As SyncClass.SyncT)
            Me.objSyncType = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
