Namespace VisualCron

<Serializable()>
Public Class EmailClass

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
