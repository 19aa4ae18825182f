Namespace VisualCron

<Serializable()>
Public Class TimeExceptionClass

    Dim strId As String
    Dim strCollectionId As String

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property CollectionId() As String
        Get
            Return Me.strCollectionId
        End Get
        Set(ByVal Value As String)
            Me.strCollectionId = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
