Namespace VisualCron

<Serializable()>
Public Class ConnectionClass

    Dim strId As String
    Dim strHost As String
    Dim intPort As Integer

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property Host() As String
        Get
            Return Me.strHost
        End Get
        Set(ByVal Value As String)
            Me.strHost = Value
        End Set
    End Property
    Public Property Port() As Integer
        Get
            Return Me.intPort
        End Get
        Set(ByVal Value As Integer)
            Me.intPort = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
