Namespace VisualCron

<Serializable()>
Public Class KillVCProcessClass

    Public Enum VCKillT
        JobProcessId
        JobId
        TaskProcessId
        TaskId
    End Enum

    Dim objKillType As KillVCProcessClass.VCKillT
    Dim intVCPId As Integer
    Dim strJobId As String
    Dim strTaskId As String

    Public Property KillType() As KillVCProcessClass.VCKillT
        Get
            Return Me.objKillType
        End Get
        Set(ByVal Value As KillVCProcessClass.VCKillT)
            Me.objKillType = Value
        End Set
    End Property
    Public Property VCPId() As Integer
        Get
            Return Me.intVCPId
        End Get
        Set(ByVal Value As Integer)
            Me.intVCPId = Value
        End Set
    End Property
    Public Property JobId() As String
        Get
            Return Me.strJobId
        End Get
        Set(ByVal Value As String)
            Me.strJobId = Value
        End Set
    End Property
    Public Property TaskId() As String
        Get
            Return Me.strTaskId
        End Get
        Set(ByVal Value As String)
            Me.strTaskId = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
