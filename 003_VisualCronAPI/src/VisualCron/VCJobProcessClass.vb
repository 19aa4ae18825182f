Namespace VisualCron

<Serializable()>
Public Class VCJobProcessClass

    Public Enum JobStatusType
        Running
        Ended
    End Enum

    Dim intId As Integer
    Dim strJobId As String
    Dim objStatus As VCJobProcessClass.JobStatusType

    Public Property Id() As Integer
        Get
            Return Me.intId
        End Get
        Set(ByVal Value As Integer)
            Me.intId = Value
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
    Public Property Status() As VCJobProcessClass.JobStatusType
        Get
            Return Me.objStatus
        End Get
        Set(ByVal Value As VCJobProcessClass.JobStatusType)
            Me.objStatus = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
