' Enforces a task timeout from a timer callback. TimeOut compares the elapsed Watch time with
' TimeoutSpan and, once that is exceeded or the context is no longer active, stops the timer
' through EndProcess and logs an error. Disposal releases the timer and calls CleanUp at most
' once.
Namespace TaskProcesses
Partial Friend Class ProcessTaskRunner
Inherits TaskProcessBase
Implements VisualCron.ITaskProcess


    Private TimeoutTimer As System.Threading.Timer
    Private TimeoutCallback As System.Threading.TimerCallback ' delegate
    Private TimeoutSpan As TimeSpan
    Private Disposed As Boolean

    Private Sub ReadEventLog()
        Dim ev As New EventLog
        For Each e As EventLogEntry In ev.Entries
        Next
    End Sub

    ''' <summary>
    ''' Matches the TimerCallback signature and ignores state. An inactive context stops the timer
    ''' even when no timeout is configured.
    ''' </summary>
    Public Sub TimeOut(ByVal state As Object)
        Dim Message As String
        If Not Context.Active Then
            EndProcess()
            Log.EventLog(False, VisualCron.LogClass.EventT.Error, "Process is no longer active.", Context.Job.Id, Context.Task.Id)
            Exit Sub
        End If
        If Context.Task.TimeOut.Use Then
            If Watch.Elapsed >= TimeoutSpan Then
                Message = "Process timed out: " + Context.Task.Name + ". The task was forced to end."
                ' Exit code 77777 and the message are recorded only when RaiseError returns True,
                ' but the context is deactivated and the timer stopped either way.
                If Context.Task.OnError.RaiseError(VisualCron.OnTaskErrorClass.ErrorT.Other) Then
                    Context.TPCResult.Exception = VisualCron.OnTaskErrorClass.ErrorT.Other 'KILLED!
                    Context.Task.Stats.ExitCode = 77777
                    Context.Task.Stats.Result = Message
                End If
                Context.Active = False
                EndProcess()
                Log.EventLog(False, VisualCron.LogClass.EventT.Error, Message, Context.Job.Id, Context.Task.Id)
            End If
        End If
    End Sub

    Public Sub EndProcess()
        If Not IsNothing(TimeoutTimer) Then
            TimeoutTimer.Dispose()
        End If
    End Sub



    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The Disposed flag turns repeated calls into no-ops, so CleanUp runs once.
        If Not Me.Disposed Then
            If disposing Then
                If IsNothing(TimeoutTimer) = False Then
                    TimeoutTimer.Dispose()
                End If
            End If
            CleanUp()
        End If
        Me.Disposed = True
    End Sub

    Public Sub Dispose() Implements VisualCron.ITaskProcess.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

End Namespace
