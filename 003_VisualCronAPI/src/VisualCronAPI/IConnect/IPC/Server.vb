' Runs one IPC server channel at a given address and keeps a Client for each peer, keyed by the
' peer's sender Id. The first envelope from an unknown sender creates a Client through its Friend
' constructor, which connects back to that sender's address. SendMessage routes by that Id.
' Disconnects unregisters the channel and then the clients.
Imports System.Collections.Generic
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Lifetime
Imports System.Runtime.Serialization.Formatters

Namespace VisualCronAPI.IConnect.IPC
    Partial Public Class Server
        <VisualCron.DoNotObfuscate()>
        Public Shared Event EventOnNewServerMessage As DelegateOnNewServerMessage
        <VisualCron.DoNotObfuscate()>
        Public Shared Event EventOnClientConnected As DelegateOnClientConnected
        Private Clients As New Dictionary(Of String, Client)
        Private ServerSender As Sender
        Private ServerChannel As IpcServerChannel = Nothing
        ''' <summary>
        ''' Failures to start the channel are logged rather than thrown, so the object still exists
        ''' without a working channel.
        ''' </summary>
        Public Sub New(ByVal address As String)
            ServerSender = New Sender() With _
            { _
                .Id = Guid.NewGuid().ToString(), _
                .Address = address _
            }
            Try
                Me.StartServerChannel()
            Catch ex As System.Security.Principal.IdentityNotMappedException
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.Decode("QwByAGUAYQB0AGUAUwBlAHIAdgBlAHIAQwBoAGEAbgBuAGUAbAAgAGYAYQBpAGwAZQBkACwAIABlAHgAOgAgAA==") & ex.ToString())
            Catch ex2 As Exception
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.Decode("QwByAGUAYQB0AGUAUwBlAHIAdgBlAHIAQwBoAGEAbgBuAGUAbAAgAGYAYQBpAGwAZQBkACwAIABlAHgAOgAgAA==") & ex2.ToString())
            End Try
        End Sub
        Private Function AddClient(ByVal newSender As Sender) As Client
            Dim c As Client = New Client(ServerSender, newSender)
            ' Dictionary.Add throws on a duplicate Id, which is why EnvelopeHandler_On_Envelope
            ' checks ContainsKey first.
            Clients.Add(c.ClientSender.Id, c)
            RaiseEvent EventOnClientConnected(c)
            Return c
        End Function
        ''' <summary>
        ''' True means only that the Id was known; the result of c.Send is ignored, so a failed send
        ''' still returns True.
        ''' </summary>
        Public Function SendMessage(ByVal id As String, ByVal msg As Object) As Boolean
            If Clients.ContainsKey(id) = True Then
                Dim c As Client = Clients(id)
                c.Send(msg)
                Return True
            End If
            Return False
        End Function
        Private Sub EnvelopeHandler_On_Envelope(ByVal env As Envelope)
            If Clients.ContainsKey(env.Sender.Id) = False Then
                AddClient(env.Sender)
            End If
            ' The sender is registered before the event is raised, so handlers can already reply
            ' through SendMessage.
            RaiseEvent EventOnNewServerMessage(env.Sender, env.Message)
        End Sub
        Public Sub Disconnects()
            If ServerChannel IsNot Nothing Then
                ChannelServices.UnregisterChannel(ServerChannel)
            End If
            Me.DisconnectClients()
        End Sub
    End Class
End Namespace
