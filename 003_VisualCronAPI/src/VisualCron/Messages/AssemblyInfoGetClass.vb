Namespace VisualCron.Messages

<Serializable()>
Public Class AssemblyInfoGetClass

    Dim strJobId As String
    Dim strTaskId As String
    Dim strPath As String
    Dim bolGetPublicTypes As Boolean
    Dim bolGetPublicMethods As Boolean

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
    Public Property Path() As String
        Get
            Return Me.strPath
        End Get
        Set(ByVal Value As String)
            Me.strPath = Value
        End Set
    End Property
    Public Property GetPublicTypes() As Boolean
        Get
            Return Me.bolGetPublicTypes
        End Get
        Set(ByVal Value As Boolean)
            Me.bolGetPublicTypes = Value
        End Set
    End Property
    Public Property GetPublicMethods() As Boolean
        Get
            Return Me.bolGetPublicMethods
        End Get
        Set(ByVal Value As Boolean)
            Me.bolGetPublicMethods = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
