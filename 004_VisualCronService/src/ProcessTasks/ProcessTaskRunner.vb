' Runs a process task under v.TaskBase and ITaskProcess. Separate StringBuilders hold standard and
' error output, a Stopwatch measures elapsed time, and a Threading.Timer with its callback and
' TimeSpan limit handles timeouts.
Imports System.Threading

Namespace ProcessTasks
Friend Class ProcessTaskRunner
    Inherits v.TaskBase
    Implements IDisposable, VisualCron.ITaskProcess

    'Holds the current timeout thread
    Private _timeoutTimer As Threading.Timer
    Private _timeoutCallback As TimerCallback
    Private _timeout As System.TimeSpan
    Private _output As System.Text.StringBuilder
    Private _errorOutput As System.Text.StringBuilder
    Private _stopwatch As System.Diagnostics.Stopwatch
    Private _timerState As KU6l2FwUeDkIjPoTTvU8U.TimerState
    Private disposed As Boolean

    Public Sub Run()

    End Sub
    Private Sub SendmessageToWindow()

    End Sub
    Private Sub RunError()

    End Sub
    Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess

    End Sub
    ''' <summary>
    ''' Its Sub(Object) signature fits TimerCallback, so the timeout timer can invoke it directly,
    ''' passing along its state object.
    ''' </summary>
    Public Sub TimeOut(ByVal closed As Object) Implements VisualCron.ITaskProcess.TimeOut

    End Sub
    Private Sub FinishProcess()

    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
