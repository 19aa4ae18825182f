Imports VisualCron

Namespace SshTasks
<Serializable>
Friend Class SshTaskProcess
	Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk
	Implements ITaskProcess, IDisposable

	Private _disposed As Boolean
	Private _timer As Threading.Timer
	Private _timerCallback As Threading.TimerCallback
	Private _timeOutSpan As TimeSpan
	Private _ended As Boolean
	Private _sshClient As bi.SshSessionClient

	Private Function SendCommand(ByVal command As VisualCron.SSHCommandClass, ByVal options As jnQ1dZnZhZiGhXy2vRp.SshExecutionOptions) As Boolean
		Try
			Call _sshClient.S7FMs5QKg(_variableReplacer.SetVar(command.Text, False) + TextDecoder.ep("DQA="))
		Catch ex As Exception
			_taskProcess.Task.Stats.ExitCode = 77777
			Dim errorMessage As String = TextDecoder.ep("UwBlAG4AZAAgAGUAcgByAG8AcgA6ACAA") & ex.Message
			_errorBuffer.Append(errorMessage & TextDecoder.ep("DQAKAA=="))
			_taskProcess.Task.Stats.Result = errorMessage
			MZyd9nPSDu3TXUpx2a5.EventLogger.Yk7oErSLD(False, LogClass.EventT.OnWarning, errorMessage, _taskProcess)
			_taskProcess.Active = False
			Return False
		End Try
		Return True
	End Function

	Private Sub CleanOutput(ByRef text As String)
		text = text.Replace(TextDecoder.ep("GwBbADAAMABtAA=="), "").Replace(TextDecoder.ep("GwBbADAAMQA7ADMANABtAA=="), "").Replace(TextDecoder.ep("GwBbAG0A"), "")
	End Sub

	Public Sub EndProcess() Implements ITaskProcess.EndProcess
		Me._ended = True
		If Not _timer Is Nothing Then _timer.Dispose()
		Me.Dispose()
	End Sub

	Public Sub TimeOut(ByVal state As Object)
		If Not Me._ended Then
			If Not _taskProcess.Active Then
				EndProcess()
				MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.OnError, TextDecoder.ep("VABhAHMAawAgAHAAcgBvAGMAZQBzAHMAIAB3AGEAcwAgAGEAYgBvAHIAdABlAGQAIABiAHkAIAB1AHMAZQByAC4A"), _taskProcess.Job.Id, _taskProcess.Task.Id)
				Return
			End If

			If _taskProcess.Task.TimeOut.Use Then
				If _stopwatch.Elapsed >= _timeOutSpan Then
					If _taskProcess.Task.OnError.RaiseError(OnTaskErrorClass.ErrorT.TimeOut) Then
						_taskProcess.TPCResult.Exception = OnTaskErrorClass.ErrorT.TimeOut
						_taskProcess.Task.Stats.ExitCode = 77777
						_taskProcess.Task.Stats.Result = TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA==")
					End If
					_taskProcess.Active = False
					EndProcess()
					MZyd9nPSDu3TXUpx2a5.EventLogger.voMIs5qLV(False, LogClass.EventT.OnError, TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA=="), _taskProcess.Job.Id, _taskProcess.Task.Id)
				End If
			End If
		End If
	End Sub

	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not _disposed AndAlso disposing Then
			If Not _timer Is Nothing Then _timer.Dispose()
			If Not _sshClient Is Nothing Then _sshClient.wDtg90eyi()
			Call SaveOutputStreams()
			Call VjTIQucth()
		End If
		_disposed = True
	End Sub

	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

End Class
End Namespace
