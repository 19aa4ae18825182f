' Tracks one running task process. NotifyTaskStarted puts the task's stats into a running state,
' builds a placeholder expander and raises TaskStarted. CaptureOutput turns the buffered standard
' output and error into encoded bytes in the task's stats. RecordTaskExit removes the running
' process, sets the final result and copies the stats into Result. It then sends Result to the
' server before raising TaskExited. CaptureOutput has to run before RecordTaskExit for output to
' be reported, because RecordTaskExit reads the stats bytes, not the buffers.
Imports System.Text
Imports VisualCronAPI.LangAPI

Namespace TaskOutputCapture
Friend Class TaskMonitor

  Public Delegate Sub TaskStartedHandler(ByVal oTaskProcess As VisualCron.TaskProcessClass)
  Public Delegate Sub TaskFinishedHandler(ByVal oTaskProcess As VisualCron.TaskProcessClass)
  Public Delegate Sub TaskExitedHandler(ByVal oTaskProcess As VisualCron.TaskProcessClass)

  Public TaskProcess As VisualCron.TaskProcessClass

  Friend Expander As App.Placeholders.PlaceholderExpander
  ''' <summary>
  ''' Sent as the Id of each status message; it stays empty unless set elsewhere.
  ''' </summary>
  Friend MessageId As String = String.Empty
  ''' <summary>
  ''' Filled by RecordTaskExit and sent by SendStatus; fields that were never set keep their earlier
  ''' values.
  ''' </summary>
  Friend Result As New VisualCron.TaskResultClass
  Friend StandardOutputBuffer As New System.Text.StringBuilder
  Friend StandardErrorBuffer As New System.Text.StringBuilder
  Friend Server As VisualCronAPI.Server
  Friend CurrentJob As VisualCron.JobClass = Nothing
  Friend CurrentTask As VisualCron.TaskClass = Nothing
  Friend IsActive As Boolean = True

  ''' <summary>
  ''' Sends Result in whatever state it has when called, tagged with MessageId, as a distributed
  ''' task status message.
  ''' </summary>
  Friend Sub SendStatus()

    Dim oMsgOut As New VisualCron.MessageClass
    oMsgOut.MessageType = VisualCron.MessageClass.MType.DistributedTaskStatus
    oMsgOut.TaskResult = Me.Result
    oMsgOut.Id = Me.MessageId
    Me.Server.Send(oMsgOut)

  End Sub

  Public Sub CaptureOutput()

    '------------------------------------------------------------------------------------------------
    'STD
    If Me.TaskProcess.Task.StoreSTDOut = True Then
      Dim sOut As String = Me.StandardOutputBuffer.ToString
      ' Truncation counts characters before encoding, so a limit of 1000 on 1500 characters keeps
      ' the first 1000. The stored byte count can differ under a multibyte code page.
      If Me.Server.Settings.LimitOutput = True Then
        If sOut.Length > Me.Server.Settings.LimitOutputSize Then
          sOut = sOut.Substring(0, Me.Server.Settings.LimitOutputSize)
        End If
      End If
      ' RecordTaskExit decodes with the same task code page, so the text round-trips.
      Me.TaskProcess.Task.Stats.StandardOutput = Encoding.GetEncoding(Me.TaskProcess.Task.CodePage).GetBytes(sOut)
    Else : Me.TaskProcess.Task.Stats.StandardOutput = Nothing : End If

    'STDERR
    If Me.TaskProcess.Task.StoreSTDErr = True Then
      ' Same character limit and encoding as standard output above.
      Dim sOut As String = Me.StandardErrorBuffer.ToString
      If Me.Server.Settings.LimitOutput = True Then
        If sOut.Length > Me.Server.Settings.LimitOutputSize Then
          sOut = sOut.Substring(0, Me.Server.Settings.LimitOutputSize)
        End If
      End If
      Me.TaskProcess.Task.Stats.StandardError = Encoding.GetEncoding(Me.TaskProcess.Task.CodePage).GetBytes(sOut)
    Else : Me.TaskProcess.Task.Stats.StandardError = Nothing : End If

  End Sub

  Public Sub NotifyTaskStarted()

    Dim oStats As VisualCron.TaskStatsClass = Me.TaskProcess.Task.Stats
    ' Counts every start, whether or not the run completes.
    oStats.NoExecutes = oStats.NoExecutes + 1
    Me.Expander = New App.Placeholders.PlaceholderExpander(Me.Server, Me.TaskProcess.Job, Me.TaskProcess.Task, Me.TaskProcess.TriggerResultId)
    VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Information, Translate(StringDecoder.Decode("TABCAEwAXwBUAEEAUwBLAFMAVABBAFIAVABFAEQA"), 65535) & StringDecoder.Decode("OgAgAA==") & Me.TaskProcess.Task.Name, Me.TaskProcess.Job.Id, Me.TaskProcess.Task.Id)
    ' Resetting to 0 means a run whose exit code is never changed takes the 0 branch in
    ' RecordTaskExit.
    Me.TaskProcess.Task.Stats.ExitCode = 0
    Me.TaskProcess.Task.Stats.DateLastExecution = Now
    Me.TaskProcess.Task.Stats.Status = VisualCron.TaskStatsClass.TaskStatusT.Running
    Me.TaskProcess.Task.Stats.Result = StringDecoder.Decode("TABCAEwAXwBSAFUATgBOAEkATgBHAA==")
    ' Clearing old output stops RecordTaskExit from sending the previous run's output when
    ' CaptureOutput does not run this time.
    Me.TaskProcess.Task.Stats.StandardError = Nothing
    Me.TaskProcess.Task.Stats.StandardOutput = Nothing
    RaiseEvent TaskStarted(Me.TaskProcess)

  End Sub

  Public Sub RaiseTaskFinished()

    RaiseEvent TaskFinished(Me.TaskProcess)

  End Sub

  Public Sub RecordTaskExit()

    Me.Server.Jobs.Tasks.RemoveRunningProcess(Me.TaskProcess.VCProcess.TaskPId)
    VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Information, Translate(StringDecoder.Decode("TABCAEwAXwBUAEEAUwBLAEMATwBNAFAATABFAFQARQBEAA=="), 65535) & StringDecoder.Decode("OgAgAA==") & Me.TaskProcess.Task.Name, Me.TaskProcess.Job.Id, Me.TaskProcess.Task.Id)
    Me.TaskProcess.Task.Stats.DateLastExited = Now
    ' Only exit codes 0 and 77778 replace Result. Any other code keeps the Result already in the
    ' stats, which is the running value set at start unless changed elsewhere.
    Select Case Me.TaskProcess.Task.Stats.ExitCode
      Case Is = 0
        Me.TaskProcess.Task.Stats.Result = StringDecoder.Decode("TABCAEwAXwBTAFUAQwBDAEUAUwBTAA==")
      Case Is = 77778
        Me.TaskProcess.Task.Stats.Result = StringDecoder.Decode("UAByAG8AYwBlAHMAcwAgAHcAYQBzACAAYQBsAHIAZQBhAGQAeQAgAHIAdQBuAG4AaQBuAGcAIAAtACAAYwBvAG0AbQBhAG4AZAAgAHcAYQBzACAAbgBvAHQAIABlAHgAZQBjAHUAdABlAGQA")
    End Select

    Me.TaskProcess.Task.Stats.Status = VisualCron.TaskStatsClass.TaskStatusT.Completed
    Me.Result.Result = Me.TaskProcess.Task.Stats.Result
    Me.Result.ExitCode = Me.TaskProcess.Task.Stats.ExitCode
    ' A null stats buffer leaves Result.STDOut unchanged rather than cleared.
    If Not (Me.TaskProcess.Task.Stats.StandardOutput Is Nothing) Then
      Me.Result.STDOut = Encoding.GetEncoding(Me.TaskProcess.Task.CodePage).GetString(Me.TaskProcess.Task.Stats.StandardOutput)
    End If
    If Not (Me.TaskProcess.Task.Stats.StandardError Is Nothing) Then
      Me.Result.STDError = Encoding.GetEncoding(Me.TaskProcess.Task.CodePage).GetString(Me.TaskProcess.Task.Stats.StandardError)
    End If

    ' Runs only after Result is fully filled, and before TaskExited is raised.
    Me.SendStatus()

    RaiseEvent TaskExited(Me.TaskProcess)

  End Sub

  ''' <summary>
  ''' These events are Shared, so each handler receives events from every monitor instance.
  ''' </summary>
  Public Shared Event TaskStarted As TaskStartedHandler
  Public Shared Event TaskFinished As TaskFinishedHandler
  Public Shared Event TaskExited As TaskExitedHandler

End Class
End Namespace
