Namespace VisualCron

<Serializable()>
Public Class JobStatsClass

    Public Enum StatusT
        Running
        Waiting
    End Enum

    Dim datDateCreated As Date
    Dim datDateModified As Date
    Dim datDateNextExecution As Date
    Dim dblExecutionTime As Double
    Dim intNoExecutes As Integer

    Public Property DateCreated() As Date
        Get
            Return Me.datDateCreated
        End Get
        Set(ByVal Value As Date)
            Me.datDateCreated = Value
        End Set
    End Property
    Public Property DateModified() As Date
        Get
            Return Me.datDateModified
        End Get
        Set(ByVal Value As Date)
            Me.datDateModified = Value
        End Set
    End Property
    Public Property DateNextExecution() As Date
        Get
            Return Me.datDateNextExecution
        End Get
        Set(ByVal Value As Date)
            Me.datDateNextExecution = Value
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
    Public Property NoExecutes() As Integer
        Get
            Return Me.intNoExecutes
        End Get
        Set(ByVal Value As Integer)
            Me.intNoExecutes = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
