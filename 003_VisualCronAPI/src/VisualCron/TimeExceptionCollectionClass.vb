Namespace VisualCron

<Serializable()>
Public Class TimeExceptionCollectionClass

    Dim strId As String
    Dim lstTimeExceptions As New List(Of TimeExceptionClass)

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property TimeExceptions() As List(Of TimeExceptionClass)
        Get
            Return Me.lstTimeExceptions
        End Get
        Set(ByVal Value As List(Of TimeExceptionClass))
            Me.lstTimeExceptions = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
