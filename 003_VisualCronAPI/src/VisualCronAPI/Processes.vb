Imports VisualCron

Namespace VisualCronAPI
<ComClass()> Partial Public Class Processes
    Friend _server As Server
    Public Sub New(ByVal s As Server)
        _server = s
    End Sub

    ''' <summary>
    ''' Event for when a job process starts.
    ''' </summary>
    ''' <param name="pc">VCJobProcess object.</param>
    Public Event EventOnJobProcessStarted As DelegateOnJobProcessStarted
    ''' <summary>
    ''' Event for when a job process has been updated.
    ''' </summary>
    ''' <param name="pc">VCJobProcess object.</param>
    Public Event EventOnJobProcessUpdated As DelegateOnJobProcessUpdated
    ''' <summary>
    ''' Event for when a job process has ended. Still it will not be deleted from the process-list until the application has read it.
    ''' </summary>
    ''' <param name="pc">VCJobProcess object.</param>
    Public Event EventOnJobProcessEnded As DelegateOnJobProcessEnded

    ''' <summary>
    ''' Event for when a task process starts.
    ''' </summary>
    ''' <param name="pc">VCTaskProcess object.</param>
    Public Event EventOnTaskProcessStarted As DelegateOnTaskProcessStarted
    ''' <summary>
    ''' Event for when a task process has been updated.
    ''' </summary>
    ''' <param name="pc">VCTaskProcess object.</param>
    Public Event EventOnTaskProcessUpdated As DelegateOnTaskProcessUpdated
    ''' <summary>
    ''' Event for when a task process has ended. Still it will not be deleted from the process-list until the application has read it.
    ''' </summary>
    ''' <param name="pc">VCTaskProcess object.</param>
    Public Event EventOnTaskProcessEnded As DelegateOnTaskProcessEnded

    'Process id and process object
    Friend Shared _jobProcesses As New Generic.Dictionary(Of Integer, VCJobProcessClass)
    ''' <summary>
    ''' Entries are handled in array order. If one Id comes first as Running and then as Ended in
    ''' the same batch, Started and then Ended are raised, and the Id is gone afterwards.
    ''' </summary>
    Friend Sub HandleJobProcessesStatus(ByVal c As VCJobProcessClass())
        For Each p In c
            Select Case p.Status
                Case VCJobProcessClass.JobStatusType.Running
                    JobProcessStarted(p)
                Case VCJobProcessClass.JobStatusType.Ended
                    JobProcessEnded(p)
                ' Any other status is ignored, and the stored entry is left as it was.
                Case Else
            End Select
        Next
    End Sub
    Friend Sub HandleJobProcessStatus(ByVal c As VCJobProcessClass)
        Select Case c.Status
            Case VCJobProcessClass.JobStatusType.Running
                JobProcessStarted(c)
            Case VCJobProcessClass.JobStatusType.Ended
                JobProcessEnded(c)
            Case Else
        End Select
    End Sub

    Private Shared mJobProcessesMutex As New Object
    Private Sub JobProcessStarted(ByVal jp As VCJobProcessClass)
        ' The list and this lock are Shared, so every Processes instance sees the same entries,
        ' but only the instance whose Handle method is called raises events. Handlers run while
        ' the lock is held, so a handler must not wait on another thread that reads the job list.
        SyncLock mJobProcessesMutex
            ' A Running status for an Id already in the list counts as an update, so a repeated
            ' Running report raises Updated, not Started.
            If _jobProcesses.ContainsKey(jp.Id) Then
                _jobProcesses(jp.Id) = jp
                RaiseEvent EventOnJobProcessUpdated(jp)
            Else
                _jobProcesses.Add(jp.Id, jp)
                RaiseEvent EventOnJobProcessStarted(jp)
            End If
        End SyncLock
    End Sub
    Private Sub JobProcessEnded(ByVal jp As VCJobProcessClass)
        SyncLock mJobProcessesMutex
            ' An Ended status for an Id that is not in the list is dropped without any event.
            If _jobProcesses.ContainsKey(jp.Id) Then
                ' The entry is removed before the event is raised, so GetJobProcess returns
                ' Nothing for this Id inside an EventOnJobProcessEnded handler.
                _jobProcesses.Remove(jp.Id)
                RaiseEvent EventOnJobProcessEnded(jp)
            End If
        End SyncLock
    End Sub

    Friend Sub HandleTaskProcessesStatus(ByVal c As VCTaskProcessClass())
        For Each p In c
            Select Case p.Status
                Case VCTaskProcessClass.TaskStatusType.Running
                    TaskProcessStarted(p)
                Case VCTaskProcessClass.TaskStatusType.Ended
                    TaskProcessEnded(p)
                Case Else
            End Select
        Next
    End Sub
    Friend Sub HandleTaskProcessStatus(ByVal c As VCTaskProcessClass)
        Select Case c.Status
            Case VCTaskProcessClass.TaskStatusType.Running
                TaskProcessStarted(c)
            Case VCTaskProcessClass.TaskStatusType.Ended
                TaskProcessEnded(c)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Task entries are keyed by TaskPId, not by TaskId. Several processes of one task can be
    ''' stored at once.
    ''' </summary>
    Private Shared mTaskProcesses As New Generic.Dictionary(Of Integer, VCTaskProcessClass)
    Private Shared mTaskProcessesMutex As New Object
    Private Sub TaskProcessStarted(ByVal tp As VCTaskProcessClass)
        SyncLock mTaskProcessesMutex
            If mTaskProcesses.ContainsKey(tp.TaskPId) Then
                mTaskProcesses(tp.TaskPId) = tp
                RaiseEvent EventOnTaskProcessUpdated(tp)
            Else
                mTaskProcesses.Add(tp.TaskPId, tp)
                RaiseEvent EventOnTaskProcessStarted(tp)
            End If
        End SyncLock
    End Sub
    Private Sub TaskProcessEnded(ByVal tp As VCTaskProcessClass)
        SyncLock mTaskProcessesMutex
            ' As with jobs, the entry is removed before Ended is raised, and unknown TaskPIds
            ' raise nothing.
            If mTaskProcesses.ContainsKey(tp.TaskPId) Then
                mTaskProcesses.Remove(tp.TaskPId)
                RaiseEvent EventOnTaskProcessEnded(tp)
            End If
        End SyncLock
    End Sub

    'Returns an arraylist containing VCTaskProcessClass objects
    Public Function GetTaskProcesses() As System.Collections.ArrayList
        ' The ArrayList is filled under the lock, so later changes to the list do not change what
        ' the caller holds.
        Dim l As New ArrayList
        SyncLock mTaskProcessesMutex
            For Each i As VCTaskProcessClass In mTaskProcesses.Values
                l.Add(i)
            Next
        End SyncLock
        Return l
    End Function
    ''' <summary>
    ''' This is Shared, unlike GetJobProcess, so it can be called without an instance.
    ''' </summary>
    Public Shared Function GetTaskProcess(ByVal taskProcessId As Integer) As VCTaskProcessClass
        SyncLock mTaskProcessesMutex
            If mTaskProcesses.ContainsKey(taskProcessId) Then
                Return mTaskProcesses(taskProcessId)
            Else
                Return Nothing
            End If
        End SyncLock
    End Function
    Public Function GetJobProcess(ByVal jobProcessId As Integer) As VCJobProcessClass
        SyncLock mJobProcessesMutex
            If _jobProcesses.ContainsKey(jobProcessId) Then
                Return _jobProcesses(jobProcessId)
            Else
                Return Nothing
            End If
        End SyncLock
    End Function
    'Returns an arraylist containing VCTaskProcessClass objects
    Public Function GetTaskProcesses(ByVal tc As TaskClass) As System.Collections.ArrayList
        ' A Nothing tc throws here, before any lookup.
        Return GetTaskProcesses(tc.Id)
    End Function
    'Returns an arraylist containing VCTaskProcessClass objects
    Public Function GetTaskProcesses(ByVal taskId As String) As System.Collections.ArrayList
        Dim l As New ArrayList
        SyncLock mTaskProcessesMutex
            For Each i As VCTaskProcessClass In mTaskProcesses.Values
                If taskId = i.TaskId Then
                    l.Add(i)
                End If
            Next
        End SyncLock
        Return l
    End Function
    'Returns an arraylist containing VCJobProcessClass objects
    Public Function GetJobProcesses() As System.Collections.ArrayList
        Dim l As New ArrayList
        SyncLock mJobProcessesMutex
            For Each i As VCJobProcessClass In _jobProcesses.Values
                l.Add(i)
            Next
        End SyncLock
        Return l
    End Function
    'Returns an arraylist containing VCJobProcessClass objects
    Public Function GetJobProcesses(ByVal j As JobClass) As System.Collections.ArrayList
        ' A Nothing j throws here, before any lookup.
        Return GetJobProcesses(j.Id)
    End Function
    'Returns an arraylist containing VCJobProcessClass objects
    Public Function GetJobProcesses(ByVal jobId As String) As System.Collections.ArrayList
        Dim l As New ArrayList
        SyncLock mJobProcessesMutex
            For Each i As VCJobProcessClass In _jobProcesses.Values
                If jobId = i.JobId Then
                    l.Add(i)
                End If
            Next
        End SyncLock
        Return l
    End Function

    'Tells if a job is running or not
    Public Function IsJobRunning(ByVal j As JobClass) As Boolean
        Return IsJobRunning(j.Id)
    End Function
    'Tells if a job is running or not
    Public Function IsJobRunning(ByVal jobId As String) As Boolean
        ' The lookup is a list taken under the lock, so the loop itself runs without holding it.
        ' If no entry matches jobId, the result is False.
        For Each p As VCJobProcessClass In GetJobProcesses(jobId)
            If p.Status = VCJobProcessClass.JobStatusType.Running Then
                Return True
            End If
        Next
        Return False
    End Function

    'Tells if a task is running or not. 
    Public Function IsTaskRunning(ByVal tc As TaskClass) As Boolean
        Return IsTaskRunning(tc.Id)
    End Function
    'Tells if a task is running or not. 
    Public Function IsTaskRunning(ByVal taskId As String) As Boolean
        ' If no entry matches taskId, the result is False.
        For Each p As VCTaskProcessClass In GetTaskProcesses(taskId)
            If p.Status = VCTaskProcessClass.TaskStatusType.Running Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub KillJobProcess(ByVal VCJobProcessId As Integer)
        Dim m As New MessageClass
        m.KillProcess = New KillVCProcessClass
        m.KillProcess.KillType = KillVCProcessClass.VCKillT.JobProcessId
        ' VCPId holds either a job process id or a task process id, and KillType tells the server
        ' which one it is.
        m.KillProcess.VCPId = VCJobProcessId
        m.MessageType = MessageClass.MType.VCKillProcess
        ' This only sends a request. The list changes only when the server later reports an Ended
        ' status for the process.
        _server.Send(m)
    End Sub
    Public Sub KillJobProcesses(ByVal jobId As String)
        Dim m As New MessageClass
        m.KillProcess = New KillVCProcessClass
        m.KillProcess.KillType = KillVCProcessClass.VCKillT.JobId
        m.KillProcess.JobId = jobId
        m.MessageType = MessageClass.MType.VCKillProcess
        _server.Send(m)
    End Sub
    'This function will kill a running task process end script process
    Public Sub KillTaskProcess(ByVal VCTaskProcessId As Integer)
        Dim m As New MessageClass
        m.KillProcess = New KillVCProcessClass
        m.KillProcess.KillType = KillVCProcessClass.VCKillT.TaskProcessId
        m.KillProcess.VCPId = VCTaskProcessId
        m.MessageType = MessageClass.MType.VCKillProcess
        _server.Send(m)
    End Sub
    'This function will kill a running task process end script process
    Public Sub KillTaskProcesses(ByVal taskId As String)
        Dim m As New MessageClass
        m.KillProcess = New KillVCProcessClass
        m.KillProcess.KillType = KillVCProcessClass.VCKillT.TaskId
        m.KillProcess.TaskId = taskId
        m.MessageType = MessageClass.MType.VCKillProcess
        _server.Send(m)
    End Sub
End Class
End Namespace
