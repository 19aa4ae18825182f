Namespace VisualCron

<Serializable()>
Public Class LoginResultClass

    Public Enum ResultT
        Failed = 0
        Success = 1
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
