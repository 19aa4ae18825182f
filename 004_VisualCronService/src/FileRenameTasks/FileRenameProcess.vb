' Performs a task's file rename and watches its timeout. FileRename expands the old and new paths
' through the variable replacer, moves the file under the task's credential and records both paths
' in the output buffer. MoveFilesByPattern moves each listed file to one target path, applying the
' task's exist action when that target is already there, and returns each moved source with its
' final path. TimeOut compares the stopwatch with the TimeSpan field and shuts the timer down
' through EndProcess.
Imports VisualCron

Namespace FileRenameTasks
Partial Friend Class FileRenameProcess

    ''' <summary>
    ''' Impersonation starts before the paths are expanded, so the move runs as the task credential.
    ''' It is undone after the Try block whether the move succeeded or the error went to
    ''' HandleTaskError.
    ''' </summary>
    Private Sub FileRename()
        Try
            ImpersonateCredential(_taskProcess.Task.FileRename.Credential)
            Dim Command As String = _variableReplacer.SetVar(_taskProcess.Task.FileRename.OldPath, False)
            Dim NewCommand As String = _variableReplacer.SetVar(_taskProcess.Task.FileRename.NewPath, False)
            IO.File.Move(Command, NewCommand)
            _outputBuffer.AppendLine(Command & TextDecoder.ep("IAA+ACAA") & NewCommand)
        Catch ex As Exception
            HandleTaskError(ex)
        End Try
        If Not _impersonation Is Nothing Then
            _impersonation.UndoImpersonation()
            _impersonation = Nothing
        End If
    End Sub
    ''' <summary>
    ''' A failure on one file is logged and the loop moves on. Files that are skipped or that fail
    ''' do not appear in the returned dictionary.
    ''' </summary>
    Public Function MoveFilesByPattern(FilesAndFolders As List(Of String), NewPath As String, CreateFolder As Boolean) As Dictionary(Of String, String)
        Dim Results As New Dictionary(Of String, String)
        For Each File As String In FilesAndFolders
            Try
                If CreateFolder Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(NewPath))
                End If
                If Not jXMcy7PsC2ZfOS69Cem.VFlGcIPmkwTSIssAWkM.ve(NewPath) Then
                    If IO.File.Exists(NewPath) Then
                        Select Case _taskProcess.Task.FileRename.ExistAction
                            Case EnumClass.ExistActionT.Overwrite
                                ' The existing target is deleted first because the two-argument
                                ' File.Move fails when the destination already exists.
                                IO.File.Delete(NewPath)
                                IO.File.Move(File, NewPath)
                                Results.Add(File, NewPath)
                            Case EnumClass.ExistActionT.DoNotOverwrite
                                Diagnostics2.EventLogger.Yk7oErSLD(False, LogClass.EventT.Warning, TextDecoder.ep("RgBpAGwAZQAgAHcAYQBzACAAbgBvAHQAIAByAGUAbgBhAG0AZQBkACAAYgBlAGMAYQB1AHMAZQAgAGkAdAAgAGQAaQBkACAAYQBsAHIAZQBhAGQAeQAgAGUAeABpAHMAdAAuAA=="), _taskProcess)
                            Case EnumClass.ExistActionT.Rename
                                ' Numbering starts at 2 and rises until a free name is found. For
                                ' example, with C:\out\report.txt and report2.txt both taken, the
                                ' file goes to C:\out\report3.txt. With no extension, the number
                                ' is added to the end of the full path.
                                Dim i As Integer = 2
                                Dim Extension As String = System.IO.Path.GetExtension(NewPath)
                                Dim BasePath As String = NewPath.Substring(0, NewPath.Length - Extension.Length)
                                Dim NewReplacedPath As String = BasePath & i.ToString() & Extension
                                Do While IO.File.Exists(NewReplacedPath)
                                    i += 1
                                    NewReplacedPath = BasePath & i.ToString() & Extension
                                Loop
                                IO.File.Move(File, NewReplacedPath)
                                Results.Add(File, NewReplacedPath)
                        End Select
                    Else
                        IO.File.Move(File, NewPath)
                        Results.Add(File, NewPath)
                    End If
                Else
                    Dim Path As String = System.IO.Path.GetDirectoryName(File)
                    Dim Files As String() = System.IO.Directory.GetFiles(Path, NewPath, System.IO.SearchOption.TopDirectoryOnly)
                End If
            Catch ex As Exception
                Diagnostics2.EventLogger.Yk7oErSLD(False, LogClass.EventT.Warning, TextDecoder.ep("") & File & TextDecoder.ep("IABmAGEAaQBsAGUAZAAuACAARQByAHIAbwByADoAIAA=") & ex.Message, _taskProcess)
            End Try
        Next
        Return Results
    End Function
    Public Sub EndProcess() Implements ITaskProcess.EndProcess
        If Not Timer Is Nothing Then
            Timer.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The signature matches TimerCallback. A task already marked inactive is treated as aborted,
    ''' so the timer is stopped and the event is logged with no timeout handling.
    ''' </summary>
    Public Sub TimeOut(ByVal o As Object) Implements ITaskProcess.TimeOut
        If Not _taskProcess.Active Then
            EndProcess()
            Diagnostics2.EventLogger.voMIs5qLV(False, LogClass.EventT.Error, TextDecoder.ep("VABhAHMAawAgAHAAcgBvAGMAZQBzAHMAIAB3AGEAcwAgAGEAYgBvAHIAdABlAGQAIABiAHkAIAB1AHMAZQByAC4A"), _taskProcess.Job.Id, _taskProcess.Task.Id)
            Return
        End If
        ' This fires only when the timeout is enabled and the elapsed time reaches TimeSpan, for
        ' example a 30 s limit with 30.2 s elapsed. RaiseError decides whether the timeout result
        ' and exit code are recorded; the task is deactivated and the timer stopped in either
        ' case.
        If _taskProcess.Task.TimeOut.Use AndAlso _stopwatch.Elapsed >= TimeSpan Then
            If _taskProcess.Task.OnError.RaiseError(OnTaskErrorClass.ErrorT.TimeOut) Then
                _taskProcess.TPCResult.Exception = OnTaskErrorClass.ErrorT.TimeOut
                _taskProcess.Task.Stats.ExitCode = 77777
                _taskProcess.Task.Stats.Result = TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA==")
            End If
            _taskProcess.Active = False
            EndProcess()
            Diagnostics2.EventLogger.voMIs5qLV(False, LogClass.EventT.Error, TextDecoder.ep("VABhAHMAawAgAGQAaQBkACAAdABpAG0AZQBvAHUAdAAuAA=="), _taskProcess.Job.Id, _taskProcess.Task.Id)
        End If
    End Sub
End Class
End Namespace
