' Keeps a shared, id-keyed registry of connected clients (pipe or network) and turns connection
' events into serialized messages for whoever listens. RegisterConnection adds an entry;
' SetConnectionUser and then UpdateLoginStatus fill in its user and login details. Each change is
' sent out as a ClientConnectionChange broadcast. ExecuteTask and SendClientList address one
' client through the DispatchMessage event, while broadcasts go through BroadcastMessage. Both
' events carry the message bytes serialized once, the message object and a client id. Locker
' guards the dictionary in most members, though IsConnectionActive, HasConnections,
' HandleDisconnect and UpdateLoginStatus read it without taking the lock.
Imports VisualCron
Imports VisualCronService

Namespace ConnectionManagement
Friend Class ConnectionManager
    ''' <summary>
    ''' Keyed by the connection id given to RegisterConnection, which is also copied into
    ''' ConnClass.Id and ClientConnection.Id.
    ''' </summary>
    Public Shared Connections As Dictionary(Of String, ConnClass) = New Dictionary(Of String, ConnClass)
    Private Shared Locker As New Object
    Public Shared Notifier As Notifications.ClientNotifier
    Public Shared Server As Networking.ServerHost = Nothing

#Region "Network functions"
    Private Shared Function GetLocalAddress() As String
        Try
            Dim Address As System.Net.IPAddress = System.Net.IPAddress.Any
            Dim parsedAddress As System.Net.IPAddress = System.Net.IPAddress.Parse(Address.ToString)
            Return parsedAddress.ToString
        Catch ex As Exception
            Return TextDecoder.Decode("")
        End Try
    End Function

    ''' <summary>
    ''' Copies the ClientConnection of every entry into a new list while holding the lock, so
    ''' callers can walk the result without holding Locker.
    ''' </summary>
    Friend Shared Function GetClientConnections() As List(Of VisualCron.ClientConnectionClass)
        Dim cl As New List(Of VisualCron.ClientConnectionClass)
        SyncLock Locker
            For Each c As ConnClass In Connections.Values
                cl.Add(c.ClientConnection)
            Next
        End SyncLock
        Return cl
    End Function

    ''' <summary>
    ''' Gives the first matching tray client in dictionary order, or Nothing. AnyRemoteClient takes
    ''' any tray client. AnyUser needs a matching Windows user name and, unless AnySessionID is set,
    ''' the same session id too. Any other ForegroundExecuteType leaves the Select and returns
    ''' Nothing.
    ''' </summary>
    Friend Shared Function FindClientForContext(ByVal ce As VisualCron.ExecutionContextClass) As VisualCron.ClientConnectionClass
        Select Case ce.ForegroundExecuteType
            Case VisualCron.ExecutionContextClass.ForegroundExecuteT.AnyRemoteClient
                For Each cc As VisualCron.ClientConnectionClass In GetClientConnections()
                    If cc.ClientType = VisualCron.ClientConnectionClass.ClientT.TrayClient Then Return cc
                Next
            Case VisualCron.ExecutionContextClass.ForegroundExecuteT.AnyUser
                For Each cc As VisualCron.ClientConnectionClass In GetClientConnections()
                    If cc.ClientType = VisualCron.ClientConnectionClass.ClientT.TrayClient Then
                        If ce.AnySessionID Then
                            If cc.WindowsUserName = ce.UserName Then Return cc
                        Else
                            If cc.WindowsUserName = ce.UserName And cc.SessionID = ce.SessionID Then
                                Return cc
                            End If
                        End If
                    End If
                Next
        End Select
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Each call gets a fresh GUID as its message id. WaitForResult later uses that id to pair the
    ''' client's reply with this request.
    ''' </summary>
    Friend Shared Function ExecuteTask(ByVal cc As VisualCron.ClientConnectionClass, ByRef Process As VisualCron.TaskProcessClass) As VisualCron.TaskResultClass
        Dim msg As New VisualCron.MessageClass
        msg.MessageType = VisualCron.MessageClass.MType.TaskExecute
        msg.TaskProcess = Process
        Dim newId As Guid = Guid.NewGuid()
        msg.Id = newId.ToString
        RaiseDispatchMessage(msg, cc.Id)
        ' Passes 0 as the timeout when the task's timeout is turned off; see GetTimeoutSeconds.
        Return MessageBoxHelper.WaitForResult(msg.Id, Process.Active, GetTimeoutSeconds(Process.Task.TimeOut))
    End Function

    ''' <summary>
    ''' Adds up the parts in seconds, so 1 h 2 min 3 s gives 3600 + 120 + 3 = 3723. When Use is
    ''' False the result is 0.
    ''' </summary>
    Private Shared Function GetTimeoutSeconds(ByVal h As TimeOutClass) As Integer
        If h.Use Then
            Return ((h.Hours * 3600) + (h.Minutes * 60) + h.Seconds)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Sends the list only to the asking client, as a dispatch rather than a broadcast.
    ''' </summary>
    Friend Shared Sub SendClientList(ByVal client_id As String)
        Dim msg As New VisualCron.MessageClass
        msg.MessageType = VisualCron.MessageClass.MType.ClientConnectionList
        msg.ClientConnectionList = GetClientConnections()
        RaiseDispatchMessage(msg, client_id)
    End Sub

    ''' <summary>
    ''' Reads Count without taking Locker.
    ''' </summary>
    Public Shared Function HasConnections() As Boolean
        If Connections.Count > 0 Then Return True
        Return False
    End Function

