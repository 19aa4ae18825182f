' Checks a running task for user abort or timeout and stops its timer in either case. TimeOut,
' whose signature matches TimerCallback, reads Wo7Thu8ef.Active and the elapsed time in d2mMCQ7qC.
' Dispose releases TaskTimer and also runs the YiKqjWk0t and iVlLKPadn cleanup.
Imports System.Threading

Namespace TaskProcessing
Partial Friend Class TimedTaskProcess
    Implements TaskProcessing4.ITimedProcess
    Implements VisualCron.ITaskProcess
    Implements IDisposable

    Private TaskTimer As System.Threading.Timer
    Private TimerDelegate As System.Threading.TimerCallback
    Private TimeOutSpan As System.TimeSpan
    Private disposed As Boolean
    Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess

        If (Me.TaskTimer IsNot Nothing) Then
            Me.TaskTimer.Dispose()
        End If
    End Sub

    Public Sub TimeOut(ByVal objectinfo As Object)

        If Not (Me.Wo7Thu8ef.Active) Then
            Me.EndProcess()
            AppLogger.EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Debugger, "Task process was aborted by user.", Me.Wo7Thu8ef.Job.Id, Me.Wo7Thu8ef.Task.Id)
            Return
        End If
        If (Me.Wo7Thu8ef.Task.TimeOut.Use = True) Then
            ' With a TimeOutSpan of 30 seconds, an elapsed time of 30 seconds or more triggers the
            ' timeout; at 29 seconds this branch is skipped and the task keeps running.
            If Me.d2mMCQ7qC.Elapsed >= Me.TimeOutSpan Then
                If (Me.Wo7Thu8ef.Task.TimeOut.ConsiderError = True) Then
                    Me.Wo7Thu8ef.Task.Stats.ExitCode = 77777
                    Me.Wo7Thu8ef.Task.Stats.Result = "Task did timeout."
                End If
                Me.Wo7Thu8ef.Active = False
                Me.EndProcess()
                AppLogger.EventLogger.FcublkLxT(False, VisualCron.LogClass.EventT.Debugger, "Task did timeout.", Me.Wo7Thu8ef.Job.Id, Me.Wo7Thu8ef.Task.Id)
            End If
        End If
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' Cleanup runs only when disposing is True and this object was not already disposed.
        ' Because disposed is set either way, a second Dispose call does nothing.
        If Not (Me.disposed OrElse Not disposing) Then

            If (Me.TaskTimer IsNot Nothing) Then
                Me.TaskTimer.Dispose()
            End If

            CType(Me, TaskProcessing4.ITimedProcess).YiKqjWk0t()
            Me.iVlLKPadn()
        End If

        Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
