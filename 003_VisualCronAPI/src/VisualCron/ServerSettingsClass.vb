Namespace VisualCron

<Serializable()>
Public Class ServerSettingsClass

    Public Enum OperativeSystemT
        Unknown
        Windows_3_11
        Windows_95
        Windows_98
        Windows_ME
        Windows_NT_3
        Windows_NT
        Windows_2000
        Windows_XP
        Windows_2003
        Windows_Vista
        Windows_CE
        Windows7
        Server2008R2
    End Enum

    Dim bolServerOn As Boolean
    Dim bolLimitOutput As Boolean
    Dim intLimitOutputSize As Integer
    Dim intServerLanguageId As Integer

    Public Property ServerOn() As Boolean
        Get
            Return Me.bolServerOn
        End Get
        Set(ByVal Value As Boolean)
            Me.bolServerOn = Value
        End Set
    End Property
    Public Property LimitOutput() As Boolean
        Get
            Return Me.bolLimitOutput
        End Get
        Set(ByVal Value As Boolean)
            Me.bolLimitOutput = Value
        End Set
    End Property
    Public Property LimitOutputSize() As Integer
        Get
            Return Me.intLimitOutputSize
        End Get
        Set(ByVal Value As Integer)
            Me.intLimitOutputSize = Value
        End Set
    End Property
    Public Property ServerLanguageId() As Integer
        Get
            Return Me.intServerLanguageId
        End Get
        Set(ByVal Value As Integer)
            Me.intServerLanguageId = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
