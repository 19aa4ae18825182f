Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Reflection
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports VisualCronAPI

' The API (003) talks with the service started in-process on 127.0.0.1 (a free port).
Public Class ProtocolTests
    Implements IDisposable

    Private ReadOnly port As Integer
    Private ReadOnly service As Thread
    Private ReadOnly client As New Client

    ' A fresh service: no jobs, no users file (so the default user), its own free port.
    Public Sub New()
        JobAPI.Jobs.Clear()
        File.Delete(Base & "\jobs.xml")
        File.Delete(PermissionsAPI_UsersFile())
        port = UseFreePort()
        service = StartedService()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If client.Servers IsNot Nothing Then client.DisconnectAll()
        Main.StopService()
        service.Join(10000)
    End Sub

    Private Shared Function PermissionsAPI_UsersFile() As String
        Return CStr(GetType(PermissionsAPI).GetField("UsersFile", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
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

    ' A self-signed certificate for localhost (RSA 1024, key included; PFX password "p"), made with openssl for this test.
    Const TestPfx As String = "MIIGAQIBAzCCBccGCSqGSIb3DQEHAaCCBbgEggW0MIIFsDCCAq8GCSqGSIb3DQEHBqCCAqAwggKcAgEAMIIClQYJKoZIhvcNAQcBMBwGCiqGSIb3DQEMAQMwDgQI2ggKIDrYRgACAggAgIICaJ24514MKf6vKZzGYAmBju5uhpCnNHSlLjqohMaQlsua79BXagRuvzdgjAt8VoDI6RHwLI4XxUE7sIFpmdmjqMLWVP3m7d+PtUXY15BD/mWoTIDPPXNY4ReEHSA9/C74GhSteB+1yN12/w6M/Op6inc6bX1LaLheQ/Iud+JvWftq6geHJBQcKkRskMqmZQqhpoy1Gy91lvwkCyAL5/e4WDZNg2Ni6DWC8l1CESF416esGnalrn9m2N9e3XGSwa6hvSdGuwh7k7jCsFj1dSyY+Y9+BrUQlRzCyNylpAuJMO+fmKl2Y0SYmLdfuWOyko2lDlmOYA2ZAuSC0fiK+RXIayrfqkUJ/yphZsvF2CVLS5+nWHqEjURqx6mXek462LmAKvY68sApmKK8GdmYnrXvNj7ZRMEJiBY2KHR0Q+R+V9obl3DRlIHtgQZEbjVsUB8X6MYJOkRSZV9mQmotXH7qUO+7M+2kdCZ5LBKexxqmT3kHA2Orrqbfyur9FqYY58zu00gHrDJ/5hKSbzvtN5THT7UpyV8YDNUa4EDlizf/IwfRn/YxEiQSAvgBlz0pXMbLfIaw9/eXBa9rfELWlXLtLyBTbGpNQRZ9IF9H8CiabqKO8auQyMGZqzCiEqpUVLS99lNhWn3cP0XiFuCPS/1+L/2f+ikbIdcLzvOJ9zVj7YZn/H+Oy2O6Q2zceZHzpvQoRGw8m/jgwBo07J2K7tL19dg2wQFKVPjLrBHt9mW8JVELug38FZ8ZK5GUZ2NWzmlO0XgWS7WeSaqPqvpsuhO7S3Zm/tE5iET/XuOB2A1SU+WuqgyjoRaZBDowggL5BgkqhkiG9w0BBwGgggLqBIIC5jCCAuIwggLeBgsqhkiG9w0BDAoBAqCCAqYwggKiMBwGCiqGSIb3DQEMAQMwDgQIkbyV5fhuQgkCAggABIICgPQKUeEOBWP82pcT2/22LCewdCSiAl54TTffxPab7U5zNTGrMaEHG5qXGXAuJqhPGLzb9jqYis5134hqfULYJbXtdHpYdawnIEeXJ5kZqxwtm/pATNyB3MJ11yPknny3zVqw+2e80p+FR2N2LdfVqZu+9siWw1blrREVuGbym/xYAFAgYG2DyCm5/Rw6CQRoffB/OaaoGSMXKi6189Ci/gab30wXTMjcnuKf3v5KvqqMnf1868RZVqTNVZfzpVq/0gnuXCd2z/j7LYy/S8kMORfQs5Q5v2z+7OB7mNSM+HDHbn37l4ULBD/m/PyywR+2waPWo6/dHKzN2376uamfyWksx/+b9/UVQp+Z7EmJgMdn3WN3f/xsE42kBU3VFh/kml2GMRIMs3lwEm83eQpZKcMKDjyjcX1qjwVzkr29QxXZq/SFAUPPL2Dicq7a1gAx5ppUHzJF6rfbj3tOGy/zjMGuQF11xs0ZBRk4AJf3TCw0DuAcnsXkswLjT0EpFbPaQJUjVbHsxzlGO0n866wfmAl35Vij6f9ASHZjkPFgeKmn9Cs5GgkRGPl/VIxNrcwc4EEPtSarAmr5gAQ5yaq7Yn87QQz5o/+FrORV841UDVpPuavrJBw+HVR0rlLlYygowaFN0YN82MEvDb+i1SfrbGt3EM4aQz5fx5O7LQ6eL3OnGgdPcYnAm4ZEvBB70OH9gBuvXffAeDubS2ZDBYhaRpc14eg9quExOYutIW3Y98uWslhfRD9j2asNC84/AjpJ+Rj1az8ugDdsxFDquZB5JSWvcCwb6A+rVtaxGJsuNUderduNbvPe5zaD272log9ov5EsSt6cHEU1GAm2tmkkgM8xJTAjBgkqhkiG9w0BCRUxFgQU2nztzv1k9aTiuaaKSDc4Bjzy/f0wMTAhMAkGBSsOAwIaBQAEFKgj7FpOhadAVitp9XXyqbPbD21TBAioquVpuaknVAICCAA="

    <Fact>
    Public Sub WithACertificateTheServiceSpeaksSslAndTheApiRefusesAnUntrustedOne()
        SocketServerClass.serverCertificate = New X509Certificate2(Convert.FromBase64String(TestPfx), "p")
        Try
            Assert.ThrowsAny(Of AuthenticationException)(Function() client.Connect(Remote()))

            Using tcp As New TcpClient("127.0.0.1", port), ssl As New SslStream(tcp.GetStream(), False, Function(a, b, c, d) True)
                Assert.Equal(1, tcp.GetStream().ReadByte())
                ssl.AuthenticateAsClient("localhost")
                Dim login As New MessageClass With {.MessageType = MessageClass.MType.Login, .Login = New LoginClass With {.UserName = New Connection().UserName, .PassWord = ""}}
                login.SetId()
                Dim frame As Byte() = MessageAPI.Pack(MessageAPI.Serialize(login), False)
                ssl.Write(frame, 0, frame.Length)
                Dim answer As New MemoryStream
                Dim b As Integer = ssl.ReadByte()
                While b > 0
                    answer.WriteByte(CByte(b))
                    b = ssl.ReadByte()
                End While
                Dim reply As MessageClass = MessageAPI.Deserialize(MessageAPI.Unpack(answer.ToArray()))
                Assert.Equal(login.Id, reply.Id)
                Assert.Equal(LoginResultClass.ResultT.Success, CType(reply.Data, LoginResultClass).Result)
            End Using
        Finally
            SocketServerClass.serverCertificate = Nothing
        End Try
    End Sub

End Class
