Namespace VisualCron

<Serializable()>
Public Class ConditionClass

    Dim strId As String
    Dim strSetId As String

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property SetId() As String
        Get
            Return Me.strSetId
        End Get
        Set(ByVal Value As String)
            Me.strSetId = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
