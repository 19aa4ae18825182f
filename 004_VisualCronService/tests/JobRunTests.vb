Imports System.Net
Imports System.Net.Sockets

' The service runs its jobs when they fall due (the timer threads, JobProcessClass and the task
' classes), each job kind through the code the time putter runs.
Public Class JobRunTests


    ' A job of the kind given that is due every second from now on.
    Private Shared Function NewJob(ByVal kind As JobAPI.Types, ByVal name As String) As Job
        Dim j As New Job
        j.Name = name
        j.Type = kind
        j.Active = True
        j.AllMonths = True
        j.AllDays = True
        j.AllHours = True
        j.AllMinutes = True
        j.AllSeconds = True
        j.DateNextExecution = Now
        Return j
    End Function

    ' ArrLog keeps its last LogSizeLimit lines only, so a test marks where its lines start.
    Private Shared Function LogMark() As String
        Dim mark As String = "test mark " & Guid.NewGuid.ToString
        LogAPI.Log(LogAPI.EventType.Debug, mark, Nothing)
        Return mark
    End Function

    Private Shared Function LogSince(ByVal mark As String) As String
        SyncLock LogAPI.ArrLog
            Dim all As String = String.Join(vbLf, LogAPI.ArrLog.ToArray())
            Return all.Substring(Math.Max(0, all.IndexOf(mark)))
        End SyncLock
    End Function

    Private Shared Function Temp(ByVal name As String) As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "vc5-" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return Path.Combine(d, name)
    End Function

    ' A mail sink on 127.0.0.1 that speaks just enough SMTP; SettingsAPI points at it.
    Private Class SmtpSink
        Public ReadOnly Mails As New List(Of String)
        Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)

        Public Sub New()
            listener.Start()
            SettingsAPI.SMTPHost = "127.0.0.1"
            SettingsAPI.SMTPPort = CType(listener.LocalEndpoint, IPEndPoint).Port
            SettingsAPI.SMTPFromEmail = "service@example.com"
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start()
        End Sub

        Private Sub Serve()
            While True
                Dim client As TcpClient
                Try
                    client = listener.AcceptTcpClient()
                Catch ex As SocketException
                    Return
                End Try
                Using c As TcpClient = client, s As NetworkStream = client.GetStream()
                    Dim r As New StreamReader(s)
                    Dim w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                    w.WriteLine("220 sink")
                    Dim line As String = r.ReadLine()
                    While line IsNot Nothing AndAlso Not line.StartsWith("QUIT")
                        If line.StartsWith("DATA") Then
                            w.WriteLine("354 go on")
                            Dim mail As New Text.StringBuilder
                            line = r.ReadLine()
                            While line <> "."
                                mail.AppendLine(line)
                                line = r.ReadLine()
                            End While
                            SyncLock Mails
                                Mails.Add(mail.ToString)
                            End SyncLock
                        End If
                        w.WriteLine("250 ok")
                        line = r.ReadLine()
                    End While
                    w.WriteLine("221 bye")
                End Using
            End While
        End Sub

        Public Function MailTo(ByVal address As String) As String
            SyncLock Mails
                Return Mails.FirstOrDefault(Function(m) m.Contains("To: " & address))
            End SyncLock
        End Function

        Public Sub StopSink()
            listener.Stop()
        End Sub
    End Class

    ' WinForms is reached by name: the tests project does not reference it.
    Private Shared Function OpenForm(ByVal name As String) As Object
        Dim app As Type = Type.GetType("System.Windows.Forms.Application, System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089")
        For Each f As Object In CType(app.GetProperty("OpenForms").GetValue(Nothing), IEnumerable)
            If f.Name = name Then Return f
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TimerThreadsRunDueJobsOnceHonourRunOnceAndRemoveAfterExecutionAndSave()
        JobAPI.Jobs.Clear()
        Dim once As Job = NewJob(JobAPI.Types.Execute, "once")
        once.CmdLine = "/bin/sleep"
        once.Arguments = "2"
        once.RunOnce = True
        Dim removed As Job = NewJob(JobAPI.Types.Kill, "removed")
        removed.ProcessToKill = "vc5-no-such-process"
        removed.RemoveAfterExecution = True
        Dim idle As Job = NewJob(JobAPI.Types.Kill, "idle")
        idle.Active = False
        JobAPI.AddJobs(once)
        JobAPI.AddJobs(removed)
        JobAPI.AddJobs(idle)
        Dim started As Date = Now
        Main.StartTimePickerThread()
        Main.StartTimePutterThread()
        Try
            Assert.True(WaitFor(Function() once.NoExecutes = 1 AndAlso Not JobAPI.Jobs.ContainsKey(removed.Id) AndAlso once.Status = 0))
            Thread.Sleep(2500)
        Finally
            Main.StopService()
        End Try
        Assert.Equal(1L, once.NoExecutes)
        Assert.False(once.Active)
        Assert.True(once.DateLastExecution >= started.AddSeconds(-1))
        Assert.True(once.DateNextExecution > once.DateLastExecution)
        Assert.Equal(0L, idle.NoExecutes)
        Dim saved As String = File.ReadAllText(Base & "\jobs.xml")
        Assert.Contains(once.Id, saved)
        Assert.DoesNotContain(removed.Id, saved)
    End Sub

    <Fact>
    Public Sub AJobStillRunningIsSkippedWhenCheckIfRunning()
        JobAPI.Jobs.Clear()
        Dim j As Job = NewJob(JobAPI.Types.Execute, "long")
        j.CmdLine = "/bin/sleep"
        j.Arguments = "3"
        j.CheckIfRunning = True
        JobAPI.AddJobs(j)
        Dim from As String = LogMark()
        Main.StartTimePickerThread()
        Main.StartTimePutterThread()
        Try
            Assert.True(WaitFor(Function() LogSince(from).Contains("Job still running, run skipped: long")), LogSince(from))
            Assert.Equal(0L, j.NoExecutes)
        Finally
            Main.StopService()
            j.Active = False
        End Try
    End Sub

    <Fact>
    Public Sub ExecuteRunsInItsFolderAppendsItsOutputAndKeepsTheExitCode()
        Dim output As String = Temp("out.txt")
        File.WriteAllText(output, "before" & vbLf)
        Dim j As Job = NewJob(JobAPI.Types.Execute, "execute")
        j.CmdLine = "/bin/sh"
        j.Arguments = "-c ""pwd; echo err 1>&2; exit 3"""
        j.UseWorkingDirectory = True
        j.WorkingDirectory = Path.GetDirectoryName(output)
        j.RedirectOutput = True
        j.OutputFile = output
        j.AppendToFile = True
        Dim from As String = LogMark()
        Using p As New JobProcessClass(j)
            p.Run()
        End Using
        Assert.Equal("before" & vbLf & Path.GetDirectoryName(output) & vbLf & "err" & vbLf, File.ReadAllText(output))
        Assert.Contains("Job done: execute, result: 3", LogSince(from))
        Assert.Equal(1L, j.NoExecutes)
    End Sub

    <Fact>
    Public Sub KillAfterXEndsTheProcessAfterItsTime()
        Dim j As Job = NewJob(JobAPI.Types.Execute, "endless")
        j.CmdLine = "/bin/sleep"
        j.Arguments = "60"
        j.UseKillAfterX = True
        j.KillAfterX = 1
        j.KillAfterXTimeType = JobAPI.TimeTypes.Second
        j.KillAfterXKillType = JobAPI.KillTypes.Kill
        Dim from As String = LogMark()
        Using p As New JobProcessClass(j)
            p.Run()
        End Using
        Assert.True(j.ExecutionTime < 20, j.ExecutionTime.ToString)
        Assert.Contains("ran longer than 00:00:01, ending it (Kill)", LogSince(from))
    End Sub

    <Fact>
    Public Sub HttpSendsMethodParametersAndCredentialAndLogsTheAnswer()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.AuthenticationSchemes = AuthenticationSchemes.Basic
        listener.Start()
        Dim seen As String = Nothing
        Dim server As New Thread(Sub()
                                     Dim c As HttpListenerContext = listener.GetContext()
                                     Dim id As HttpListenerBasicIdentity = CType(c.User.Identity, HttpListenerBasicIdentity)
                                     seen = c.Request.HttpMethod & " " & c.Request.Url.AbsolutePath & " " & New StreamReader(c.Request.InputStream).ReadToEnd() & " " & id.Name & ":" & id.Password
                                     c.Response.StatusCode = 202
                                     Dim answer As Byte() = Text.Encoding.UTF8.GetBytes("queued")
                                     c.Response.OutputStream.Write(answer, 0, answer.Length)
                                     c.Response.Close()
                                 End Sub)
        server.IsBackground = True
        server.Start()
        Dim cred As New NetworkCredentialClass With {.Id = "web", .UserName = Text.Encoding.Unicode.GetBytes("user"), .PassWord = Text.Encoding.Unicode.GetBytes("secret"), .Domain = Text.Encoding.Unicode.GetBytes("")}
        SettingsAPI.NetworkCredentials("web") = cred
        Dim j As Job = NewJob(JobAPI.Types.HTTP, "http")
        j.HTTPMethod = "post"
        j.HTTPURL = "http://127.0.0.1:" & port & "/hook"
        j.HTTPParameters = "a=1&b=2"
        j.HTTPTimeOut = 10
        j.HTTPNetworkCredential = "web"
        Dim from As String = LogMark()
        Try
            Using p As New JobProcessClass(j)
                p.Run()
            End Using
        Finally
            listener.Close()
        End Try
        Assert.Equal("POST /hook a=1&b=2 user:secret", seen)
        Assert.Contains("answered 202: queued", LogSince(from))
    End Sub

    <Fact>
    Public Sub KillEndsTheProcessesOfThatNameAsCaseSensitivitySays()
        ' A copy of sleep under a name of its own, so that no other process is touched.
        Dim name As String = "vck" & New Random().Next(100000, 999999).ToString
        Dim exe As String = Temp(name)
        File.Copy("/bin/sleep", exe)
        Process.Start("/bin/chmod", "+x " & exe).WaitForExit()
        Dim victim As Process = Process.Start(exe, "60")
        Try
            Dim j As Job = NewJob(JobAPI.Types.Kill, "kill")
            j.ProcessToKill = name.ToUpper
            j.ProcessToKillCaseSensitive = True
            Using p As New JobProcessClass(j)
                p.Run()
            End Using
            Assert.False(victim.HasExited)
            j.ProcessToKillCaseSensitive = False
            j.KillType = JobAPI.KillTypes.Kill
            Using p As New JobProcessClass(j)
                p.Run()
            End Using
            Assert.True(victim.WaitForExit(5000))
        Finally
            If Not victim.HasExited Then victim.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ReminderShowsItsWindowTriesItsSoundAndMailsIt()
        Dim sink As New SmtpSink
        Dim j As Job = NewJob(JobAPI.Types.Reminder, "Standup")
        j.UsePopupMessage = True
        j.PopupMessage = "Call Bob"
        j.PlayReminderSound = True
        j.ReminderSound = "/nonexistent/reminder.wav"
        j.SendReminderEmail = True
        j.ReminderEmails = "team@example.com"
        Dim from As String = LogMark()
        Using p As New JobProcessClass(j)
            p.Run()
        End Using
        Dim form As Object = Nothing
        Try
            Assert.True(WaitFor(Function()
                                    form = OpenForm("frmReminder")
                                    Return form IsNot Nothing AndAlso CStr(form.Controls("lblJobName").Text).EndsWith(": Standup")
                                End Function), LogSince(from))
            Assert.Equal("Call Bob", form.Controls("txtReminderMessage").Text)
            Assert.Contains(Now.Year.ToString, form.Controls("lblDateTime").Text)
        Finally
            If form IsNot Nothing Then form.Invoke(New Action(Sub() form.Close()))
            sink.StopSink()
        End Try
        ' winmm is Windows only: here the sound is tried and its failure logged.
        Assert.Contains("Trying to play sound: Standup(/nonexistent/reminder.wav)", LogSince(from))
        Assert.Contains("Call Bob", sink.MailTo("team@example.com"))
    End Sub

    <Fact>
    Public Sub JobMailsGoOutOnStartOnDoneWithTheOutputAndTheExitCode()
        Dim sink As New SmtpSink
        Dim j As Job = NewJob(JobAPI.Types.Execute, "mailed")
        j.CmdLine = "/bin/sh"
        j.Arguments = "-c ""echo hello; exit 4"""
        j.RedirectOutput = True
        j.SendEmailStart = True
        j.SendEmailDone = True
        j.ToEmail = "ops@example.com"
        j.UseSendOutputToEmail = True
        j.SendOutputToEmail = "out@example.com"
        j.UseSendExitCodeEmail = True
        j.SendExitCodeEmail = "code@example.com"
        Try
            Using p As New JobProcessClass(j)
                p.Run()
            End Using
            Assert.True(WaitFor(Function() sink.Mails.Count = 4), String.Join(vbLf, sink.Mails))
        Finally
            sink.StopSink()
        End Try
        Assert.Equal(2, sink.Mails.Where(Function(m) m.Contains("To: ops@example.com")).Count())
        Assert.Contains("Subject: mailed started", String.Join(vbLf, sink.Mails))
        Assert.Contains("Subject: mailed done", String.Join(vbLf, sink.Mails))
        Assert.Contains("hello", sink.MailTo("out@example.com"))
        Assert.Contains("Exit code: 4", sink.MailTo("code@example.com"))
    End Sub

    <Fact>
    Public Sub LogToFileWritesTheRunToTheJobsLog()
        Dim j As Job = NewJob(JobAPI.Types.Kill, "logged")
        j.ProcessToKill = "vc5-no-such-process"
        j.LogToFile = True
        Using p As New JobProcessClass(j)
            p.Run()
        End Using
        Dim text As String = File.ReadAllText(Path.Combine(Base, "log", "job_" & j.Id & ".log"))
        Assert.Contains("logged" & vbTab & "Job started", text)
        Assert.Contains("logged" & vbTab & "Job done, result: 0", text)
    End Sub

    <Fact>
    Public Sub SendKeysLooksForTheWindowOfTheProcessFirst()
        ' user32 (FindWindow, SetForegroundWindow) is Windows only; here no process has a main window,
        ' so the keys go nowhere and the job's result says so.
        Dim j As Job = NewJob(JobAPI.Types.SendKeys, "keys")
        j.SendKeysType = JobAPI.SendKeysTypes.ProcessName
        j.SendToProcessName = "vc5-no-such-window"
        j.KeysToSend = "xyz"
        Dim from As String = LogMark()
        Using p As New JobProcessClass(j)
            p.Run()
        End Using
        Assert.True(LogSince(from).Contains("Window to send keys to not found: vc5-no-such-window"), LogSince(from))
        Assert.Contains("Job done: keys, result: 1", LogSince(from))
    End Sub

End Class
