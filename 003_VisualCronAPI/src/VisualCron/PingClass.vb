Namespace VisualCron

<Serializable()>
Public Class PingClass

    Public Enum EnumPingResult
        Success = 0
        Failed = 1
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
