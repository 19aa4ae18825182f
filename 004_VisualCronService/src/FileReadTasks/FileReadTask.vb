Imports VisualCron
Imports System.Text

Namespace FileReadTasks
Class FileReadTask
	Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk
	Implements ITaskProcess, IDisposable

	Private _timer As Threading.Timer
	Private _timerCallback As Threading.TimerCallback
	Private _timeOutSpan As TimeSpan
	Private _disposed As Boolean

	Private Sub ReadFile()
		Try
			ImpersonateCredential(_taskProcess.Task.FileRead.Credential)
			Dim filePath As String = _variableReplacer.SetVar(_taskProcess.Task.FileRead.FilePath, False)
			_outputBuffer.Append(System.IO.File.ReadAllText(filePath, Encoding.GetEncoding(_taskProcess.Task.CodePage)))
		Catch ex As Exception
			HandleTaskError(ex)
		End Try

		If (Not _impersonation Is Nothing) Then
			_impersonation.UndoImpersonation()
			_impersonation = Nothing
		End If
	End Sub

	Public Sub EndProcess() Implements ITaskProcess.EndProcess
		If (Not _timer Is Nothing) Then _timer.Dispose()
	End Sub

	Public Sub TimeOut(ByVal state As Object)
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
	End Sub

	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not Me._disposed AndAlso disposing Then
			If Not _timer Is Nothing Then _timer.Dispose()

			Me.VjTIQucth()
		End If
		Me._disposed = True
	End Sub

	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

End Class
End Namespace
