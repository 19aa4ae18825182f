' Pings a task's configured host and records the reply, with a timer callback that ends the
' process on user abort or timeout. RunPing writes a successful reply to the output buffer, and a
' failed one to the error buffer and task stats. TimeOut checks the task's Active flag and elapsed
' stopwatch time against _timeout. EndProcess and Dispose both release the timer.
Imports VisualCron

Namespace App.Monitoring
	Friend Class PingTaskProcess

        Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk

		Implements IDisposable, ITaskProcess

		Private _timer As Threading.Timer
		Private _timerCallback As Threading.TimerCallback
		Private _timeout As TimeSpan

		Private _disposed As Boolean

		Private Sub RunPing()

			Dim pinger As NetworkPing.Pinger = New NetworkPing.Pinger
			Try
				' The host name passes through the variable replacer before the ping. Timeout and
				' TTL come from the task's ping settings, and any exception goes to
				' HandleTaskError.
				Dim reply = pinger.y2rcggS4h(Me._variableReplacer.SetVar(Me._taskProcess.Task.NetPing.HostName, False), Me._taskProcess.Task.NetPing.TimeOut, Me._taskProcess.Task.NetPing.TTL, 32)
				If reply.Yk7oErSLD = NetworkPing.Pinger.IPStatus.Success Then
					Me._outputBuffer.AppendLine(reply.voMIs5qLV)
                    Me._outputBuffer.AppendLine(TextDecoder.ep("UgBvAHUAbgBkAFQAcgBpAHAAVABpAG0AZQA6ACAA") & reply.HBnnV9NEh)
				Else
					' A failed status does not throw. It sets exit code 77777, the same code the
					' timeout path uses, and stores the reply text as the result.
					Me._taskProcess.Task.Stats.ExitCode = 77777
					Me._taskProcess.Task.Stats.Result = reply.voMIs5qLV
					Me._errorBuffer.AppendLine(reply.voMIs5qLV)
				End If
			Catch Exception As Exception
				Me.HandleTaskError(Exception)
			End Try
		End Sub

		Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
			' An inactive task stops the timer and logs a warning before any timeout check runs.
			If Not Me._taskProcess.Active Then
				Me.EndProcess()
				Diagnostics2.EventLogger.voMIs5qLV(False, LogClass.EventT.AppWarning, TextDecoder.ep("VABhAHMAawAgAHAAcgBvAGMAZQBzAHMAIAB3AGEAcwAgAGEAYgBvAHIAdABlAGQAIABiAHkAIAB1AHMAZQByAC4A"), Me._taskProcess.Job.Id, Me._taskProcess.Task.Id)
				Return
			End If
			If Me._taskProcess.Task.TimeOut.Use Then
				If Me._stopwatch.Elapsed >= Me._timeout Then
					' Exit code and result are set only when RaiseError returns True, but the task
					' is deactivated and the timer stopped either way.
					If Me._taskProcess.Task.OnError.RaiseError(OnTaskErrorClass.ErrorT.ProcessTimeout) Then
						Me._taskProcess.TPCResult.Exception = OnTaskErrorClass.ErrorT.ProcessTimeout
						Me._taskProcess.Task.Stats.ExitCode = 77777
						Me._taskProcess.Task.Stats.Result = TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA==")
					End If
					Me._taskProcess.Active = False
					Me.EndProcess()
					Diagnostics2.EventLogger.voMIs5qLV(False, LogClass.EventT.AppWarning, TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA=="), Me._taskProcess.Job.Id, Me._taskProcess.Task.Id)
				End If
			End If
		End Sub

		Public Sub EndProcess() Implements ITaskProcess.EndProcess

			If Me._timer IsNot Nothing Then
				Me._timer.Dispose()
			End If
		End Sub

		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

			If Not Me._disposed Then

				If disposing Then

					' code to dispose the managed resources of the class

					If Me._timer IsNot Nothing Then
						Me._timer.Dispose()
					End If
					Me.VjTIQucth()
				End If

			End If

			' This is set even when disposing is False, so a later Dispose(True) skips the timer
			' cleanup.
			Me._disposed = True
		End Sub

		Public Overloads Sub Dispose() Implements IDisposable.Dispose

			' do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above

			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class
End Namespace
