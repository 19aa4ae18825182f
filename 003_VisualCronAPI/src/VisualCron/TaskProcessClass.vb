Namespace VisualCron

<Serializable()>
Public Class TaskProcessClass

    Dim objJob As JobClass
    Dim objTask As TaskClass
    Dim objVCProcess As VCTaskProcessClass
    Dim strTriggerResultId As String

    Public Property Job() As JobClass
        Get
            Return Me.objJob
        End Get
        Set(ByVal Value As JobClass)
            Me.objJob = Value
        End Set
    End Property
    Public Property Task() As TaskClass
        Get
            Return Me.objTask
        End Get
        Set(ByVal Value As TaskClass)
            Me.objTask = Value
        End Set
    End Property
    Public Property VCProcess() As VCTaskProcessClass
        Get
            Return Me.objVCProcess
        End Get
        Set(ByVal Value As VCTaskProcessClass)
            Me.objVCProcess = Value
        End Set
    End Property
    Public Property TriggerResultId() As String
        Get
            Return Me.strTriggerResultId
        End Get
        Set(ByVal Value As String)
            Me.strTriggerResultId = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
