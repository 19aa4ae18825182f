Namespace VisualCron

<Serializable()>
Public Class LoginResultClass

    Public Enum ResultT
        Failed = 0
        Success = 1
    End Enum

    Dim objResult As ResultT
    Dim objUser As SecUserClass

    Public Property Result() As ResultT
        Get
            Return Me.objResult
        End Get
        Set(ByVal Value As ResultT)
            Me.objResult = Value
        End Set
    End Property
    ''' <summary>The user that logged in (without the password).</summary>
    Public Property User() As SecUserClass
        Get
            Return Me.objUser
        End Get
        Set(ByVal Value As SecUserClass)
            Me.objUser = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
