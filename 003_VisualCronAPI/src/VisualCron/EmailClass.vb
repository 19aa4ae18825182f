Namespace VisualCron

<Serializable()>
Public Class EmailClass

    Dim strHostName As String
    Dim intPort As Integer
    Dim bolAuthReq As Boolean
    Dim strUserName As String
    Dim strPassWord As String
    Dim strFromEmail As String
    Dim strFromName As String
    Dim strToEmail As String
    Dim strSubject As String
    Dim strBody As String

    Public Property HostName() As String
        Get
            Return Me.strHostName
        End Get
        Set(ByVal Value As String)
            Me.strHostName = Value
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
    Public Property AuthReq() As Boolean
        Get
            Return Me.bolAuthReq
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAuthReq = Value
        End Set
    End Property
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
    Public Property FromEmail() As String
        Get
            Return Me.strFromEmail
        End Get
        Set(ByVal Value As String)
            Me.strFromEmail = Value
        End Set
    End Property
    Public Property FromName() As String
        Get
            Return Me.strFromName
        End Get
        Set(ByVal Value As String)
            Me.strFromName = Value
        End Set
    End Property
    Public Property ToEmail() As String
        Get
            Return Me.strToEmail
        End Get
        Set(ByVal Value As String)
            Me.strToEmail = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return Me.strSubject
        End Get
        Set(ByVal Value As String)
            Me.strSubject = Value
        End Set
    End Property
    Public Property Body() As String
        Get
            Return Me.strBody
        End Get
        Set(ByVal Value As String)
            Me.strBody = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
