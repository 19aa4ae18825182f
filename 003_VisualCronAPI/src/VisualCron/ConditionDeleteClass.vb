Namespace VisualCron

<Serializable()>
Public Class ConditionDeleteClass

    Dim strId As String
    Dim strConditionSetId As String

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property ConditionSetId() As String
        Get
            Return Me.strConditionSetId
        End Get
        Set(ByVal Value As String)
            Me.strConditionSetId = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
