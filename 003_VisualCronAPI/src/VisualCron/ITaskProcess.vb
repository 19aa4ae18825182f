Namespace VisualCron

''' <summary>A running task that the service can end, or time out.</summary>
Public Interface ITaskProcess
    Inherits IDisposable

    Sub EndProcess()
    Sub TimeOut(ByVal state As Object)
End Interface

End Namespace
