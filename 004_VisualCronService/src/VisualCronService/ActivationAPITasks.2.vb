Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Threading

' The service's half of the API protocol: a frame is a serialized MessageClass, GZip-packed when
' the client logged in with compression, as Base64 text ended by one 0x00 byte. A reply carries the
' request's Id and its answer in Data; a push carries no Id.

Namespace VisualCronService

Partial Public Class Handlers

    ''' <summary>
    ''' Sends a serialized message to every logged-in client but the one whose hash code is given
    ''' (0: to all).
    ''' </summary>
    Public Shared Sub SendToAll(ByVal row As Byte(), ByVal hashcode As Integer)
        RaiseEvent SendToAllEvent(row, hashcode)
    End Sub

    ''' <summary>Sends a serialized message to the one logged-in client whose hash code is given.</summary>
    Public Shared Sub SendPrivate(ByVal row As Byte(), ByVal hashcode As Integer)
        RaiseEvent SendPrivateEvent(row, hashcode)
    End Sub

    ''' <summary>A client that logged in gets what is sent to all and what is sent to it.</summary>
    Public Shared Sub Add(ByVal ct As ClientThreadClass)
        SyncLock _Handlers.SyncRoot
            If _Handlers.Contains(ct) Then Exit Sub
            _Handlers.Add(ct)
            AddHandler SendToAllEvent, AddressOf ct.OnSendToAll
            AddHandler SendPrivateEvent, AddressOf ct.OnSendPrivate
        End SyncLock
    End Sub

    Public Shared Sub Remove(ByVal ct As ClientThreadClass)
        SyncLock _Handlers.SyncRoot
            If Not _Handlers.Contains(ct) Then Exit Sub
            _Handlers.Remove(ct)
            RemoveHandler SendToAllEvent, AddressOf ct.OnSendToAll
            RemoveHandler SendPrivateEvent, AddressOf ct.OnSendPrivate
        End SyncLock
    End Sub

End Class

Partial Public Class ConnectionAPI

    Public Shared Sub Remove(ByVal ct As ClientThreadClass)
        SyncLock Connections.SyncRoot
            Connections.Remove(ct.GetHashCode)
        End SyncLock
    End Sub

    ''' <summary>Closes every client connection (the server stops).</summary>
    Public Shared Sub CloseAll()
        Dim all As New ArrayList
        SyncLock Connections.SyncRoot
            all.AddRange(Connections.Values)
        End SyncLock
        For Each ct As ClientThreadClass In all
            ct.Close()
        Next
    End Sub

End Class

Partial Public Class ClientThreadClass

    Private stream As Stream

    ''' <summary>Starts the thread that talks with the client.</summary>
    Private Sub Begin()
        Dim t As New Thread(AddressOf ReadLoop)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Tells the client whether SSL follows (1: the server has a certificate) or not (0), then
    ''' reads frames and answers each until the client goes or the server stops.
    ''' </summary>
    Private Sub ReadLoop()
        Try
            Dim ns As NetworkStream = client.GetStream()
            UseSSL = SocketServerClass.serverCertificate IsNot Nothing
            ns.WriteByte(If(UseSSL, CByte(1), CByte(0)))
            If UseSSL Then
                SslStream = New SslStream(ns, False)
                SslStream.AuthenticateAsServer(SocketServerClass.serverCertificate)
                stream = SslStream
            Else
                stream = ns
            End If
            Dim buffer(8191) As Byte
            Dim frame As New MemoryStream
            While Active
                Dim n As Integer = stream.Read(buffer, 0, buffer.Length)
                If n = 0 Then Exit While
                Dim start As Integer = 0
                For i As Integer = 0 To n - 1
                    If buffer(i) = 0 Then
                        frame.Write(buffer, start, i - start)
                        MessageAPI.Handle(Me, MessageAPI.Deserialize(MessageAPI.Unpack(frame.ToArray())))
                        frame.SetLength(0)
                        start = i + 1
                    End If
                Next
                frame.Write(buffer, start, n - start)
            End While
        Catch ex As Exception When Not Active
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Comm, "Client connection error: " & ex.Message, Nothing)
        End Try
        Close()
    End Sub

    ''' <summary>Sends one serialized message to this client, packed as the client logged in.</summary>
    Public Sub Write(ByVal row As Byte())
        Try
            If ipcClient IsNot Nothing Then
                ipcClient.Send(MessageAPI.Deserialize(row))
                Exit Sub
            End If
            Dim frame As Byte() = MessageAPI.Pack(row, UseCompression)
            SyncLock syncObject
                stream.Write(frame, 0, frame.Length)
                stream.Flush()
            End SyncLock
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Comm, "Could not send to client: " & ex.Message, Nothing)
            Close()
        End Try
    End Sub

    Public Sub OnSendToAll(ByVal row As Byte(), ByVal hashcode As Integer)
        If LoggedIn AndAlso hashcode <> GetHashCode() Then Write(row)
    End Sub

    Public Sub OnSendPrivate(ByVal row As Byte(), ByVal hashcode As Integer)
        If LoggedIn AndAlso hashcode = GetHashCode() Then Write(row)
    End Sub

    ''' <summary>The client logged in with these settings: it now gets pushes.</summary>
    Public Sub SetLoggedIn(ByVal li As LoginClass)
        UseCompression = li.UseCompression
        LoggedIn = True
        Handlers.Add(Me)
    End Sub

    Public Sub Close()
        SyncLock syncObject
            If Not Active Then Exit Sub
            Active = False
            LoggedIn = False
            Handlers.Remove(Me)
            ConnectionAPI.Remove(Me)
            If client IsNot Nothing Then client.Close()
            client = Nothing
        End SyncLock
        LogAPI.Log(LogAPI.EventType.Comm, "Client disconnected", Nothing)
    End Sub

