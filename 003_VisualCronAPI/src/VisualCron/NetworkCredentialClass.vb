Namespace VisualCron

<Serializable()>
Public Class NetworkCredentialClass

    Dim strId As String
    Dim bytUserName As Byte()
    Dim bytPassWord As Byte()
    Dim bytDomain As Byte()

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property UserName() As Byte()
        Get
            Return Me.bytUserName
        End Get
        Set(ByVal Value As Byte())
            Me.bytUserName = Value
        End Set
    End Property
    Public Property PassWord() As Byte()
        Get
            Return Me.bytPassWord
        End Get
        Set(ByVal Value As Byte())
            Me.bytPassWord = Value
        End Set
    End Property
    Public Property Domain() As Byte()
        Get
            Return Me.bytDomain
        End Get
        Set(ByVal Value As Byte())
            Me.bytDomain = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
