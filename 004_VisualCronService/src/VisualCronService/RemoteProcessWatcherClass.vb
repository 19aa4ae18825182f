' Waits for a process on a remote machine to exit by subscribing to WMI process-stop events
' through the supplied ManagementScope. Callers set scope and reResult before calling Wait, which
' polls every half second until the handler or UserTimeout sets a flag. A stalled watcher, or
' certain management errors, cause a teardown and a restart. The handler writes the exit details
' into reResult.
Option Strict On
Option Explicit On
Imports System.Diagnostics
Imports System.Management

Namespace VisualCronService
Public Class RemoteProcessWatcherClass

    Public scope As ManagementScope

    Private watcher As ManagementEventWatcher

    Public EventReceived As Boolean
    Public ErrorReceived As Boolean
    Public TimeoutReceived As Boolean
    Public Exception As Exception
    Public reResult As RemoteExecuteResult
    Private RetryException As Boolean
    Public TaskProcess As VisualCron.TaskProcessClass
    Private WaitTimer As Stopwatch

    Public Sub Wait()
Retry:
        If WaitTimer IsNot Nothing Then
            WaitTimer.Reset()
            WaitTimer.Start()
        End If
        ' watch for process termination (Win32_ProcessStopTrace, which carries the exit status)
        watcher = New ManagementEventWatcher(scope, New WqlEventQuery("SELECT * FROM Win32_ProcessStopTrace WHERE ProcessID=" & reResult.ProcessId.ToString))
        Dim options As EventWatcherOptions = watcher.Options
        options.Timeout = New TimeSpan(0, 0, 0, 10, 0)

        Try
            ' Add event handler for exit
            AddHandler watcher.EventArrived, AddressOf watcher_EventArrived

            watcher.Start()

            While Not EventReceived And Not TimeoutReceived

                System.Threading.Thread.Sleep(500)

                ' After 12 seconds without an exit event, the watcher is recreated. RetryException
                ' makes a later ManagementException trigger another attempt instead of being
                ' reported.
                If WaitTimer.ElapsedMilliseconds > 12000 Then
                    Try
                        RetryException = True
                        StopWatcher()
                        GoTo Retry
                    Catch ex As Exception
                    End Try
                End If

            End While
        Catch ex As ManagementException
            If ex.Message.Contains("UNREADABLE_MESSAGE") Then
                If WaitTimer IsNot Nothing Then
                    WaitTimer.Stop()
                End If
                StopWatcher()
                GoTo Retry
            End If

            ' An error is reported only when no stall-retry is pending; otherwise the flag is
            ' cleared and one more attempt is made.
            If Not RetryException Then
                ErrorReceived = True
                Exception = ex
            Else
                RetryException = False
                StopWatcher()
                GoTo Retry
            End If
        End Try

        ' Set on every way out of the loop or catch, so callers tell outcomes apart by
        ' TimeoutReceived and ErrorReceived.
        EventReceived = True

        If WaitTimer IsNot Nothing Then
            WaitTimer.Stop()
            WaitTimer = Nothing
        End If

        StopWatcher()
    End Sub


    Private Sub watcher_EventArrived(ByVal sender As Object, ByVal e As System.Management.EventArrivedEventArgs)
        Dim stopEvent As System.Management.ManagementBaseObject = e.NewEvent
        Console.WriteLine("ExitedCODE" & reResult.ProcessId.ToString)

        ' ExitStatus is unsigned, so its four bytes are reinterpreted as Int32: 4294967295 becomes
        ' -1 instead of overflowing.
        reResult.ExitCode = BitConverter.ToInt32(BitConverter.GetBytes(CUInt(stopEvent.Item("ExitStatus"))), 0)
        reResult.SessionId = CInt(stopEvent.Item("SessionID"))
        EventReceived = True
    End Sub

    Public Sub UserTimeout()
        TimeoutReceived = True
    End Sub


    ''' <summary>
    ''' Each step is guarded separately so one failure doesn't skip the rest. Repeated calls return
    ''' early once watcher is Nothing.
    ''' </summary>
    Private Sub StopWatcher()

        If watcher Is Nothing Then
            Exit Sub
        End If
        Try
            RemoveHandler watcher.EventArrived, AddressOf watcher_EventArrived
        Catch ex As Exception
        End Try

        Try
            watcher.Stop()
        Catch ex As Exception
        End Try

        Try
            watcher.Dispose()
        Catch ex As Exception
        End Try

        Try
            watcher = Nothing
        Catch ex As Exception
        End Try

    End Sub

End Class
End Namespace
