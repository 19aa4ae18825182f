' The service's end of the API's local connection (Connection.ConnectionT.Local): the API's
' IPC.Server at the address that the API's IPC.Client dials (its hidden string, as it is). Each API
' client on this machine is answered through a ClientThreadClass of its own, as a TCP client is.

Namespace VisualCronService

Partial Public Class ConnectionAPI

    Public Shared LocalServer As VisualCronAPI.IConnect.IPC.Server
    Shared LocalClients As New Dictionary(Of String, ClientThreadClass)

    Public Shared Sub StartLocal()
        AddHandler VisualCronAPI.IConnect.IPC.Server.EventOnClientConnected, AddressOf OnLocalClientConnected
        AddHandler VisualCronAPI.IConnect.IPC.Server.EventOnNewServerMessage, AddressOf OnLocalMessage
        LocalServer = New VisualCronAPI.IConnect.IPC.Server("VgBDAA==")
    End Sub

    ''' <summary>Closes the IPC channel; each local client is dropped.</summary>
    Public Shared Sub StopLocal()
        If LocalServer IsNot Nothing Then LocalServer.Disconnects()
        LocalServer = Nothing
        RemoveHandler VisualCronAPI.IConnect.IPC.Server.EventOnClientConnected, AddressOf OnLocalClientConnected
        RemoveHandler VisualCronAPI.IConnect.IPC.Server.EventOnNewServerMessage, AddressOf OnLocalMessage
    End Sub

    Private Shared Sub OnLocalClientConnected(ByVal c As VisualCronAPI.IConnect.IPC.Client)
        Dim ct As New ClientThreadClass(c)
        SyncLock LocalClients
            LocalClients(c.ClientSender.Id) = ct
        End SyncLock
        SyncLock Connections.SyncRoot
            Connections(ct.GetHashCode) = ct
        End SyncLock
        AddHandler c.EventOnClientDisconnected, AddressOf OnLocalClientDisconnected
    End Sub

    ''' <summary>A local client whose channel is gone (a send failed, or the service stops) is dropped.</summary>
    Private Shared Sub OnLocalClientDisconnected(ByVal c As VisualCronAPI.IConnect.IPC.Client)
        Dim ct As ClientThreadClass = Nothing
        SyncLock LocalClients
            If LocalClients.TryGetValue(c.ClientSender.Id, ct) Then LocalClients.Remove(c.ClientSender.Id)
        End SyncLock
        If ct IsNot Nothing Then ct.Close()
    End Sub

    Private Shared Sub OnLocalMessage(ByVal s As VisualCronAPI.IConnect.Sender, ByVal msg As Object)
        Dim ct As ClientThreadClass = Nothing
        SyncLock LocalClients
            LocalClients.TryGetValue(s.Id, ct)
        End SyncLock
        If ct IsNot Nothing Then MessageAPI.Handle(ct, DirectCast(msg, MessageClass))
    End Sub

End Class

Partial Public Class ClientThreadClass

    ''' <summary>The local client this connection answers over IPC (Nothing for a TCP client).</summary>
    Private ipcClient As VisualCronAPI.IConnect.IPC.Client

    Public Sub New(ByVal ipcClient As VisualCronAPI.IConnect.IPC.Client)
        Me.ipcClient = ipcClient
        Active = True
        LogAPI.Log(LogAPI.EventType.Comm, "Client connected: local " & ipcClient.ClientSender.Address, Nothing)
    End Sub

End Class

End Namespace
