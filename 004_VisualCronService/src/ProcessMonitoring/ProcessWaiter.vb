' Runs as a task derived from v.TaskBase that implements ITaskProcess. It tracks elapsed time with
' a Stopwatch and bounds its run with a Threading.Timer, that timer's callback and a TimeSpan
' limit.
Imports System.Threading

Namespace ProcessMonitoring
Friend Class ProcessWaiter
    Inherits v.TaskBase
    Implements IDisposable, VisualCron.ITaskProcess

    Private _timeoutTimer As Threading.Timer
    Private _timeoutCallback As TimerCallback
    Private _timeout As System.TimeSpan
    Private _stopwatch As Stopwatch
    Private disposed As Boolean

    Public Sub Run()

    End Sub
    Private Function UserExists(ByVal user As String) As Integer
        Return Nothing
    End Function
    Private Sub RunError(ByVal process As Process)

    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
    End Sub
    ''' <summary>
    ''' The Sub(Object) signature matches TimerCallback, so this method can be handed to the
    ''' Threading.Timer as its callback.
    ''' </summary>
    Private Sub TimeOut(ByVal closed As Object) Implements VisualCron.ITaskProcess.TimeOut

    End Sub
    Private Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess

    End Sub
End Class
End Namespace
