Imports VisualCron

Namespace VisualCronAPI

    ''' <summary>The server's jobs as this client holds them, and the tasks within them.</summary>
    <ComClass()>
    Public Class Jobs

        Public Sub New(ByVal s As Server)
            Me._server = s
            Me.Tasks.JobStore = Me
        End Sub
        Friend _server As Server
        Friend Shared _syncLock As New Object
        Private _jobsById As New Dictionary(Of String, JobClass)

        Public Tasks As New Tasks

        ''' <summary>Keeps a job the server sent (a new one, or a newer copy of one held).</summary>
        Friend Sub StoreJob(ByVal j As JobClass)
            SyncLock _syncLock
                Me._jobsById(j.Id) = j
            End SyncLock
        End Sub

        Public Function GetAll() As List(Of JobClass)
            SyncLock _syncLock
                Return New List(Of JobClass)(Me._jobsById.Values)
            End SyncLock
        End Function
    End Class
End Namespace
