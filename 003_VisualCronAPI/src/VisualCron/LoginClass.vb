Namespace VisualCron

<Serializable()>
Public Class LoginClass

    Dim strUserName As String
    Dim strPassWord As String
    Dim bolUseCompression As Boolean
    Dim objClientType As ClientConnectionClass.ClientT

    Public Property UserName() As String
        Get
            Return Me.strUserName
        End Get
        Set(ByVal Value As String)
            Me.strUserName = Value
        End Set
    End Property
    Public Property PassWord() As String
        Get
            Return Me.strPassWord
        End Get
        Set(ByVal Value As String)
            Me.strPassWord = Value
        End Set
    End Property
    Public Property UseCompression() As Boolean
        Get
            Return Me.bolUseCompression
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseCompression = Value
        End Set
    End Property
    Public Property ClientType() As ClientConnectionClass.ClientT
        Get
            Return Me.objClientType
        End Get
        Set(ByVal Value As ClientConnectionClass.ClientT)
            Me.objClientType = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
