' Keeps application-wide startup state in a module, so every field is shared and initialized once.
' That state covers process tasks, retry and timeout defaults, process options, an activity
' monitor, a schedule timer and a service host.
Namespace StartupState
    Friend Module AppState
        ''' <summary>
        ''' The array is declared with an upper bound of 2, so it holds three elements, at indexes 0
        ''' to 2.
        ''' </summary>
        Public _processTasks(2) As i.ProcessTask
        Public _retryCount As Integer = 2
        Public _timeoutSeconds As Integer = 5
        Public _processOptions As New I3MFxFrFOamcKJgMfUnO.ProcessOptions
        Public _logSink As New Scheduling.ActivityMonitor
        Public _taskResult As New TimerUtilities.ScheduleTimer
        Private _serviceHost As New J9DwP3oPSYy0l.ServiceHost

        Public Sub Start()
        End Sub
        ''' <summary>
        ''' Its (Object, UnhandledExceptionEventArgs) signature fits a handler for
        ''' AppDomain.UnhandledException.
        ''' </summary>
        Public Sub OnUnhandledException(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        End Sub
        Private Sub Load()
        End Sub
        Private Sub QueueSettings()
        End Sub
        Public Sub StopServices()
        End Sub
        Public Sub RestartServices()
        End Sub
        Public Sub Shutdown()
        End Sub
        Public Sub InitializeTasks()
        End Sub
        Public Sub ReleaseResources()
        End Sub
        Private Sub ControlHandle()
        End Sub
    End Module
End Namespace
