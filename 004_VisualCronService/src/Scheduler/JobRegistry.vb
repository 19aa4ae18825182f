' Keeps the server's job table in memory as a shared dictionary keyed by job Id, with the
' operations that add, replace, delete and look up jobs and their tasks. Most methods that change
' it take JobsLock, edit the dictionary or a job's task list, and pass non-test jobs to
' JobPersistence. They then write an event through EventLogger and push a message to clients
' through ClientManager.Qn37GbI4t or ClientRouter.PyPcF5ogc; many then set ServerState.VehnLCVmM.
' SaveJob is the main entry for whole jobs: it stores or replaces the entry, can recompute the
' next run through ScheduleCalculator, and broadcasts the result, while test jobs skip persistence
' and run at once. Other helpers find runs missed since the tick file was last written, format job
' statistics as display text, and test the fields of a CalendarMoment against time and exception
' schedules.
Imports System.IO
Imports System.Threading

Namespace Scheduler
Partial Class JobRegistry
    Const JobsFileName = "settings\jobs.xml"
    ''' <summary>
    ''' Built by plain string concatenation onto the application base directory, so the result
    ''' depends on that directory ending with a path separator.
    ''' </summary>
    Public Shared JobsFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory.ToString + JobsFileName
    ''' <summary>
    ''' Keyed by job Id. The methods below that change the dictionary or task lists lock JobsLock
    ''' first, but several readers (GetJob, GetJobName, FindTaskInJob, RunMissedJobs) read it
    ''' without the lock.
    ''' </summary>
    Public Shared Jobs As Dictionary(Of String, VisualCron.JobClass) = New Dictionary(Of String, VisualCron.JobClass)
    Public Shared JobsLock As New Object
    Private Shared SpareLock As New Object

    ''' <summary>
    ''' Marks every loaded job and every task as successful and clears each task's exit code to 0.
    ''' It walks the shared dictionary without taking JobsLock.
    ''' </summary>
    Private Shared Sub ResetAllStatuses()
        For Each job As VisualCron.JobClass In Jobs.Values
            job.Stats.Status = VisualCron.JobStatsClass.StatusT.Success
            For Each task As VisualCron.TaskClass In job.Tasks
                task.Stats.Status = VisualCron.TaskStatsClass.TaskStatusT.Success
                task.Stats.ExitCode = 0
                task.Stats.Result = LocalizedStrings.acf("LBL_SUCCESS", 65535)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when the job exists, the task exists in it, and the requested Active value
    ''' differs from the stored one. In that case only the task's stats are sent to clients, not the
    ''' whole job. An unknown job, an unknown task or an unchanged value returns False with no
    ''' logging.
    ''' </summary>
    Public Shared Function SetTaskState(ByVal state As VisualCron.TaskStateClass, ByVal userName As String) As Boolean
        SyncLock JobsLock
            If Not Jobs.ContainsKey(state.JobId) Then Return False
            ' JobHasTask runs first so that Tasks.Key is reached only for an Id that is known to
            ' be present in the job.
            If JobHasTask(Jobs(state.JobId), state.TaskId) AndAlso Jobs(state.JobId).Tasks.Key(state.TaskId).Stats.Active <> state.Active Then
                Jobs(state.JobId).Tasks.Key(state.TaskId).Stats.Active = state.Active
                EventLogger.LssqIQ14g(userName, "Set task state to: " & state.Active.ToString, state.JobId, state.TaskId)
                ClientRouter.PyPcF5ogc(Jobs(state.JobId).Tasks.Key(state.TaskId).Stats)
                ServerState.VehnLCVmM = True
                Return True
            End If
        End SyncLock
        Return False
    End Function

    ''' <summary>
    ''' Does nothing when the job or the task is missing. Otherwise it removes the task, closes the
    ''' gap in the Order sequence, logs the deletion under the given user, and rebroadcasts the
    ''' whole job.
    ''' </summary>
    Public Shared Sub DeleteTask(ByVal request As VisualCron.TaskDeleteClass, ByVal userName As String)
        SyncLock JobsLock
        If Jobs.ContainsKey(request.JobId) AndAlso JobHasTask(Jobs(request.JobId), request.TaskId) Then
            Dim job As VisualCron.JobClass
            Dim taskName As String
            Dim deletedTask As VisualCron.TaskClass = Jobs(request.JobId).Tasks.Key(request.TaskId)
            ' The name is captured before removal so the log entry can still show it afterwards.
            taskName = deletedTask.Name
            Jobs(request.JobId).Tasks.Remove(deletedTask)
            ' Renumbering happens after removal, so the deleted task is not touched. Example: with
            ' orders 1,2,3,4 and the task at order 2 deleted, the tasks at 3 and 4 become 2 and 3,
            ' leaving 1,2,3.
            For Each otherTask As VisualCron.TaskClass In Jobs(request.JobId).Tasks
                If otherTask.Order > deletedTask.Order Then
                    otherTask.Order -= 1
                End If
            Next
            EventLogger.LssqIQ14g(userName, "Deleted task: " + taskName, request.JobId, request.TaskId)
            job = Jobs(request.JobId)
            BroadcastJob(job)
            ServerState.VehnLCVmM = True
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Upserts a task into its owning job, which is identified by task.JobId. A known task Id
    ''' replaces the stored task in place and keeps whatever Order the incoming object has; an
    ''' unknown Id is appended with a fresh Order. Nothing happens if the job is not loaded.
    ''' </summary>
    Public Shared Sub SaveTask(ByVal task As VisualCron.TaskClass, ByVal userName As String)
        SyncLock JobsLock
        If Jobs.ContainsKey(task.JobId) Then
            Dim job As VisualCron.JobClass = Jobs(task.JobId)
            If JobHasTask(job, task.Id) Then
                job.Tasks.Key(task.Id) = task
                EventLogger.LssqIQ14g(userName, "Updated Task: " & task.Name, task.JobId, task.Id)
            Else
                ' The new task gets one more than the highest existing Order. Example: orders
                ' 1,2,4 give 5; an empty task list leaves nextOrder at 1.
                Dim nextOrder As Integer = 1
                For Each existingTask As VisualCron.TaskClass In job.Tasks
                    If existingTask.Order >= nextOrder Then nextOrder = existingTask.Order + 1
                Next existingTask
                task.Order = nextOrder
                job.Tasks.Add(task)
                EventLogger.LssqIQ14g(userName, "Added Task: " & task.Name, task.JobId, task.Id)
            End If
            BroadcastJob(job)
            ServerState.VehnLCVmM = True
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Does a linear scan by Id with an exact, case-sensitive string comparison. It takes no lock,
    ''' so callers that need consistency call it from inside JobsLock, as the methods above do.
    ''' </summary>
    Public Shared Function JobHasTask(ByVal job As VisualCron.JobClass, ByVal taskId As String) As Boolean
        For Each task As VisualCron.TaskClass In job.Tasks
            If task.Id = taskId Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' A null job returns False rather than throwing; otherwise only the Id is checked, not whether
    ''' the stored object is the same one.
    ''' </summary>
    Public Shared Function JobExists(ByVal job As VisualCron.JobClass) As Boolean
        If Not job Is Nothing Then
            If Jobs.ContainsKey(job.Id) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The job is removed from the dictionary whether or not it is a test job. Persistence, logging
    ''' and the client broadcast happen only for non-test jobs. A user-attributed log entry is
    ''' written only when userName is not empty.
    ''' </summary>
    Public Shared Sub DeleteJob(ByVal job As VisualCron.JobClass, ByVal sourceMessage As VisualCron.MessageClass, Optional ByVal userName As String = "")
        If Jobs.ContainsKey(job.Id) Then
            ' The DELETE command carries only the job Id; this is all clients receive to identify
            ' the removed job.
            Dim deleteCommand As New VisualCron.XMLCommandClass
            deleteCommand.Command = "DELETE"
            deleteCommand.Message = job.Id
            SyncLock JobsLock
                Jobs.Remove(job.Id)
                If job.Test = False Then
                    ' This is the same JobPersistence call that SetJobActive makes on deactivation
                    ' and DeleteAllJobs makes for every job.
                    JobPersistence.iVlLKPadn(job)
                    If (userName <> "") Then
                        EventLogger.LssqIQ14g(userName, "Deleted Job: " + job.Name, job.Id, Nothing)
                    End If
                    EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Job deleted", job.Id, Nothing)
                End If
            End SyncLock
            If job.Test = False Then
                Dim message As New VisualCron.MessageClass
                message.MessageType = VisualCron.MessageClass.MType.Job_Delete
                message.XMLCommand = deleteCommand
                ' Copies the request's Id onto the outgoing message when there is one, so the
                ' broadcast carries the same Id as the message that caused it.
                If Not sourceMessage Is Nothing AndAlso sourceMessage.Id IsNot Nothing Then
                    message.Id = sourceMessage.Id
                End If
                ClientManager.Qn37GbI4t(message, "")
                ServerState.VehnLCVmM = True
            End If
        Else
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, job.Name + " could not be found for deletion", job.Id, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Adds the job if its Id is unknown and replaces it otherwise. Only non-test jobs are
    ''' persisted: through JpbAbPWku with the previous version, or through pbNaMT74L for a new job.
    ''' Test jobs are then run immediately and are neither broadcast nor rescheduled. For normal
    ''' jobs, recalculate sets the next execution time, and logChange controls both the
    ''' added/updated log entry and the final call to kk, which also happens for test jobs.
    ''' </summary>
    Public Shared Sub SaveJob(ByVal job As VisualCron.JobClass, ByVal logChange As Boolean, ByVal recalculate As Boolean, Optional ByVal sourceMessage As VisualCron.MessageClass = Nothing)
        Dim isNew As Boolean
        Dim oldJob As VisualCron.JobClass

        SyncLock JobsLock
            If Jobs.ContainsKey(job.Id) Then
                ' The old entry is cloned before it is overwritten so that persistence can be
                ' given both the old and the new version.
                oldJob = Jobs(job.Id).CloneType
                Jobs(job.Id) = job
                If Not job.Test Then
                    JobPersistence.JpbAbPWku(job, oldJob)
                End If
                job.Stats.DateModified = Now()
            Else
                job.Stats.DateCreated = Now()
                job.Stats.DateModified = Now()
                Jobs.Add(job.Id, job)
                If Not job.Test Then
                    JobPersistence.pbNaMT74L(job)
                End If
                ' isNew defaults to False, so only this branch makes the later log say "added"
                ' rather than "updated".
                isNew = True
            End If
        End SyncLock

        If (job.Test) Then
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Testjob received, running job " & job.Name, job.Id, Nothing)
            M9Vpw5f6j(job, Nothing, Nothing)
        Else
            If recalculate Then
                ' The next run is computed outside JobsLock, from the value
                ' ScheduleCalculator.tYk66t9i3 returns, with False as the third argument.
                ' RecalculateAllJobs passes True there instead.
                job.Stats.DateNextExecution = ScheduleCalculator.hTa1g6WY3(ScheduleCalculator.tYk66t9i3(), job, False)
                If MailSettings.GIGt5Vcuf Then
                    EventLogger.FcublkLxT(True, VisualCron.LogClass.EventT.Debug, "Next execution (4) for job '" & job.Name & "' is: " & job.Stats.DateNextExecution, job.Id, Nothing)
                End If
            End If
            BroadcastJob(job, sourceMessage)
            If logChange Then
                If isNew Then
                    EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, LocalizedStrings.acf("LBL_JOBADDED", 65535), job.Id, Nothing)
                Else
                    EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, LocalizedStrings.acf("LBL_JOBUPDATED", 65535), job.Id, Nothing)
                End If
            End If
        End If
        If logChange Then
            kk("")
        End If
    End Sub

    ''' <summary>
    ''' Every full-job update sent to clients (save, task change, task delete) goes through here.
    ''' The message carries the job object itself and echoes the source message Id when one is
    ''' given.
    ''' </summary>
    Private Shared Sub BroadcastJob(ByVal job As VisualCron.JobClass, Optional ByVal sourceMessage As VisualCron.MessageClass = Nothing)
        Dim message As New VisualCron.MessageClass
        message.MessageType = VisualCron.MessageClass.MType.Job
        message.Job = job
        If Not sourceMessage Is Nothing AndAlso sourceMessage.Id IsNot Nothing Then
            message.Id = sourceMessage.Id
        End If
        ClientManager.Qn37GbI4t(message, "")
    End Sub

    ''' <summary>
    ''' Rewrites a task's stats Ids only when the stats TaskId differs from the task's Id. A stats
    ''' object whose TaskId matches but whose JobId is wrong is left unchanged.
    ''' </summary>
    Private Shared Sub FixTaskStats()
        For Each job As VisualCron.JobClass In Jobs.Values
            For Each task As VisualCron.TaskClass In job.Tasks
                If task.Stats.TaskId <> task.Id Then
                    task.Stats.TaskId = task.Id
                    task.Stats.JobId = task.JobId
                End If
            Next task
        Next job
    End Sub

    ''' <summary>
    ''' Forces each trigger's JobId to the Id of the job that contains it, and logs a warning for
    ''' each trigger corrected.
    ''' </summary>
    Private Shared Sub FixTriggerJobIds()
        For Each job As VisualCron.JobClass In Jobs.Values
            For Each trigger As VisualCron.TriggerClass In job.Triggers
                If trigger.JobId <> job.Id Then
                    trigger.JobId = job.Id
                    EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Warning, "Fixed trigger that was pointing to wrong job.", Nothing, Nothing)
                End If
            Next trigger
        Next job
    End Sub

    ''' <summary>
    ''' Removes every job from persistence and memory inside one JobsLock block. It then sends a
    ''' single DELETEALL command to clients instead of one delete per job. ServerState.VehnLCVmM is
    ''' set only when markChanged is True.
    ''' </summary>
    Public Shared Sub DeleteAllJobs(ByVal markChanged As Boolean, ByVal sourceMessage As VisualCron.MessageClass)
        SyncLock JobsLock
            ' Each job is passed to persistence before Clear, because the dictionary is the only
            ' source of the jobs to remove.
            For Each job As VisualCron.JobClass In Jobs.Values()
                JobPersistence.iVlLKPadn(job)
            Next job
            Jobs.Clear()
            Dim deleteCommand As New VisualCron.XMLCommandClass
            deleteCommand.Command = "DELETEALL"
            Dim deleteMessage As New VisualCron.MessageClass
            deleteMessage.MessageType = VisualCron.MessageClass.MType.Job_Delete
            deleteMessage.XMLCommand = deleteCommand
            If Not sourceMessage Is Nothing AndAlso sourceMessage.Id IsNot Nothing Then
                deleteMessage.Id = sourceMessage.Id
            End If
            ClientManager.Qn37GbI4t(deleteMessage, "")
            If markChanged Then ServerState.VehnLCVmM = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate or null key. Either failure is caught and reported as
    ''' False with a debug log, so an existing job is never overwritten here. No lock is taken and
    ''' no persistence or broadcast happens.
    ''' </summary>
    Public Shared Function TryAddJob(ByVal job As VisualCron.JobClass) As Boolean
        Try
            Jobs.Add(job.Id, job)
            Return True
        Catch ex As Exception
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Debug, LocalizedStrings.acf("MSG_JOBEXIST", 65535), Nothing, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs nothing when MailSettings.jKa4LBAJc is False. The window of missed runs starts at the
    ''' last write time of lasttick.dat and ends now. If the file does not exist it is created empty
    ''' and no job is run on that call. The file is not updated here.
    ''' </summary>
    Public Shared Sub RunMissedJobs()
        If MailSettings.jKa4LBAJc = False Then
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Skipping RunMissed because the server is off", Nothing, Nothing)
            Return
        End If

        EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Searching for jobs that should have been executed", Nothing, Nothing)
        Dim tickFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory.ToString + "\settings\lasttick.dat"
        If System.IO.File.Exists(tickFilePath) Then
            Dim lastTick As Date = System.IO.File.GetLastWriteTime(tickFilePath)
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Running missed jobs between " & lastTick.ToString(System.Globalization.CultureInfo.CurrentCulture) & " and " & Now().ToString(System.Globalization.CultureInfo.CurrentCulture), Nothing, Nothing)

            For Each job As VisualCron.JobClass In Jobs.Values

                ' AndAlso binds more loosely than And, so WasMissed, which logs, is evaluated only
                ' for jobs that have RunMissed set and are active.
                If job.RunMissed = True And job.Stats.Active = True AndAlso WasMissed(job, lastTick, Now()) Then

                    M9Vpw5f6j(job, Nothing, Nothing)
                End If
            Next

        Else
            System.IO.File.Create(tickFilePath).Close()
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Debug, "lasttick.dat created because it did not exist", Nothing, Nothing)
        End If


    End Sub

    ''' <summary>
    ''' Searches only the given job's task list and returns Nothing when no task has that Id.
    ''' </summary>
    Public Shared Function FindTask(ByVal job As VisualCron.JobClass, ByVal taskId As String) As VisualCron.TaskClass
        For Each task As VisualCron.TaskClass In job.Tasks
            If task.Id = taskId Then Return task
        Next
        Return Nothing
    End Function

    Public Shared Function GetJob(ByVal jobId As String) As VisualCron.JobClass
        If Jobs.ContainsKey(jobId) Then
            Return Jobs(jobId)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks the task up again by its JobId and Id and returns the stored task's name, not the name
    ''' on the object passed in. Returns "NA" when the job or task is not loaded.
    ''' </summary>
    Public Shared Function GetTaskName(ByVal task As VisualCron.TaskClass) As String
        Dim foundTask As VisualCron.TaskClass = FindTaskInJob(task.JobId, task.Id)
        If (Not foundTask Is Nothing) Then
            Return foundTask.Name
        Else
            Return "NA"
        End If
    End Function

    Public Shared Function GetJobName(ByVal jobId As String) As String
        If Jobs.ContainsKey(jobId) Then
            Return Jobs(jobId).Name
        Else
            Return "NA"
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing both for an unknown job and for a task Id that is not in a known job.
    ''' </summary>
    Public Shared Function FindTaskInJob(ByVal jobId As String, ByVal taskId As String) As VisualCron.TaskClass
        If Jobs.ContainsKey(jobId) Then
            For Each task As VisualCron.TaskClass In Jobs(jobId).Tasks
                If task.Id = taskId Then Return task
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Both ends of the range are inclusive. Example: lastTick 10:00, now 10:30 and a
    ''' DateNextExecution of 10:15 or exactly 10:30 count as missed; 09:59 does not.
    ''' </summary>
    Private Shared Function WasMissed(ByVal job As VisualCron.JobClass, ByVal startTime As Date, ByVal endTime As Date) As Boolean
        If job.Stats.DateNextExecution <= endTime And job.Stats.DateNextExecution >= startTime Then
            EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Found missed job: " & job.Name & " - should have been run at: " & job.Stats.DateNextExecution.ToString(System.Globalization.CultureInfo.CurrentCulture), Nothing, Nothing)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Recomputes DateNextExecution for every job without taking JobsLock and without broadcasting
    ''' the new values.
    ''' </summary>
    Friend Shared Sub RecalculateAllJobs()
        EventLogger.acs(False, VisualCron.LogClass.EventT.Debug, "Recalculating all jobs", Nothing)
        For Each job As VisualCron.JobClass In Jobs.Values
            job.Stats.DateNextExecution = ScheduleCalculator.hTa1g6WY3(ScheduleCalculator.tYk66t9i3(), job, True)
            If MailSettings.GIGt5Vcuf Then
                EventLogger.FcublkLxT(True, VisualCron.LogClass.EventT.Debug, "Next execution (6) for job '" & job.Name & "' is: " & job.Stats.DateNextExecution, job.Id, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Changes the active flag only when it actually differs. It recomputes the next run from the
    ''' current time, copies that time into newStats, and broadcasts newStats as a Job_Status
    ''' message, so the caller's newStats object is also changed.
    ''' </summary>
    Public Shared Function SetJobActive(ByRef job As VisualCron.JobClass, ByVal newStats As VisualCron.JobStatsClass) As Boolean
        SyncLock JobsLock
            ' This is parsed as (job.Stats.Active = newStats.Active) = False, so the branch runs
            ' only when the two values differ. Example: stored False and new True give (False =
            ' True) = False, which is True; equal values give False and take the "not changed"
            ' path.
            If job.Stats.Active = newStats.Active = False Then
                job.Stats.Active = newStats.Active
                job.Stats.DateNextExecution = ScheduleCalculator.hTa1g6WY3(Now, job, False)
                newStats.DateNextExecution = job.Stats.DateNextExecution

                If newStats.Active = True Then
                    ' Activation uses the same persistence call SaveJob uses for a new job, and
                    ' deactivation the same call DeleteJob uses, so an inactive job is handled by
                    ' persistence as if it had been removed.
                    JobPersistence.pbNaMT74L(job)
                    EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Job activated", job.Id, Nothing)
                Else

                    JobPersistence.iVlLKPadn(job)
                    EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Job deactivated", job.Id, Nothing)
                End If

                Dim message As New VisualCron.MessageClass
                message.MessageType = VisualCron.MessageClass.MType.Job_Status
                message.JobStats = newStats
                ClientManager.Qn37GbI4t(message, "")
                ServerState.VehnLCVmM = True
                Return True
            Else
                EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information, "Job status was not changed. Active: " & job.Stats.Active.ToString, job.Id, Nothing)
                Return False
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Matches when the schedule covers all years or when any entry in Years equals the moment's
    ''' uyy79JV2Q value. An empty Years list with AllYears False never matches.
    ''' </summary>
    Private Shared Function TimeYearMatches(ByRef schedule As VisualCron.TimeClass, ByVal moment As CalendarMoment) As Boolean
        If schedule.AllYears Then Return True
        For Each year As Integer In schedule.Years
            Dim scheduledYear As Integer = year
            If scheduledYear = moment.uyy79JV2Q() Then Return True
        Next
        Return False
    End Function

    Private Shared Function ExceptionYearMatches(ByRef timeException As VisualCron.TimeExceptionClass, ByVal moment As CalendarMoment) As Boolean
        If timeException.AllYears Then Return True
        For Each year As Integer In timeException.Years
            Dim scheduledYear As Integer = year
            If scheduledYear = moment.uyy79JV2Q() Then Return True
        Next
        Return False
    End Function

    Private Shared Function ExceptionMonthMatches(ByRef timeException As VisualCron.TimeExceptionClass, ByVal moment As CalendarMoment) As Boolean
        ' Months is indexed by the moment's pbNaMT74L value minus one, so a value from 1 to 12
        ' reads slots 0 to 11.
        If timeException.AllMonths OrElse timeException.Months(moment.pbNaMT74L() - 1) Then Return True
        Return False
    End Function

    Private Shared Function TimeMonthMatches(ByRef schedule As VisualCron.TimeClass, ByVal moment As CalendarMoment) As Boolean
        If schedule.AllMonths OrElse schedule.Months(moment.pbNaMT74L() - 1) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' DayType selects the indexing: when set, Days is read at y09F5FULm minus one; otherwise
    ''' Mcnxbjmgb is used as the index directly. AllDays overrides both.
    ''' </summary>
    Private Shared Function ExceptionDayMatches(ByRef timeException As VisualCron.TimeExceptionClass, ByVal moment As CalendarMoment) As Boolean
        Dim matches As Boolean
        If timeException.AllDays = True Then
            matches = True
        ElseIf timeException.DayType Then
            If timeException.Days(moment.y09F5FULm() - 1) Then matches = True
        Else
            If timeException.Days(moment.Mcnxbjmgb()) Then matches = True
        End If
        Return matches
    End Function

    ''' <summary>
    ''' Uses the same day rules as ExceptionDayMatches, applied to a regular time schedule instead
    ''' of an exception.
    ''' </summary>
    Private Shared Function TimeDayMatches(ByRef schedule As VisualCron.TimeClass, ByVal moment As CalendarMoment) As Boolean
        Dim matches As Boolean
        If schedule.AllDays = True Then
            matches = True
        ElseIf schedule.DayType Then
            If schedule.Days(moment.y09F5FULm() - 1) Then matches = True
        Else
            If schedule.Days(moment.Mcnxbjmgb()) Then matches = True
        End If
        Return matches
    End Function

    Private Shared Function ExceptionHourMatches(ByRef timeException As VisualCron.TimeExceptionClass, ByVal moment As CalendarMoment) As Boolean
        ' Hours, Minutes and Seconds here and below are indexed directly by the moment's value
        ' with no offset, unlike months.
        If timeException.AllHours OrElse timeException.Hours(moment.vcnmObR4b()) Then Return True
        Return False
    End Function

    Private Shared Function TimeHourMatches(ByRef schedule As VisualCron.TimeClass, ByVal moment As CalendarMoment) As Boolean
        If schedule.AllHours OrElse schedule.Hours(moment.vcnmObR4b()) Then Return True
        Return False
    End Function

    Private Shared Function ExceptionMinuteMatches(ByRef timeException As VisualCron.TimeExceptionClass, ByVal moment As CalendarMoment) As Boolean
        If timeException.AllMinutes OrElse timeException.Minutes(moment.op()) Then Return True
        Return False
    End Function

    Private Shared Function TimeMinuteMatches(ByRef schedule As VisualCron.TimeClass, ByVal moment As CalendarMoment) As Boolean
        If schedule.AllMinutes OrElse schedule.Minutes(moment.op()) Then Return True
        Return False
    End Function

    Private Shared Function TimeSecondMatches(ByRef schedule As VisualCron.TimeClass, ByVal moment As CalendarMoment) As Boolean
        If schedule.AllSeconds OrElse schedule.Seconds(moment.Wo7Thu8ef()) Then Return True
        Return False
    End Function

    Private Shared Function ExceptionSecondMatches(ByRef timeException As VisualCron.TimeExceptionClass, ByVal moment As CalendarMoment) As Boolean
        If timeException.AllSeconds OrElse timeException.Seconds(moment.Wo7Thu8ef()) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns the creation date through an implicit Date-to-String conversion, except that a date
    ''' never set (Date.MinValue) shows the localized "not available" label.
    ''' </summary>
    Public Shared Function GetCreatedText(ByVal job As VisualCron.JobClass) As String
        If job.Stats.DateCreated = Date.MinValue Then
            Return LocalizedStrings.acf("LBL_NOTAVAILABLE", 65535)
        Else
            Return job.Stats.DateCreated
        End If
    End Function

    Public Shared Function GetLastExecutionText(ByVal job As VisualCron.JobClass) As String
        If job.Stats.DateLastExecution = Date.MinValue Then
            Return LocalizedStrings.acf("LBL_NEVER", 65535)
        Else
            Return job.Stats.DateLastExecution.ToString(System.Globalization.CultureInfo.CurrentCulture)
        End If
    End Function

    ''' <summary>
    ''' A count of zero is shown as "not available" rather than "0", so a job that has never run and
    ''' a missing value look the same.
    ''' </summary>
    Public Shared Function GetExecutionCountText(ByVal job As VisualCron.JobClass) As String
        If job.Stats.NoExecutes = 0 Then
            Return LocalizedStrings.acf("LBL_NOTAVAILABLE", 65535)
        Else
            Return job.Stats.NoExecutes.ToString
        End If
    End Function

    ''' <summary>
    ''' Treats ExecutionTime as seconds and formats it as hh:mm:ss followed by the culture's decimal
    ''' separator and one digit of tenths. Example: 3725.46 is rounded to 3725.5; hours = 1, minutes
    ''' = floor(125.5/60) = 2, seconds = 5, and the fractional 0.5 times 10 gives 5, so the result
    ''' is "01:02:05.5" with a period separator.
    ''' </summary>
    Public Shared Function GetExecutionTimeText(ByVal job As VisualCron.JobClass) As String
        If job.Stats.ExecutionTime = 0 Then
            Return LocalizedStrings.acf("LBL_NOTAVAILABLE", 65535)
        Else
            ' Rounding to one decimal first keeps the tenths digit consistent with the whole
            ' seconds. AwayFromZero makes 0.05 steps round up.
            Dim totalTime As Double = System.Math.Round(job.Stats.ExecutionTime * 10, System.MidpointRounding.AwayFromZero) / 10
            Dim hours As Double = totalTime / 3600
            Dim hoursTot As Long = CLng(System.Math.Floor(hours))
            Dim minutes As Double = (totalTime - (hoursTot * 3600)) / 60
            Dim minutesTot As Long = CLng(System.Math.Floor(minutes))
            Dim seconds As Double = totalTime - (hoursTot * 3600) - (minutesTot * 60)
            Dim secondsTot As Long = CLng(System.Math.Floor(seconds))
            Dim milliseconds As Double = (totalTime - System.Math.Floor(totalTime)) * 10
            Return String.Concat(hoursTot.ToString("00"), ":", minutesTot.ToString("00"), ":", secondsTot.ToString("00"), System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, milliseconds.ToString("0"))
        End If
    End Function

    ''' <summary>
    ''' The checks run in priority order: inactive, then no next execution, then the server-off
    ''' state from MailSettings.jKa4LBAJc. Only when none of these applies is the date shown.
    ''' </summary>
    Public Shared Function GetStatusText(ByVal job As VisualCron.JobClass) As String
        If job.Stats.Active = False Then
            Return LocalizedStrings.acf("STS_INACTIVE", 65535)
        ElseIf job.Stats.DateNextExecution = Date.MinValue Then
            Return LocalizedStrings.acf("LBL_NEVER", 65535)
        ElseIf MailSettings.jKa4LBAJc = False Then
            Return LocalizedStrings.acf("LBL_SERVEROFF", 65535)
        Else
            Return job.Stats.DateNextExecution.ToString(System.Globalization.CultureInfo.CurrentCulture)
        End If
    End Function

    ''' <summary>
    ''' Null output returns an empty string; otherwise the stored bytes are decoded as UTF-8.
    ''' </summary>
    Public Shared Function GetTaskOutput(ByVal task As VisualCron.TaskClass) As String
        If task.Stats.StandardOutput Is Nothing Then
            Return ""
        Else
            Return System.Text.Encoding.UTF8.GetString(task.Stats.StandardOutput)
        End If
    End Function

    Public Shared Function GetCreatedByUser(ByVal job As VisualCron.JobClass) As String
        Return UserNameFormatter.VehnLCVmM(job.CreatedBy)
    End Function

    Public Shared Function GetModifiedByUser(ByVal job As VisualCron.JobClass) As String
        Return UserNameFormatter.VehnLCVmM(job.ModifiedBy)
    End Function

    ''' <summary>
    ''' Searches all jobs under JobsLock and returns the first task with a matching Id. Task Ids are
    ''' assumed unique across jobs, since any later match is never reached.
    ''' </summary>
    Public Shared Function FindTaskById(ByVal taskId As String) As VisualCron.TaskClass
        SyncLock JobsLock
            Dim jobList As New List(Of VisualCron.JobClass)
            For Each job As VisualCron.JobClass In Jobs.Values
                For Each task As VisualCron.TaskClass In job.Tasks
                    If task.Id = taskId Then Return task
                Next task

            Next job

            Return Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' Copies the values into a new array while holding the lock, so callers can enumerate the
    ''' result without JobsLock even while the dictionary changes. Sorting uses the list's default
    ''' comparison for JobClass.
    ''' </summary>
    Public Shared Function GetAllJobs(ByVal sorted As Boolean) As VisualCron.JobClass()
        SyncLock JobsLock
            Dim jobList As New List(Of VisualCron.JobClass)
            For Each job As VisualCron.JobClass In Jobs.Values
                jobList.Add(job)
            Next job
            If sorted Then jobList.Sort()
            Return jobList.ToArray
        End SyncLock
    End Function

    ''' <summary>
    ''' The literal "LastTrigger" stands for the trigger recorded in the job's LastTriggerId. Any
    ''' other value is matched directly against trigger Ids, and no match returns Nothing.
    ''' </summary>
    Public Shared Function FindLastTrigger(ByVal job As VisualCron.JobClass, ByVal triggerId As String) As VisualCron.TriggerClass
        If triggerId = "LastTrigger" Then
            triggerId = job.Stats.LastTriggerId
        End If
        For Each trigger As VisualCron.TriggerClass In job.Triggers
            If triggerId = trigger.Id Then Return trigger
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Enumerates a snapshot from GetAllJobs, so the dictionary is read under the lock, but each
    ''' job's Triggers list is scanned after the lock has been released.
    ''' </summary>
    Public Shared Function FindTriggerById(ByVal triggerId As String) As VisualCron.TriggerClass
        For Each job As VisualCron.JobClass In GetAllJobs(False)
            For Each trigger As VisualCron.TriggerClass In job.Triggers
                If trigger.Id = triggerId Then Return trigger
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the settings-backup job once, guarded by MailSettings.KNB69XnVn2. The flag is set
    ''' and GeRVOdsYX is called only after SaveJob, so a failure during setup leaves the flag False
    ''' and the job is built again on a later call.
    ''' </summary>
    Public Shared Sub AddBackupJob()
        If MailSettings.KNB69XnVn2 = False Then
            EventLogger.acs(False, VisualCron.LogClass.EventT.Information, "Adding backup job of Settings", Nothing)
            Dim job As New VisualCron.JobClass
            job.Name = "Backup settings"
            job.Description = "Makes a daily backup of the server settings"
            job.NotStartIfRunning = True
            Dim trigger As VisualCron.TriggerClass = job.NewTrigger(VisualCron.TriggerClass.TriggerT.Time_Trigger)
            trigger.TTime = New VisualCron.TimeClass
            trigger.Description = "Run daily at 11 PM / 23:00"
            ' An exact time trigger firing every year, month and day at 23:00:00. AllHours and
            ' AllMinutes are cleared so that only the single hour, minute and second slots set
            ' below apply.
            trigger.TTime.TimeTriggerType = VisualCron.TimeClass.TimeTriggerT.Exact
            trigger.TTime.AllYears = True
            trigger.TTime.AllMonths = True
            trigger.TTime.AllDays = True
            trigger.TTime.AllHours = False
            trigger.TTime.AllMinutes = False
            trigger.TTime.Hours(23) = True
            trigger.TTime.Minutes(0) = True
            trigger.TTime.Seconds(0) = True
            job.Triggers.Add(trigger)
            Dim task As VisualCron.TaskClass = job.NewTask(VisualCron.TaskClass.TaskT.Export_Settings)
            task.Name = "Backup settings"
            task.ExportSettings.ExportAllSettings = True
            task.ExportSettings.UseDefaultPath = True
            job.Tasks.Add(task)
            ' logChange and recalculate are both True, so the new job is persisted, given a next
            ' execution time, broadcast and logged as added.
            SaveJob(job, True, True)
            MailSettings.KNB69XnVn2 = True
            MailSettings.GeRVOdsYX("")
        End If
    End Sub

End Class

End Namespace
