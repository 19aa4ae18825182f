Namespace VisualCron

''' <summary>A task that a client runs in the foreground on the server's behalf.</summary>
Public Interface IForegroundTaskProcess
    Sub Run()
    Sub EndProcess()
End Interface

End Namespace
