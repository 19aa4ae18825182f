Namespace VisualCron

<Serializable()>
Public Class TaskRunClass

    Dim strJobId As String
    Dim strTaskId As String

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
