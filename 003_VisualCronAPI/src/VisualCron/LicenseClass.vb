Namespace VisualCron

<Serializable()>
Public Class LicenseClass

    Public Enum LicStatus
        Activated = 0
        Trial = 1
    End Enum

    Dim objStatus As LicStatus
    Dim datTrialEndTime As Date

    Public Property Status() As LicStatus
        Get
            Return Me.objStatus
        End Get
        Set(ByVal Value As LicStatus)
            Me.objStatus = Value
        End Set
    End Property
    Public Property TrialEndTime() As Date
        Get
            Return Me.datTrialEndTime
        End Get
        Set(ByVal Value As Date)
            Me.datTrialEndTime = Value
        End Set
    End Property

End Class

End Namespace
