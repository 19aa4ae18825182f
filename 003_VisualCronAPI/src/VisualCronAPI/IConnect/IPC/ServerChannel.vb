Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

Namespace VisualCronAPI.IConnect.IPC
    Partial Public Class Server

        ''' <summary>
        ''' Opens the channel at this server's address; envelopes that arrive there go to
        ''' EnvelopeHandler_On_Envelope.
        ''' </summary>
        Private Sub StartServerChannel()
            ServerChannel = New IpcServerChannel(ServerSender.Address, ServerSender.Address)
            ChannelServices.RegisterChannel(ServerChannel, False)
            PeerChannel.PublishHandler()
            AddHandler Global.VisualCronAPI.IConnect.EnvelopeHandler.EnvelopeReceived, AddressOf EnvelopeHandler_On_Envelope
        End Sub

        ''' <summary>Disconnects every client that has called in, and forgets them.</summary>
        Private Sub DisconnectClients()
            RemoveHandler Global.VisualCronAPI.IConnect.EnvelopeHandler.EnvelopeReceived, AddressOf EnvelopeHandler_On_Envelope
            For Each c As Client In New List(Of Client)(Clients.Values)
                c.Disconnect()
            Next
            Clients.Clear()
        End Sub
    End Class
End Namespace
