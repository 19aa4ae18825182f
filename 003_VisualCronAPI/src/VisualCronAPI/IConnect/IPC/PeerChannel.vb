Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Remoting.Messaging

Namespace VisualCronAPI.IConnect.IPC
    ''' <summary>
    ''' The channel one side opens to its peer's address (Client.ConnectClient). Mono's IpcClientChannel
    ''' reads none of the (hidden) property names that ConnectClient gives it, so it would take the
    ''' name "unix" and a second one could not be registered; and it opens only URLs of its own form,
    ''' ipc://port/objectUri. This one is named by the peer's address, and opens a URL built around
    ''' that address as the peer's port, with what follows the address as the object URI, as it is.
    ''' </summary>
    Friend Class PeerChannel
        Inherits IpcClientChannel

        Private ReadOnly address As String

        Friend Sub New(ByVal address As String)
            MyBase.New(address, New BinaryClientFormatterSinkProvider())
            Me.address = address
        End Sub

        Public Overrides Function CreateMessageSink(ByVal url As String, ByVal remoteChannelData As Object, ByRef objectURI As String) As IMessageSink
            Dim i As Integer = If(url Is Nothing, -1, url.IndexOf(address, StringComparison.Ordinal))
            If i < 0 Then Return Nothing
            Dim peerUrl As String = "ipc://" & address & "/" & url.Substring(i + address.Length)
            Return New UriSink(peerUrl, MyBase.CreateMessageSink(peerUrl, remoteChannelData, objectURI))
        End Function

        ''' <summary>
        ''' Gives each call the peer's URL as its URI: Mono's channel sends a call to the URI that the
        ''' proxy was made with (the URL as it was built) and reads that with its own URL parser again.
        ''' </summary>
        Private Class UriSink
            Implements IMessageSink

            Private ReadOnly url As String
            Private ReadOnly sink As IMessageSink

            Friend Sub New(ByVal url As String, ByVal sink As IMessageSink)
                Me.url = url
                Me.sink = sink
            End Sub

            Public ReadOnly Property NextSink() As IMessageSink Implements IMessageSink.NextSink
                Get
                    Return sink
                End Get
            End Property

            Public Function SyncProcessMessage(ByVal msg As IMessage) As IMessage Implements IMessageSink.SyncProcessMessage
                msg.Properties("__Uri") = url
                Return sink.SyncProcessMessage(msg)
            End Function

            Public Function AsyncProcessMessage(ByVal msg As IMessage, ByVal replySink As IMessageSink) As IMessageCtrl Implements IMessageSink.AsyncProcessMessage
                msg.Properties("__Uri") = url
                Return sink.AsyncProcessMessage(msg, replySink)
            End Function
        End Class

        ''' <summary>
        ''' Serves this process's EnvelopeHandler at the object URI that the peers' URLs end with.
        ''' Mono's RegisterWellKnownServiceType throws for a URI it serves already, so a process that
        ''' opens a second channel keeps the first entry.
        ''' </summary>
        Friend Shared Sub PublishHandler()
            Dim uri As String = StringDecoder.Decode("LwBFAG4AdgBlAGwAbwBwAGUASABhAG4AZABsAGUAcgA=")
            For Each e As WellKnownServiceTypeEntry In RemotingConfiguration.GetRegisteredWellKnownServiceTypes()
                If e.ObjectUri = uri Then Exit Sub
            Next
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(EnvelopeHandler), uri, WellKnownObjectMode.Singleton)
        End Sub
    End Class
End Namespace
