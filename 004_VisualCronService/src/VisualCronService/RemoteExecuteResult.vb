' Holds the outcome of a remote process run: exit and start codes, process and session ids, and
' error details.
Namespace VisualCronService
Public Class RemoteExecuteResult
    Property ExitCode As Integer

    Property StartCode As Integer

    Property ProcessId As Integer

    Property SessionId As Integer

    Property ErrorString As String

    Property HasExitedBeforeWait As Boolean

    Property ErrorOccured As Boolean

End Class
End Namespace
