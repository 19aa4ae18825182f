Namespace VisualCron

<Serializable()>
Public Class LicenseClass

    Public Enum LicStatus
        Activated = 0
        Trial = 1
    End Enum

End Class

End Namespace
