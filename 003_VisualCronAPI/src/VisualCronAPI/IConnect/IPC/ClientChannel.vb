Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

Namespace VisualCronAPI.IConnect.IPC
    Partial Public Class Client

        ''' <summary>
        ''' Opens this side's own channel, at the address of ServerSender, so the peer can call back:
        ''' envelopes that arrive there go to EnvelopeHandler_NewEnvelopeEvent.
        ''' </summary>
        Private Sub StartClientChannel()
            server_channel = New IpcServerChannel(ServerSender.Address, ServerSender.Address)
            ChannelServices.RegisterChannel(server_channel, False)
            PeerChannel.PublishHandler()
            AddHandler Global.VisualCronAPI.IConnect.EnvelopeHandler.EnvelopeReceived, AddressOf EnvelopeHandler_NewEnvelopeEvent
        End Sub

        ''' <summary>Forgets the peer, so the next send needs a new connection.</summary>
        Private Sub ResetConnection()
            RemoveHandler Global.VisualCronAPI.IConnect.EnvelopeHandler.EnvelopeReceived, AddressOf EnvelopeHandler_NewEnvelopeEvent
            Me.EnvelopeHandler = Nothing
        End Sub
    End Class
End Namespace
