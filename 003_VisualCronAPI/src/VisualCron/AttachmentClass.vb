Namespace VisualCron

<Serializable()>
Public Class AttachmentClass

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
