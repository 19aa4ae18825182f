' Configures, opens or reuses a protocol client inside the shared Clients container for a stored
' connection, and returns that container. MakeConnection first records the connection and variable
' replacer as shared state and closes a pending Session. It then branches on the protocol. SSH
' clients are configured but never opened here. Telnet-family sessions are opened and waited on
' before credentials are sent. An SFTP client is built and opened only once. Every other protocol
' type falls through to FTP/FTPS setup with certificate, proxy, SSL mode, open and login. Most
' failures are not thrown: they set HasError, stop the running task with exit code 77777, append
' output and log, so callers must check HasError.
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Communications
Imports VisualCron
Imports VisualCronAPI
Imports SBSimpleFTPS
Imports SBSimpleSftp
Imports SBSimpleSSH
Imports SBX509
Imports SBCustomCertStorage
Imports SBSSLCommon

Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
  Partial Friend Class ConnectionHandler
    Implements IDisposable

    'Returns only the connection object
    Public Function MakeConnection(connection As ConnectionClass, isTarget As Boolean, replacer As VisualCronService.VariableReplacerClass, Optional reportErrors As Boolean = True) As ClientContainer
      Dim accountInfo As String
      Dim header As String
      Dim certificate As TElX509Certificate
      Dim message As String

      ' Extended logging writes a debug line naming the protocol and connection before any work is
      ' done.
      If DebugSettings.ExtendedLogging Then
        LogWriter.WriteLog(False, LogClass.EventT.Debug, StringStore.Texts.GetText(72500) & LangAPI.GetProtocolTypeString(connection.ProtocolType) & StringStore.Texts.GetText(502) & VisualCronAPI.Connections.GetConnectionNameString(connection) & StringStore.Texts.GetText(372), RunningTask)
      End If

      ' CurrentConnection and VariableReplacer stay as shared state on this handler, so later
      ' calls and event handlers see the connection of the latest MakeConnection call.
      ' CurrentConnection is the same object as connection for the rest of this method.
      CurrentConnection = connection
      VariableReplacer = replacer
      ' PrepareConnection is skipped while a close is still pending; each protocol branch below
      ' handles that flag first.
      If Not ClosePending Then
        PrepareConnection(connection)
      End If

      Select Case connection.ProtocolType
        Case ConnectionClass.ProtocolT.SSH
          ' A pending close is settled before reuse: a failure to close Session marks the handler
          ' as failed and deactivates the task but does not stop configuration, and the flag is
          ' cleared either way.
          If ClosePending Then
            Try
              Session.Close()
            Catch ex As Exception
              HasError = True
              If RunningTask IsNot Nothing Then
                RunningTask.Active = False
              End If
              LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(72586), Nothing, Nothing)
            End Try
            ClosePending = False
          End If
          ConnectionId = connection.Id
          ' The SSH client is created once and then reconfigured on every call, so settings from
          ' an earlier connection are overwritten rather than kept.
          If Clients.SshClient Is Nothing Then
            Clients.SshClient = New TElSimpleSSHClient()
          End If
          ' All 16 MAC flags are cleared first so that only indices 2 and 0, enabled next, are
          ' offered regardless of what a reused client had set.
          For macIndex As Short = 0 To 15
            Clients.SshClient.MacAlgorithms(macIndex) = False
          Next
          Clients.SshClient.MacAlgorithms(2) = True
          Clients.SshClient.MacAlgorithms(0) = True
          Clients.SshClient.Port = CurrentConnection.Port
          Clients.SshClient.MaxSSHPacketSize = connection.MaxPacketSize
          Clients.SshClient.AutoAdjustCiphers = connection.AutoAdjustCiphers
          Clients.SshClient.RequestTerminal = True
          ' TimeOut is stored in seconds and the client expects milliseconds, so a TimeOut of 30
          ' becomes 30000.
          Clients.SshClient.CommandTimeout = connection.TimeOut * 1000
          ConfigureSshAlgorithms()
          ApplySshSettings(connection)
          ' Only the address assignment is guarded; both catch blocks record the same failure
          ' details, and Clients is returned whether or not it succeeded.
          Try
            Clients.SshClient.Address = VariableText.Resolve(connection.Host)
          Catch ex As SocketException
            message = StringStore.Texts.GetText(72888) & ex.Message
            HasError = True
            If RunningTask IsNot Nothing Then
              RunningTask.Active = False
              RunningTask.Task.Stats.ExitCode = 77777
              RunningTask.Task.Stats.Result = message
            End If
            AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
            LogWriter.WriteLog(False, LogClass.EventT.Error, message, RunningTask)
          Catch ex As Exception
            message = StringStore.Texts.GetText(72888) & ex.Message
            HasError = True
            If RunningTask IsNot Nothing Then
              RunningTask.Active = False
              RunningTask.Task.Stats.ExitCode = 77777
              RunningTask.Task.Stats.Result = message
            End If
            AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
            LogWriter.WriteLog(False, LogClass.EventT.Error, message, RunningTask)
          End Try
          Return Clients

        ' Telnet, Rsh, Rlogin and Rexec share one terminal client, which is reused across calls,
        ' while the reader and session are rebuilt each time.
        Case ConnectionClass.ProtocolT.Telnet, ConnectionClass.ProtocolT.Rsh, ConnectionClass.ProtocolT.Rlogin, ConnectionClass.ProtocolT.Rexec
          If ClosePending Then
            ClosePending = False
          End If
          ConnectionId = connection.Id
          If Clients.TerminalClient Is Nothing Then
            Clients.TerminalClient = New Terminal()
          End If
          ApplyConnectionSettings(connection)
          Clients.TerminalClient.Protocol = CType(0, Communications.ProtocolType)
          Clients.TerminalClient.RemoteHost = VariableText.Resolve(connection.Host)
          Clients.TerminalClient.RemotePort = connection.Port
          ' The emulation numbers are not in declaration order: VT52 maps to 3 and VT320 to 2. An
          ' emulation type not listed keeps the client's previous value.
          Select Case connection.EmulationType
            Case ConnectionClass.EmulationT.VT100
              Clients.TerminalClient.Emulation = CType(0, EmulationType)
            Case ConnectionClass.EmulationT.VT220
              Clients.TerminalClient.Emulation = CType(1, EmulationType)
            Case ConnectionClass.EmulationT.VT52
              Clients.TerminalClient.Emulation = CType(3, EmulationType)
            Case ConnectionClass.EmulationT.VT320
              Clients.TerminalClient.Emulation = CType(2, EmulationType)
            Case ConnectionClass.EmulationT.ANSI
              Clients.TerminalClient.Emulation = CType(4, EmulationType)
            Case ConnectionClass.EmulationT.Linux
              Clients.TerminalClient.Emulation = CType(5, EmulationType)
          End Select
          Clients.TerminalClient.CodePage = connection.CodePage
          ' The terminal size is fixed at 80 columns by 25 rows whatever the connection holds.
          Clients.TerminalClient.Columns = 80
          Clients.TerminalClient.Rows = 25
          Clients.TerminalClient.Bell = False
          ' Clearing triggers stops triggers left on a reused client from firing in the new
          ' session.
          Clients.TerminalClient.Triggers.Clear()
          TerminalReader = New TReader(Clients.TerminalClient.Buffers)
          TerminalSession = Clients.TerminalClient.NewSession()
          ' Events are attached before OpenConnection; the wait loop below only ends when
          ' TerminalReady becomes non-Nothing, which this method never sets itself.
          AttachTerminalEvents()
          TerminalSession.OpenConnection()
          ' Blocks the calling thread, checking every 100 ms, until TerminalReady is no longer
          ' Nothing; after the connection's timeout (in seconds) it gives up with HasError set.
          Dim readyWait As Integer = 0
          Do While TerminalReady Is Nothing
            ' With a TimeOut of 10 the limit is 10000 ms, reached after 100 sleeps of 100 ms;
            ' Clients is still returned, so only HasError shows the failure.
            If readyWait >= connection.TimeOut * 1000 Then
              HasError = True
              Return Clients
            End If
            Thread.Sleep(100)
            readyWait += 100
          Loop
          ' A fixed 500 ms pause follows readiness before any user data is set or sent.
          Thread.Sleep(500)
          ' For Rsh, Rlogin and Rexec the user fields are assigned after the session was already
          ' opened.
          Select Case connection.ProtocolType
            Case ConnectionClass.ProtocolT.Rsh
              Clients.TerminalClient.RshRemoteUser = VariableText.Resolve(connection.UserName)
              Clients.TerminalClient.RshLocalUser = VariableText.Resolve(connection.PassWord)
              Clients.TerminalClient.RshCommandLine = ""
            Case ConnectionClass.ProtocolT.Rlogin
              Clients.TerminalClient.RloginRemoteUser = VariableText.Resolve(connection.UserName)
              Clients.TerminalClient.RloginLocalUser = VariableText.Resolve(connection.PassWord)
            Case ConnectionClass.ProtocolT.Rexec
              Clients.TerminalClient.RexecRemoteUser = VariableText.Resolve(connection.UserName)
              Clients.TerminalClient.RexecRemotePassword = VariableText.Resolve(connection.PassWord)
              Clients.TerminalClient.RexecCommandLine = ""
            Case ConnectionClass.ProtocolT.Telnet
              ' Telnet logs in by sending the resolved user name, pausing 500 ms, then sending the
              ' password. A NewLineType other than LF or CRLF sends nothing.
              Select Case connection.NewLineType
                Case ConnectionClass.NewLineT.LF
                  SendLine(VariableText.Resolve(connection.UserName))
                  Thread.Sleep(500)
                  SendLine(VariableText.Resolve(connection.PassWord))
                Case ConnectionClass.NewLineT.CRLF
                  SendLine(VariableText.Resolve(connection.UserName))
                  Thread.Sleep(500)
                  SendLine(VariableText.Resolve(connection.PassWord))
              End Select
          End Select
          ' A final 500 ms pause gives the remote side time before the caller starts using the
          ' session.
          Thread.Sleep(500)
          Return Clients

        ' Unlike SSH, the SFTP close-failure path also appends a message to the task output.
        Case ConnectionClass.ProtocolT.SFTP
          If ClosePending Then
            Try
              Session.Close()
            Catch ex As Exception
              HasError = True
              If RunningTask IsNot Nothing Then
                RunningTask.Active = False
              End If
              AppendOutput(StringStore.Texts.GetText(72536))
              LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(72586), Nothing, Nothing)
            End Try
            ClosePending = False
          End If
          ConnectionId = connection.Id
          ' An existing SFTP client is returned as is, so a second call never applies the new
          ' connection's settings or opens again; only ConnectionId is updated.
          If Clients.SftpClient IsNot Nothing Then
            Return Clients
          End If
          Clients.SftpClient = New TElSimpleSFTPClient()
          Clients.SftpClient.SocketTimeout = connection.TimeOut * 1000
          ' Same MAC restriction as for SSH: all 16 flags cleared, then indices 2 and 0 enabled.
          For macIndex As Short = 0 To 15
            Clients.SftpClient.MacAlgorithms(macIndex) = False
          Next
          Clients.SftpClient.MacAlgorithms(2) = True
          Clients.SftpClient.MacAlgorithms(0) = True
          Clients.SftpClient.Versions = connection.GetSFTPVersionsValue()
          ConfigureSftpAlgorithms()
          Clients.SftpClient.AutoAdjustCiphers = connection.AutoAdjustCiphers
          ' Container-level settings are applied before the transfer, packet and address values
          ' are set and before the client is opened.
          Clients.ApplySettings(connection)
          Clients.SftpClient.AutoAdjustTransferBlock = connection.AutoAdjustTransferBlock
          Clients.SftpClient.DownloadBlockSize = connection.DownloadBlockSize
          Clients.SftpClient.UploadBlockSize = connection.UploadBlockSize
          Clients.SftpClient.MaxSSHPacketSize = connection.MaxPacketSize
          Clients.SftpClient.PipelineLength = connection.PipelineLength
          Clients.SftpClient.Address = VariableText.Resolve(connection.Host)
          Clients.SftpClient.Port = connection.Port
          ApplySshSettings(connection)
          ApplyConnectionSettings(connection)
          Try
            If DebugSettings.ExtendedLogging Then
              LogWriter.WriteLog(False, LogClass.EventT.Debug, StringStore.Texts.GetText(72632) & LangAPI.GetProtocolTypeString(connection.ProtocolType) & StringStore.Texts.GetText(502) & VisualCronAPI.Connections.GetConnectionNameString(connection) & StringStore.Texts.GetText(372), RunningTask)
            End If
            ' Open is the only step of the SFTP branch that is inside the try block, so exceptions
            ' from the configuration lines above reach the caller.
            Clients.SftpClient.Open()
            If DebugSettings.ExtendedLogging Then
              LogWriter.WriteLog(False, LogClass.EventT.Debug, StringStore.Texts.GetText(72680) & LangAPI.GetProtocolTypeString(connection.ProtocolType) & StringStore.Texts.GetText(502) & VisualCronAPI.Connections.GetConnectionNameString(connection) & StringStore.Texts.GetText(372), RunningTask)
            End If
          Catch ex As Exception
            ' A failure is reported as a task connection failure when a task is running;
            ' otherwise, if a client requested the connection, it is reported to that client with
            ' RequestId.
            HasError = True
            If RunningTask IsNot Nothing Then
              VisualCronService.InternalEventsAPI.TaskConnectionFailed(RunningTask.Job, RunningTask.Task, CurrentConnection, ex.Message)
              RunningTask.Active = False
              RunningTask.Task.Stats.ExitCode = 77777
              RunningTask.Task.Stats.Result = ex.Message
            ElseIf RequestingClient IsNot Nothing Then
              VisualCronService.InternalEventsAPI.ConnectionFailed(RequestId, RequestingClient, connection, ex.Message)
            End If
            ' For an HTTP proxy, the tunnel response body and each response header are copied into
            ' the output, so proxy rejections are visible in the task output.
            If CurrentConnection.Proxy IsNot Nothing Then
              If connection.Proxy.ProxyType = ProxyClass.ProxyT.HTTP AndAlso Clients.SftpClient.WebTunnelResponseBody IsNot Nothing Then
                AppendOutput(StringStore.Texts.GetText(72726) & Clients.SftpClient.WebTunnelResponseBody)
                For Each header In CType(Clients.SftpClient.WebTunnelResponseHeaders, ArrayList)
                  AppendOutput(StringStore.Texts.GetText(72776) & header)
                Next
              End If
            End If
            AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
            ' Extended logging records the full exception text, including its stack trace;
            ' otherwise only the message is logged.
            If DebugSettings.ExtendedLogging Then
              LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(72830) & ex.ToString() & StringStore.Texts.GetText(8618) & LangAPI.GetProtocolTypeString(connection.ProtocolType) & StringStore.Texts.GetText(502) & VisualCronAPI.Connections.GetConnectionNameString(connection) & StringStore.Texts.GetText(372), RunningTask)
            Else
              LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(72830) & ex.Message & StringStore.Texts.GetText(8618) & LangAPI.GetProtocolTypeString(connection.ProtocolType) & StringStore.Texts.GetText(502) & VisualCronAPI.Connections.GetConnectionNameString(connection) & StringStore.Texts.GetText(372), RunningTask)
            End If
          End Try
          ' Clients is returned after both success and failure of Open; HasError tells them apart.
          Return Clients
      End Select

      'FTP and FTPS connections
      If ClosePending Then
        Try
          Session.Close()
        Catch ex As Exception
          HasError = True
          If RunningTask IsNot Nothing Then
            RunningTask.Active = False
          End If
          LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(72586), Nothing, Nothing)
        End Try
        ClosePending = False
      End If
      ConnectionId = connection.Id

      Try
        ' Session is closed and a fresh FTPS client is created on every call, unlike SFTP, which
        ' keeps its first client.
        Session.Close()
        Clients.FtpsClient = New TElSimpleFTPSClient()
        ' RemoteCharset takes the web name of the connection's code page, e.g. 65001 gives
        ' "utf-8". An unknown code page throws an exception that this try block does not catch, so
        ' it reaches the caller.
        Clients.FtpsClient.RemoteCharset = Encoding.GetEncoding(connection.CodePage).WebName
        ApplyConnectionSettings(connection)
        Clients.FtpsClient.ListenTimeout = connection.TimeOut * 1000
        Clients.FtpsClient.TransferTimeout = connection.TimeOut * 1000
        Clients.FtpsClient.SocketTimeout = connection.TimeOut * 1000
      Catch ex As LicenseException
        HasError = True
        If RunningTask IsNot Nothing Then
          RunningTask.Active = False
          RunningTask.Task.Stats.ExitCode = 77777
          RunningTask.Task.Stats.Result = ex.Message
        End If
        AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
        LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(72928) & ex.Message, RunningTask)
        Return Nothing
      End Try

      If Clients.FtpsClient Is Nothing Then
        Return Clients
      End If

      'Load a certificate if the connection has one.
      If connection.CertificateId <> String.Empty Then
        If DebugSettings.ExtendedLogging Then
          LogWriter.WriteLog(False, LogClass.EventT.Debug, StringStore.Texts.GetText(72962) & connection.CertificateId, RunningTask)
        End If
        ' A certificate id that is not in the store marks the handler as failed but does not stop
        ' setup, so the connection is still attempted without a client certificate.
        If Not CertificateStore.Contains(connection.CertificateId) Then
          HasError = True
          If RunningTask IsNot Nothing Then
            RunningTask.Active = False
          End If
          LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(73308), RunningTask)
        Else
          If DebugSettings.ExtendedLogging Then
            LogWriter.WriteLog(False, LogClass.EventT.Debug, StringStore.Texts.GetText(73052) & connection.CertificateId, RunningTask)
          End If
          Try
            certificate = CertificateStore.GetCertificate(connection.CertificateId)
            If DebugSettings.ExtendedLogging Then
              LogWriter.WriteLog(False, LogClass.EventT.Debug, StringStore.Texts.GetText(73142) & certificate.GetFriendlyName(), RunningTask)
            End If
            ' A new in-memory storage holding just this certificate replaces any client storage,
            ' so only one client certificate is offered.
            Clients.FtpsClient.ClientCertStorage = New TElMemoryCertStorage()
            Clients.FtpsClient.ClientCertStorage.Add(certificate, True)
          Catch ex As Exception
            HasError = True
            If RunningTask IsNot Nothing Then
              RunningTask.Active = False
            End If
            LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(73228) & ex.Message, RunningTask)
          End Try
        End If
      End If

      PrepareFtpsClient()
      Clients.FtpsClient.Address = VariableText.Resolve(connection.Host)
      Clients.FtpsClient.Port = connection.Port
      ' Anonymous logins take their user name from the string store and never set a password.
      If connection.Anonymous Then
        Clients.FtpsClient.Username = StringStore.Texts.GetText(73390)
      Else
        Clients.FtpsClient.Username = VariableText.Resolve(connection.UserName)
        Clients.FtpsClient.Password = VariableText.Resolve(connection.PassWord)
      End If
      ' The account string is resolved through variables and sent only when the result is
      ' non-empty.
      accountInfo = VariableText.Resolve(connection.ACCT)
      If accountInfo <> String.Empty Then
        Clients.FtpsClient.AccountInfo = accountInfo
      End If
      ' AuthCmd and Versions are reset to 0 here; plain FTP keeps Versions at 0, while each FTPS
      ' case below overwrites it.
      Clients.FtpsClient.AuthCmd = 0
      Clients.FtpsClient.Versions = 0
      ' Any data connection type other than Passive selects active mode; AdjustPasvAddress is
      ' copied only in passive mode.
      If connection.DataConnectionType <> ConnectionClass.DataConnectionT.Passive Then
        Clients.FtpsClient.PassiveMode = False
      Else
        Clients.FtpsClient.PassiveMode = True
        Clients.FtpsClient.AdjustPasvAddress = CurrentConnection.AdjustPasvAddress
      End If

      ' Proxy settings apply only when a proxy exists and its type is not None.
      If connection.Proxy IsNot Nothing AndAlso connection.Proxy.ProxyType <> ProxyClass.ProxyT.None Then
        Clients.FtpsClient.ProxySettings.Host = VariableText.Resolve(connection.Proxy.Host)
        Clients.FtpsClient.ProxySettings.Port = connection.Proxy.Port
        Clients.FtpsClient.UseProxySettingsForDataChannel = connection.Proxy.UseProxyForDataChannel
        ' The proxy credentials are set only when UseCredentials is true. A server type not
        ' listed here leaves ProxyType unchanged.
        Select Case connection.Proxy.ProxyServerType
          Case ProxyClass.ProxyServerT.HTTP100
            Clients.FtpsClient.ProxySettings.ProxyType = 0
          Case ProxyClass.ProxyServerT.SOCKS5
            Clients.FtpsClient.ProxySettings.ProxyType = 3
          Case ProxyClass.ProxyServerT.SOCKS4A
            Clients.FtpsClient.ProxySettings.ProxyType = 2
          Case ProxyClass.ProxyServerT.HTTP1_1
            Clients.FtpsClient.ProxySettings.ProxyType = 5
          Case ProxyClass.ProxyServerT.HTTPS_1_1
            Clients.FtpsClient.ProxySettings.ProxyType = 4
          Case ProxyClass.ProxyServerT.SOCKS4
            Clients.FtpsClient.ProxySettings.ProxyType = 1
        End Select
        If connection.Proxy.UseCredentials Then
          Clients.FtpsClient.ProxySettings.Username = VariableText.Resolve(connection.Proxy.UserName)
          Clients.FtpsClient.ProxySettings.Password = VariableText.Resolve(connection.Proxy.PassWord)
        End If
      End If

      'Check socket type according to the protocol.
      Try
        ' Implicit variants set SSLMode 1 and explicit variants set SSLMode 0; SSL variants use
        ' Versions 3 and TLS variants 6. Any other protocol type leaves UseSSL as the new client
        ' has it.
        Select Case connection.ProtocolType
          Case ConnectionClass.ProtocolT.FTP
            Clients.FtpsClient.UseSSL = False
          Case ConnectionClass.ProtocolT.FTPSImplicitSSL
            Clients.FtpsClient.UseSSL = True
            Clients.FtpsClient.SSLMode = CType(1, TSBSSLMode)
            Clients.FtpsClient.EncryptDataChannel = connection.EncryptDataChannel
            Clients.FtpsClient.Versions = 3
          Case ConnectionClass.ProtocolT.FTPSImplicitTLS
            Clients.FtpsClient.UseSSL = True
            Clients.FtpsClient.SSLMode = CType(1, TSBSSLMode)
            Clients.FtpsClient.EncryptDataChannel = connection.EncryptDataChannel
            Clients.FtpsClient.Versions = 6
          Case ConnectionClass.ProtocolT.FTPSExplicitSSL
            Clients.FtpsClient.UseSSL = True
            Clients.FtpsClient.SSLMode = CType(0, TSBSSLMode)
            Clients.FtpsClient.EncryptDataChannel = connection.EncryptDataChannel
            Clients.FtpsClient.Versions = 3
          Case ConnectionClass.ProtocolT.FTPSExplicitTLS
            Clients.FtpsClient.UseSSL = True
            Clients.FtpsClient.SSLMode = CType(0, TSBSSLMode)
            Clients.FtpsClient.EncryptDataChannel = connection.EncryptDataChannel
            Clients.FtpsClient.Versions = 6
        End Select
      Catch ex As EElSFTPTimeout
        HasError = True
        If RunningTask IsNot Nothing Then
          RunningTask.Active = False
          RunningTask.Task.Stats.ExitCode = 77777
          RunningTask.Task.Stats.Result = ex.Message
        End If
        AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
        LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(73412) & ex.Message, RunningTask)
      Catch ex As Exception
        HasError = True
        If RunningTask IsNot Nothing Then
          RunningTask.Active = False
          RunningTask.Task.Stats.ExitCode = 77777
          RunningTask.Task.Stats.Result = ex.Message
        End If
        AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
        LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(73480) & ex.Message, RunningTask)
        DisposeClients()
      End Try

      ' Checked again because the failure path above calls DisposeClients before the client is
      ' used further.
      If Clients.FtpsClient Is Nothing Then
        Return Clients
      End If

      Try
        ConnectionId = connection.Id
        Try
          ' Open and Login share one inner try, so a failure in either is reported once as a
          ' connection failure and then rethrown to the outer handler.
          Clients.FtpsClient.Open()
          Clients.FtpsClient.Login()
        Catch ex As Exception
          ' With reportErrors False, nothing is recorded on the handler or task, and the outer
          ' catch only writes the log.
          If reportErrors Then
            HasError = True
            If RunningTask IsNot Nothing Then
              VisualCronService.InternalEventsAPI.TaskConnectionFailed(RunningTask.Job, RunningTask.Task, CurrentConnection, ex.Message)
              RunningTask.Active = False
              RunningTask.Task.Stats.ExitCode = 77777
              RunningTask.Task.Stats.Result = ex.Message
            ElseIf RequestingClient IsNot Nothing Then
              VisualCronService.InternalEventsAPI.ConnectionFailed(RequestId, RequestingClient, connection, ex.Message)
            End If
          End If
          Throw ex
        End Try
        Select Case connection.ProtocolType
          Case ConnectionClass.ProtocolT.FTPSExplicitSSL, ConnectionClass.ProtocolT.FTPSExplicitTLS, ConnectionClass.ProtocolT.FTPSImplicitSSL, ConnectionClass.ProtocolT.FTPSImplicitTLS
            ' After login, FTPS sessions send a first command from the string store, then one of
            ' two commands chosen by EncryptDataChannel, and a further command when
            ' EncryptCommandChannel is off.
            Clients.FtpsClient.SendCmd(StringStore.Texts.GetText(73548), Nothing)
            If connection.EncryptDataChannel Then
              Clients.FtpsClient.SendCmd(StringStore.Texts.GetText(73564), Nothing)
            Else
              Clients.FtpsClient.SendCmd(StringStore.Texts.GetText(73580), Nothing)
            End If
            If Not connection.EncryptCommandChannel Then
              Clients.FtpsClient.SendCmd(StringStore.Texts.GetText(73596), Nothing)
            End If
        End Select
        ' Container settings are applied again to the logged-in client, and IsConnected becomes
        ' True only after login, the FTPS commands and this step have all succeeded.
        Clients.ApplySettings(connection)
        IsConnected = True
      Catch ex As Exception
        ' A rethrown open or login failure passes through here too, so with reportErrors True the
        ' task fields are set a second time and the message is appended to the output once.
        If reportErrors Then
          HasError = True
          If RunningTask IsNot Nothing Then
            RunningTask.Active = False
            RunningTask.Task.Stats.ExitCode = 77777
            RunningTask.Task.Stats.Result = ex.Message
          End If
          AppendOutput(ex.Message & StringStore.Texts.GetText(14210))
        End If
        ' The full exception text is logged even when reportErrors is False.
        LogWriter.WriteLog(False, LogClass.EventT.Error, StringStore.Texts.GetText(73606) & ex.ToString(), RunningTask)
      End Try
      ' Clients is returned after both success and failure; IsConnected and HasError show which.
      Return Clients
    End Function

  End Class
End Namespace
