Namespace VisualCron

<Serializable()>
Public Class SecSettingClass

    Public Enum SecSettingT
        None
        Read
        Denied
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
