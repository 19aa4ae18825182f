Imports System.Net
Imports System.Net.Sockets
Imports VisualCronAPI

' An API client on this machine reaches the service started in-process over IPC (a Local
' Connection). The client runs in an application domain of its own, as in a process of its own:
' remoting channels and the envelope event belong to a domain.
Public Class LocalConnectionTests
    Implements IDisposable

    Private ReadOnly service As Thread
    Private ReadOnly domain As AppDomain = AppDomain.CreateDomain("local client", Nothing, AppDomain.CurrentDomain.SetupInformation)
    Private ReadOnly client As LocalClient = CType(domain.CreateInstanceAndUnwrap(GetType(LocalClient).Assembly.FullName, GetType(LocalClient).FullName), LocalClient)

    ' A fresh service on a free TCP port, as in ProtocolTests.
    Public Sub New()
        JobAPI.Jobs.Clear()
        File.Delete(Base & "\jobs.xml")
        UseFreePort()
        service = StartedService()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Disconnect()
        Main.StopService()
        service.Join(10000)
        AppDomain.Unload(domain)
    End Sub


    <Fact>
    Public Sub ALocalClientLogsInSyncsPingsReadsTheJobsAndAddsANotification()
        JobAPI.AddJobs(New Job With {.Name = "backup", .Type = JobAPI.Types.Execute, .CmdLine = "tar", .Active = False})
        Assert.Equal("True True backup Success local 0", client.Connect(True))
    End Sub

    <Fact>
    Public Sub ALocalClientThatWentAwayIsDroppedWhenASendToItFails()
        client.Connect()
        Assert.Equal(1, ConnectionAPI.Connections.Count)
        client.Disconnect()
        Dim from As Integer = LogCount()
        Handlers.SendToAll(MessageAPI.Push(MessageAPI.GetServerSettings()), 0)
        Assert.Contains("Client disconnected", LogSince(from))
        Assert.Equal(0, ConnectionAPI.Connections.Count)
    End Sub

End Class

''' <summary>The API client, in the test's second domain.</summary>
Public Class LocalClient
    Inherits MarshalByRefObject

    Private ReadOnly client As New Client

    ''' <summary>
    ''' Connects locally (login and sync); says whether it is logged in and in sync, the jobs it
    ''' holds, the ping's answer, and (asked to) the notifications it holds after it adds one
    ''' through the service, and their count after it removes that one.
    ''' </summary>
    Public Function Connect(Optional ByVal notification As Boolean = False) As String
        Dim s As Server = client.Connect(New Connection With {.ConnectionType = Connection.ConnectionT.Local, .TimeOut = 10})
        Dim said As String = String.Join(" ", s.Authenticated, s.InSync, String.Join(",", s.Jobs.GetAll().Select(Function(j) j.Name)), s.Ping())
        If Not notification Then Return said
        s.Notifications.AddUpdate(New NotificationClass With {.Id = "local"})
        said &= " " & String.Join(",", s.Notifications.GetAll().Cast(Of NotificationClass).Select(Function(n) n.Id))
        s.Notifications.Remove("local")
        Return said & " " & s.Notifications.GetAll().Count
    End Function

    Public Sub Disconnect()
        If client.Servers IsNot Nothing Then client.DisconnectAll()
    End Sub

End Class