End Class

Partial Public Class MessageAPI

    ''' <summary>The API's own serializer, so both sides speak alike.</summary>
    Public Shared Function Serialize(ByVal msg As MessageClass) As Byte()
        Return Global.Serialization.Formats.MessageSerializer.Serialize(msg)
    End Function

    Public Shared Function Deserialize(ByVal row As Byte()) As MessageClass
        Return DirectCast(Global.Serialization.Formats.MessageSerializer.Deserialize(row), MessageClass)
    End Function

    ''' <summary>A serialized message as a frame: GZip (when asked), Base64, one 0x00 byte.</summary>
    Public Shared Function Pack(ByVal row As Byte(), ByVal compress As Boolean) As Byte()
        If compress Then row = Global.App.Compression.StringCodec.Compress(row)
        Dim text As String = Convert.ToBase64String(row)
        Dim frame(text.Length) As Byte
        System.Text.Encoding.ASCII.GetBytes(text, 0, text.Length, frame, 0)
        Return frame
    End Function

    ''' <summary>
    ''' A frame (without its 0x00) back to the serialized message. A client packs with GZip when it
    ''' uses compression, which the server learns only at its login, so the GZip header tells.
    ''' </summary>
    Public Shared Function Unpack(ByVal frame As Byte()) As Byte()
        Dim row As Byte() = Convert.FromBase64String(System.Text.Encoding.ASCII.GetString(frame))
        If row.Length > 1 AndAlso row(0) = &H1F AndAlso row(1) = &H8B Then row = Global.App.Compression.StringCodec.Decompress(row)
        Return row
    End Function

    ''' <summary>Answers the request msg of the client with data.</summary>
    Public Shared Sub Reply(ByVal ct As ClientThreadClass, ByVal msg As MessageClass, ByVal data As Object)
        Dim answer As New MessageClass
        answer.MessageType = msg.MessageType
        answer.Id = msg.Id
        answer.Data = data
        ct.Write(Serialize(answer))
    End Sub

    ''' <summary>A message that carries data without an Id: the client files it where it belongs.</summary>
    Public Shared Function Push(ByVal data As Object) As Byte()
        Dim msg As New MessageClass
        msg.MessageType = MessageClass.MType.Sync
        msg.Data = data
        Return Serialize(msg)
    End Function

    ''' <summary>
    ''' Answers one message of a client. Until it has logged in, a client gets an answer to Login
    ''' only. The XML commands are matched by their names as the API sends them.
    ''' </summary>
    Public Shared Sub Handle(ByVal ct As ClientThreadClass, ByVal msg As MessageClass)
        If Not ct.LoggedIn AndAlso msg.MessageType <> MessageClass.MType.Login Then Exit Sub
        Select Case msg.MessageType
            Case MessageClass.MType.Login
                Dim result As New LoginResultClass
                result.User = PermissionsAPI.Login(msg.Login.UserName, msg.Login.PassWord)
                If result.User Is Nothing Then
                    result.Result = LoginResultClass.ResultT.Failed
                    LogAPI.Log(LogAPI.EventType.Comm, "Login refused for user: " & msg.Login.UserName, Nothing)
                Else
                    result.Result = LoginResultClass.ResultT.Success
                    ct.SetLoggedIn(msg.Login)
                    LogAPI.Log(LogAPI.EventType.Comm, "User logged in: " & msg.Login.UserName, Nothing)
                End If
                Reply(ct, msg, result)
            Case MessageClass.MType.Ping
                LogAPI.Log(LogAPI.EventType.Comm, "Ping from client", Nothing)
                Reply(ct, msg, PingClass.EnumPingResult.Success)
            Case MessageClass.MType.Sync
                SyncClient(ct)
                Reply(ct, msg, SyncClass.SyncT.All)
            Case MessageClass.MType.Request
                Reply(ct, msg, CInt(ReplyKind.Wait))
            Case MessageClass.MType.XmlEncodedMessage
                Select Case msg.XMLCommand.Command
                    Case "UwBFAFIAVgBFAFIAUwBFAFQAVABJAE4ARwBTAFIARQBRAA=="
                        Reply(ct, msg, GetServerSettings())
                    Case "UwBFAFIAVgBFAFIAUwBUAEEAVABVAFMAUgBFAFEA"
                        SettingsAPI.ServerOn = Boolean.Parse(msg.XMLCommand.Message)
                        LogAPI.Log(LogAPI.EventType.Info, "Server " & If(SettingsAPI.ServerOn, "started", "stopped") & " by a client", Nothing)
                        Handlers.SendToAll(Push(GetServerSettings()), 0)
                        Reply(ct, msg, True)
                    Case "TABJAEMARQBOAFMARQBSAEUAUQA="
                        Dim lic As New LicenseClass
                        lic.Status = SettingsAPI.LicenseStatus
                        lic.TrialEndTime = SettingsAPI.TrialEndTime
                        Reply(ct, msg, lic)
                End Select
            Case MessageClass.MType.UpdateConditionSet, MessageClass.MType.RemoveConditionSet,
                 MessageClass.MType.NotificationAddUpdate, MessageClass.MType.NotificationDelete,
                 MessageClass.MType.SecUserAdd, MessageClass.MType.SecUserRemove,
                 MessageClass.MType.CertificateAdd, MessageClass.MType.CertificateDelete,
                 MessageClass.MType.PGPKeyRing_Add_Request, MessageClass.MType.PGPKeyRing_Delete_Request,
                 MessageClass.MType.AddUpdateTimeExceptionCollection, MessageClass.MType.DeleteTimeException,
                 MessageClass.MType.DeleteTimeExceptionCollection, MessageClass.MType.RunTask, MessageClass.MType.VCKillProcess
                HandleCollection(ct, msg)
        End Select
    End Sub

    Public Shared Function GetServerSettings() As ServerSettingsClass
        Dim s As New ServerSettingsClass
        s.ServerOn = SettingsAPI.ServerOn
        s.ServerLanguageId = SettingsAPI.ServerLanguageId
        Return s
    End Function

    ''' <summary>Sends the client the server's objects: jobs (each with its task), time exceptions, notifications, users.</summary>
    Private Shared Sub SyncClient(ByVal ct As ClientThreadClass)
        Dim items As New ArrayList
        SyncLock JobAPI.JobLock
            For Each de As DictionaryEntry In JobAPI.Jobs
                items.Add(ToJobClass(CType(de.Value, Job)))
            Next
        End SyncLock
        SyncLock TimeExceptionsAPI.TimeExceptionSet.SyncRoot
            items.AddRange(TimeExceptionsAPI.TimeExceptionSet.Values)
        End SyncLock
        SyncLock NotificationsAPI.Notifications
            items.AddRange(NotificationsAPI.Notifications.Values)
        End SyncLock
        For Each u As SecUserClass In PermissionsAPI.GetUsers()
            items.Add(u)
        Next
        AddCollections(items)
        For Each o As Object In items
            Handlers.SendPrivate(Push(o), ct.GetHashCode)
        Next
    End Sub

    ''' <summary>The service's job as the API's model holds it: the job and its one task.</summary>
    Public Shared Function ToJobClass(ByVal j As Job) As JobClass
        Dim jc As New JobClass
        jc.Id = j.Id
        jc.Name = j.Name
        jc.Description = j.Description
        jc.Stats.DateCreated = j.DateCreated
        jc.Stats.DateModified = j.DateModified
        jc.Stats.DateNextExecution = j.DateNextExecution
        jc.Stats.ExecutionTime = j.ExecutionTime
        jc.Stats.NoExecutes = CInt(j.NoExecutes)
        Dim t As New TaskClass
        t.Id = j.Id
        t.JobId = j.Id
        t.Name = j.Name
        Select Case j.Type
            Case JobAPI.Types.Execute : t.TaskType = TaskClass.TaskT.PSTASK_EXECUTE
            Case JobAPI.Types.HTTP : t.TaskType = TaskClass.TaskT.PSTASK_TYPE_HTTP
            Case JobAPI.Types.Kill : t.TaskType = TaskClass.TaskT.PSTASK_TYPE_KILL
            Case JobAPI.Types.SendKeys : t.TaskType = TaskClass.TaskT.PSTASK_TYPE_SENDKILL
            Case JobAPI.Types.Reminder : t.TaskType = TaskClass.TaskT.PSTASK_TYPE_DESKTOP_NOTIFIER
        End Select
        t.Execute.CmdLine = j.CmdLine
        t.Execute.Arguments = j.Arguments
        t.Execute.WorkingDirectory = j.WorkingDirectory
        t.Execute.UseShellExecute = j.UseShellExecute
        t.Execute.UseCredentials = j.UseCredentials
        jc.Tasks.Add(t)
        Return jc
    End Function

    ''' <summary>How the client waits for replies (the API's Server.ReplyKind, sent as its number).</summary>
    Public Enum ReplyKind
        Wait
        Store
        Contains
    End Enum

End Class

End Namespace
