Imports App.ProcessCapture

Namespace TaskRunner
    Partial Class ProcessTaskRunner

        ''' <summary>
        ''' Runs the task's command: as the task's credential when it asks for one, reading standard
        ''' output and error while it runs (unless it uses shell execute), then waits for it to end
        ''' and collects output and exit code.
        ''' </summary>
        Private Sub TicbPdURM()
            MyClass.CurrentJob = MyClass.TaskProcess.Job
            MyClass.CurrentTask = MyClass.TaskProcess.Task
            Dim exec As VisualCron.TaskExecuteClass = MyClass.CurrentTask.Execute

            If exec.UseCredentials = True Then MyClass.ImpersonateUser(exec.Credential)
            If MyClass.IsActive = False Then Exit Sub

            Dim psi As New ProcessStartInfo(exec.CmdLine, exec.Arguments)
            psi.UseShellExecute = exec.UseShellExecute
            If exec.WorkingDirectory IsNot Nothing Then psi.WorkingDirectory = exec.WorkingDirectory
            If exec.UseShellExecute = False Then
                psi.RedirectStandardOutput = True
                psi.RedirectStandardError = True
                psi.StandardOutputEncoding = System.Text.Encoding.GetEncoding(MyClass.CurrentTask.CodePage)
                psi.StandardErrorEncoding = psi.StandardOutputEncoding
            End If

            Try
                Me._process = Process.Start(psi)
                If exec.UseShellExecute = False Then
                    Me._outputReader = New ProcessRunner With {.RunningProcess = Me._process, .ActiveStream = ProcessRunner.OutputStream.Stdout}
                    Me._errorReader = New ProcessRunner With {.RunningProcess = Me._process, .ActiveStream = ProcessRunner.OutputStream.Stderr}
                    Dim outThread As New System.Threading.Thread(AddressOf Me._outputReader.ReadOutput)
                    Dim errThread As New System.Threading.Thread(AddressOf Me._errorReader.ReadOutput)
                    outThread.Start()
                    errThread.Start()
                End If
                Me._process.WaitForExit()
            Catch ex As System.Exception
                MyClass.CurrentTask.Stats.ExitCode = 77777
                MyClass.CurrentTask.Stats.Result = ex.Message
                MyClass.StandardErrorBuffer.AppendLine(ex.Message)
                VisualCronAPI.LogAPI.Log(VisualCronAPI.LogAPI.LogEventType.Err, ex.Message, MyClass.CurrentJob.Id, MyClass.CurrentTask.Id)
                Exit Sub
            Finally
                If MyClass._impersonation IsNot Nothing Then MyClass._impersonation.UndoImpersonation()
            End Try

            MyClass.CollectOutput()
        End Sub
    End Class
End Namespace
