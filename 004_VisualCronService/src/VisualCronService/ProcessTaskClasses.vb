' Holds the task classes that JobProcessClass.Run chooses by job type. Each derives from
' TaskFoundationClass, does its work in Run on the job's thread and leaves Result and Output for
' the caller, and each also has EndProcess, TimeOut and Dispose. The execute task starts a
' program, reads its redirected output on two threads and can end it by a one-shot timer after
' KillAfterX. The HTTP task sends one request and reads its answer, the kill task ends processes
' by name, and the send-keys task brings a window forward and types into it.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO.Compression
Imports System.Data.OleDb
Imports System.Data.Odbc

#End Region

Namespace VisualCronService
Partial Public Class ProcessTaskExecuteClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private ExecuteProcess As System.Diagnostics.Process
    ''' <summary>
    ''' Set only with UseKillAfterX; Dispose stops any further TimeOut callback.
    ''' </summary>
    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private Disposed As Boolean

#End Region

#Region "Methods"

    Public Sub New(ByVal j As Job)
        CurrentJob = j
    End Sub

    ''' <summary>
    ''' Starts CmdLine with its Arguments (in WorkingDirectory when UseWorkingDirectory, hidden when
    ''' RunHidden, at Priority; under the job's credentials when UseCredentials), waits for it and keeps
    ''' its exit code in Result. KillAfterX ends it after its time. With RedirectOutput its standard
    ''' output and error go to OutputFile, appended when AppendToFile.
    ''' </summary>
    Public Overrides Sub Run()
        Dim j As Job = CurrentJob
        ' CmdLine is the program and Arguments its whole argument line as one string.
        Dim psi As New ProcessStartInfo(j.CmdLine, j.Arguments)
        ' Redirection below needs UseShellExecute False; with it True and RedirectOutput set,
        ' Process.Start throws.
        psi.UseShellExecute = j.UseShellExecute
        If j.UseWorkingDirectory Then
            psi.WorkingDirectory = j.WorkingDirectory
        End If
        If j.RunHidden Then
            psi.CreateNoWindow = True
            ' CreateNoWindow takes effect only without the shell, WindowStyle with it, so both are
            ' set.
            psi.WindowStyle = ProcessWindowStyle.Hidden
        End If
        psi.RedirectStandardOutput = j.RedirectOutput
        psi.RedirectStandardError = j.RedirectOutput
        Dim impersonation As VisualCronAPI.ImpersonationClass = Nothing
        If j.UseCredentials Then
            ' Windows: LogonUser as the job's user (its profile loaded when LogonType is WithProfile).
            impersonation = New VisualCronAPI.ImpersonationClass
            impersonation.Impersonate(ByteText(j.UserName), ByteText(j.PassWord), j.Domain, True, j.LogonType = JobAPI.LogonTypes.WithProfile, False)
        End If
        ' Started before the process, so the logged time includes starting it.
        stpWatch = Stopwatch.StartNew
        Try
            ExecuteProcess = Process.Start(psi)
        Finally
            ' In Finally, so the job thread drops the job user's identity even when Start throws.
            If impersonation IsNot Nothing Then
                impersonation.UndoImpersonation()
            End If
        End Try
        LogAPI.Log(LogAPI.EventType.Info, "Started process: " & j.CmdLine & " " & j.Arguments, j.Id)
        Try
            ' Setting PriorityClass throws when the process has already ended or access is denied;
            ' that is logged and the run goes on.
            ExecuteProcess.PriorityClass = j.Priority
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Could not set priority " & j.Priority.ToString & ": " & ex.Message, j.Id)
        End Try
        Dim readers As New List(Of Thread)
        Dim stdOut As New OutPutReaderClass With {.CurrentProcess = ExecuteProcess, .sbOutput = New System.Text.StringBuilder, .OutputType = OutPutReaderClass.OutputT.OutputStandard}
        Dim stdErr As New OutPutReaderClass With {.CurrentProcess = ExecuteProcess, .sbOutput = New System.Text.StringBuilder, .OutputType = OutPutReaderClass.OutputT.OutputError}
        If j.RedirectOutput Then
            ' Standard output and error are read on separate threads: read one after the other, a
            ' child filling the unread pipe would block, and WaitForExit would never return.
            readers.Add(New Thread(AddressOf stdOut.ReadStream))
            readers.Add(New Thread(AddressOf stdErr.ReadStream))
            readers.ForEach(Sub(t) t.Start())
        End If
        If j.UseKillAfterX Then
            ' Example: KillAfterX 90 with Minute gives 1 h 30 min; any value but Second and Hour
            ' counts as minutes.
            Select Case j.KillAfterXTimeType
                Case JobAPI.TimeTypes.Second
                    _timeout = TimeSpan.FromSeconds(j.KillAfterX)
                Case JobAPI.TimeTypes.Hour
                    _timeout = TimeSpan.FromHours(j.KillAfterX)
                Case Else
                    _timeout = TimeSpan.FromMinutes(j.KillAfterX)
            End Select
            TimeOutCallBack = AddressOf TimeOut
            ' One shot: due after _timeout with an infinite period, so TimeOut runs once at most.
            TaskTimer = New System.Threading.Timer(TimeOutCallBack, Nothing, _timeout, System.Threading.Timeout.InfiniteTimeSpan)
        End If
        ' Waits without a limit; only the timer, when set, ends the process early.
        ExecuteProcess.WaitForExit()
        stpWatch.Stop()
        ' Joined after the exit, so both buffers hold all the output before it is read.
        readers.ForEach(Sub(t) t.Join())
        If j.RedirectOutput Then
            ' Error text follows all of standard output; the two are not merged by time.
            Output = stdOut.sbOutput.ToString & stdErr.sbOutput.ToString
            If j.OutputFile <> "" Then
                If j.AppendToFile Then
                    ' AppendAllText creates the file when it is missing; WriteAllText below
                    ' replaces what was there.
                    IO.File.AppendAllText(j.OutputFile, Output)
                Else
                    IO.File.WriteAllText(j.OutputFile, Output)
                End If
            End If
        End If
        Result = ExecuteProcess.ExitCode
        LogAPI.Log(LogAPI.EventType.Info, "Process " & j.CmdLine & " exited with code " & Result.ToString & " after " & stpWatch.Elapsed.TotalSeconds.ToString & " s", j.Id)
    End Sub

    ''' <summary>
    ''' Ends the process by the job's KillAfterXKillType: killed, or asked to close its main window.
    ''' </summary>
    Public Sub EndProcess() Implements ITaskProcess.EndProcess
        ' Nothing before Run started it; HasExited keeps a finished process from being killed,
        ' where Kill would throw.
        If ExecuteProcess Is Nothing OrElse ExecuteProcess.HasExited Then
            Return
        End If
        If CurrentJob.KillAfterXKillType = JobAPI.KillTypes.CloseMainWindow Then
            ' CloseMainWindow only asks the main window to close; a process without a window, or
            ' one that ignores the request, keeps running and WaitForExit keeps waiting.
            ExecuteProcess.CloseMainWindow()
        Else
            ExecuteProcess.Kill()
        End If
    End Sub

    ''' <summary>
    ''' Called on a thread-pool thread while Run is blocked in WaitForExit.
    ''' </summary>
    Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
        LogAPI.Log(LogAPI.EventType.Info, "Process " & CurrentJob.CmdLine & " ran longer than " & _timeout.ToString & ", ending it (" & CurrentJob.KillAfterXKillType.ToString & ")", CurrentJob.Id)
        EndProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If TaskTimer IsNot Nothing Then
            TaskTimer.Dispose()
        End If
        If ExecuteProcess IsNot Nothing Then
            ExecuteProcess.Dispose()
        End If
        Disposed = True
    End Sub

#End Region

End Class
Partial Public Class ProcessTaskHTTPClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Dim WebReq As System.Net.HttpWebRequest
    Private Disposed As Boolean

#End Region

#Region "Methods"

    Public Sub New(ByVal j As Job)
        CurrentJob = j
    End Sub

    ''' <summary>
    ''' Sends HTTPMethod to HTTPURL (a GET carries HTTPParameters in the query, other methods as a form
    ''' body) within HTTPTimeOut seconds, with the network credential named HTTPNetworkCredential. The
    ''' status code goes to Result and the answer to Output; both are logged.
    ''' </summary>
    Public Overrides Sub Run()
        Dim j As Job = CurrentJob
        ' An empty method means GET; "post" becomes POST.
        Dim method As String = If(j.HTTPMethod = "", "GET", j.HTTPMethod.ToUpper)
        Dim url As String = j.HTTPURL
        If method = "GET" AndAlso j.HTTPParameters <> "" Then
            ' Example: the path /a with p=1 gives /a?p=1, and /a?x=2 gives /a?x=2&p=1; the
            ' parameters are appended as they are, not encoded.
            url = url & If(url.Contains("?"), "&", "?") & j.HTTPParameters
        End If
        WebReq = CType(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
        WebReq.Method = method
        ' Zero or less keeps the request's default timeout; HTTPTimeOut 30 gives 30000 ms.
        If j.HTTPTimeOut > 0 Then
            _timeout = TimeSpan.FromSeconds(j.HTTPTimeOut)
            WebReq.Timeout = CInt(_timeout.TotalMilliseconds)
        End If
        If j.HTTPNetworkCredential <> "" Then
            ' An unknown name is logged and the request is sent without credentials.
            If SettingsAPI.NetworkCredentials.ContainsKey(j.HTTPNetworkCredential) Then
                Dim c As NetworkCredentialClass = SettingsAPI.NetworkCredentials(j.HTTPNetworkCredential)
                WebReq.Credentials = New System.Net.NetworkCredential(ByteText(c.UserName), ByteText(c.PassWord), ByteText(c.Domain))
            Else
                LogAPI.Log(LogAPI.EventType.Err, "Network credential not found: " & j.HTTPNetworkCredential, j.Id)
            End If
        End If
        stpWatch = Stopwatch.StartNew
        ' A body only for methods other than GET that have parameters; it is written before
        ' GetResponse sends the request.
        If method <> "GET" AndAlso j.HTTPParameters <> "" Then
            ' UTF-8 bytes sent as a form body, so the parameters are expected as name=value pairs
            ' joined by &.
            Dim body As Byte() = System.Text.Encoding.UTF8.GetBytes(j.HTTPParameters)
            WebReq.ContentType = "application/x-www-form-urlencoded"
            Using s As IO.Stream = WebReq.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Dim response As System.Net.HttpWebResponse
        Try
            response = CType(WebReq.GetResponse(), System.Net.HttpWebResponse)
        Catch ex As System.Net.WebException When ex.Response IsNot Nothing
            ' An error status such as 404 raises a WebException that carries a response; that
            ' response is used as the answer, so Result still gets the status. A timeout or a
            ' network failure has no response and goes on to JobProcessClass.Run.
            response = CType(ex.Response, System.Net.HttpWebResponse)
        End Try
        Using response
            ' The numeric HTTP status, such as 200.
            Result = CInt(response.StatusCode)
            ' StreamReader reads the body as UTF-8 unless a byte order mark says otherwise,
            ' whatever charset the server names.
            Using r As New IO.StreamReader(response.GetResponseStream())
                Output = r.ReadToEnd()
            End Using
        End Using
        stpWatch.Stop()
        ' The whole answer goes into the log line.
        LogAPI.Log(LogAPI.EventType.Info, "HTTP " & method & " " & url & " answered " & Result.ToString & ": " & Output, j.Id)
    End Sub

    Public Sub EndProcess() Implements ITaskProcess.EndProcess
        If WebReq IsNot Nothing Then
            ' Abort makes a pending request throw a WebException without a response, which reaches
            ' JobProcessClass.Run as an error.
            WebReq.Abort()
        End If
    End Sub

    Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
        EndProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region

End Class
Partial Public Class ProcessTaskKillClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private Disposed As Boolean

#End Region

#Region "Methods"

    Public Sub New(ByVal j As Job)
        CurrentJob = j
    End Sub

    ''' <summary>
    ''' Ends every process named ProcessToKill (the name compared with or without case, as
    ''' ProcessToKillCaseSensitive says) by KillType: killed, or asked to close its main window.
    ''' Result is the number of processes ended.
    ''' </summary>
    Public Overrides Sub Run()
        Dim j As Job = CurrentJob
        ' ProcessName carries no .exe; with OrdinalIgnoreCase, Notepad matches notepad, with
        ' Ordinal only exactly.
        Dim comparison As StringComparison = If(j.ProcessToKillCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        stpWatch = Stopwatch.StartNew
        For Each p As Process In Process.GetProcesses()
            ' Each process is tried on its own: one that ends meanwhile or denies access is logged
            ' and the loop goes on.
            Try
                If String.Equals(p.ProcessName, j.ProcessToKill, comparison) Then
                    If j.KillType = JobAPI.KillTypes.CloseMainWindow Then
                        ' Counted as ended below even when the process ignores the request or has
                        ' no window.
                        p.CloseMainWindow()
                    Else
                        p.Kill()
                    End If
                    ' Result starts at 0 on each new task, so it counts only the processes of this
                    ' run.
                    Result = Result + 1
                    LogAPI.Log(LogAPI.EventType.Info, "Ended process " & p.ProcessName & " (" & p.Id.ToString & ") by " & j.KillType.ToString, j.Id)
                End If
            Catch ex As Exception
                LogAPI.Log(LogAPI.EventType.Err, "Could not end process: " & ex.Message, j.Id)
            End Try
        Next
        stpWatch.Stop()
        LogAPI.Log(LogAPI.EventType.Info, Result.ToString & " process(es) named " & j.ProcessToKill & " ended", j.Id)
    End Sub

    Public Sub EndProcess() Implements ITaskProcess.EndProcess
    End Sub

    Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
        EndProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region

End Class

Partial Public Class ProcessTaskSendKeysClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private Disposed As Boolean

    ''' <summary>
    ''' Returns 0 when no window matches.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

#End Region

#Region "Methods"

    Public Sub New(ByVal j As Job)
        CurrentJob = j
    End Sub

    ''' <summary>
    ''' Brings the window to the front, found by its title (SendToApplicationName) or by its process
    ''' (SendToProcessName, compared as SendKeysCaseSensitive says), and sends it KeysToSend. Without
    ''' user32 (Mono outside Windows) the keys go to the window of this program that has the focus.
    ''' Result is 1 when no window was found.
    ''' </summary>
    Public Overrides Sub Run()
        Dim j As Job = CurrentJob
        Dim found As Boolean = False
        Try
            Dim hwnd As Integer = 0
            If j.SendKeysType = JobAPI.SendKeysTypes.ApplicationName Then
                ' With no class name, FindWindow matches a window by its exact title.
                hwnd = FindWindow(Nothing, j.SendToApplicationName)
            Else
                Dim comparison As StringComparison = If(j.SendKeysCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
                ' The last matching process with a main window wins; earlier matches are
                ' overwritten.
                For Each p As Process In Process.GetProcesses()
                    Try
                        ' MainWindowHandle is zero for a process without a main window, so such a
                        ' process is passed over.
                        If String.Equals(p.ProcessName, j.SendToProcessName, comparison) AndAlso p.MainWindowHandle <> IntPtr.Zero Then
                            hwnd = p.MainWindowHandle.ToInt32
                        End If
                    Catch ex As InvalidOperationException
                        ' The process ended while the list was read.
                    End Try
                Next
            End If
            ' A window that SetForegroundWindow can't bring forward, returning 0, also counts as
            ' not found.
            found = hwnd <> 0 AndAlso SetForegroundWindow(hwnd) <> 0
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            found = True
        End Try
        If Not found Then
            Result = 1
            LogAPI.Log(LogAPI.EventType.Err, "Window to send keys to not found: " & If(j.SendKeysType = JobAPI.SendKeysTypes.ApplicationName, j.SendToApplicationName, j.SendToProcessName), j.Id)
            Return
        End If
        ' SendWait types into the window that has the focus and waits until the keys are
        ' processed; KeysToSend uses the SendKeys syntax, such as {ENTER}, or ^c for Ctrl+C.
        SendKeys.SendWait(j.KeysToSend)
        LogAPI.Log(LogAPI.EventType.Info, "Keys sent: " & j.KeysToSend, j.Id)
    End Sub

    Public Sub EndProcess() Implements ITaskProcess.EndProcess
    End Sub

    Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
        EndProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region

#Region "Classes, Enums"
#End Region

End Class

Partial Public Class ProcessTaskSQLClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private RunSQLComm As OdbcCommand
    Private RunSQLOleDbComm As OleDbCommand

    Private Disposed As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' Cancels whichever command is not Nothing.
    ''' </summary>
    Public Sub EndProcess() Implements ITaskProcess.EndProcess
        If RunSQLComm IsNot Nothing Then
            RunSQLComm.Cancel()
        End If
        If RunSQLOleDbComm IsNot Nothing Then
            RunSQLOleDbComm.Cancel()
        End If
    End Sub

    Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
        EndProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region


End Class

Partial Public Class ProcessTaskCopyFilesClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private impersonation As ImpersonationClass
    Private CurrentFile As String
    Private stpWatch As System.Diagnostics.Stopwatch
    Private OutputLog As System.Text.StringBuilder
    Private ErrorLog As System.Text.StringBuilder
    Private Disposed As Boolean

#End Region

#Region "Methods"

    Public Sub EndProcess() Implements ITaskProcess.EndProcess
    End Sub

    Public Sub TimeOut(ByVal state As Object) Implements ITaskProcess.TimeOut
        EndProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region

End Class
End Namespace
