' Runs a task through the client connection matched to its execution context and supervises it
' with a timer callback. RunOnClient records a failure, sends a kill request to that client, or
' stores the returned exit code, output and result on the task's stats. TimeOut compares a
' stopwatch with the configured limit and disposes the timer through EndProcess. Dispose also
' disposes the timer, then calls the base cleanup.
Imports VisualCron

Namespace TaskProcessing2
    Friend Class TimedTaskProcess
        Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk
        Implements ITaskProcess, IDisposable

        Private Sub RunOnClient()
            Dim VCClient = ConnectionManagement.ConnectionManager.FindClientForContext(_taskProcess.Task.ExecutionContext)
            ' Without a matching client nothing runs: the task gets exit code 77777 and the
            ' message as its result, and a warning is logged.
            If (VCClient Is Nothing) Then
                Dim errorText = TextDecoder.ep("QwBvAHUAbABkACAAbgBvAHQAIABmAGkAbgBkACAAdABoAGUAIABzAHAAZQBjAGkAZgBpAGUAZAAgAEMAbwBuAG4AZQBjAHQAaQBvAG4AIABmAG8AcgAgAGUAeABlAGMAdQB0AGkAbwBuAC4A")
                _taskProcess.Task.Stats.ExitCode = 77777
                _taskProcess.Task.Stats.Result = errorText
                MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.Warning, errorText, _taskProcess.Job.Id, _taskProcess.Task.Id)
                Return
            End If

            Dim r = RunTask(VCClient)
            ' A Nothing result sends a kill message for this job, task and process id to the same
            ' client, and no stats are written.
            If (r Is Nothing) Then
                Dim kill As New KillVCProcessClass()
                kill.JobId = _taskProcess.Job.Id
                kill.TaskId = _taskProcess.Task.Id
                kill.VCPId = _taskProcess.VCProcess.TaskPId
                kill.KillType = KillVCProcessClass.VCKillT.Kill
                Dim killMessage As New MessageClass()
                killMessage.MessageType = MessageClass.MType.KillProcess
                killMessage.KillProcess = kill
                ConnectionManagement.ConnectionManager.RaiseDispatchMessage(killMessage, VCClient.Id)
                Return
            End If

            _taskProcess.Task.Stats.ExitCode = r.ExitCode
            ' Output and error text are appended to the buffers, and skipped when absent.
            If (Not r.STDOut Is Nothing) Then _outputBuffer.Append(r.STDOut)
            If (Not r.STDError Is Nothing) Then _errorBuffer.Append(r.STDError)

            _taskProcess.Task.Stats.Result = YaO693PDB7G4yNbWbNT.LocalizationHelper.LookupWord(r.Result, 65535)
        End Sub

        Private Sub TimeOut(ByVal e As Object) Implements ITaskProcess.TimeOut
            ' An inactive process was stopped before the limit, so the timer is disposed and an
            ' error logged whatever the timeout setting.
            If (Not _taskProcess.Active) Then
                EndProcess()

                MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.Error, TextDecoder.ep("VABhAHMAawAgAHAAcgBvAGMAZQBzAHMAIAB3AGEAcwAgAGEAYgBvAHIAdABlAGQAIABiAHkAIAB1AHMAZQByAC4A"), _taskProcess.Job.Id, _taskProcess.Task.Id)
                Return
            End If

            If (_taskProcess.Task.TimeOut.Use) Then
                ' With a 30-second limit, 31 seconds elapsed ends the process, while 29 seconds
                ' returns until the next tick.
                If (_stopwatch.Elapsed >= Me._timeout) Then
                    ' The exception, exit code and result are set only when the task's error
                    ' settings accept a timeout, but the process ends either way.
                    If _taskProcess.Task.OnError.RaiseError(OnTaskErrorClass.ErrorT.TimeOut) Then
                        _taskProcess.TPCResult.Exception = OnTaskErrorClass.ErrorT.TimeOut
                        _taskProcess.Task.Stats.ExitCode = 77777
                        _taskProcess.Task.Stats.Result = TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA==")
                    End If
                    _taskProcess.Active = False
                    EndProcess()

                    MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.Error, TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA=="), _taskProcess.Job.Id, _taskProcess.Task.Id)
                End If
            End If
        End Sub

        Private _timer As Threading.Timer
        Private Sub EndProcess() Implements ITaskProcess.EndProcess
            If (Me._timer Is Nothing) Then Return
            Me._timer.Dispose()
        End Sub

#Region " IDisposable Support "
        Private _timerCallback As Threading.TimerCallback
        Private _timeout As TimeSpan
        Private _disposedValue As Boolean

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposedValue Then
                If disposing Then
                    If Not Me._timer Is Nothing Then
                        Me._timer.Dispose()
                    End If

                    MyBase.VjTIQucth()
                End If
            End If
            ' The flag is set even when disposing is False, so later calls do nothing.
            Me._disposedValue = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class

End Namespace
