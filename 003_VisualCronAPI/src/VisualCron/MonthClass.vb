Namespace VisualCron

<Serializable()>
Public Class MonthClass

    Dim intId As Integer
    Dim strName As String
    Dim strShortName As String

    Public Property Id() As Integer
        Get
            Return Me.intId
        End Get
        Set(ByVal Value As Integer)
            Me.intId = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal Value As String)
            Me.strName = Value
        End Set
    End Property
    Public Property ShortName() As String
        Get
            Return Me.strShortName
        End Get
        Set(ByVal Value As String)
            Me.strShortName = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
