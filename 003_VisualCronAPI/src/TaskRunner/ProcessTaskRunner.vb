' Runs a scheduled task's process in the foreground and turns its outcome into task statistics.
' Run registers this instance under the task's process id, signals the start, calls TicbPdURM and
' then records the exit, in that order. ImpersonateUser signals failure only through the exit code
' 77777, the error buffer, Result, a warning log entry and IsActive. CollectOutput waits for the
' stdout and stderr readers, copies their text into the stats (truncated if limits are on), and
' then calls StoreExitCode. EndProcess kills the shared _process field when one is set.
Imports System.Threading

Imports App.ProcessCapture
Imports Helpers

Namespace TaskRunner
    Partial Class ProcessTaskRunner
        Inherits TaskOutputCapture.TaskMonitor

        Implements VisualCron.IForegroundTaskProcess

#Region "Declares"
        ''' <summary>
        ''' Checked for Nothing before its exit code is read or it is killed, so a task without a
        ''' process skips both.
        ''' </summary>
        Private _process As System.Diagnostics.Process
        ''' <summary>
        ''' CollectOutput polls its Finished flag and reads its Output, so it must be set whenever
        ''' StoreSTDOut is on and shell execute is off.
        ''' </summary>
        Private _outputReader As ProcessRunner = Nothing
        ''' <summary>
        ''' Same role for standard error, governed by StoreSTDErr.
        ''' </summary>
        Private _errorReader As ProcessRunner = Nothing
        ''' <summary>
        ''' IsLoggedOn on this object decides whether impersonation failed.
        ''' </summary>
        Private _impersonation As VisualCronAPI.ImpersonationClass = Nothing
