Namespace VisualCron

<Serializable()>
Public Class ClientConnectionClass

    Public Enum ClientT
        TrayClient
        LocalRemoteClient
        RemoteClient
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
