Imports VisualCron

Namespace VisualCronAPI

    ''' <summary>The server's stored credentials as this client holds them, by id.</summary>
    <ComClass()>
    Public Class Credentials

        Public Sub New(ByVal s As Server)
            Me._server = s
        End Sub
        Friend _server As Server
        Friend Shared _syncLock As New Object
        Private _credentialsById As New Dictionary(Of String, NetworkCredentialClass)

        Public Function Contains(ByVal id As String) As Boolean
            SyncLock _syncLock
                Return Me._credentialsById.ContainsKey(id)
            End SyncLock
        End Function

        Public Function [Get](ByVal id As String) As NetworkCredentialClass
            SyncLock _syncLock
                If Me._credentialsById.ContainsKey(id) Then Return Me._credentialsById(id)
            End SyncLock
            Return Nothing
        End Function
    End Class
End Namespace
