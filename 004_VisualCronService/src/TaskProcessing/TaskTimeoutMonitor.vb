' Watches one running task against its timeout using a Threading.Timer whose callback is TimeOut.
' On each tick, if the task is no longer active, TimeOut stops the timer and logs an error.
' Otherwise, when the task's timeout is enabled and _stopwatch has reached _timeoutSpan, it marks
' the task inactive, stops the timer and logs. EndProcess and Dispose both dispose the timer, and
' Dispose additionally runs SaveOutputStreams and VjTIQucth.
Imports System.Threading

Namespace TaskProcessing
Class TaskTimeoutMonitor
    Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk
    Implements IDisposable
    Implements VisualCron.ITaskProcess
    Private _timer As Threading.Timer
    Private _timerCallback As TimerCallback
    Private _timeoutSpan As TimeSpan
    Private _disposed As Boolean

    Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
        ' EndProcess can run more than once, for example from TimeOut and again from Dispose. The
        ' timer is disposed each time.
        If Not _timer Is Nothing Then
            _timer.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Timer callback; the argument is ignored. An inactive task stops the timer, logs an error
    ''' and returns.
    ''' </summary>
    Public Sub TimeOut(ByVal Object_ As Object)
        If Not _taskProcess.Active Then
            EndProcess()

            Diagnostics2.EventLogger.voMIs5qLV(False, VisualCron.LogClass.EventT.Error, TextDecoder.ep("VABhAHMAawAgAHAAcgBvAGMAZQBzAHMAIAB3AGEAcwAgAGEAYgBvAHIAdABlAGQAIABiAHkAIAB1AHMAZQByAC4A"), _taskProcess.Job.Id, _taskProcess.Task.Id)
            Return
        End If

        With _taskProcess
            If .Task.TimeOut.Use Then
                If _stopwatch.Elapsed >= _timeoutSpan Then
                    ' The exception and stats fields are filled only when RaiseError returns True.
                    ' The task is deactivated and the timer stopped either way.
                    If .Task.OnError.RaiseError(VisualCron.OnTaskErrorClass.ErrorT.TimeOut) Then
                        .TPCResult.Exception = VisualCron.OnTaskErrorClass.ErrorT.TimeOut

                        .Task.Stats.ExitCode = 77777

                        .Task.Stats.Result = TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA==")
                    End If

                    _taskProcess.Active = False

                    Me.EndProcess()

                    Diagnostics2.EventLogger.voMIs5qLV(False, VisualCron.LogClass.EventT.Error, TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA=="), _taskProcess.Job.Id, _taskProcess.Task.Id)
                End If
            End If
        End With
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The _disposed flag makes SaveOutputStreams and VjTIQucth run at most once, however often
        ' Dispose is called.
        If Not _disposed Then
            If disposing Then
                If Not _timer Is Nothing Then
                    _timer.Dispose()
                End If

                Me.SaveOutputStreams()
                Me.VjTIQucth()
            End If
            _disposed = True
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
