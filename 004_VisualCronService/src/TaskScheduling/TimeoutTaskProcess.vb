' Enforces a task's time limit and handles its cleanup. TimeOut, whose signature fits a
' TimerCallback, checks the shared _taskProcess state and _stopwatch. Once the task is inactive or
' past _timeoutSpan, it stops the timer through EndProcess and logs an event. Dispose stops the
' timer, then saves output streams, then releases resources, in that order.
Imports VisualCron

Namespace TaskScheduling
Partial Friend Class TimeoutTaskProcess
    Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk
    Implements IDisposable
    Implements VisualCron.ITaskProcess

    Private _timer As Threading.Timer
    Private _timerCallback As System.Threading.TimerCallback
    Private _timeoutSpan As TimeSpan
    Private _disposed As Boolean

    Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
        If Not _timer Is Nothing Then
            _timer.Dispose()
        End If
    End Sub

    Public Sub TimeOut(ByVal e As Object) Implements VisualCron.ITaskProcess.TimeOut
        ' A task already marked inactive ends polling at once with its own log entry and skips the
        ' time check.
        If Not _taskProcess.Active Then
            EndProcess()
            MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.TimeOut, TextDecoder.ep("VABhAHMAawAgAHAAcgBvAGMAZQBzAHMAIAB3AGEAcwAgAGEAYgBvAHIAdABlAGQAIABiAHkAIAB1AHMAZQByAC4A"), _taskProcess.Job.Id, _taskProcess.Task.Id)
            Return
        End If
        If _taskProcess.Task.TimeOut.Use Then
            If _stopwatch.Elapsed >= _timeoutSpan Then
                ' The error result fields are written only when RaiseError returns True; the task
                ' is marked inactive either way.
                If _taskProcess.Task.OnError.RaiseError(OnTaskErrorClass.ErrorT.TimeOut) Then
                    _taskProcess.TPCResult.Exception = OnTaskErrorClass.ErrorT.TimeOut
                    _taskProcess.Task.Stats.ExitCode = 77777
                    _taskProcess.Task.Stats.Result = TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA==")
                End If
                _taskProcess.Active = False
                EndProcess()
                MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.TimeOut, TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA=="), _taskProcess.Job.Id, _taskProcess.Task.Id)
            End If
        End If
    End Sub


#Region "IDisposable Support"
    ''' <summary>
    ''' Cleanup runs once; the flag is set even when called with disposing False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                If Not _timer Is Nothing Then
                    _timer.Dispose()
                End If
                SaveOutputStreams()
                ReleaseResources()
            End If
        End If
        Me._disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
