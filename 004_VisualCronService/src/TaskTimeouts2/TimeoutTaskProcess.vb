Namespace TaskTimeouts2
	Partial Friend Class TimeoutTaskProcess
		Implements TaskProcessing4.ITimedProcess, System.IDisposable, VisualCron.ITaskProcess
		''' <summary>
		''' Only the timer is released, and a second call does nothing because Timer.Dispose may be
		''' repeated.
		''' </summary>
		Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
			If Not TimeOutTimer Is Nothing Then TimeOutTimer.Dispose()
		End Sub
		Dim TimeOutTimer As System.Threading.Timer
		Dim TimeOutCallback As System.Threading.TimerCallback
		Dim InitTime As TimeSpan
		Dim disposed As Boolean
		Public Sub TimeOut(ByVal state As Object)
			If Not CurrentProcess.Active Then
				Me.EndProcess()
				AppLogger.EventLogger.LogEvent(False, VisualCron.LogClass.EventT.Info, "Task process was aborted by user.", CurrentProcess.Job.Id, CurrentProcess.Task.Id)
				Return
			End If
			If CurrentProcess.Task.TimeOut.Use Then
				Dim Diff As TimeSpan
				Diff = RunWatch.Elapsed
				' Times out once the elapsed run time reaches InitTime, and an equal value already
				' counts.
				If Diff >= InitTime Then
					' Without ConsiderError the task still ends and is logged, but ExitCode and
					' Result stay untouched.
					If CurrentProcess.Task.TimeOut.ConsiderError = True Then
						CurrentProcess.Task.Stats.ExitCode = 77777
						CurrentProcess.Task.Stats.Result = "Task did timeout."
					End If
					' The task is marked inactive before the timer is disposed and the timeout is
					' logged.
					CurrentProcess.Active = False
					Me.EndProcess()
					AppLogger.EventLogger.LogEvent(False, VisualCron.LogClass.EventT.Info, "Task did timeout.", CurrentProcess.Job.Id, CurrentProcess.Task.Id)
				End If
			End If
		End Sub
		''' <summary>
		''' Releases unmanaged and - optionally - managed resources
		''' </summary>
		''' <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			' Cleanup runs once and only from Dispose(), but the flag is set on every path.
			If Not Me.disposed AndAlso disposing Then
				If Not TimeOutTimer Is Nothing Then
					TimeOutTimer.Dispose()
				End If
				CType(Me, TaskProcessing4.ITimedProcess).StopTimer()
				Me.ReleaseResources()
			End If
			Me.disposed = True
		End Sub
		''' <summary>
		''' Releases all resource used by the <see cref="T:TimeoutTaskProcess" /> object.
		''' </summary>
		''' <remarks>Call <see cref="M:Dispose" /> when you are finished using the <see cref="T:TimeoutTaskProcess" />. The <see cref="M:Dispose" /> method leaves the
		''' <see cref="T:TimeoutTaskProcess" /> in an unusable state. After calling <see cref="M:Dispose" />, you must
		''' release all references to the <see cref="T:TimeoutTaskProcess" /> so the garbage collector
		''' can reclaim the memory that the <see cref="T:TimeoutTaskProcess" /> was occupying.</remarks>
		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class
End Namespace