#Region "Instance handling"
    ''' <summary>
    ''' Returns False and changes nothing if the id is already registered. The ct value decides
    ''' which stream field gets c and which address is recorded. Any other ct value still adds the
    ''' entry, but with no stream, no address and no ClientType set here.
    ''' </summary>
    Public Shared Function RegisterConnection(ByVal id As String, ByVal c As Object, ByVal ct As VisualCron.ClientConnectionClass.ConnectionT) As Boolean
        SyncLock Locker
            If Connections.ContainsKey(id) Then Return False
            Dim cc As New ConnClass
            cc.Id = id
            cc.ClientConnection.ConnectionType = ct
            cc.ClientConnection.Id = id
            Select Case ct
                Case VisualCron.ClientConnectionClass.ConnectionT.PipeConnection
                    cc.ClientConnection.ClientType = VisualCron.ClientConnectionClass.ClientT.LocalRemoteClient
                    ' c is stored into the typed stream field, so it must be convertible to that
                    ' field's type.
                    cc.PipeStream = c
                    cc.ClientConnection.Address = GetLocalAddress()
                Case VisualCron.ClientConnectionClass.ConnectionT.NetworkConnection
                    cc.ClientConnection.ClientType = VisualCron.ClientConnectionClass.ClientT.RemoteClient
                    cc.NetworkStream = c
                    ' The address comes from the network stream just assigned above.
                    cc.ClientConnection.Address = cc.NetworkStream.RemoteAddress
            End Select
            Connections.Add(id, cc)
            ' Raised inside the SyncLock, so BroadcastMessage handlers run while Locker is held.
            NotifyConnectionChange(cc.ClientConnection, VisualCron.MessageClass.ChangeT.Added)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown id rather than throwing.
    ''' </summary>
    Public Shared Function GetConnection(ByVal id As String) As VisualCronService.ConnClass
        SyncLock Locker
            If Connections.ContainsKey(id) Then Return Connections(id)
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' True only when the id is registered and its entry is marked logged in. Any exception is
    ''' logged and the result is False.
    ''' </summary>
    Public Shared Function IsConnectionActive(ByVal id As String) As Boolean
        Try
            If Connections.ContainsKey(id) Then
                Dim ci As ConnClass = Connections(id)
                Return ci.IsLoggedIn
            End If
        Catch ex As Exception
            Diagnostics2.EventLogger.Log(False, VisualCron.LogClass.EventT.[Error], TextDecoder.Decode("RQByAHIAbwByACAAaQBuACAASQBzAEwAbwBnAGcAZQBkAEkAbgAsACAAZQByAHIAOgAgAA==") & ex.ToString, Nothing, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Unknown ids are ignored. UpdateLoginStatus reads the user set here, so this call has to come
    ''' first.
    ''' </summary>
    Public Shared Sub SetConnectionUser(ByVal id As String, cu As VisualCron.SecUserClass)
        SyncLock Locker
            If Connections.ContainsKey(id) Then
                Dim ci As ConnClass = Connections(id)
                ci.User = cu
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' For a network connection that has a stream, this turns on compression for that stream and
    ''' logs it. The entry stays in Connections. An unknown id makes the indexer throw
    ''' KeyNotFoundException, which is caught and logged.
    ''' </summary>
    Public Shared Sub HandleDisconnect(ByVal id As String)
        Try
            Dim ci As ConnClass = Connections(id)
            If ci.ClientConnection.ConnectionType = VisualCron.ClientConnectionClass.ConnectionT.NetworkConnection AndAlso Not ci.NetworkStream Is Nothing Then
                ci.NetworkStream.UseCompression = True
                Diagnostics2.EventLogger.Log(False, VisualCron.LogClass.EventT.Information, TextDecoder.Decode("QwBvAG0AcAByAGUAcwBzAGkAbwBuACAAcwBlAHQAIABmAG8AcgAgAHUAcwBlAHIAIAAoAA==") + id + TextDecoder.Decode("KQA="), Nothing, Nothing)
            End If
        Catch ex As Exception
            Diagnostics2.EventLogger.Log(False, VisualCron.LogClass.EventT.Error, TextDecoder.Decode("RQByAHIAbwByACAAaQBuACAAUwBlAHQAQwBvAG0AcAByAGUAcwBzAGkAbwBuACwAIABlAHIAcgA6ACAA") & ex.ToString, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Throws, and then logs, if the id is unknown or no User has been set. The fields are written
    ''' in order, so a missing User leaves ClientType already changed but IsLoggedIn untouched and
    ''' no change broadcast sent.
    ''' </summary>
    Public Shared Sub UpdateLoginStatus(ByVal id As String, ByVal li As LoginClass)
        Diagnostics2.EventLogger.Log(False, VisualCron.LogClass.EventT.Information, TextDecoder.Decode("VQBwAGQAYQB0AGkAbgBnACAAbABvAGcAaQBuACAAcwB0AGEAdAB1AHMAIABmAG8AcgA6ACAA") & id, Nothing, Nothing)
        Try
            Dim c As ConnClass = Connections(id)
            c.ClientConnection.ClientType = li.ClientType
            c.ClientConnection.UserId = c.User.Id
            c.IsLoggedIn = True
            c.ClientConnection.WindowsUserName = li.WindowsUserName
            c.ClientConnection.SessionID = li.SessionID
            c.ClientConnection.MachineName = li.MachineName
            NotifyConnectionChange(c.ClientConnection, VisualCron.MessageClass.ChangeT.Updated)
        Catch ex As Exception
            Diagnostics2.EventLogger.Log(False, VisualCron.LogClass.EventT.Error, TextDecoder.Decode("RQByAHIAbwByACAAdwBoAGUAbgAgAHUAcABkAGEAdABpAG4AZwAgAGwAbwBnAGkAbgBzAHQAYQB0AHUAcwAsACAAZQByAHIAOgAgAA==") & ex.ToString, Nothing, Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Tells every client to restart before the old notifier is stopped. The new notifier is stored
    ''' in Notifier only after Start returns.
    ''' </summary>
    Public Shared Sub StartNotifier()
        SendRestartToAll()
        If Notifier IsNot Nothing Then Notifier.Stop()
        Dim nv As New Notifications.ClientNotifier
        nv.Start()
        Notifier = nv
    End Sub

    ''' <summary>
    ''' Sends a single XMLCommand broadcast with no target client id.
    ''' </summary>
    Public Shared Sub SendRestartToAll()
        Diagnostics2.EventLogger.Log(False, VisualCron.LogClass.EventT.Information, TextDecoder.Decode("UwBlAG4AZABpAG4AZwAgAHIAZQBzAHQAYQByAHQAIAB0AG8AIABhAGwAbAAgAGMAbwBuAG4AZQBjAHQAaQBvAG4AcwA="), Nothing, Nothing)
        Dim xc As New VisualCron.XMLCommandClass
        xc.Command = TextDecoder.Decode("UwBFAFIAVgBFAFIAUgBFAFMAVABBAFIAVAA=")
        xc.Message = TextDecoder.Decode("UABPAFIAVABDAEgAQQBOAEcARQA=")
        Dim msg As New VisualCron.MessageClass
        msg.MessageType = VisualCron.MessageClass.MType.XMLCommand
        msg.XMLCommand = xc
        RaiseBroadcastMessage(msg, String.Empty)
    End Sub

    ''' <summary>
    ''' Turns an add or update into a ClientConnectionChange broadcast that carries the full
    ''' connection record.
    ''' </summary>
    Private Shared Sub NotifyConnectionChange(ByVal c As VisualCron.ClientConnectionClass, ByVal ct As VisualCron.MessageClass.ChangeT)
        Dim msg As New VisualCron.MessageClass
        msg.MessageType = VisualCron.MessageClass.MType.ClientConnectionChange
        msg.ClientConnectionChange = New ClientConnectionChangeClass()
        msg.ClientConnectionChange.CC = c
        msg.ClientConnectionChange.ChangeType = ct

        RaiseBroadcastMessage(msg, String.Empty)
    End Sub

#Region "Event connection between NetworkConnection and VCService"
    ''' <summary>
    ''' Both delegates take the serialized bytes, the original message and a client id. Subscribers
    ''' pick them by event, not by signature.
    ''' </summary>
    Public Delegate Sub MessageBroadcastHandler(ByVal msg() As Byte, ByVal cm As VisualCron.MessageClass, ByVal cid As String)
    Public Delegate Sub MessageDispatchHandler(ByVal msg() As Byte, ByVal cm As VisualCron.MessageClass, ByVal cid As String)

    Public Shared Event BroadcastMessage As MessageBroadcastHandler
    Public Shared Event DispatchMessage As MessageDispatchHandler

    ''' <summary>
    ''' Serializes before raising the event, so the work happens even when nothing is subscribed.
    ''' Every handler receives the same byte array.
    ''' </summary>
    Public Shared Sub RaiseBroadcastMessage(ByVal msg As VisualCron.MessageClass, ByVal cid As String)
        Dim data() As Byte = Serialization.Formats.MessageSerializer.Serialize(msg)
        RaiseEvent BroadcastMessage(data, msg, cid)
    End Sub

    ''' <summary>
    ''' Same as RaiseBroadcastMessage, but raises DispatchMessage, which callers here use to reach
    ''' the single client named by cid.
    ''' </summary>
    Public Shared Sub RaiseDispatchMessage(ByVal msg As VisualCron.MessageClass, ByVal cid As String)
        Dim data() As Byte = Serialization.Formats.MessageSerializer.Serialize(msg)
        RaiseEvent DispatchMessage(data, msg, cid)
    End Sub
#End Region

End Class
End Namespace
