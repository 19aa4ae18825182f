Namespace VisualCron

<Serializable()>
Public Class TrayPopupInfoClass

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
