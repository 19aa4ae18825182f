' Gives client code access to the tasks held inside jobs. It finds tasks by Id across the job
' store, asks the server to run a task, turns task types into translated display text, and tracks
' foreground task processes that are running locally. Lookups and sends go through JobStore, so
' JobStore must be assigned before Get, Run or UpdateTaskStats is called. Running processes live
' in RunningTasks, keyed by an integer process id, and the add, remove and lookup methods here all
' take RunningTasksLock first. Task changes reach listeners through shared events, raised by the
' Friend Raise helpers or by UpdateTaskStats after it stores new statistics.
Imports VisualCron

Namespace VisualCronAPI
<ComClass()> _
Partial Public Class Tasks

#Region "Exceptions"
    ''' <summary>
    ''' Passed to ExceptionHandler.RaiseException by Get when no task in any job has the requested
    ''' Id.
    ''' </summary>
    <DoNotObfuscate()> _
    Public Class TaskNotFoundException
        Inherits Exception
        ''' <summary>
        ''' The message is two fixed strings with the requested id placed between them, so the id
        ''' shows up as given, even when it is empty.
        ''' </summary>
        Public Sub New(ByVal id As String)
            MyBase.New(StringDecoder.v("VABhAHMAawAgAHcAaQB0AGgAIABpAGQAOgAgAA==") & id & StringDecoder.v("IAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))
        End Sub
    End Class
#End Region

#Region "Eventhandlers"
    ''' <summary>
    ''' These events are Shared, so a handler attached through any Tasks instance hears changes from
    ''' every instance.
    ''' </summary>
    Public Shared Event EventOnTaskAdded As DelegateOnTaskAdded
    Public Shared Event EventOnTaskRemoved As DelegateOnTaskRemoved
    Public Shared Event EventOnTaskUpdated As DelegateOnTaskUpdated

    Private Event TaskStatusChanged As TaskStatusHandler

    ''' <summary>
    ''' These helpers let other code in the assembly raise the shared events, because VB only allows
    ''' RaiseEvent inside the declaring class.
    ''' </summary>
    Friend Shared Sub RaiseTaskAdded(ByVal task As TaskClass)
        RaiseEvent EventOnTaskAdded(task)
    End Sub
    Friend Shared Sub RaiseTaskUpdated(ByVal task As TaskClass)
        RaiseEvent EventOnTaskUpdated(task)
    End Sub
    Friend Shared Sub RaiseTaskRemoved(ByVal task As TaskClass)
        RaiseEvent EventOnTaskRemoved(task)
    End Sub
#End Region

    ''' <summary>
    ''' Maps the integer process id from AddRunningProcess to its process object. The field is
    ''' public, so outside code that touches it should hold RunningTasksLock as the methods here do.
    ''' </summary>
    Public RunningTasks As New Dictionary(Of Integer, IForegroundTaskProcess)
    ''' <summary>
    ''' A single monitor object guards all reads and writes of RunningTasks, because processes may
    ''' be added, removed and ended from different threads.
    ''' </summary>
    Public RunningTasksLock As New Object
    ''' <summary>
    ''' The source of all jobs for task lookups, and the holder of the server connection that Run
    ''' sends through.
    ''' </summary>
    Friend JobStore As Jobs

    ''' <summary>
    ''' Scans every job and then every task in it, and returns the first task whose Id equals id.
    ''' The cost grows with the total number of tasks across all jobs.
    ''' </summary>
    Public Function [Get](ByVal id As String) As TaskClass
        For Each j As JobClass In JobStore.GetAll
            For Each t As TaskClass In j.Tasks
                If t.Id = id Then Return t
            Next
        Next
        ' The not-found case goes to ExceptionHandler instead of being thrown here. If that call
        ' returns, the caller gets Nothing, and UpdateTaskStats checks for that.
        ExceptionHandler.RaiseException(New TaskNotFoundException(id))
        Return Nothing
    End Function
    ''' <summary>
    ''' Both object overloads only pull out the job and task Ids and pass them to the string
    ''' overload. This one takes the job Id from the task itself.
    ''' </summary>
    Public Sub Run(ByVal tc As TaskClass)
        Me.Run(tc.JobId, tc.Id)
    End Sub
    Public Sub Run(ByVal jc As JobClass, ByVal tc As TaskClass)
        Me.Run(jc.Id, tc.Id)
    End Sub
    ''' <summary>
    ''' Nothing runs locally. The pair of Ids is wrapped in a TaskRunClass, and that is wrapped in a
    ''' RunTask message for the server, which does the actual run.
    ''' </summary>
    Public Sub Run(ByVal jobId As String, ByVal taskId As String)
        Dim tr As New TaskRunClass : With tr
            .JobId = jobId
            .TaskId = taskId
        End With
        Dim msg As New MessageClass
        With msg
            .TaskRun = tr
            .MessageType = MessageClass.MType.RunTask
        End With
        ' The Ids are not checked against the job store before sending, so an unknown Id only
        ' fails wherever the server handles the message.
        JobStore._server.Send(msg)
    End Sub
    ''' <summary>
    ''' Matches by Id only within the given job's task list. A task with the same Id in another job
    ''' does not count.
    ''' </summary>
    Public Function DoTaskExist(jc As JobClass, tc As TaskClass) As Boolean
        For Each t As TaskClass In jc.Tasks
            If t.Id = tc.Id Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Maps each known TaskT value to the translated text for its own fixed key, and every known
    ''' case passes the same second argument to LangAPI.Translate.
    ''' </summary>
    Public Shared Function TaskTypeToString(ByVal tt As TaskClass.TaskT) As String
        Select Case tt
            Case TaskClass.TaskT.PSTASK_TYPE_ARCHIVE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEEAUgBDAEgASQBWAEUA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_COPYFILES : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEMATwBQAFkARgBJAEwARQBTAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_EXECUTE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEUAWABFAEMAVQBUAEUA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_FTP : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEYAVABQAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_HTTP : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEgAVABUAFAA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_KILL : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEsASQBMAEwA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_SENDKILL : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMARQBOAEQASwBFAFkAUwA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_SQL : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMAUQBMAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_PGP : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFAARwBQAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_WAIT : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFcAQQBJAFQA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_CREATEFOLDER : Return LangAPI.Translate(StringDecoder.v("QwBUAF8ARABFAEwARQBUAEUARgBJAEwARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_RENAMEFILE : Return LangAPI.Translate(StringDecoder.v("QwBUAF8AUgBFAE4AQQBNAEUARgBJAEwARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_FILEREAD : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEYASQBMAEUAUgBFAEEARAA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_FILEWRITE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEYASQBMAEUAVwBSAEkAVABFAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_FILETOUCH : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEYASQBMAEUAVABPAFUAQwBIAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_CREATEFILE : Return LangAPI.Translate(StringDecoder.v("QwBUAF8AQwBSAEUAQQBUAEUARgBPAEwARABFAFIA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_DELETEFILE : Return LangAPI.Translate(StringDecoder.v("QwBUAF8ARABFAEwARQBUAEUARgBPAEwARABFAFIA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_RENAMEFOLDER : Return LangAPI.Translate(StringDecoder.v("QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_EXCEPTIONSRESETTIMINGS : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEUAWABQAE8AUgBUAFMARQBUAFQASQBOAEcAUwA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_PING : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFAASQBOAEcA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_GRP_EMAIL : Return LangAPI.Translate(StringDecoder.v("RwBSAFAAXwBFAE0AQQBJAEwA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_SSH : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMAUwBIAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_HIBERNATE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEgASQBCAEUAUgBOAEEAVABFAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_LBL_LOCKWORKSTATION : Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBMAE8AQwBLAFcATwBSAEsAUwBUAEEAVABJAE8ATgA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_LOGOFF : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEwATwBHAE8ARgBGAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_LBL_RESTART : Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBSAEUAUwBUAEEAUgBUAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_SHUTDOWN : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMASABVAFQARABPAFcATgA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_STANDBY : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMAVABBAE4ARABCAFkA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_UNLOCK : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFUATgBMAE8AQwBLAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_LBL_WAKEUP : Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBXAEEASwBFAFUAUAA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_WAKEUPONLAN : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFcAQQBLAEUAVQBQAE8ATgBMAEEATgA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_CONTROLMONITOR : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEMATwBOAFQAUgBPAEwATQBPAE4ASQBUAE8AUgA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_STARTSERVICE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMAVABBAFIAVABTAEUAUgBWAEkAQwBFAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_RESTARTSERVICE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFIARQBTAFQAQQBSAFQAUwBFAFIAVgBJAEMARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_STOPSERVICE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFMAVABPAFAAUwBFAFIAVgBJAEMARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_EXECUTESSISPACKAGE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEUAWABFAEMAVQBUAEUAUwBTAEkAUwBQAEEAQwBLAEEARwBFAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_EXECUTEDTSPACKAGE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEUAWABFAEMAVQBUAEUARABUAFMAUABBAEMASwBBAEcARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_REMOTECALL : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFIARQBNAE8AVABFAEUAWABFAEMAVQBUAEUA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_REMOTECHECK : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFIARQBNAE8AVABFAEsASQBMAEwA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_PRINTDOCUMENT : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFAAUgBJAE4AVABEAE8AQwBVAE0ARQBOAFQA"), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_JOBSKCONTROL : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEoATwBCAFQAQQBTAEsAQwBPAE4AVABSAE8ATAA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_DESKTOPMACRO : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAEQARQBTAEsAVABPAFAATQBBAEMAUgBPAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_PLAYSOUND : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFAATABBAFkAUwBPAFUATgBEAA=="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_EDITREGISTRY : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFIARQBHAEkAUwBUAFIAWQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_DESKTOP_NOTIFIER : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFYAQQBSAEkAQQBCAEwARQBDAEEATABDAFUATABBAFQARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_LBL_REMOVEVARIABLE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFYAQQBSAEkAQQBCAEwARQBSAEUATQBPAFYARQA="), 65535)
            Case TaskClass.TaskT.PSTASK_TYPE_LBL_SETVARIABLE : Return LangAPI.Translate(StringDecoder.v("VABZAFAARQBfAFYAQQBSAEkAQQBCAEwARQBTAEUAVAA="), 65535)
            ' A TaskT value with no case above gets this fixed string, which is not passed through
            ' LangAPI.Translate.
            Case Else : Return StringDecoder.v("QwBvAHUAbABkACAAbgBvAHQAIABmAGkAbgBkACAAdABhAHMAawAgAHQAeQBwAGUAIAB0AHIAYQBuAHMAbABhAHQAaQBvAG4AIQA=")
        End Select
    End Function

    ''' <summary>
    ''' Registers a started process under vcpid and logs the new count of running tasks.
    ''' </summary>
    Friend Sub AddRunningProcess(ByVal tp As IForegroundTaskProcess, ByVal vcpid As Int32)
        SyncLock Me.RunningTasksLock
            Try
                ' Dictionary.Add throws if vcpid is already present. The catch below logs that
                ' error and leaves the earlier process in place, so a duplicate id never replaces
                ' an entry.
                Me.RunningTasks.Add(vcpid, tp)
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Information, StringDecoder.v("UgB1AG4AbgBpAG4AZwBUAGEAcwBrAHMAIABjAG8AdQBuAHQAOgAgAA==") & CStr(Me.RunningTasks.Count))
            Catch ex As Exception
                ' Errors are logged and swallowed, so callers get no sign that registration
                ' failed.
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Err, StringDecoder.v("UgB1AG4AbgBpAG4AZwBUAGEAcwBrACAAYwBvAHUAbABkACAAbgBvAHQAIABiAGUAIABhAGQAZABlAGQAIAB0AG8AIABkAGkAYwB0AGkAbwBuAGEAcgB5ACwAIABlAHgAOgAgAA==") & ex.ToString)
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Unregisters a process and logs the new count. An id that is not present is ignored without a
    ''' log entry.
    ''' </summary>
    Friend Sub RemoveRunningProcess(ByVal vcpid As Int32)
        SyncLock Me.RunningTasksLock
            Try
                ' The ContainsKey check makes removal idempotent, so a second removal of the same
                ' id does nothing.
                If Me.RunningTasks.ContainsKey(vcpid) Then
                    Me.RunningTasks.Remove(vcpid)
                    LogAPI.WriteLogEntry(LogAPI.LogEventType.Information, StringDecoder.v("UgB1AG4AbgBpAG4AZwBUAGEAcwBrAHMAIABjAG8AdQBuAHQAOgAgAA==") & CStr(Me.RunningTasks.Count))
                End If
            Catch ex As Exception
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Err, StringDecoder.v("UgB1AG4AbgBpAG4AZwBUAGEAcwBrACAAYwBvAHUAbABkACAAbgBvAHQAIABiAGUAIAByAGUAbQBvAHYAZQBkACAAZgByAG8AbQAgAGQAaQBjAHQAaQBvAG4AYQByAHkALAAgAGUAeAA6ACAA") & ex.ToString)
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Replaces the stored statistics of the task named by tsc.TaskId and notifies listeners of the
    ''' change.
    ''' </summary>
    Friend Sub UpdateTaskStats(ByVal tsc As TaskStatsClass)
        If tsc Is Nothing Then
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Debug, StringDecoder.v("dABzACAAKABUAGEAcwBrAFMAdABhAHQAcwBDAGwAYQBzAHMAKQAgAHcAYQBzACAAbgBvAHQAaABpAG4AZwA="))
            Exit Sub
        End If
        ' Get reports an unknown TaskId through ExceptionHandler. If that call returns Nothing,
        ' the update is dropped and no event fires.
        Dim tc As TaskClass = Me.Get(tsc.TaskId)
        If tc Is Nothing Then Exit Sub

        ' The whole stats object is replaced, not merged field by field, so listeners see exactly
        ' what arrived in tsc.
        tc.Stats = tsc

        ' Raised on the same shared event that RaiseTaskUpdated uses, so handlers cannot tell the
        ' two sources apart.
        RaiseEvent EventOnTaskUpdated(tc)
    End Sub
    ''' <summary>
    ''' Ends the local process named by the message's VCPId. An id with no registered process makes
    ''' this return without doing anything.
    ''' </summary>
    Friend Sub EndTaskProcess(ByVal msg As MessageClass)
        Dim tp As IForegroundTaskProcess = Nothing
        SyncLock Me.RunningTasksLock
            ' Only the lookup runs under the lock. The process object is copied into tp so it can
            ' be ended after the lock is released.
            If Not RunningTasks.TryGetValue(msg.KillProcess.VCPId, tp) Then Exit Sub
        End SyncLock
        ' EndProcess is called outside the lock, so a slow shutdown does not hold up
        ' AddRunningProcess or RemoveRunningProcess. The entry stays in RunningTasks until
        ' RemoveRunningProcess is called for its id.
        tp.EndProcess()
    End Sub
End Class
End Namespace
