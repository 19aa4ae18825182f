Namespace VisualCron

<Serializable()>
Public Class PGPKeyRingClass

    Dim strName As String

    Public Property Name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal Value As String)
            Me.strName = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
