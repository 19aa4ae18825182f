Namespace VisualCronAPI

    ''' <summary>The clients connected to the server.</summary>
    Public Class ClientConnections

        Public Sub New(ByVal s As Server)
            Me._server = s
        End Sub
        Friend _server As Server
    End Class
End Namespace
