' Reads either standard output or standard error of a running process into Output, then sets
' Finished. The caller sets RunningProcess, whose chosen stream must be redirected, and
' ActiveStream before calling ReadOutput, then reads Output once Finished is True.
Imports System.Text
Imports VisualCronAPI

Namespace App.ProcessCapture
    Friend Class ProcessRunner
        Public Output As New StringBuilder
        Public Finished As Boolean
        Public RunningProcess As Process
        Public ActiveStream As OutputStream = OutputStream.Stdout

        Public Sub ReadOutput()
            If Me.RunningProcess Is Nothing = False Then
                Try
                    Select Case Me.ActiveStream
                        Case OutputStream.Stdout

                            ' Peek returns -1 after the stream ends, and ReadToEnd blocks until
                            ' then, so this loop usually runs once.
                            While Me.RunningProcess.StandardOutput.Peek >= 0
                                Me.Output.Append(Me.RunningProcess.StandardOutput.ReadToEnd)

                                Threading.Thread.Sleep(5)
                            End While

                            Me.RunningProcess.StandardOutput.Close()

                        Case OutputStream.Stderr

                            While Me.RunningProcess.StandardError.Peek >= 0
                                Me.Output.Append(Me.RunningProcess.StandardError.ReadToEnd)

                                Threading.Thread.Sleep(5)
                            End While

                            Me.RunningProcess.StandardError.Close()
                    End Select

                Catch ex As Exception
                    ' Read errors are logged at debug level and swallowed, and Output keeps
                    ' whatever text was already captured.
                    LogAPI.WriteLogEntry(LogAPI.LogEventType.Debug, StringDecoder.v("QQBuACAAZQByAHIAbwByACAAbwBjAGMAdQByAGUAZAAgAGkAbgAgAHQAaABlACAATwB1AHQAcAB1AHQAUgBlAGEAZABlAHIAOgAgAA==") & ex.Message)
                End Try
            End If
            ' Set on every path, including a missing process or a caught error.
            Me.Finished = True
        End Sub

        Public Enum OutputStream As Integer
            Stdout = 0
            Stderr = 1
        End Enum
    End Class
End Namespace
