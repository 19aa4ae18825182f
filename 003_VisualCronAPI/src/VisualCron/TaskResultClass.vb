Namespace VisualCron

<Serializable()>
Public Class TaskResultClass

    Dim strResult As String
    Dim intExitCode As Integer
    Dim strSTDOut As String
    Dim strSTDError As String

    Public Property Result() As String
        Get
            Return Me.strResult
        End Get
        Set(ByVal Value As String)
            Me.strResult = Value
        End Set
    End Property
    Public Property ExitCode() As Integer
        Get
            Return Me.intExitCode
        End Get
        Set(ByVal Value As Integer)
            Me.intExitCode = Value
        End Set
    End Property
    Public Property STDOut() As String
        Get
            Return Me.strSTDOut
        End Get
        Set(ByVal Value As String)
            Me.strSTDOut = Value
        End Set
    End Property
    Public Property STDError() As String
        Get
            Return Me.strSTDError
        End Get
        Set(ByVal Value As String)
            Me.strSTDError = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
