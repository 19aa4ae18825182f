Namespace VisualCron

<Serializable()>
Public Class ConditionSetClass

    Dim strId As String
    Dim lstConditions As New List(Of ConditionClass)

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property Conditions() As List(Of ConditionClass)
        Get
            Return Me.lstConditions
        End Get
        Set(ByVal Value As List(Of ConditionClass))
            Me.lstConditions = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
