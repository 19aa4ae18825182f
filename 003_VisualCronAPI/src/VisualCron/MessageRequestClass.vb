Namespace VisualCron

<Serializable()>
Public Class MessageRequestClass

    Public Enum RequestT
        Stage
    End Enum

    Dim objRequestType As MessageRequestClass.RequestT

    Public Property RequestType() As MessageRequestClass.RequestT
        Get
            Return Me.objRequestType
        End Get
        Set(ByVal Value As MessageRequestClass.RequestT)
            Me.objRequestType = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
