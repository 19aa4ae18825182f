Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports VisualCronAPI

' Issue 6: the API (003) talks with the service started in-process on 127.0.0.1 (a free port).
Public Class ProtocolTests
    Implements IDisposable

    Shared ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly port As Integer
    Private ReadOnly service As Thread
    Private ReadOnly client As New Client

    ' A fresh service: no jobs, no users file (so the default user), its own free port.
    Public Sub New()
        Main.B = New VisualCronAPI.Babel.Functions
        JobAPI.Jobs.Clear()
        File.Delete(Base & "\jobs.xml")
        File.Delete(PermissionsAPI_UsersFile())
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Directory.CreateDirectory(Path.Combine(Base, "settings"))
        File.WriteAllText(Path.Combine(Base, "settings", "serversettings.xml"),
            "<ServerSettings><ServerPort>" & port & "</ServerPort><AllowLocalConnectionsOnly>true</AllowLocalConnectionsOnly></ServerSettings>")
        Dim from As Integer = LogCount()
        service = New Thread(AddressOf Main.StartService)
        service.IsBackground = True
        service.Start()
        Assert.True(WaitFor(Function() LogSince(from).Contains("Server listening")), LogSince(from))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If client.Servers IsNot Nothing Then client.DisconnectAll()
        Main.StopService()
        service.Join(10000)
    End Sub

    Private Shared Function PermissionsAPI_UsersFile() As String
        Return CStr(GetType(PermissionsAPI).GetField("NotificationFileSet", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
    End Function

    Private Function Remote(Optional ByVal passWord As String = "") As Connection
        Return New Connection With {.Address = "127.0.0.1", .Port = port, .PassWord = passWord, .TimeOut = 10}
    End Function

    Private Shared Function Friendly(ByVal o As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim f As FieldInfo = o.GetType.GetField(name, flags)
        If f IsNot Nothing Then Return f.GetValue(o)
        Return o.GetType.GetProperty(name, flags).GetValue(o)
    End Function

    Private Shared Function LogCount() As Integer
        SyncLock LogAPI.ArrLog
            Return LogAPI.ArrLog.Count
        End SyncLock
    End Function

    Private Shared Function LogSince(ByVal from As Integer) As String
        SyncLock LogAPI.ArrLog
            Return String.Join(vbLf, LogAPI.ArrLog.ToArray().Skip(Math.Min(from, LogAPI.ArrLog.Count)))
        End SyncLock
    End Function

    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.Elapsed.TotalSeconds < 15
            If condition() Then Return True
            Thread.Sleep(50)
        End While
        Return condition()
    End Function

    <Fact>
    Public Sub DefaultUserLogsInAndDisconnectAllClosesAndRaisesTheEvent()
        Dim disconnected As Integer = 0
        Dim onDisconnect As DelegateOnDisconnect = Sub(c, s) Interlocked.Increment(disconnected)
        AddHandler Client.EventOnDisconnect, onDisconnect
        Try
            Dim s As Server = client.Connect(Remote(), False)
            Assert.True(s.Authenticated)
            Assert.Equal(Server.StatusT.Connected, s.Status)
            Dim user As SecUserClass = CType(Friendly(s, "_loggedUser"), SecUserClass)
            Assert.Equal(New Connection().UserName, System.Text.Encoding.Unicode.GetString(user.Name))
            Assert.Null(user.PassWord)

            Dim from As Integer = LogCount()
            Assert.True(client.DisconnectAll())
            Assert.Equal(1, disconnected)
            Assert.True(WaitFor(Function() LogSince(from).Contains("Client disconnected")))
        Finally
            RemoveHandler Client.EventOnDisconnect, onDisconnect
        End Try
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefused()
        Dim from As Integer = LogCount()
        Assert.Throws(Of Client.ClientLoginFailedException)(Function() client.Connect(Remote("not the password")))
        Assert.Contains("Login refused", LogSince(from))
        Assert.Null(client.Servers)
    End Sub

    <Fact>
    Public Sub SyncFillsTheJobsWithTheServiceJobsAndTheirTask()
        Dim j As New Job With {.Name = "backup", .Type = JobAPI.Types.Execute, .CmdLine = "tar", .Arguments = "-c", .Active = False}
        JobAPI.AddJobs(j)
        Dim conn As Connection = Remote()
        conn.UseCompression = True
        Dim s As Server = client.Connect(conn)
        Assert.True(s.InSync)
        Dim jc As JobClass = Assert.Single(s.Jobs.GetAll())
        Assert.Equal(j.Id, jc.Id)
        Assert.Equal("backup", jc.Name)
        Dim t As TaskClass = Assert.Single(jc.Tasks)
        Assert.Equal(TaskClass.TaskT.PSTASK_EXECUTE, t.TaskType)
        Assert.Equal("tar", t.Execute.CmdLine)
        Assert.Same(t, s.Jobs.Tasks.Get(j.Id))
    End Sub

    <Fact>
    Public Sub PingIsAnsweredAndTheKeepAliveTimerPings()
        Dim conn As Connection = Remote()
        Dim s As Server = client.Connect(conn, False)
        Assert.Equal(PingClass.EnumPingResult.Success, s.Ping())

        Dim timer As System.Timers.Timer = CType(Friendly(Friendly(conn, "ChannelHandle"), "PingTimer"), System.Timers.Timer)
        Assert.True(timer.Enabled)
        Assert.Equal(60000.0, timer.Interval)
        Dim from As Integer = LogCount()
        timer.Interval = 100
        Assert.True(WaitFor(Function() System.Text.RegularExpressions.Regex.Matches(LogSince(from), "Ping from client").Count >= 2))
    End Sub

    <Fact>
    Public Sub SettingsLicenceAndStopStartTurnTheServiceServerOn()
        Dim s As Server = client.Connect(Remote(), False)
        Assert.True(s.Settings.ServerOn)
        Assert.Equal(SettingsAPI.ServerLanguageId, s.Settings.ServerLanguageId)
        Assert.Equal(LicenseClass.LicStatus.Trial, s.License.LicenseStatus)
        Assert.Equal(SettingsAPI.TrialEndTime, s.License.TrialEndTime)

        Assert.True(s.Stop())
        Assert.False(SettingsAPI.ServerOn)
        Assert.True(WaitFor(Function() Not s.Settings.ServerOn))
        Assert.True(s.Start())
        Assert.True(SettingsAPI.ServerOn)
        Assert.True(WaitFor(Function() s.Settings.ServerOn))
    End Sub

    <Fact>
    Public Sub ATrialPastItsEndRefusesStop()
        Dim expired As New List(Of Exception)
        Dim onException As ExceptionHandler.DelegateThrowException = Sub(ex) expired.Add(ex)
        AddHandler ExceptionHandler.EventThrowException, onException
        SettingsAPI.TrialEndTime = Now.AddDays(-1)
        Try
            Dim s As Server = client.Connect(Remote(), False)
            Assert.False(s.Stop())
            Assert.True(SettingsAPI.ServerOn)
            Assert.IsType(Of License.TrialTimeExpired)(Assert.Single(expired))
        Finally
            RemoveHandler ExceptionHandler.EventThrowException, onException
        End Try
    End Sub

End Class
