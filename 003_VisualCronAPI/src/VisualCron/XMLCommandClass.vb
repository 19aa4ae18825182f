Namespace VisualCron

<Serializable()>
Public Class XMLCommandClass

    Dim strCommand As String
    Dim strMessage As String

    Public Property Command() As String
        Get
            Return Me.strCommand
        End Get
        Set(ByVal Value As String)
            Me.strCommand = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return Me.strMessage
        End Get
        Set(ByVal Value As String)
            Me.strMessage = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