#End Region
#Region "Methods"

        ''' <summary>
        ''' Registration comes first so the instance is listed as running before the start
        ''' notification, and RecordTaskExit runs only after TicbPdURM returns.
        ''' </summary>
        Sub Run() Implements VisualCron.IForegroundTaskProcess.Run
            Server.Jobs.Tasks.AddRunningProcess(Me, TaskProcess.VCProcess.TaskPId)
            MyClass.NotifyTaskStarted()
            MyClass.TicbPdURM()
            MyClass.RecordTaskExit()
        End Sub

        ''' <summary>
        ''' An empty Username skips impersonation entirely. An unknown name and a failed logon are
        ''' handled the same way: exit code 77777, message plus line break appended to
        ''' StandardErrorBuffer, Result set, warning logged, IsActive cleared.
        ''' </summary>
        Private Sub ImpersonateUser(ByVal Username As String)
            If Username <> "" Then
                If Server.Credentials.Contains(Username) = True Then
                    Dim Credential As VisualCron.NetworkCredentialClass = Server.Credentials.Get(Username)
                    MyClass._impersonation = New VisualCronAPI.ImpersonationClass()
                    ' The stored user name, password and domain are byte arrays, so each is
                    ' converted with ByteTextConverter.GetString before logging on.
                    MyClass._impersonation.Impersonate(ByteTextConverter.GetString(Credential.UserName), ByteTextConverter.GetString(Credential.PassWord), ByteTextConverter.GetString(Credential.Domain), True, False, False)
                    If MyClass._impersonation.IsLoggedOn = False Then
                        CurrentTask.Stats.ExitCode = 77777
                        Dim ErrorMessage As String = StringDecoder.v("SQBtAHAAZQByAHMAbwBuAGEAdABpAG8AbgAgAGYAYQBpAGwAZQBkACAAaQBuACAAdABhAHMAawAuAA==")
                        MyClass.StandardErrorBuffer.Append(ErrorMessage & StringDecoder.v("DQAKAA=="))
                        CurrentTask.Stats.Result = ErrorMessage
                        VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Warning, ErrorMessage, CurrentJob.Id, CurrentTask.Id)
                        MyClass.IsActive = False
                        Exit Sub
                    End If
                Else
                    CurrentTask.Stats.ExitCode = 77777
                    Dim ErrorMessage As String = StringDecoder.v("SQBtAHAAZQByAHMAbwBuAGEAdABpAG8AbgAgAGYAYQBpAGwAZQBkACAAaQBuACAAdABhAHMAawAuAA==")
                    MyClass.StandardErrorBuffer.Append(ErrorMessage & StringDecoder.v("DQAKAA=="))
                    CurrentTask.Stats.Result = ErrorMessage
                    VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Warning, ErrorMessage, CurrentJob.Id, CurrentTask.Id)
                    MyClass.IsActive = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Both branches copy the same exit code. A nonzero code replaces Result with the
        ''' description from ExitCodes, while zero leaves Result as it was.
        ''' </summary>
        Private Sub StoreExitCode()
            Try
                If Me._process IsNot Nothing Then
                    If MyClass.TaskProcess.Task.Execute.UseCredentials = True Then
                        MyClass.TaskProcess.Task.Stats.ExitCode = Me._process.ExitCode
                    Else
                        MyClass.TaskProcess.Task.Stats.ExitCode = Me._process.ExitCode
                    End If
                    If MyClass.TaskProcess.Task.Stats.ExitCode <> 0 Then
                        MyClass.TaskProcess.Task.Stats.Result = VisualCronAPI.ExitCodes.GetDescription(MyClass.TaskProcess.Task.Stats.ExitCode)
                    End If
                End If
            Catch ex As System.InvalidOperationException
                Exit Sub
            Catch ex As System.Exception
                ' Any other failure marks the task with 77777 and keeps the exception message in
                ' the error buffer.
                MyClass.TaskProcess.Task.Stats.ExitCode = 77777
                MyClass.TaskProcess.Task.Stats.Result = StringDecoder.v("TABCAEwAXwBGAEEASQBMAEUARAA=")
                MyClass.StandardErrorBuffer.AppendLine(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Output is captured only when UseShellExecute is False, the mode in which streams can be
        ''' redirected. StoreExitCode runs at the end either way.
        ''' </summary>
        Private Sub CollectOutput()
            If MyClass.CurrentTask.Execute.UseShellExecute = False Then
                If MyClass.CurrentTask.StoreSTDOut = True And MyClass.CurrentTask.StoreSTDErr = True Then
                    ' Polls every 100 ms with no timeout, so a reader that never finishes blocks
                    ' here. With only one Store flag set, only that reader is awaited.
                    While MyClass._outputReader.Finished = False Or MyClass._errorReader.Finished = False
                        System.Threading.Thread.Sleep(100)
                    End While
                ElseIf MyClass.CurrentTask.StoreSTDOut = True Then
                    While MyClass._outputReader.Finished = False
                        System.Threading.Thread.Sleep(100)
                    End While
                ElseIf MyClass.CurrentTask.StoreSTDErr = True Then
                    While MyClass._errorReader.Finished = False
                        System.Threading.Thread.Sleep(100)
                    End While
                End If
                If MyClass.CurrentTask.StoreSTDOut = True Then
                    Try
                        Dim Output As String = String.Empty
                        ' If _process is Nothing, Output stays empty and StandardOutput becomes
                        ' Nothing.
                        If Me._process IsNot Nothing Then Output = MyClass._outputReader.Output.ToString()
                        If Output IsNot Nothing Then
                            If Output <> String.Empty Then
                                If Server.Settings.LimitOutput = True Then
                                    ' The limit counts characters, not bytes. With LimitOutputSize
                                    ' 1000 and 2500 characters, the first 1000 are kept, and the
                                    ' UTF-8 result may exceed 1000 bytes.
                                    If Output.Length > Server.Settings.LimitOutputSize Then
                                        Output = Output.Substring(0, Server.Settings.LimitOutputSize)
                                    End If
                                End If
                                MyClass.CurrentTask.Stats.StandardOutput = System.Text.Encoding.UTF8.GetBytes(Output)
                            Else
                                MyClass.CurrentTask.Stats.StandardOutput = Nothing
                            End If
                        End If
                    Catch ex As System.Exception
                        ' A read failure marks the task with 77777 and the message. StoreExitCode
                        ' runs later and overwrites the code if the process has exited.
                        CurrentTask.Stats.ExitCode = 77777
                        CurrentTask.Stats.Result = ex.Message
                        VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Err, StringDecoder.v("RQByAHIAbwByACAAYQB0ACAARwBlAHQATwB1AHQAcAB1AHQAIAB0AG8AIABmAGkAbABlADoAIAA=") & ex.ToString(), MyClass.CurrentJob.Id, MyClass.CurrentTask.Id)
                    End Try
                Else
                    ' Clearing ensures no earlier output survives when storing is off.
                    MyClass.CurrentTask.Stats.StandardOutput = Nothing
                End If
                If MyClass.CurrentTask.StoreSTDErr = True Then
                    Try
                        Dim Output As String = String.Empty
                        ' Standard error follows the same empty, limit and failure rules as
                        ' standard output.
                        If Me._process IsNot Nothing Then Output = MyClass._errorReader.Output.ToString()
                        If Output IsNot Nothing Then
                            If Output <> String.Empty Then
                                If Server.Settings.LimitOutput = True Then
                                    If Output.Length > Server.Settings.LimitOutputSize Then
                                        Output = Output.Substring(0, Server.Settings.LimitOutputSize)
                                    End If
                                End If
                                MyClass.CurrentTask.Stats.StandardError = System.Text.Encoding.UTF8.GetBytes(Output)
                            Else
                                MyClass.CurrentTask.Stats.StandardError = Nothing
                            End If
                        End If
                    Catch ex As System.Exception
                        CurrentTask.Stats.ExitCode = 77777
                        CurrentTask.Stats.Result = ex.Message
                        VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Err, StringDecoder.v("RQByAHIAbwByACAAYQB0ACAARwBlAHQATwB1AHQAcAB1AHQAIAAoAGUAcgByAG8AcgApACAAdABvACAAZgBpAGwAZQA6ACAA") & ex.ToString(), MyClass.CurrentJob.Id, MyClass.CurrentTask.Id)
                    End Try
                Else
                    MyClass.CurrentTask.Stats.StandardError = Nothing
                End If
            End If
            ' Runs last, so a real exit code replaces a 77777 left by a capture error.
            MyClass.StoreExitCode()
        End Sub

        ''' <summary>
        ''' Does nothing without a process. Exceptions from Kill are logged as errors and not
        ''' rethrown.
        ''' </summary>
        Sub EndProcess() Implements VisualCron.IForegroundTaskProcess.EndProcess
            If Me._process IsNot Nothing Then
                Try
                    Me._process.Kill()
                Catch ex As System.Exception
                    VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Err, StringDecoder.v("RQByAHIAbwByACAAdwBoAGUAbgAgAHQAcgB5AGkAbgBnACAAdABvACAAawBpAGwAbAAgAHAAcgBvAGMAZQBzAHMALAAgAGUAcgByADoAIAA=") & ex.ToString(), MyClass.TaskProcess.Job, MyClass.TaskProcess.Task)
                End Try
            End If
        End Sub
#End Region
    End Class
End Namespace
