' Watches a running task and stops it once its configured timeout has passed or handles it when
' the task is no longer active. TimeOut, whose signature fits TimerCallback, compares the
' TimeoutWatch elapsed time against TimeoutSpan. On expiry it may record an error result, clears
' the task's Active flag, releases TimeOutTimer through EndProcess and logs a warning. Dispose
' releases this timer, then the timed process's timer, then the process itself.
Namespace TaskTimeouts
Class TaskTimeoutProcess
    Implements TaskProcessing4.ITimedProcess
    Implements IDisposable
    Implements VisualCron.ITaskProcess

#Region " Properties "

    Private TimeOutTimer As System.Threading.Timer
    Private TimerCom As System.Threading.TimerCallback
    ''' <summary>
    ''' Limit compared with TimeoutWatch.Elapsed; with a 5 minute span, an elapsed 5:00 already
    ''' counts as expired because the test is greater-or-equal.
    ''' </summary>
    Private TimeoutSpan As TimeSpan
    ''' <summary>
    ''' Guards Dispose so that cleanup runs at most once.
    ''' </summary>
    Private disposedValue As Boolean
#End Region

#Region " End Process "
    ''' <summary>
    ''' Calling this more than once only disposes the same timer again, and a Nothing timer is
    ''' skipped.
    ''' </summary>
    Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
        ''''''''''''''''''''''''''''''''''''''
        ' Dispose timer
        ''''''''''''''''''''''''''''''''''''''
        If Not Me.TimeOutTimer Is Nothing Then Me.TimeOutTimer.Dispose()
    End Sub
#End Region

#Region " Timeout "
    Public Sub TimeOut(ByVal state As Object) Implements VisualCron.ITaskProcess.TimeOut
        ''''''''''''''''''''''''''''''''''
        ' If task has stopped
        ''''''''''''''''''''''''''''''''''
        If Not Me.VisualCronTaskProcess.Active Then
            ' Disposing the timer stops further ticks for a task that has already ended.
            Me.EndProcess()
            AppLogger.EventLogger.WriteLog(False, VisualCron.LogClass.EventT.Warning, "Task process was aborted by user.", Me.VisualCronTaskProcess.Job.Id, Me.VisualCronTaskProcess.Task.Id)
            ' Leaves before the timeout test, so a stopped task is neither marked as failed nor
            ' logged as timed out.
            Return
        End If

        ''''''''''''''''''''''''''''''''''
        ' Check if task should be shut down
        ''''''''''''''''''''''''''''''''''
        If Me.VisualCronTaskProcess.Task.TimeOut.Use Then

            ''''''''''''''''''''''''''''''''''
            ' If timeout has been reached
            ''''''''''''''''''''''''''''''''''
            If Me.TimeoutWatch.Elapsed >= Me.TimeoutSpan Then

                ''''''''''''''''''''''''''''''''''
                ' Set error code if required
                ''''''''''''''''''''''''''''''''''
                If Me.VisualCronTaskProcess.Task.TimeOut.ConsiderError Then
                    ' Exit code and result are only overwritten when the task treats a timeout as
                    ' an error.
                    Me.VisualCronTaskProcess.Task.Stats.ExitCode = 77777
                    Me.VisualCronTaskProcess.Task.Stats.Result = "Task did timeout."
                End If

                ''''''''''''''''''''''''''''''''''
                ' Shut down task process
                ''''''''''''''''''''''''''''''''''
                Me.VisualCronTaskProcess.Active = False

                ''''''''''''''''''''''''''''''''''
                ' End this process
                ''''''''''''''''''''''''''''''''''
                Me.EndProcess()

                ''''''''''''''''''''''''''''''''''
                ' Log
                ''''''''''''''''''''''''''''''''''
                AppLogger.EventLogger.WriteLog(False, VisualCron.LogClass.EventT.Warning, "Task did timeout.", Me.VisualCronTaskProcess.Job.Id, Me.VisualCronTaskProcess.Task.Id)
            End If
        End If
    End Sub
#End Region

#Region " IDisposable Members "

    'IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Repeated Dispose calls and calls with disposing False skip all release steps.
        If Not Me.disposedValue AndAlso disposing Then
            If Not Me.TimeOutTimer Is Nothing Then
                Me.TimeOutTimer.Dispose()
            End If
            ' Own timer is released first, then the timed process's timer, then the process.
            CType(Me, TaskProcessing4.ITimedProcess).DisposeTimer()

            ''''''''''''''''''''
            ' Dispose process
            ''''''''''''''''''''
            Me.DisposeProcess()

        End If
        ' Set even when disposing is False, so a later Dispose(True) releases nothing.
        Me.disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        ' Cleanup has already run, so finalization is not needed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

End Namespace
