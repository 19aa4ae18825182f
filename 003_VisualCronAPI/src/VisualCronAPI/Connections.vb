Imports VisualCron

Namespace VisualCronAPI

    ''' <summary>The server's connections (FTP and the like).</summary>
    Public Class Connections

        Public Sub New(ByVal s As Server)
            Me._server = s
        End Sub
        Friend _server As Server

        ''' <summary>The text that names a connection in log lines: its host and port.</summary>
        Public Shared Function GetConnectionNameString(ByVal c As ConnectionClass) As String
            Return c.Host & ":" & c.Port.ToString
        End Function
    End Class
End Namespace
