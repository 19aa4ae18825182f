Namespace VisualCron

<Serializable()>
Public Class TaskExecuteClass

    Public Enum LogonT
        LogonNetworkCredentials
        LogonWithProfile
    End Enum

    Dim bolUseCredentials As Boolean
    Dim bolUseShellExecute As Boolean

    Public Property UseCredentials() As Boolean
        Get
            Return Me.bolUseCredentials
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseCredentials = Value
        End Set
    End Property
    Public Property UseShellExecute() As Boolean
        Get
            Return Me.bolUseShellExecute
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseShellExecute = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
