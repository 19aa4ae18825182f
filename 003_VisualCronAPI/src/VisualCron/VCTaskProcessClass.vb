Namespace VisualCron

<Serializable()>
Public Class VCTaskProcessClass

    Public Enum TaskStatusType
        Running
        Ended
    End Enum

    Dim intTaskPId As Integer
    Dim strTaskId As String
    Dim objStatus As VCTaskProcessClass.TaskStatusType

    Public Property TaskPId() As Integer
        Get
            Return Me.intTaskPId
        End Get
        Set(ByVal Value As Integer)
            Me.intTaskPId = Value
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
    Public Property Status() As VCTaskProcessClass.TaskStatusType
        Get
            Return Me.objStatus
        End Get
        Set(ByVal Value As VCTaskProcessClass.TaskStatusType)
            Me.objStatus = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
