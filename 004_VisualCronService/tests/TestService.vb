Imports System.Net
Imports System.Net.Sockets

' What the tests that start the service in-process share: a settings file with a free loopback
' port, the service's log lines since a point, waiting for a condition, and a started service.
Public Module TestService

    Public ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>Writes a settings file whose server port is a free loopback port, and returns it.</summary>
    Public Function UseFreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Directory.CreateDirectory(Path.Combine(Base, "settings"))
        File.WriteAllText(Path.Combine(Base, "settings", "serversettings.xml"),
            "<ServerSettings><ServerPort>" & port & "</ServerPort><AllowLocalConnectionsOnly>true</AllowLocalConnectionsOnly></ServerSettings>")
        Return port
    End Function

    Public Function LogCount() As Integer
        SyncLock LogAPI.ArrLog
            Return LogAPI.ArrLog.Count
        End SyncLock
    End Function

    Public Function LogSince(ByVal from As Integer) As String
        SyncLock LogAPI.ArrLog
            Return String.Join(vbLf, LogAPI.ArrLog.ToArray().Skip(Math.Min(from, LogAPI.ArrLog.Count)))
        End SyncLock
    End Function

    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 15) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.Elapsed.TotalSeconds < seconds
            If condition() Then Return True
            Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Runs Main.StartService on a thread until the server listens, with a fresh language table as
    ''' in a new process (Babel can't load the same words twice); the caller stops it.
    ''' </summary>
    Public Function StartedService(Optional ByVal seconds As Integer = 15) As Thread
        Main.Translation = New VisualCronAPI.Babel.Functions
        Dim from As Integer = LogCount()
        Dim t As New Thread(AddressOf Main.StartService)
        t.IsBackground = True
        t.Start()
        Assert.True(WaitFor(Function() LogSince(from).Contains("Server listening"), seconds), LogSince(from))
        Return t
    End Function

End Module
