' Declares FindWindow and SetForegroundWindow for locating a window and activating it, inside a
' TaskBase-derived task that implements ITaskProcess. A Stopwatch and a Threading.Timer with a
' TimeSpan limit track elapsed time and timeouts.
Imports System.Threading

Namespace WindowFocus
Friend Class WindowActivator
    Inherits v.TaskBase
    Implements IDisposable, VisualCron.ITaskProcess

    Private _timeoutTimer As Threading.Timer
    Private _timeoutCallback As TimerCallback
    Private _timeout As System.TimeSpan
    Private _stopwatch As Stopwatch
    Private disposed As Boolean

    ''' <summary>
    ''' FindWindowA returns 0 when no top-level window matches, and passing Nothing for a name
    ''' argument leaves that argument out of the match.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    Public Sub Run()

    End Sub
    Private Function SendMessageToPid(ByVal pid As Integer) As Boolean
        Return False
    End Function

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
    End Sub
    Private Sub TimeOut(ByVal closed As Object) Implements VisualCron.ITaskProcess.TimeOut
    End Sub
    Private Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
    End Sub
End Class
End Namespace
