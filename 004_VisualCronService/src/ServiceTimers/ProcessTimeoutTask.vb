' Combines a TaskBase-derived task with ITaskProcess timeout handling. A Threading.Timer, its
' callback and a TimeSpan bound the run, a Stopwatch measures elapsed time, and two StringBuilders
' hold standard and error output.
Imports System.Threading

Namespace ServiceTimers
Friend Class ProcessTimeoutTask
    Inherits v.TaskBase
    Implements IDisposable, VisualCron.ITaskProcess

    'Holds the current timeout thread
    Private _timeoutTimer As Threading.Timer
    Private _timeoutCallback As TimerCallback
    Private _timeout As System.TimeSpan
    Private _output As System.Text.StringBuilder
    Private _errorOutput As System.Text.StringBuilder
    Private _stopwatch As System.Diagnostics.Stopwatch
    Private disposed As Boolean

    Public Sub Run()

    End Sub
    Private Sub DeleteFiles()

    End Sub
    Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess

    End Sub
    ''' <summary>
    ''' Because it matches the Sub(Object) shape of TimerCallback, this method can serve as the
    ''' timer callback.
    ''' </summary>
    Public Sub TimeOut(ByVal closed As Object) Implements VisualCron.ITaskProcess.TimeOut

    End Sub
    Private Sub SendmessageToWindow()
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
