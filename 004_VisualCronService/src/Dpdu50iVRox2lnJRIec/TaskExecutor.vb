' Tracks a single task run. It marks the task's stats as running and can log an interactive user
' on first. It then hands execution to the connection manager, stores the captured output, and
' finally records timing, the result text and failure. State flows through
' _taskProcess.Task.Stats, which each step overwrites, and through the two StringBuilder buffers,
' which failure paths also append to. RecordExecution resets the stats before any logon work,
' SaveOutputStreams must run after output is gathered because RecordExecution clears the stored
' streams, and CompleteTask reads the ExitCode set by earlier steps to pick the result and decide
' whether to raise TaskFailed. Each failure path sets ExitCode 77777 and clears
' _taskProcess.Active.
Imports System.Text
Imports VisualCron
Imports VisualCronAPI
Imports VisualCronService

Namespace Dpdu50iVRox2lnJRIec
    Friend Class TaskExecutor

#Region "Public Fields"
        Public _retryCount As Integer = 0
        Public _taskProcess As TaskProcessClass
        ''' <summary>
        ''' Rebuilt from the current job, task and trigger result id on every RecordExecution call,
        ''' so it reflects the run in progress.
        ''' </summary>
        Public _variableReplacer As VariableReplacerClass

#End Region
#Region "Private Fields"
        ''' <summary>
        ''' Collects standard output text, which SaveOutputStreams converts to UTF-8 bytes for the
        ''' task stats.
        ''' </summary>
        Friend _outputBuffer As New StringBuilder
        ''' <summary>
        ''' Collects standard error text, including the failure messages appended by the logon,
        ''' impersonation, lock and error handlers, so those messages are stored when StoreSTDErr is
        ''' on.
        ''' </summary>
        Friend _errorBuffer As New StringBuilder
        ''' <summary>
        ''' Set only by ImpersonateCredential, where it holds the impersonation object created for
        ''' the named credential.
        ''' </summary>
        Friend _impersonation As ImpersonationClass
        ''' <summary>
        ''' Starts when the executor is constructed, so the ExecutionTime computed in CompleteTask
        ''' covers everything from construction until CompleteTask stops it, including logon waits
        ''' and the after-execution action.
        ''' </summary>
        Friend _stopwatch As Stopwatch = Stopwatch.StartNew()

#End Region

