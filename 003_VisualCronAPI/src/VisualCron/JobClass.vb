Namespace VisualCron

<Serializable()>
Public Class JobClass

    Dim strId As String
    Dim strName As String
    Dim strDescription As String
    Dim objStats As New JobStatsClass
    Dim lstTasks As New List(Of TaskClass)

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal Value As String)
            Me.strName = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return Me.strDescription
        End Get
        Set(ByVal Value As String)
            Me.strDescription = Value
        End Set
    End Property
    Public Property Stats() As JobStatsClass
        Get
            Return Me.objStats
        End Get
        Set(ByVal Value As JobStatsClass)
            Me.objStats = Value
        End Set
    End Property
    Public Property Tasks() As List(Of TaskClass)
        Get
            Return Me.lstTasks
        End Get
        Set(ByVal Value As List(Of TaskClass))
            Me.lstTasks = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
