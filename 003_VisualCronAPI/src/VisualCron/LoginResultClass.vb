Namespace VisualCron

<Serializable()>
Public Class LoginResultClass

    Public Enum ResultT
        Success
        Failed
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
