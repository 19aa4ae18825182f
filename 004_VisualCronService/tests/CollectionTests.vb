Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports VisualCronAPI

' The API's collections against the service started in-process on 127.0.0.1 (a free
' port). Two clients are logged in: what one changes reaches the other's cache and events.
Public Class CollectionTests
    Implements IDisposable

    Private port As Integer
    Private service As Thread
    Private ReadOnly client As New Client
    Private a, b As Server

    Public Sub New()
        For Each f As String In StoreFiles()
            File.Delete(f)
        Next
        JobAPI.Jobs.Clear()
        port = UseFreePort()
        StartService()
        a = client.Connect(Remote())
        b = client.Connect(Remote())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If client.Servers IsNot Nothing Then client.DisconnectAll()
        Main.StopService()
        service.Join(10000)
        For Each f As String In StoreFiles()
            File.Delete(f)
        Next
    End Sub

    ' As a new process would: a fresh language table and time exception set, then Main.StartService.
    Private Sub StartService()
        TimeExceptionsAPI.TimeExceptionSet.Clear()
        service = StartedService()
    End Sub

    Private Shared Function StoreFiles() As String()
        Return {Base & "\jobs.xml", Base & "\settings\timeexceptions.xml", Field(GetType(PermissionsAPI), "UsersFile"),
                Field(GetType(ConditionsAPI), "ConditionsFile"), Field(GetType(NotificationsAPI), "NotificationFileSet"),
                Field(GetType(CertificatesAPI), "CertificatesFile"), Field(GetType(PGPKeyRingsAPI), "KeyRingsFile")}
    End Function

    Private Shared Function Field(ByVal t As Type, ByVal name As String) As String
        Return CStr(t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
    End Function

    Private Function Remote(Optional ByVal user As String = Nothing, Optional ByVal passWord As String = "") As Connection
        Dim c As New Connection With {.Address = "127.0.0.1", .Port = port, .PassWord = passWord, .TimeOut = 10}
        If user IsNot Nothing Then c.UserName = user
        Return c
    End Function

    <Fact>
    Public Sub ConditionSetsAreAddedReadAndRemovedAndTheOtherClientFollows()
        Dim added, removed As Integer
        AddHandler b.Conditions.EventOnConditionSetAdded, Sub(cs) added += 1
        AddHandler b.Conditions.EventOnConditionSetRemoved, Sub(cs) removed += 1
        Dim s As New ConditionSetClass With {.Id = "cs1"}
        s.Conditions.Add(New ConditionClass With {.Id = "c1", .SetId = "cs1"})
        s.Conditions.Add(New ConditionClass With {.Id = "c2", .SetId = "cs1"})
        Assert.Equal("cs1", a.Conditions.AddUpdate(s).Id)
        Assert.Equal(2, a.Conditions.Get("cs1").Conditions.Count)
        Assert.True(WaitFor(Function() added = 1))
        Assert.Equal("c2", CType(Assert.Single(b.Conditions.GetAll()), ConditionSetClass).Conditions(1).Id)
        Assert.True(a.Conditions.Remove("cs1"))
        Assert.False(a.Conditions.Remove("cs1"))
        Assert.Empty(a.Conditions.GetAll())
        Assert.True(WaitFor(Function() removed = 1 AndAlso b.Conditions.GetAll().Count = 0))
    End Sub

    <Fact>
    Public Sub NotificationsAreAddedReadAndRemovedAndATrayPopupReachesEveryClient()
        Assert.Equal("n1", a.Notifications.AddUpdate(New NotificationClass With {.Id = "n1"}).Id)
        Assert.Equal("n1", a.Notifications.Get("n1").Id)
        Assert.True(WaitFor(Function() b.Notifications.GetAll().Count = 1))
        Assert.True(a.Notifications.Remove("n1"))
        Assert.True(WaitFor(Function() b.Notifications.GetAll().Count = 0))

        Dim popups As New Collections.Concurrent.ConcurrentQueue(Of Server)
        Dim onPopup As Notifications.DelegateOnTrayPopup = Sub(s, tp) popups.Enqueue(s)
        AddHandler Notifications.OnTrayPopup, onPopup
        Try
            NotificationsAPI.SendTrayPopup(New TrayPopupInfoClass)
            Assert.True(WaitFor(Function() popups.Contains(a) AndAlso popups.Contains(b)))
        Finally
            RemoveHandler Notifications.OnTrayPopup, onPopup
        End Try
    End Sub

    <Fact>
    Public Sub UsersAreManagedAndWhatAUserOrAnEndedTrialMayNotDoIsRefused()
        Dim refused As New List(Of Exception)
        Dim onException As ExceptionHandler.DelegateThrowException = Sub(ex) refused.Add(ex)
        AddHandler ExceptionHandler.EventThrowException, onException
        Try
            Dim u As New SecUserClass With {.Id = "u1", .Name = System.Text.Encoding.Unicode.GetBytes("op"), .PassWord = System.Text.Encoding.Unicode.GetBytes("pw")}
            u.Sec.Conditions.Add = SecSettingClass.SecSettingT.Denied
            u.Sec.PGPKeyRings.Delete = SecSettingClass.SecSettingT.Denied
            Assert.Null(a.Permissions.AddUpdate(u).PassWord)
            Assert.True(WaitFor(Function() b.Permissions.GetUserName("u1") = "op"))
            Assert.Equal(2, a.Permissions.GetAll().Count)
            Assert.Equal(SecSettingClass.SecSettingT.Denied, b.Permissions.Get("u1").Sec.Conditions.Add)

            Dim op As Server = client.Connect(Remote("op", "pw"))
            Assert.Null(op.Conditions.AddUpdate(New ConditionSetClass With {.Id = "x"}))
            Assert.False(op.PGPKeyRings.Remove("x"))
            Assert.Equal(2, refused.OfType(Of Permissions.PermissionDeniedException).Count)
            Assert.NotNull(op.Conditions.GetAll())
            Assert.Empty(ConditionsAPI.GetAll())

            Assert.True(a.Permissions.Remove("u1"))
            Assert.True(WaitFor(Function() b.Permissions.GetAll().Count = 1))
            Assert.Throws(Of Client.ClientLoginFailedException)(Function() client.Connect(Remote("op", "pw")))

            SettingsAPI.TrialEndTime = Now.AddDays(-1)
            Dim late As Server = client.Connect(Remote())
            Assert.Null(late.Notifications.AddUpdate(New NotificationClass With {.Id = "n"}))
            Assert.IsType(Of License.TrialTimeExpired)(refused.Last())
        Finally
            RemoveHandler ExceptionHandler.EventThrowException, onException
        End Try
    End Sub

    <Fact>
    Public Sub CertificatesAndPgpKeyRingsAreAddedReadAndRemoved()
        Assert.Equal("cert", a.Certificates.AddUpdate(New CertificateClass With {.Id = "cert"}).Id)
        Assert.Equal("ring", a.PGPKeyRings.AddUpdate(New PGPKeyRingClass With {.Name = "ring"}).Name)
        Assert.True(a.Certificates.Contains("cert"))
        Assert.Equal("ring", a.PGPKeyRings.Get("ring").Name)
        Assert.True(WaitFor(Function() b.Certificates.Contains("cert") AndAlso b.PGPKeyRings.GetAll().Count = 1))
        Assert.Equal("cert", b.Certificates.Get("cert").Id)
        Assert.True(a.Certificates.Remove("cert"))
        Assert.True(a.PGPKeyRings.Remove("ring"))
        Assert.True(WaitFor(Function() Not b.Certificates.Contains("cert") AndAlso b.PGPKeyRings.GetAll().Count = 0))
        Assert.Empty(a.Certificates.GetAll())
    End Sub

    <Fact>
    Public Sub TimeExceptionCollectionsAreAddedReadAndRemovedAndSaved()
        Dim removedTe As New List(Of TimeExceptionClass)
        AddHandler b.TimeExceptions.EventOnTimeExceptionRemoved, Sub(te) removedTe.Add(te)
        Dim tec As New TimeExceptionCollectionClass With {.Id = "hol"}
        tec.TimeExceptions.Add(New TimeExceptionClass With {.Id = "xmas", .CollectionId = "hol"})
        tec.TimeExceptions.Add(New TimeExceptionClass With {.Id = "nye", .CollectionId = "hol"})
        Assert.Equal(2, a.TimeExceptions.AddUpdate(tec).TimeExceptions.Count)
        Assert.Single(a.TimeExceptions.GetAll())
        Assert.Equal("nye", a.TimeExceptions.Get("nye", "hol").Id)
        Assert.True(WaitFor(Function() b.TimeExceptions.GetAll().Count = 1))
        Assert.Contains("nye", File.ReadAllText(Base & "\settings\timeexceptions.xml"))

        Assert.True(a.TimeExceptions.RemoveException("hol", "xmas"))
        Assert.True(WaitFor(Function() removedTe.Count = 1))
        Assert.Equal("nye", Assert.Single(b.TimeExceptions.Get("hol").TimeExceptions).Id)
        Assert.DoesNotContain("xmas", File.ReadAllText(Base & "\settings\timeexceptions.xml"))
        Assert.True(a.TimeExceptions.RemoveCollection("hol"))
        Assert.True(WaitFor(Function() b.TimeExceptions.GetAll().Count = 0))
        Assert.Equal(0, TimeExceptionsAPI.TimeExceptionSet.Count)
    End Sub

    <Fact>
    Public Sub TasksRunOnTheServiceAndTheirStatisticsReachTheClients()
        Dim j As New Job With {.Name = "touch", .Type = JobAPI.Types.Execute, .CmdLine = "true", .Active = False}
        JobAPI.AddJobs(j)
        Dim s As Server = client.Connect(Remote())
        s.Jobs.Tasks.Run(s.Jobs.Tasks.Get(j.Id))
        Assert.True(WaitFor(Function() s.Jobs.Tasks.Get(j.Id).Stats.NoExecutes = 1))
        Assert.Equal(TaskStatsClass.TaskStatusT.Completed, s.Jobs.Tasks.Get(j.Id).Stats.Status)
        Assert.Equal(1, s.Jobs.GetAll()(0).Stats.NoExecutes)
    End Sub

    <Fact>
    Public Sub ProcessesArePushedAsTheyRunAndEachKillEndsThem()
        Dim j As New Job With {.Name = "nap", .Type = JobAPI.Types.Execute, .CmdLine = "sleep", .Arguments = "30", .Active = False}
        JobAPI.AddJobs(j)
        Dim kills As New List(Of Action(Of Processes)) From {
            Sub(p) p.KillJobProcess(CType(p.GetJobProcesses(j.Id)(0), VCJobProcessClass).Id),
            Sub(p) p.KillJobProcesses(j.Id),
            Sub(p) p.KillTaskProcess(CType(p.GetTaskProcesses(j.Id)(0), VCTaskProcessClass).TaskPId),
            Sub(p) p.KillTaskProcesses(j.Id)}
        For Each kill As Action(Of Processes) In kills
            Dim before As Integer() = Process.GetProcessesByName("sleep").Select(Function(p) p.Id).ToArray()
            a.Jobs.Tasks.Run(j.Id, j.Id)
            Assert.True(WaitFor(Function() b.Processes.IsJobRunning(j.Id) AndAlso b.Processes.IsTaskRunning(j.Id)))
            Assert.Single(b.Processes.GetJobProcesses(j.Id))
            Assert.Single(b.Processes.GetTaskProcesses(j.Id))
            Assert.True(WaitFor(Function() Process.GetProcessesByName("sleep").Any(Function(p) Not before.Contains(p.Id))))
            Dim sw As Stopwatch = Stopwatch.StartNew()
            kill(a.Processes)
            Assert.True(WaitFor(Function() Not b.Processes.IsJobRunning(j.Id) AndAlso Not b.Processes.IsTaskRunning(j.Id)))
            Assert.True(sw.Elapsed.TotalSeconds < 15)
        Next
    End Sub

    <Fact>
    Public Sub EachKindSurvivesARestart()
        a.Conditions.AddUpdate(New ConditionSetClass With {.Id = "cs"})
        a.Notifications.AddUpdate(New NotificationClass With {.Id = "n"})
        a.Permissions.AddUpdate(New SecUserClass With {.Id = "u", .Name = System.Text.Encoding.Unicode.GetBytes("op"), .PassWord = System.Text.Encoding.Unicode.GetBytes("pw")})
        a.Certificates.AddUpdate(New CertificateClass With {.Id = "cert"})
        a.PGPKeyRings.AddUpdate(New PGPKeyRingClass With {.Name = "ring"})
        a.TimeExceptions.AddUpdate(New TimeExceptionCollectionClass With {.Id = "hol"})
        client.DisconnectAll()
        Main.StopService()
        service.Join(10000)

        StartService()
        Dim s As Server = client.Connect(Remote("op", "pw"))
        Assert.Equal("cs", s.Conditions.Get("cs").Id)
        Assert.Equal("n", s.Notifications.Get("n").Id)
        Assert.Equal("op", s.Permissions.GetUserName("u"))
        Assert.True(s.Certificates.Contains("cert"))
        Assert.Equal("ring", s.PGPKeyRings.Get("ring").Name)
        Assert.Equal("hol", s.TimeExceptions.Get("hol").Id)
    End Sub

End Class
