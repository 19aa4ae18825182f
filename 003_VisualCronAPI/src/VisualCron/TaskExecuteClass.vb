Namespace VisualCron

<Serializable()>
Public Class TaskExecuteClass

    Public Enum LogonT
        LogonNetworkCredentials
        LogonWithProfile
    End Enum

    Dim bolUseCredentials As Boolean
    Dim bolUseShellExecute As Boolean
    Dim strCmdLine As String
    Dim strArguments As String
    Dim strWorkingDirectory As String
    Dim strCredential As String

    Public Property UseCredentials() As Boolean
        Get
            Return Me.bolUseCredentials
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseCredentials = Value
        End Set
    End Property
    Public Property UseShellExecute() As Boolean
        Get
            Return Me.bolUseShellExecute
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseShellExecute = Value
        End Set
    End Property
    Public Property CmdLine() As String
        Get
            Return Me.strCmdLine
        End Get
        Set(ByVal Value As String)
            Me.strCmdLine = Value
        End Set
    End Property
    Public Property Arguments() As String
        Get
            Return Me.strArguments
        End Get
        Set(ByVal Value As String)
            Me.strArguments = Value
        End Set
    End Property
    Public Property WorkingDirectory() As String
        Get
            Return Me.strWorkingDirectory
        End Get
        Set(ByVal Value As String)
            Me.strWorkingDirectory = Value
        End Set
    End Property
    Public Property Credential() As String
        Get
            Return Me.strCredential
        End Get
        Set(ByVal Value As String)
            Me.strCredential = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
