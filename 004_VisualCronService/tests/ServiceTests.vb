Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ServiceTests

    Shared ReadOnly JobsFile As String = Base & "\jobs.xml"
    Shared ReadOnly TimeExceptionsFile As String = Base & "\settings\timeexceptions.xml"

    ' A clean folder: no jobs, no time exceptions, a settings file with a free loopback port.
    Private Shared Function CleanFolder() As Integer
        JobAPI.Jobs.Clear()
        TimeExceptionsAPI.TimeExceptionSet.Clear()
        File.Delete(JobsFile)
        File.Delete(TimeExceptionsFile)
        Return UseFreePort()
    End Function

    <Fact>
    Public Sub StartsOnAnEmptyFolderWritesJobsLogsAndListens()
        Dim port As Integer = CleanFolder()
        Dim from As Integer = LogCount()
        Dim t As Thread = StartedService(30)
        Try
            Assert.True(File.Exists(JobsFile))
            Assert.Contains("0 job(s) were loaded", LogSince(from))
            Assert.Equal("N/A", Main.Translation.GetWord("LBL_NOTAVAILABLE"))
            Assert.Equal("January", Main.MONTHS(0).Name)
            Assert.Equal("Monday", Main.DAYS(0).Name)
            Assert.Equal("Active", Main.STATUS(1).Status)
            Assert.Contains("Startup finished", LogSince(from))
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
    Public Sub UnreadableTimeExceptionsFileIsLoggedAndLeavesTheSetEmpty()
        CleanFolder()
        File.WriteAllText(TimeExceptionsFile, "<ArrayOfTimeExceptionCollectionClass><TimeExceptionCollectionClass>")
        Dim from As Integer = LogCount()
        Try
            XML.LoadTimeExceptions()
        Finally
            File.Delete(TimeExceptionsFile)
        End Try
        Assert.Contains("Error loading time exceptions", LogSince(from))
        Assert.Empty(TimeExceptionsAPI.TimeExceptionSet)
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
        Dim t As Thread = StartedService(30)
        Main.StopService()
        Assert.True(t.Join(10000))

        Dim expected As Date = Today.AddHours(3)
        If expected <= Now Then expected = expected.AddDays(1)
        Assert.Equal(expected, CType(JobAPI.Jobs(j.Id), Job).DateNextExecution)
    End Sub

    <Fact>
    Public Sub NextRunInTheSameMinuteIsAWholeSecond()
        Dim j As New Job With {.Name = "half past", .AllMonths = True, .AllDays = True, .AllHours = True, .AllMinutes = True}
        j.Seconds(30) = True
        Assert.Equal(New Date(2030, 1, 1, 12, 0, 30), CalcNextExecution(New Date(2030, 1, 1, 12, 0, 0, 500), j))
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
        Main.Translation = New VisualCronAPI.Babel.Functions
        h.StartAsHost()
        Assert.True(WaitFor(Function() LogSince(from).Contains("Server listening on 127.0.0.1:" & port), 30), LogSince(from))
        h.StopAsHost()
        Assert.True(WaitFor(Function() LogSince(from).Contains("Server stopped listening"), 30))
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
