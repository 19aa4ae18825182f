Namespace VisualCronAPI

    ''' <summary>The server's variables; Server.GetVar reads them.</summary>
    Public Class Variables

        Public Sub New(ByVal s As Server)
            Me._server = s
        End Sub
        Friend _server As Server
    End Class
End Namespace