#Region "Public Functions"
        ''' <summary>
        ''' Delegates the actual run to the connection manager, passing the client connection
        ''' together with this executor's task process.
        ''' </summary>
        Friend Function RunTask(ByVal p As ClientConnectionClass) As TaskResultClass
            Return ConnectionManagement.ConnectionManager.ExecuteTask(p, _taskProcess)
        End Function

        ''' <summary>
        ''' Turns each buffer into its stored stream only when the task asks for it, and otherwise
        ''' sets that stream to Nothing. With LimitOutput on, text is cut by characters, not bytes.
        ''' With MaxOutputLength 1000 and 1500 buffered characters, the first 1000 characters are
        ''' kept, and their UTF-8 encoding can still exceed 1000 bytes if any are non-ASCII.
        ''' </summary>
        Public Sub SaveOutputStreams()
            If _taskProcess.Task.StoreSTDOut = True Then
                Dim strOut As String = _outputBuffer.ToString
                If UCOQBHitrQ5dyASMtcb.AppSettings.LimitOutput = True Then
                    If strOut.Length > UCOQBHitrQ5dyASMtcb.AppSettings.MaxOutputLength Then
                        strOut = strOut.Substring(0, UCOQBHitrQ5dyASMtcb.AppSettings.MaxOutputLength)
                    End If
                End If

                _taskProcess.Task.Stats.StandardOutput = Encoding.UTF8.GetBytes(strOut)
            Else
                _taskProcess.Task.Stats.StandardOutput = Nothing
            End If

            ' Applies the same storage and truncation rule to the error buffer, using the same
            ' MaxOutputLength setting.
            If _taskProcess.Task.StoreSTDErr = True Then
                Dim strOut As String = _errorBuffer.ToString
                If UCOQBHitrQ5dyASMtcb.AppSettings.LimitOutput = True Then
                    If strOut.Length > UCOQBHitrQ5dyASMtcb.AppSettings.MaxOutputLength Then
                        strOut = strOut.Substring(0, UCOQBHitrQ5dyASMtcb.AppSettings.MaxOutputLength)
                    End If
                End If
                _taskProcess.Task.Stats.StandardError = Encoding.UTF8.GetBytes(strOut)
            Else
                _taskProcess.Task.Stats.StandardError = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Prepares stats for a new run and must come before execution. It counts the execution,
        ''' resets ExitCode to 0 so an earlier failure code does not carry over, marks the task
        ''' Running and clears both stored streams, which is why SaveOutputStreams has to run
        ''' afterwards.
        ''' </summary>
        Public Sub RecordExecution()
            With _taskProcess.Task.Stats
                .NoExecutes += 1

                ' Built after the counter increment, from the job, task and trigger result id of
                ' this run.
                Me._variableReplacer = New VariableReplacerClass(_taskProcess.Job, _taskProcess.Task, _taskProcess.TriggerResultId)

                MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Information, YaO693PDB7G4yNbWbNT.LocalizationHelper.LookupWord(TextDecoder.Decode("TABCAEwAXwBUAEEAUwBLAFMAVABBAFIAVABFAEQA"), 65535) & TextDecoder.Decode("OgAgAA==") & _taskProcess.Task.Name, _taskProcess.Job.Id, _taskProcess.Task.Id)
                _taskProcess.Task.Stats.ExitCode = 0
                _taskProcess.Task.Stats.DateLastExecution = Now
                _taskProcess.Task.Stats.Status = TaskStatsClass.TaskStatusT.Running
                _taskProcess.Task.Stats.Result = YaO693PDB7G4yNbWbNT.LocalizationHelper.LookupWord(TextDecoder.Decode("TABCAEwAXwBSAFUATgBOAEkATgBHAA=="), 65535)
                _taskProcess.Task.Stats.StandardError = Nothing
                _taskProcess.Task.Stats.StandardOutput = Nothing
            End With

            ' TaskStarted is Shared, so handlers see starts from every executor. It fires before
            ' the logon step, so listeners may see Running for a task whose logon then fails.
            RaiseEvent TaskStarted(Me._taskProcess)

            ' Runs last so that any logon failure overwrites the Running result with its own error
            ' text and exit code.
            Me.LogonBeforeExecution()
        End Sub

        ''' <summary>
        ''' Raised separately from CompleteTask, so the caller decides when finish listeners are
        ''' notified.
        ''' </summary>
        Public Sub RaiseTaskFinished()
            RaiseEvent TaskFinished(Me._taskProcess)

        End Sub

        ''' <summary>
        ''' Finishes the run. The after-execution action goes first so that a lock or logoff failure
        ''' can still change ExitCode before it is inspected below.
        ''' </summary>
        Public Sub CompleteTask()
            Me.ApplyAfterExecutionAction()

            _stopwatch.Stop()

            With _taskProcess.Task.Stats
                ' VB's / is floating-point division, so 2500 elapsed milliseconds give 2.5
                ' seconds.
                .ExecutionTime = _stopwatch.ElapsedMilliseconds / 1000

                MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Information, YaO693PDB7G4yNbWbNT.LocalizationHelper.LookupWord(TextDecoder.Decode("TABCAEwAXwBUAEEAUwBLAEMATwBNAFAATABFAFQARQBEAA=="), 65535) & TextDecoder.Decode("OgAgAA==") & _taskProcess.Task.Name, _taskProcess.Job.Id, _taskProcess.Task.Id)
                _taskProcess.Task.Stats.DateLastExited = Now
                ' Only exit codes 0 and 77778 get a new Result here, and any other code keeps the
                ' Result text set earlier, such as a failure message.
                Select Case _taskProcess.Task.Stats.ExitCode
                    Case 0
                        _taskProcess.Task.Stats.Result = YaO693PDB7G4yNbWbNT.LocalizationHelper.LookupWord(TextDecoder.Decode("TABCAEwAXwBTAFUAQwBDAEUAUwBTAA=="), 65535)
                    Case 77778
                        _taskProcess.Task.Stats.Result = TextDecoder.Decode("UAByAG8AYwBlAHMAcwAgAHcAYQBzACAAYQBsAHIAZQBhAGQAeQAgAHIAdQBuAG4AaQBuAGcAIAAtACAAYwBvAG0AbQBhAG4AZAAgAHcAYQBzACAAbgBvAHQAIABlAHgAZQBjAHUAdABlAGQA")
                End Select
                ' Status becomes Complete whatever the exit code.
                _taskProcess.Task.Stats.Status = TaskStatsClass.TaskStatusT.Complete
            End With
            ' Any nonzero code raises TaskFailed, including 77778 and the 77777 set by failure
            ' paths.
            If _taskProcess.Task.Stats.ExitCode <> 0 Then
                RaiseEvent TaskFailed(Me._taskProcess)
            End If
        End Sub

        ''' <summary>
        ''' Impersonates the credential whose cache key is strResult. An empty key does nothing, and
        ''' so does Nothing, because VB compares Nothing as equal to an empty string. A missing key
        ''' and a logon that does not succeed are handled the same way: exit code 77777, the message
        ''' in the error buffer and Result, an error log entry, and the task process marked
        ''' inactive.
        ''' </summary>
        Friend Sub ImpersonateCredential(ByVal strResult As String)

            If strResult = "" Then
                Exit Sub
            End If

            If yxe4xfOVdbkKbSkgbBN.CredentialCache.Credentials.ContainsKey(strResult) = True Then
                Dim NetCred As NetworkCredentialClass = yxe4xfOVdbkKbSkgbBN.CredentialCache.Credentials(strResult)

                Me._impersonation = New ImpersonationClass

                ' User name, password and domain are kept encrypted in the cache and are decrypted
                ' just before being passed to Impersonate.
                Me._impersonation.Impersonate(Security.Encryption.TripleDesCipher.DecryptToString(NetCred.UserName), Security.Encryption.TripleDesCipher.DecryptToString(NetCred.PassWord), Security.Encryption.TripleDesCipher.DecryptToString(NetCred.Domain), True, False, False)

                If Me._impersonation.IsLoggedOn = False Then
                    _taskProcess.Task.Stats.ExitCode = 77777
                    Dim strError As String = TextDecoder.Decode("SQBtAHAAZQByAHMAbwBuAGEAdABpAG8AbgAgAGYAYQBpAGwAZQBkACAAaQBuACAAdABhAHMAawA6ACAA") & _taskProcess.Task.Name
                    _errorBuffer.Append(strError & TextDecoder.Decode("DQAKAA=="))
                    _taskProcess.Task.Stats.Result = strError
                    MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Error, strError, _taskProcess.Job.Id, _taskProcess.Task.Id)

                    _taskProcess.Active = False
                End If
            Else
                _taskProcess.Task.Stats.ExitCode = 77777
                Dim strError As String = TextDecoder.Decode("SQBtAHAAZQByAHMAbwBuAGEAdABpAG8AbgAgAGYAYQBpAGwAZQBkACAAaQBuACAAdABhAHMAawA6ACAA") & _taskProcess.Task.Name
                _errorBuffer.Append(strError & TextDecoder.Decode("DQAKAA=="))
                _taskProcess.Task.Stats.Result = strError
                MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Error, strError, _taskProcess.Job.Id, _taskProcess.Task.Id)

                _taskProcess.Active = False
            End If

        End Sub

        ''' <summary>
        ''' Logs an interactive user on before running, but only when the execution type is
        ''' InteractiveLogon and BeforeExecutionLogon is set. A missing credential or any exception
        ''' fails the task the same way as a failed impersonation and returns early.
        ''' </summary>
        Private Sub LogonBeforeExecution()

            If _taskProcess.Task.ExecutionContext.ExecutionType <> ExecutionContextClass.ExecutionT.InteractiveLogon Then
                Exit Sub
            End If

            If _taskProcess.Task.ExecutionContext.BeforeExecutionLogon = False Then 'Should we log on?
                Exit Sub
            End If

            Dim aUserCred As NetworkCredentialClass = yxe4xfOVdbkKbSkgbBN.CredentialCache.GetCredential(_taskProcess.Task.ExecutionContext.BeforeExecutionLogonCredential)

            If aUserCred IsNot Nothing Then
                Dim objInter As New InteractiveLogonComponent.CInteractiveLogonComponent()

                Dim i As Integer = 0
                Dim strUser As String = Security.Encryption.TripleDesCipher.DecryptToString(aUserCred.UserName)
                Try
                    ' The lock variant is not followed by a user-state wait; only the
                    ' LoginIfNeeded path polls.
                    If _taskProcess.Task.ExecutionContext.AfterUnlockLock Then
                        objInter.LoginAndLock(strUser, Security.Encryption.TripleDesCipher.DecryptToString(aUserCred.PassWord))
                    Else
                        objInter.LoginIfNeeded(strUser, Security.Encryption.TripleDesCipher.DecryptToString(aUserCred.PassWord))

                        ' Polls once a second, and i is checked after incrementing, so the loop
                        ' gives up after the 30th sleep, about 30 seconds. It then logs an error
                        ' and carries on rather than failing the task.
                        Do While objInter.QueryUserState(strUser) <> InteractiveLogonComponent.CInteractiveLogonComponent.EUSerState.LoggedIn
                            System.Threading.Thread.Sleep(1000)
                            i += 1
                            If UCOQBHitrQ5dyASMtcb.AppSettings.DebugLogging = True Then
                                MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Debug, TextDecoder.Decode("VQBzAGUAcgAgAGMAbwB1AGwAZAAgAG4AbwB0ACAAYgBlACAAbABvAGcAZwBlAGQAIABpAG4AIAB3AGgAZQBuACAAcABlAHIAZgBvAHIAbQBpAG4AZwAgAGQAZQBzAGsAdABvAHAAIAB1AG4AbABvAGMAawAgACgA") & i.ToString & TextDecoder.Decode("KQA6ACAA") & strUser, _taskProcess)
                            End If
                            If i = 30 Then
                                MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Error, TextDecoder.Decode("VQBzAGUAcgAgAGMAbwB1AGwAZAAgAG4AbwB0ACAAYgBlACAAbABvAGcAZwBlAGQAIABpAG4AIAB3AGgAZQBuACAAcABlAHIAZgBvAHIAbQBpAG4AZwAgAGQAZQBzAGsAdABvAHAAIAB1AG4AbABvAGMAawA6ACAA") & strUser, _taskProcess)
                                Exit Do
                            End If
                        Loop
                        If UCOQBHitrQ5dyASMtcb.AppSettings.DebugLogging = True Then
                            MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Debug, TextDecoder.Decode("VQBzAGUAcgAgAGwAbwBnAGcAZQBkACAAaQBuADoAIAA=") & strUser, _taskProcess)
                        End If
                    End If

                    ' Reset so the client wait below gets its own full 30 tries, even after the
                    ' login poll has used some of them.
                    i = 0
                    ' Waits until the connection manager finds a client for this execution
                    ' context, with the same one-second, 30-try limit. A timeout is logged but
                    ' execution continues.
                    Do While ConnectionManagement.ConnectionManager.FindClientForContext(_taskProcess.Task.ExecutionContext) Is Nothing
                        System.Threading.Thread.Sleep(1000)
                        i += 1
                        If UCOQBHitrQ5dyASMtcb.AppSettings.DebugLogging = True Then
                            MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Debug, TextDecoder.Decode("VAByAGEAeQAgAGMAbABpAGUAbgB0ACAAYwBvAHUAbABkACAAbgBvAHQAIABiAGUAIABjAG8AbgBuAGUAYwB0AGUAZAAgAGYAbwByACAAVABhAHMAawAgAGUAeABlAGMAdQB0AGkAbwBuACAAKAA=") & i.ToString & TextDecoder.Decode("KQAuAA=="), _taskProcess)
                        End If
                        If i = 30 Then
                            MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Error, TextDecoder.Decode("VAByAGEAeQAgAGMAbABpAGUAbgB0ACAAYwBvAHUAbABkACAAbgBvAHQAIABiAGUAIABjAG8AbgBuAGUAYwB0AGUAZAAgAGYAbwByACAAVABhAHMAawAgAGUAeABlAGMAdQB0AGkAbwBuAC4A"), _taskProcess)
                            Exit Do
                        End If
                    Loop
                    ' Written after the loop whether it ended by finding a client or by timing
                    ' out.
                    If UCOQBHitrQ5dyASMtcb.AppSettings.DebugLogging = True Then
                        MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Debug, TextDecoder.Decode("VAByAGEAeQAgAEMAbABpAGUAbgB0ACAAYQB2AGEAaQBsAGEAYgBsAGUAIABmAG8AcgAgAGUAeABlAGMAdQB0AGkAbwBuAC4A"), _taskProcess)
                    End If

                Catch ex As Exception
                    Me._taskProcess.Task.Stats.ExitCode = 77777
                    Dim strError As String = TextDecoder.Decode("RABlAHMAawB0AG8AcAAgAFUAbgBsAG8AYwBrAC8ATABvAGcAbwBuACAAZgBhAGkAbABlAGQAIABpAG4AIAB0AGEAcwBrADoAIAA=") & Me._taskProcess.Task.Name & TextDecoder.Decode("LAAgAHIAZQBhAHMAbwBuADoAIAA=") & ex.Message
                    Me._errorBuffer.Append(strError & TextDecoder.Decode("DQAKAA=="))
                    Me._taskProcess.Task.Stats.Result = strError
                    MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Error, strError, Me._taskProcess.Job.Id, Me._taskProcess.Task.Id)
                    Me._taskProcess.Active = False
                    Exit Sub
                End Try
            Else
                _taskProcess.Task.Stats.ExitCode = 77777
                Dim strError As String = TextDecoder.Decode("QwBvAHUAbABkACAAbgBvAHQAIABmAGkAbgBkACAAQwByAGUAZABlAG4AdABpAGEAbAAgAGYAbwByACAAVQBuAGwAbwBjAGsAIABpAG4AIAB0AGEAcwBrADoAIAA=") & _taskProcess.Task.Name
                _errorBuffer.Append(strError & TextDecoder.Decode("DQAKAA=="))
                _taskProcess.Task.Stats.Result = strError
                MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Error, strError, _taskProcess.Job.Id, _taskProcess.Task.Id)
                _taskProcess.Active = False
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Runs only for InteractiveLogon, locking or logging off the current user as configured,
        ''' and does nothing for any other action value. A failure sets exit code 77777 and marks
        ''' the process inactive but does not exit early, so CompleteTask still records timing and
        ''' raises TaskFailed.
        ''' </summary>
        Private Sub ApplyAfterExecutionAction()
            If _taskProcess.Task.ExecutionContext.ExecutionType <> ExecutionContextClass.ExecutionT.InteractiveLogon Then
                Exit Sub
            End If

            Select Case Me._taskProcess.Task.ExecutionContext.AfterExecutionAction
                Case ExecutionContextClass.AfterExecutionActionT.Lock 'Lock
                    Dim oInter As New InteractiveLogonComponent.CInteractiveLogonComponent
                    Try
                        oInter.LockCurrentUser()
                    Catch ex As Exception
                        Me._taskProcess.Task.Stats.ExitCode = 77777
                        Dim strError As String = TextDecoder.Decode("RABlAHMAawB0AG8AcAAgAFUAbgBsAG8AYwBrAC8ATABvAGcAbwBuACAAZgBhAGkAbABlAGQAIABpAG4AIAB0AGEAcwBrADoAIAA=") & Me._taskProcess.Task.Name & TextDecoder.Decode("LAAgAHIAZQBhAHMAbwBuADoAIAA=") & ex.Message
                        Me._errorBuffer.Append(strError & TextDecoder.Decode("DQAKAA=="))
                        Me._taskProcess.Task.Stats.Result = strError
                        MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Error, strError, Me._taskProcess.Job.Id, Me._taskProcess.Task.Id)
                        Me._taskProcess.Active = False
                    End Try
                Case ExecutionContextClass.AfterExecutionActionT.Logoff 'Logoff
                    Dim objInter As New InteractiveLogonComponent.CInteractiveLogonComponent
                    Try
                        objInter.LogoffCurrentUser()
                    Catch ex As Exception
                        Me._taskProcess.Task.Stats.ExitCode = 77777
                        Dim strError As String = TextDecoder.Decode("RABlAHMAawB0AG8AcAAgAFUAbgBsAG8AYwBrAC8ATABvAGcAbwBuACAAZgBhAGkAbABlAGQAIABpAG4AIAB0AGEAcwBrADoAIAA=") & Me._taskProcess.Task.Name & TextDecoder.Decode("LAAgAHIAZQBhAHMAbwBuADoAIAA=") & ex.Message
                        Me._errorBuffer.Append(strError & TextDecoder.Decode("DQAKAA=="))
                        Me._taskProcess.Task.Stats.Result = strError
                        MZyd9nPSDu3TXUpx2a5.EventLogger.Write(False, LogClass.EventT.Error, strError, Me._taskProcess.Job.Id, Me._taskProcess.Task.Id)
                        Me._taskProcess.Active = False
                    End Try
            End Select

        End Sub

        ''' <summary>
        ''' Acts only when the task's OnError setting reports true for JobFinished; otherwise the
        ''' exception is not recorded here. When it acts, it marks the process inactive, records
        ''' JobFinished on the result and sets exit code 77777. It also writes the message to the
        ''' error buffer, Result and the task log.
        ''' </summary>
        Friend Sub HandleTaskError(ByVal ex As Exception)
            If Me._taskProcess.Task.OnError.RaiseError(OnTaskErrorClass.ErrorT.JobFinished) = True Then
                Me._taskProcess.Active = False
                Dim strError As String = TextDecoder.Decode("VQBuAGgAYQBuAGQAbABlAGQAIABlAHgAYwBlAHAAdABpAG8AbgAgAGkAbgAgAFQAYQBzAGsAOgAgAA==") & ex.Message
                _errorBuffer.AppendLine(strError)
                Me._taskProcess.TPCResult.Exception = OnTaskErrorClass.ErrorT.JobFinished
                Me._taskProcess.Task.Stats.ExitCode = 77777
                Me._taskProcess.Task.Stats.Result = strError
                MZyd9nPSDu3TXUpx2a5.EventLogger.WriteTask(False, LogClass.EventT.Error, strError, Me._taskProcess)
            End If
        End Sub

#End Region

#Region "Events"
        ''' <summary>
        ''' One delegate type per event, each receiving the task process the event concerns.
        ''' </summary>
        Public Delegate Sub TaskStartedHandler(ByVal oTaskProcess As TaskProcessClass)
        Public Delegate Sub TaskFinishedHandler(ByVal oTaskProcess As TaskProcessClass)
        Public Delegate Sub TaskFailedHandler(ByVal oTaskProcess As TaskProcessClass)

        ''' <summary>
        ''' Shared events, so a handler registered once receives notifications from all executors
        ''' and stays attached until removed.
        ''' </summary>
        Public Shared Event TaskStarted As TaskStartedHandler
        Public Shared Event TaskFinished As TaskFinishedHandler
        Public Shared Event TaskFailed As TaskFailedHandler

#End Region

    End Class
End Namespace
