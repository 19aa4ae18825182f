Namespace VisualCron

<Serializable()>
Public Class TaskStatsClass

    Public Enum TaskStatusT
        Running
        Waiting
        Completed
    End Enum

    Dim strTaskId As String
    Dim intNoExecutes As Integer
    Dim intExitCode As Integer
    Dim strResult As String
    Dim bytStandardOutput As Byte()
    Dim bytStandardError As Byte()
    Dim datDateLastExecution As Date
    Dim datDateLastExited As Date
    Dim dblExecutionTime As Double
    Dim objStatus As TaskStatsClass.TaskStatusT

    Public Property TaskId() As String
        Get
            Return Me.strTaskId
        End Get
        Set(ByVal Value As String)
            Me.strTaskId = Value
        End Set
    End Property
    Public Property NoExecutes() As Integer
        Get
            Return Me.intNoExecutes
        End Get
        Set(ByVal Value As Integer)
            Me.intNoExecutes = Value
        End Set
    End Property
    Public Property ExitCode() As Integer
        Get
            Return Me.intExitCode
        End Get
        Set(ByVal Value As Integer)
            Me.intExitCode = Value
        End Set
    End Property
    Public Property Result() As String
        Get
            Return Me.strResult
        End Get
        Set(ByVal Value As String)
            Me.strResult = Value
        End Set
    End Property
    Public Property StandardOutput() As Byte()
        Get
            Return Me.bytStandardOutput
        End Get
        Set(ByVal Value As Byte())
            Me.bytStandardOutput = Value
        End Set
    End Property
    Public Property StandardError() As Byte()
        Get
            Return Me.bytStandardError
        End Get
        Set(ByVal Value As Byte())
            Me.bytStandardError = Value
        End Set
    End Property
    Public Property DateLastExecution() As Date
        Get
            Return Me.datDateLastExecution
        End Get
        Set(ByVal Value As Date)
            Me.datDateLastExecution = Value
        End Set
    End Property
    Public Property DateLastExited() As Date
        Get
            Return Me.datDateLastExited
        End Get
        Set(ByVal Value As Date)
            Me.datDateLastExited = Value
        End Set
    End Property
    Public Property ExecutionTime() As Double
        Get
            Return Me.dblExecutionTime
        End Get
        Set(ByVal Value As Double)
            Me.dblExecutionTime = Value
        End Set
    End Property
    Public Property Status() As TaskStatsClass.TaskStatusT
        Get
            Return Me.objStatus
        End Get
        Set(ByVal Value As TaskStatsClass.TaskStatusT)
            Me.objStatus = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
