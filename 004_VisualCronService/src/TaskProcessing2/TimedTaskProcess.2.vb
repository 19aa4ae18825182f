' Carries out one job or task control action and enforces the task's timeout. RunControlAction
' reads the job id, task id and action from Me.Wo7Thu8ef.Task.JobTaskControl and resolves them
' through Scheduler.JobRegistry. Depending on the action, it then changes an active flag, starts a
' run, or passes a kill request object to i.StatusNotifier.hTa1g6WY3. TimeOut checks whether the
' process is still active and whether the configured span has passed; in either stop case it calls
' EndProcess, which disposes _timer. Dispose does the same timer disposal plus iVlLKPadn, guarded
' by _disposed.
Namespace TaskProcessing2

    Partial Friend Class JobTaskControlProcess
        Implements TaskProcessing4.ITimedProcess

        Implements IDisposable
        Implements VisualCron.ITaskProcess

        ''' <summary>
        ''' Disposed by both EndProcess and Dispose and never reset to Nothing, so the same instance
        ''' can be disposed twice, which Threading.Timer allows.
        ''' </summary>
        Private _timer As Threading.Timer
        ''' <summary>
        ''' Limit compared against d2mMCQ7qC.Elapsed in TimeOut; it only has an effect when
        ''' Task.TimeOut.Use is true.
        ''' </summary>
        Private _timeoutSpan As TimeSpan
        ''' <summary>
        ''' Set by Dispose(Boolean) so that its cleanup body runs at most once.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' Both registry lookups happen before the job null check. The Select has no Case Else, so
        ''' an action value not listed here does nothing and records no message.
        ''' </summary>
        Private Sub RunControlAction()

            Dim job As VisualCron.JobClass = Scheduler.JobRegistry.GetJob(Me.Wo7Thu8ef.Task.JobTaskControl.JobId)
            ' controlledTask may be Nothing. The activate and deactivate task cases still go ahead
            ' by id and print the raw TaskId in place of a name, while RunTask refuses to
            ' continue.
            Dim controlledTask As VisualCron.TaskClass = Scheduler.JobRegistry.FindTaskInJob(Me.Wo7Thu8ef.Task.JobTaskControl.JobId, Me.Wo7Thu8ef.Task.JobTaskControl.TaskId)

            ' A missing job ends the method silently, writing nothing to pd or pe, even for the
            ' task actions, which otherwise work only from ids.
            If job Is Nothing Then Return

            Select Case Me.Wo7Thu8ef.Task.JobTaskControl.Action
                Case VisualCron.TaskJobTaskControlClass.ControlActionT.ActivateJob
                    'Start: Activate the Job
                    Dim jobStats As New VisualCron.JobStatsClass
                    jobStats.JobId = job.Id
                    jobStats.Active = True
                    ' The Boolean return alone decides whether the line goes to pd or pe;
                    ' activation and deactivation share the same failure text.
                    If Scheduler.JobRegistry.SetJobActive(job, jobStats) Then
                        Me.pd.AppendLine("Job: " & job.Name & " changed status to Active")
                    Else
                        Me.pe.AppendLine("Job: " & job.Name & " did not changed status")
                    End If
                    'End: Activate the Job

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.DeactivateJob
                    'Start: Deactivate the Job
                    Dim jobStats As New VisualCron.JobStatsClass
                    jobStats.JobId = job.Id
                    jobStats.Active = False
                    If Scheduler.JobRegistry.SetJobActive(job, jobStats) Then
                        Me.pd.AppendLine("Job: " & job.Name & " changed status to Inactive")
                    Else
                        Me.pe.AppendLine("Job: " & job.Name & " did not changed status")
                    End If
                    'End: Deactivate the Job

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.RunJob
                    'Start: Run the Job
                    Dim trigger As VisualCron.TriggerClass = Nothing
                    Dim triggerResult As VisualCron.TriggerResultCloneClass = Nothing
                    ' trigger and triggerResult are passed in as Nothing.
                    If Scheduler.JobRegistry.M9Vpw5f6j(job, trigger, triggerResult) Then
                        Me.pd.AppendLine("Job: " & job.Name & " was started")
                    Else
                        Me.pe.AppendLine("Job: " & job.Name & " was not started")
                    End If
                    'End: Run the Job

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.StopJob
                    'Start: Kill the Process
                    Dim killProcess As New VisualCron.KillVCProcessClass
                    killProcess.JobId = Me.Wo7Thu8ef.Task.JobTaskControl.JobId
                    ' A job stop sets only JobId and uses KillFamily; the task stop below also
                    ' sets TaskId and uses KillOne.
                    killProcess.KillType = VisualCron.KillVCProcessClass.VCKillT.KillFamily
                    ' The outcome of this call is not checked, so stopping a job or a task writes
                    ' nothing to pd or pe.
                    i.StatusNotifier.hTa1g6WY3(killProcess, Nothing, String.Empty)
                    'End: Kill the Process

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.ActivateTask
                    'Start: Activate the Task
                    Dim taskState As New VisualCron.TaskStateClass
                    taskState.Active = True
                    taskState.JobId = Me.Wo7Thu8ef.Task.JobTaskControl.JobId
                    taskState.TaskId = Me.Wo7Thu8ef.Task.JobTaskControl.TaskId
                    If Scheduler.JobRegistry.FcublkLxT(taskState, String.Empty) Then
                        ' Example: if TaskId is 5 and the task was not found, the line reads
                        ' "Task: 5 was set to Active".
                        Me.pd.AppendLine("Task: " & If(controlledTask Is Nothing, CStr(Me.Wo7Thu8ef.Task.JobTaskControl.TaskId), controlledTask.Name) & " was set to Active")
                    Else
                        Me.pe.AppendLine("Task: " & If(controlledTask Is Nothing, CStr(Me.Wo7Thu8ef.Task.JobTaskControl.TaskId), controlledTask.Name) & " did not changed status")
                    End If
                    'End: Activate the Task

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.DeactivateTask
                    'Start: Deactivate the Task
                    Dim taskState As New VisualCron.TaskStateClass
                    taskState.Active = False
                    taskState.JobId = Me.Wo7Thu8ef.Task.JobTaskControl.JobId
                    taskState.TaskId = Me.Wo7Thu8ef.Task.JobTaskControl.TaskId
                    If Scheduler.JobRegistry.FcublkLxT(taskState, String.Empty) Then
                        Me.pd.AppendLine("Task: " & If(controlledTask Is Nothing, CStr(Me.Wo7Thu8ef.Task.JobTaskControl.TaskId), controlledTask.Name) & " was set to Inactive")
                    Else
                        Me.pe.AppendLine("Task: " & If(controlledTask Is Nothing, CStr(Me.Wo7Thu8ef.Task.JobTaskControl.TaskId), controlledTask.Name) & " did not changed status")
                    End If
                    'End: Deactivate the Task

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.RunTask
                    'Start: Run the Task
                    If controlledTask Is Nothing Then
                        Me.pe.AppendLine("Task: " & Me.Wo7Thu8ef.Task.JobTaskControl.TaskId & " was not found")
                    Else
                        Dim taskRun As New VisualCron.TaskRunClass
                        taskRun.JobId = Me.Wo7Thu8ef.Task.JobTaskControl.JobId
                        taskRun.TaskId = Me.Wo7Thu8ef.Task.JobTaskControl.TaskId
                        If Scheduler.JobRegistry.QjF0dOgXy(taskRun) Then
                            Me.pd.AppendLine("Task: " & controlledTask.Name & " was started")
                        Else
                            Me.pe.AppendLine("Task: " & controlledTask.Name & " was not started")
                        End If
                    End If
                    'End: Run the Task

                Case VisualCron.TaskJobTaskControlClass.ControlActionT.StopTask
                    'Start: Kill the Process
                    Dim killProcess As New VisualCron.KillVCProcessClass
                    killProcess.JobId = Me.Wo7Thu8ef.Task.JobTaskControl.JobId
                    killProcess.TaskId = Me.Wo7Thu8ef.Task.JobTaskControl.TaskId
                    killProcess.KillType = VisualCron.KillVCProcessClass.VCKillT.KillOne
                    i.StatusNotifier.hTa1g6WY3(killProcess, Nothing, String.Empty)
                    'End: Kill the Process

            End Select

        End Sub

        ''' <summary>
        ''' Has two exits: the process is already marked inactive, or the timeout is enabled and has
        ''' run out. In every other case it returns with nothing changed.
        ''' </summary>
        Public Sub TimeOut(ByVal state As Object) Implements VisualCron.ITaskProcess.TimeOut

            If Not Me.Wo7Thu8ef.Active Then
                Me.EndProcess()
                AppLogger.EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information_Message, "Task process was aborted by user.", Me.Wo7Thu8ef.Job.Id, Me.Wo7Thu8ef.Task.Id)
                Return
            End If

            ' AndAlso skips reading Elapsed when timeouts are off. The test is inclusive: with a
            ' 30 second span, an elapsed time of exactly 30 seconds counts as timed out.
            If Me.Wo7Thu8ef.Task.TimeOut.Use AndAlso Me.d2mMCQ7qC.Elapsed >= Me._timeoutSpan Then
                ' Exit code and result are overwritten only when the timeout is to be treated as
                ' an error; otherwise the stats keep whatever they already held.
                If Me.Wo7Thu8ef.Task.TimeOut.ConsiderError Then
                    Me.Wo7Thu8ef.Task.Stats.ExitCode = 77777
                    Me.Wo7Thu8ef.Task.Stats.Result = "Task did timeout."
                End If
                ' Active is cleared before EndProcess, so the process is flagged as stopped by the
                ' time the timer is released.
                Me.Wo7Thu8ef.Active = False
                Me.EndProcess()

                AppLogger.EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Information_Message, "Task did timeout.", Me.Wo7Thu8ef.Job.Id, Me.Wo7Thu8ef.Task.Id)
            End If
        End Sub

        Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
            If Me._timer IsNot Nothing Then
                Me._timer.Dispose()
            End If
        End Sub

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' The condition reduces to Not _disposed AndAlso disposing, so the body runs only on
            ' the first call that passes True.
            If Not (Me._disposed OrElse Not disposing) Then
                If Me._timer IsNot Nothing Then Me._timer.Dispose()
                Me.iVlLKPadn()
            End If
            ' Set even when disposing is False, so a later Dispose(True) skips the timer and
            ' iVlLKPadn.
            Me._disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Me.Dispose(True)
            ' Finalization is suppressed because the cleanup above has already run.
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
