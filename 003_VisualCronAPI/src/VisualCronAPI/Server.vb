Imports VisualCron
Imports App.Placeholders

Namespace VisualCronAPI
''' <summary> The Server object is the main object that you will use to Send and receive messages to and from the VisualCron Server. </summary>
<ComClass()> Public Class Server
    ' Attribute Members.
    Public InvokeControl As System.Windows.Forms.Control

    ''' <summary>Holds the busy state used while sending and waiting for replies.</summary>
    Private _busy As Boolean
    ''' <summary>Holds the servers authentication status.</summary>
    Private _authenticated As Boolean
    ''' <summary>Holds the server time difference.</summary>
    Private _serverTimeDiff As Long
    ''' <summary>Holds the synchronization status of the server connection.</summary>
    Private _inSync As Boolean = False

    ''' <summary>
    ''' Each collection gets this server so it can send through it. These field initializers run
    ''' before any constructor code.
    ''' </summary>
    Public ClientConnections As New ClientConnections(Me)
    Public Jobs As New Jobs(Me)
    Public Certificates As New Certificates(Me)
    Public PGPKeyRings As New PGPKeyRings(Me)
    Public Conditions As New Conditions(Me)
    Public Connections As New Connections(Me)
    Public Credentials As New Credentials(Me)
    Public Notifications As New Notifications(Me)
    Public Permissions As New Permissions(Me)
    Public Processes As New Processes(Me)
    Public TimeExceptions As New TimeExceptions(Me)
    Public License As New License()
    Public Variables As New Variables(Me)
    Public ConnectionHandler As New Connection()

    ''' <summary>Holds a reference to the VisualCron IPC Client.</summary>
    Friend _ipcClient As Client = Nothing
    ''' <summary>Holds the current server status.</summary>
    Private _status As StatusT = StatusT.Disconnected
    ''' <summary>Holds the servers Protocol.</summary>
    Private _protocol As String
    ''' <summary>Holds the server connection status.</summary>
    Private _connected As Boolean
    ''' <summary>
    ''' This starts as Wait until it is changed elsewhere.
    ''' </summary>
    Friend _replyKind As ReplyKind = ReplyKind.Wait
    ''' <summary>Enumerates the reply kinds.</summary>
    Friend Enum ReplyKind
        Wait
        Store
        Contains
    End Enum
    Friend _loggedUser As VisualCron.SecUserClass = Nothing
    Friend _replies As New Dictionary(Of String, Object)
    ''' <summary>
    ''' This lock is Shared, so every Server instance in the process serializes its reply access on
    ''' this one object.
    ''' </summary>
    Friend Shared _syncLock As New Object
    ''' <summary>Holds the servers settings.</summary>
    Private _settings As New VisualCron.ServerSettingsClass
    ''' <summary>Changes the number of milliseconds to wait before checking if there is a reply from the server.</summary>
    Private _sleepMs As Integer = 20

    ''' <summary>Gets the servers settings.</summary>
    Public ReadOnly Property Settings() As VisualCron.ServerSettingsClass
        Get
            Return _settings
        End Get
    End Property

    Friend Sub SetSettings(ByVal Value As VisualCron.ServerSettingsClass)
        _settings = Value
    End Sub

    Friend Function GetBusy() As Boolean
        Return _busy
    End Function

    Friend Sub SetBusy(ByVal Value As Boolean)
        _busy = Value
    End Sub

    ''' <summary>Gets the servers authentication status.</summary>
    Public Property Authenticated() As Boolean
        Get
            Return _authenticated
        End Get
        Friend Set(ByVal Value As Boolean)
            _authenticated = Value
        End Set
    End Property
    ''' <summary>Gets the server connection synchronization status.</summary>
    Public Property InSync() As Boolean
        Get
            Return _inSync
        End Get
        Friend Set(ByVal Value As Boolean)
            _inSync = Value
        End Set
    End Property
    ''' <summary>Gets the current server status.</summary>
    Public ReadOnly Property Status() As StatusT
        Get
            Return _status
        End Get
    End Property

    Friend Sub SetStatus(ByVal Value As StatusT)
        _status = Value
    End Sub

    ' Public Members.
    ''' <summary>Exception that occurs when a function is called but the Server isn't connected.</summary>
    <DoNotObfuscate()> Public Class NotConnectedException
        Inherits Exception

        Public Sub New()
            MyBase.New(StringDecoder.Decode("VABoAGUAIABTAGUAcgB2AGUAcgAgAGkAcwAgAG4AbwB0ACAAYwBvAG4AbgBlAGMAdABlAGQALgA="))
        End Sub
    End Class

    ''' <summary>Exception that occurs when a function is called but the Server isn't implemented.</summary>
    <DoNotObfuscate()> Public Class NotImplementedException
        Inherits Exception

        Public Sub New()
            MyBase.New(StringDecoder.Decode("VABoAGkAcwAgAGYAdQBuAGMAdABpAG8AbgAgAGkAcwAgAG4AbwB0ACAAeQBlAHQAIABpAG0AcABsAGUAbQBlAG4AdABlAGQALgA="))
        End Sub
    End Class

    ''' <summary>Exception that occurs when a reply was expected but the Server didn't responded within the reply time limit.</summary>
    <DoNotObfuscate()> Public Class ReplyTimeoutException
        Inherits Exception

        Public Sub New()
            MyBase.New(StringDecoder.Decode("RQB4AHAAZQBjAHQAZQBkACAAcgBlAHAAbAB5ACAAaABhAHMAIABuAG8AdAAgAGIAZQBlAG4AIAByAGUAYwBlAGkAdgBlAGQAIAB3AGkAdABoAGkAbgAgAHQAaQBtAGUAIABwAGUAcgBpAG8AZAAuAA=="))
        End Sub
    End Class

    ''' <summary>Enumerates the servers connections status.</summary>
    Public Enum StatusT
        ''' <summary>Server is connected.</summary>
        Connected
        ''' <summary>Server is connecting.</summary>
        Connecting
        ''' <summary>Server is disconnected.</summary>
        Disconnected
    End Enum

    ''' <summary>Gets or sets the Server time difference between the client and server in milliseconds.</summary>
    Public Property ServerTimeDiff() As Long
        Get
            Return _serverTimeDiff
        End Get
        Set(ByVal Value As Long)
            _serverTimeDiff = Value
        End Set
    End Property

    ''' <summary>Gets the Server time.</summary>
    Public ReadOnly Property ServerTime() As Date
        Get
            ' A positive difference puts server time ahead of local time. For example, 1500 gives
            ' local time plus 1.5 seconds.
            Return Now.AddMilliseconds(ServerTimeDiff)
        End Get
    End Property

    ''' <summary>Gets or sets the server protocol.</summary>
    Public Property Protocol() As String
        Get
            Return _protocol
        End Get
        Set(ByVal Value As String)
            _protocol = Value
        End Set
    End Property

    ''' <summary>Gets the server connection status.</summary>
    Public ReadOnly Property Connected() As Boolean
        Get
            Return _connected
        End Get
    End Property

    Friend Sub SetConnected(ByVal Value As Boolean)
        _connected = Value
    End Sub

    ''' <summary>Using this function you can retrieve variables from the server (faster than using the Variables object).</summary>
    Public Function GetVar(ByVal strVariable As String) As String
        Dim o As New PlaceholderExpander With {._server = Me}

        Return o.Expand(strVariable, False)
    End Function

    Friend Function WaitForReply(ByVal Code As String) As Object
        Dim obj As Object = Nothing
        Dim Tries As Integer = 0

        ' The wait ends when a reply for this code arrives, when the busy flag is cleared, or when
        ' the timeout passes.
        Do While GetBusy() And Not HasReply(Code)
            System.Threading.Thread.Sleep(_sleepMs)

            Tries += 1

            ' The timeout is in seconds and is measured by counting sleeps, not by the clock. With
            ' a 20 ms sleep and a TimeOut of 30, the loop exits after 1501 tries, because 20 *
            ' 1501 / 1000 = 30.02. A TimeOut of 0 waits as long as the busy flag stays set.
            If ConnectionHandler.TimeOut <> 0 AndAlso _sleepMs * Tries / 1000 > ConnectionHandler.TimeOut Then
                Exit Do
            End If
        Loop

        SyncLock _syncLock
            ' If the busy flag was cleared while waiting, every pending reply is dropped, not just
            ' this one, and the caller gets a ReplyTimeoutException.
            If GetBusy() Then
                If _replies.ContainsKey(Code) Then
                    obj = _replies.Item(Code)
                    _replies.Remove(Code)
                End If
            Else
                _replies.Clear()
            End If
        End SyncLock

        ' A reply stored as Nothing cannot be told apart from no reply, so it also raises
        ' ReplyTimeoutException.
        If obj Is Nothing Then
            SyncLock _syncLock
                _replies.Remove(Code)
            End SyncLock
            Throw New ReplyTimeoutException
        End If

        Return obj
    End Function

    Friend Sub StoreValue(ByVal Code As String, ByVal Value As Object)
        SyncLock _syncLock
            ' Dictionary.Add throws ArgumentException if a reply with the same code is already
            ' stored and not yet taken.
            _replies.Add(Code, Value)
        End SyncLock
    End Sub

    Private Function HasReply(ByVal Code As String) As Boolean
        SyncLock _syncLock
            HasReply = _replies.ContainsKey(Code)
        End SyncLock
    End Function

    Private Function ChangeServerStatus(ByVal Value As Boolean) As Boolean
        ' _loggedUser must be set before this runs, because its Sec member is read here. Without
        ' permission, or if Send fails, the function returns False, the default for Boolean.
        If Permissions.HasPermission(_loggedUser.Sec.ServerSettings.Edit) Then
            Dim Xml As New VisualCron.XMLCommandClass

            Xml.Command = StringDecoder.Decode("UwBFAFIAVgBFAFIAUwBUAEEAVABVAFMAUgBFAFEA")

            ' The message sent asks for the opposite of the current ServerOn setting.
            If Settings.ServerOn Then Xml.Message = Boolean.FalseString Else Xml.Message = Boolean.TrueString

            Dim Message As New MessageClass
            Message.XMLCommand = Xml
            Message.MessageType = VisualCron.MessageClass.MType.XmlEncodedMessage

            ' The id is read before sending so the reply can be matched to it in WaitForReply.
            Dim MessageID As String = Message.SetId

            If Send(Message) Then
                Return DirectCast(WaitForReply(MessageID), Boolean)
            End If
        End If
    End Function

    ''' <summary>Disconnects form the server.</summary>
    Public Function Disconnect() As Boolean
        Try
            Select Case ConnectionHandler.ConnectionType
                Case Connection.ConnectionT.Local
                    Return ConnectionHandler.IpcClient.Disconnect
                Case Connection.ConnectionT.Remote
                    Return ConnectionHandler.ChannelHandle.MarkDisconnected
            End Select
        Catch ex As Exception
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Err, StringDecoder.Decode("RQByAHIAbwByACAAaQBuACAARABpAHMAYwBvAG4AbgBlAGMAdAAsACAAZQByAHIAOgAgAA==") & ex.ToString)
        End Try

        ' This is also reached for a connection type that neither case handles.
        Return False
    End Function

    ''' <summary>Pings the Server.</summary>
    Public Function Ping() As VisualCron.PingClass.EnumPingResult
        Dim Message As New MessageClass

        Message.Ping = New PingClass
        Message.MessageType = VisualCron.MessageClass.MType.Ping
        Dim MessageID As String = Message.SetId()

        If Send(Message) Then
            Dim Reply As Object = WaitForReply(MessageID)

            If Not Reply Is Nothing Then
                Return DirectCast(Reply, PingClass.EnumPingResult)
            End If
        End If

        Return PingClass.EnumPingResult.Failed
    End Function

    Friend Function Login() As LoginResultClass.ResultT
        Dim LoginInfo As New LoginClass

        LoginInfo.UserName = ConnectionHandler.UserName
        LoginInfo.PassWord = ConnectionHandler.PassWord
        LoginInfo.UseCompression = ConnectionHandler.UseCompression
        LoginInfo.ClientType = ConnectionHandler.ClientType

        Dim Message As New MessageClass
        Message.MessageType = MessageClass.MType.Login
        Message.Login = LoginInfo

        Dim MessageID As String = Message.SetId

        ' If Send fails, the function ends without a Return and yields the enum's default value,
        ' zero. On success the reply names the user now logged in.
        If Send(Message) Then
            Dim Result As LoginResultClass = DirectCast(WaitForReply(MessageID), LoginResultClass)
            If Result.Result = LoginResultClass.ResultT.Success Then _loggedUser = Result.User
            Return Result.Result
        End If
    End Function

    Friend Function Sync() As VisualCron.SyncClass.SyncT
        Dim SyncRequest As New SyncClass
        Dim Message As New MessageClass

        SyncRequest.SyncType = VisualCron.SyncClass.SyncT.All

        Message.MessageType = MessageClass.MType.Sync
        Message.Sync = SyncRequest

        Dim MessageID As String = Message.SetId

        ' If Send fails, the function ends without a Return and yields the enum's default value,
        ' zero.
        If Send(Message) Then
            Return DirectCast(WaitForReply(MessageID), VisualCron.SyncClass.SyncT)
        End If
    End Function

    Friend Function GetServerSettings() As VisualCron.ServerSettingsClass
        Dim Xml As New VisualCron.XMLCommandClass

        Xml.Command = StringDecoder.Decode("UwBFAFIAVgBFAFIAUwBFAFQAVABJAE4ARwBTAFIARQBRAA==")

        Dim Message As New MessageClass
        Message.MessageType = VisualCron.MessageClass.MType.XmlEncodedMessage
        Message.XMLCommand = Xml

        Dim MessageID As String = Message.SetId

        ' WaitForReply throws on timeout, so Nothing is returned only when the message could not
        ' be sent.
        If Send(Message) Then
            Return DirectCast(WaitForReply(MessageID), VisualCron.ServerSettingsClass)
        Else
            Return Nothing
        End If
    End Function

    Friend Function RequestReplyKind() As ReplyKind
        Dim Message As New MessageClass

        Message.MessageType = MessageClass.MType.Request
        Message.MessageRequest = New MessageRequestClass
        Message.MessageRequest.RequestType = MessageRequestClass.RequestT.Stage
        Dim MessageID As String = Message.SetId

        ' If Send fails, the function ends without a Return and yields ReplyKind.Wait, the zero
        ' value.
        If Send(Message) Then
            Return DirectCast(WaitForReply(MessageID), ReplyKind)
        End If
    End Function

    Friend Sub LogLicenseStatus()
        ' Try to get license.
        Dim Xml As New VisualCron.XMLCommandClass
        Dim Command As String = "TABJAEMARQBOAFMARQBSAEUAUQA="


        Xml.Command = StringDecoder.Decode(Command)

        Dim Message As New MessageClass()
        Message.MessageType = VisualCron.MessageClass.MType.XmlEncodedMessage
        Message.XMLCommand = Xml

        Dim MessageID As String = Message.SetId

        If Send(Message) Then
            ' WaitForReply throws if no reply arrives, so the status is taken and logged only after
            ' a reply comes back.
            Dim LicenseInfo As VisualCron.LicenseClass = DirectCast(WaitForReply(MessageID), VisualCron.LicenseClass)
            License.LicenseStatus = LicenseInfo.Status
            License.TrialEndTime = LicenseInfo.TrialEndTime

            LogAPI.WriteLogEntry(LogAPI.LogEventType.Notice, License.GetLicenseStatusText)
        End If
    End Sub

    ''' <summary>Attempts to start the server.</summary>
    Public Function Start() As Boolean
        ' When the cached settings already show the server as on, this returns False without
        ' sending anything.
        If Settings.ServerOn = True Then Return False

        Return ChangeServerStatus(False)
    End Function

    ''' <summary>Attempts to stop the server.</summary>
    Public Function [Stop]() As Boolean
        ' When the cached settings already show the server as off, this returns False without
        ' sending anything.
        If Settings.ServerOn = False Then Return False

        Return ChangeServerStatus(False)
    End Function

    ''' <summary>Sends a message to the VisualCron Server.</summary>
    ''' <param name="obj">The Message object to be send to the VisualCron Server.</param>
    Public Function Send(ByVal obj As Object) As Boolean
        ' Nothing is sent unless the busy flag is set, and a False result lets callers skip
        ' waiting for a reply.
        If GetBusy() Then
            Select Case ConnectionHandler.ConnectionType
                Case Connection.ConnectionT.Local
                    ' Local connections report the IPC client's own result. Remote sends report
                    ' True once SendMessage returns.
                    Return ConnectionHandler.IpcClient.Send(obj)
                Case Connection.ConnectionT.Remote
                    ConnectionHandler.ChannelHandle.SendMessage(obj, False)
            End Select

            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
