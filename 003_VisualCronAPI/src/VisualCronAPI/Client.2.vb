Imports VisualCron

Namespace VisualCronAPI
Partial Public Class Client

    ''' <summary>
    ''' Opens the connection the settings describe (Local: IPC to the service on this machine,
    ''' Remote: TCP, with SSL when the server has a certificate), logs in, takes the server's
    ''' settings, reply kind and licence, and synchronizes the server objects when asked. The server
    ''' is kept in Servers. A refused login closes the connection and throws
    ''' ClientLoginFailedException.
    ''' </summary>
    Private Function ConnectConnection(ByVal conn As Connection, ByVal sync As Boolean) As Server
        Dim s As New Server
        s.ConnectionHandler = conn
        RaiseOnConnect()
        s.SetStatus(Server.StatusT.Connecting)

        Select Case conn.ConnectionType
            Case Connection.ConnectionT.Local
                conn.IpcClient = New VisualCronAPI.IConnect.IPC.Client(s)
                conn.IpcClient.PeerClient = Me
                conn.IsLocallyConnected = True
                s.SetBusy(True)
                RaiseOnConnected(Me, s)
            Case Connection.ConnectionT.Remote
                conn.ChannelHandle = New RemoteConnection.ServerConnection
                conn.ChannelHandle.Server = s
                conn.ChannelHandle.Client = Me
                conn.ChannelHandle.Connect()
        End Select

        If s.Login() = LoginResultClass.ResultT.Success Then
            s.Authenticated = True
            ConnectionAuthenticated(Me, s)
            s.SetStatus(Server.StatusT.Connected)
            s.SetSettings(s.GetServerSettings())
            s._replyKind = s.RequestReplyKind()
            s.LogLicenseStatus()
            If sync Then s.InSync = (s.Sync() = SyncClass.SyncT.All)
        Else
            ConnectionNotAuthenticated(Me, s)
            s.SetStatus(Server.StatusT.Disconnected)
            s.Disconnect()
            Throw New ClientLoginFailedException("Login failed for user " & conn.UserName & " on " & conn.Address & ":" & conn.Port.ToString)
        End If

        If Servers Is Nothing Then Servers = New Dictionary(Of String, Server)
        Servers(conn.Address & ":" & conn.Port.ToString) = s
        Return s
    End Function
End Class
End Namespace
