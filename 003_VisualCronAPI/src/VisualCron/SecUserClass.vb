Namespace VisualCron

<Serializable()>
Public Class SecUserClass

    Dim strId As String
    Dim bytName As Byte()
    Dim objSec As New SecPermissionsClass

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property Name() As Byte()
        Get
            Return Me.bytName
        End Get
        Set(ByVal Value As Byte())
            Me.bytName = Value
        End Set
    End Property
    Public Property Sec() As SecPermissionsClass
        Get
            Return Me.objSec
        End Get
        Set(ByVal Value As SecPermissionsClass)
            Me.objSec = Value
        End Set
    End Property
    Dim bytPassWord As Byte()
    Public Property PassWord() As Byte()
        Get
            Return Me.bytPassWord
        End Get
        Set(ByVal Value As Byte())
            Me.bytPassWord = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
