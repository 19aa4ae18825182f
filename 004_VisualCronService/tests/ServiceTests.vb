Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ServiceTests

    Shared ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory
    Shared ReadOnly JobsFile As String = Base & "\jobs.xml"
    Shared ReadOnly TimeExceptionsFile As String = Base & "\settings\timeexceptions.xml"

    ' A clean folder: no jobs, no time exceptions, a settings file with a free loopback port; and a
    ' fresh language table, as in a new process (Babel can't load the same words twice).
    Private Shared Function CleanFolder() As Integer
        Main.B = New VisualCronAPI.Babel.Functions
        JobAPI.Jobs.Clear()
        TimeExceptionsAPI.TimeExceptionSet.Clear()
        File.Delete(JobsFile)
        File.Delete(TimeExceptionsFile)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Directory.CreateDirectory(Path.Combine(Base, "settings"))
        File.WriteAllText(Path.Combine(Base, "settings", "serversettings.xml"),
            "<ServerSettings><ServerPort>" & port & "</ServerPort><AllowLocalConnectionsOnly>true</AllowLocalConnectionsOnly></ServerSettings>")
        Return port
    End Function

    Private Shared Function NewLogLines(ByVal from As Integer) As String
        SyncLock LogAPI.ArrLog
            Return String.Join(vbLf, LogAPI.ArrLog.ToArray().Skip(from))
        End SyncLock
    End Function

    Private Shared Function WaitForLog(ByVal from As Integer, ByVal text As String) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.Elapsed.TotalSeconds < 30
            If NewLogLines(from).Contains(text) Then Return True
            Thread.Sleep(50)
        End While
        Return False
    End Function

    ' Runs Main.StartService on a thread until the server listens; the caller stops it.
    Private Shared Function StartMain(ByVal from As Integer) As Thread
        Dim t As New Thread(AddressOf Main.StartService)
        t.IsBackground = True
        t.Start()
        Assert.True(WaitForLog(from, "Server listening"), NewLogLines(from))
        Return t
    End Function

    Private Shared Function LogCount() As Integer
        SyncLock LogAPI.ArrLog
            Return LogAPI.ArrLog.Count
        End SyncLock
    End Function

    <Fact>
    Public Sub StartsOnAnEmptyFolderWritesJobsLogsAndListens()
        Dim port As Integer = CleanFolder()
        Dim from As Integer = LogCount()
        Dim t As Thread = StartMain(from)
        Try
            Assert.True(File.Exists(JobsFile))
            Assert.Contains("0 job(s) were loaded", NewLogLines(from))
            Assert.Equal("N/A", Main.B.GetWord("LBL_NOTAVAILABLE"))
            Assert.Contains("Startup finished", NewLogLines(from))
            Assert.Contains("Server listening on 127.0.0.1:" & port, File.ReadAllText(LogAPI.LOG_EXECUTE_FILE))
            Using c As New TcpClient()
                c.Connect(IPAddress.Loopback, port)
                Assert.True(c.Connected)
            End Using
        Finally
            Main.StopService()
        End Try
        Assert.True(t.Join(10000))
    End Sub

    <Fact>
    Public Sub JobsAndTimeExceptionsRoundTripButTestJobsAreNotSaved()
        CleanFolder()
        Dim j As New Job With {.Name = "nightly", .RemoveAfterExecution = True}
        j.Hours(3) = True
        JobAPI.AddJobs(j)
        JobAPI.AddJobs(New Job With {.Name = "trial run", .Test = True})
        XML.SaveJobs()
        Dim tec As New TimeExceptionCollectionClass With {.Id = "holidays"}
        TimeExceptionsAPI.TimeExceptionSet.Add(tec.Id, tec)
        XML.SaveTimeExceptions()
        JobAPI.Jobs.Clear()
        TimeExceptionsAPI.TimeExceptionSet.Clear()

        XML.LoadJobs()
        XML.LoadTimeExceptions()

        Assert.Equal(1, JobAPI.Jobs.Count)
        Dim loaded As Job = CType(JobAPI.Jobs(j.Id), Job)
        Assert.Equal("nightly", loaded.Name)
        Assert.True(loaded.Hours(3))
        Assert.True(loaded.RemoveAfterExecution)
        Assert.Equal("holidays", CType(TimeExceptionsAPI.TimeExceptionSet("holidays"), TimeExceptionCollectionClass).Id)
    End Sub

    <Fact>
    Public Sub StartComputesEachJobsNextRunFromItsFields()
        CleanFolder()
        Dim j As New Job With {.Name = "at three", .AllMonths = True, .AllDays = True}
        j.Hours(3) = True
        j.Minutes(0) = True
        JobAPI.AddJobs(j)
        XML.SaveJobs()
        JobAPI.Jobs.Clear()
        Dim from As Integer = LogCount()
        Dim t As Thread = StartMain(from)
        Main.StopService()
        Assert.True(t.Join(10000))

        Dim expected As Date = Today.AddHours(3)
        If expected <= Now Then expected = expected.AddDays(1)
        Assert.Equal(expected, CType(JobAPI.Jobs(j.Id), Job).DateNextExecution)
    End Sub

    Private Class Host
        Inherits Global.VisualCronService.VisualCronService
        Public Sub StartAsHost()
            OnStart(New String() {})
        End Sub
        Public Sub StopAsHost()
            OnStop()
        End Sub
    End Class

    <Fact>
    Public Sub ServiceHostStartsAndStopsTheService()
        Dim port As Integer = CleanFolder()
        Dim from As Integer = LogCount()
        Dim h As New Host
        h.StartAsHost()
        Assert.True(WaitForLog(from, "Server listening on 127.0.0.1:" & port), NewLogLines(from))
        h.StopAsHost()
        Assert.True(WaitForLog(from, "Server stopped listening"))
        Assert.Throws(Of SocketException)(Sub() Call New TcpClient().Connect(IPAddress.Loopback, port))
    End Sub

    <Fact>
    Public Sub WithoutActivationTheServerIsATrialThatEndsThirtyDaysAfterItsFirstStart()
        Dim kept As String = GetSetting(SettingsAPI.RegAppName, SettingsAPI.RegSection, "TrialStart", "")
        Dim firstStart As Date = Now.AddDays(-40)
        SaveSetting(SettingsAPI.RegAppName, SettingsAPI.RegSection, "TrialStart", firstStart.ToString("o"))
        Try
            SettingsAPI.LicenseStatus = LicenseClass.LicStatus.Activated
            ActivationAPI.VerifyLicense()
            Assert.Equal(LicenseClass.LicStatus.Trial, SettingsAPI.LicenseStatus)
            Assert.Equal(firstStart.AddDays(30), SettingsAPI.TrialEndTime)
        Finally
            If kept = "" Then
                DeleteSetting(SettingsAPI.RegAppName, SettingsAPI.RegSection, "TrialStart")
            Else
                SaveSetting(SettingsAPI.RegAppName, SettingsAPI.RegSection, "TrialStart", kept)
            End If
        End Try
    End Sub

    <Fact>
    Public Sub RunMissedMakesDueOnlyMissedJobsThatAskForIt()
        CleanFolder()
        SettingsAPI.ServerStarted = Now
        Dim missed As New Job With {.Name = "hourly", .RunMissed = True, .Active = True, .AllMonths = True, .AllDays = True, .AllHours = True, .DateLastExecution = Now.AddHours(-3)}
        missed.Minutes(0) = True
        Dim notAsked As New Job With {.Name = "hourly, no catch-up", .Active = True, .AllMonths = True, .AllDays = True, .AllHours = True, .DateLastExecution = Now.AddHours(-3)}
        notAsked.Minutes(0) = True
        JobAPI.AddJobs(missed)
        JobAPI.AddJobs(notAsked)

        JobAPI.RunMissed()

        Assert.True(missed.DateNextExecution > Now.AddMinutes(-1))
        Assert.Equal(Date.MinValue, notAsked.DateNextExecution)
    End Sub

End Class
