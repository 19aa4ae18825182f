' Wraps one remoting connection to a peer's EnvelopeHandler over IPC. Each constructor sets the
' two Sender identities and then calls ConnectClient, which reuses or registers a client channel
' named after the peer address and gets a proxy to the remote handler. Send wraps an object in an
' Envelope stamped with ServerSender and pushes it through that proxy; a remoting failure there
' tears the connection down through Disconnect. Incoming envelopes are raised as an event and then
' cast to MessageClass for dispatch to OwnerServer.
Imports System.Collections.Generic
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Remoting.Channels
Imports System.Collections
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Lifetime
Imports System.Runtime.Serialization.Formatters

Namespace VisualCronAPI.IConnect.IPC
    Partial Public Class Client
        ''' <summary>
        ''' Shared, so every handler attached here hears messages from all Client instances.
        ''' </summary>
        <VisualCron.DoNotObfuscate()>
        Public Shared Event EventOnNewClientMessage As DelegateOnNewClientMessage
        <VisualCron.DoNotObfuscate()>
        Public Event EventOnClientDisconnected As DelegateOnClientDisconnected
        Public ClientSender As Sender
        Public ServerSender As Sender
        Private LastRecTime As DateTime
        Private LastConTime As DateTime
        Private EnvelopeHandler As EnvelopeHandler = Nothing
        Friend OwnerServer As Global.VisualCronAPI.Server
        Friend PeerClient As Global.VisualCronAPI.Client
        Private server_channel As IpcServerChannel = Nothing
        Private client_channel As IpcClientChannel = Nothing
        ''' <summary>
        ''' Used when the server side meets a new sender: it only connects to the peer, and starts
        ''' no client channel of its own, so OwnerServer stays Nothing.
        ''' </summary>
        Friend Sub New(ByVal sSender As Sender, ByVal cSender As Sender)
            ServerSender = sSender
            ClientSender = cSender
            Me.ConnectClient()
        End Sub
        Public Sub New(ByVal s As Global.VisualCronAPI.Server)
            OwnerServer = s
            ServerSender = New Sender
            ' A fresh GUID per instance; the address ends with this Id, so each instance gets its
            ' own address.
            ServerSender.Id = Guid.NewGuid().ToString()
            ServerSender.Address = StringDecoder.Decode("") & ServerSender.Id
            ClientSender = New Sender
            ClientSender.Id = Nothing
            ClientSender.Address = StringDecoder.Decode("VgBDAA==")
            Me.ConnectClient()
            Me.StartClientChannel()
        End Sub
        ''' <summary>
        ''' Returns True only when Dispatch does not throw; only RemotingException is caught, so any
        ''' other exception reaches the caller.
        ''' </summary>
        Public Function Send(ByVal o As Object) As Boolean
            Dim env As New Envelope
            env.Sender = ServerSender
            env.Message = o
            Try
                EnvelopeHandler.Dispatch(env)
                Return True
            Catch ex As RemotingException
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.Decode("SQBQAEMAIABzAGUAbgBkACAAZgBhAGkAbABlAGQALAAgAGUAeAA6ACAA") & ex.Message)
                ' OwnerServer is Nothing for instances built by the Friend constructor.
                If OwnerServer IsNot Nothing Then
                    OwnerServer.SetBusy(False)
                End If
                Disconnect()
                Return False
            End Try
        End Function
        ''' <summary>
        ''' When a channel is already registered under the same name, GetChannel returns it and it
        ''' is reused, so repeated connections to one address share a channel; if that channel is
        ''' not an IpcClientChannel, the CType throws.
        ''' </summary>
        Private Sub ConnectClient()
            Dim clientProps As IDictionary = New Hashtable
            clientProps(StringDecoder.Decode("bgBhAG0AZQA=")) = ClientSender.Address
            clientProps(StringDecoder.Decode("cABvAHIAdABOAGEAbQBlAA==")) = ClientSender.Address
            clientProps(StringDecoder.Decode("YQB1AHQAaABvAHIAaQB6AGUAZABHAHIAbwB1AHAA")) = StringDecoder.Decode("RQB2AGUAcgB5AG8AbgBlAA==")
            ' The lookup key is the same address stored under both the name and the port-name
            ' entries.
            Dim channel As IChannel = ChannelServices.GetChannel(clientProps.Item(StringDecoder.Decode("bgBhAG0AZQA=")).ToString())
            client_channel = CType(channel, IpcClientChannel)
            If client_channel Is Nothing Then
                ' A PeerChannel is stored in the IpcClientChannel field, so it has to be one; it
                ' is registered without the security flag.
                client_channel = New PeerChannel(ClientSender.Address)
                ChannelServices.RegisterChannel(client_channel, False)
            End If
            ' GetObject only builds a proxy, so an unreachable peer is not detected here but on
            ' the first Dispatch in Send.
            EnvelopeHandler = CType(Activator.GetObject(GetType(EnvelopeHandler), StringDecoder.Decode("aQBwAGMAOgAvAC8A") & ClientSender.Address & StringDecoder.Decode("LwBFAG4AdgBlAGwAbwBwAGUASABhAG4AZABsAGUAcgA=")), EnvelopeHandler)
        End Sub
        Private Sub EnvelopeHandler_NewEnvelopeEvent(ByVal env As Envelope)
            ' Subscribers are notified before the cast, so they see messages that are not
            ' MessageClass even though the cast below then throws.
            RaiseEvent EventOnNewClientMessage(env.Sender, env.Message)
            Dim msg As VisualCron.MessageClass = CType(env.Message, VisualCron.MessageClass)
            ServerMessaging.MessageDispatcher.DispatchMessage(msg, OwnerServer)
        End Sub
        ''' <summary>
        ''' Each step has its own Try, so a failing handler or unregister does not skip the later
        ''' steps; the result is always True.
        ''' </summary>
        Friend Function Disconnect() As Boolean
            Try
                Global.VisualCronAPI.Client.RaiseOnDisconnect(PeerClient, OwnerServer)
            Catch ex As Exception
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Err, StringDecoder.Decode("RQByAHIAbwByACAAaQBuACAAUgBhAGkAcwBlAEUAdgBlAG4AdABPAG4ARABpAHMAYwBvAG4AbgBlAGMAdAAsACAAZQByAHIAOgAgAA==") & ex.ToString())
            End Try
            Try
                RaiseEvent EventOnClientDisconnected(Me)
            Catch ex2 As System.Exception
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Err, StringDecoder.Decode("RQByAHIAbwByACAAaQBuACAARQB2AGUAbgB0AE8AbgBDAGwAaQBlAG4AdABEAGkAcwBjAG8AbgBuAGUAYwB0AGUAZAAsACAAZQByAHIAOgAgAA==") & ex2.ToString())
            End Try
            Try
                If Me.server_channel IsNot Nothing Then
                    ' The field is cleared only after a successful unregister, and a later call
                    ' skips fields that are already Nothing.
                    ChannelServices.UnregisterChannel(Me.server_channel)
                    Me.server_channel = Nothing
                End If
            Catch ex3 As System.Exception
            End Try
            Try
                If Me.client_channel IsNot Nothing Then
                    ChannelServices.UnregisterChannel(Me.client_channel)
                    Me.client_channel = Nothing
                End If
            Catch ex4 As System.Exception
            End Try
            Me.ResetConnection()
            Return True
        End Function
    End Class
End Namespace
