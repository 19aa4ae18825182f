' Keeps a client TCP connection to a server, in which one background loop both reads frames ending
' in 0x00 and writes queued outgoing frames, while a timer sends a ping each minute. SendMessage
' serializes, may compress, Base64-encodes and terminates a message, then enqueues it under
' SendLock. ReadLoop rebuilds incoming frames for HandleFrame and writes at most one queued buffer
' every other pass. Disconnect stops the timer, closes the stream and socket, drops queued frames
' and raises the disconnect notifications. MarkDisconnected first clears IsRunning and waits for
' the loop to end.
Imports System.Timers
Imports System.Threading
Imports System.Net.Sockets
Imports System.IO
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Authentication

Namespace RemoteConnection
Partial Friend Class ServerConnection

   ''' <summary>
   ''' Server and Client must be set before OnConnected, Disconnect or SendMessage run, since those
   ''' call SetBusy, read UseCompression and pass both to the Client notifications.
   ''' </summary>
   Friend Server As VisualCronAPI.Server = Nothing
   Friend Client As VisualCronAPI.Client = Nothing
   Private Shared Cache As New Hashtable

   ''' <summary>
   ''' ReadLoop tests this on every pass, so clearing it from a socket error, MarkDisconnected or
   ''' Disconnect ends the loop at its next check.
   ''' </summary>
   Public IsRunning As Boolean = True
   Public Tcp As TcpClient '< Client object
#If Not PocketPC Then

   ''' <summary>
   ''' ReadLoop uses this one stream for both reads and writes, so it must be assigned before the
   ''' loop starts.
   ''' </summary>
   Public SecureStream As Stream '< Network stream (an SslStream when the server uses SSL)

#End If
   Public Attempts As Integer
   Public ServerName As String

#If Not PocketPC Then
   ''' <summary>
   ''' Validate remote peer certificate
   ''' </summary>
   Public Shared Function ValidateServerCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal policyErrors As SslPolicyErrors) As Boolean

      ' A certificate is accepted only when no policy error is reported; any chain or name error
      ' rejects it after logging the flags.
      If (policyErrors = SslPolicyErrors.None) Then
         Return True
      End If

      Console.WriteLine(StringDecoder.v("QwBlAHIAdABpAGYAaQBjAGEAdABlACAAZQByAHIAbwByADoAIAB7ADAAfQA="), policyErrors)
      Return False

   End Function

#End If

#Region "Events"

   ''' <summary>
   ''' Connected to server
   ''' </summary>
   Private Sub OnConnected(ByVal Sender As ServerConnection)

      Server.SetBusy(True)

      VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Information, StringDecoder.v("UwBvAGMAawBlAHQAIABjAG8AbgBuAGUAYwB0AGUAZAAuAA=="))
      ' Pings go out every 60000 ms; a System.Timers.Timer repeats by default until Disconnect
      ' stops it.
      PingTimer.Interval = 60000
      PingTimer.Start()

      VisualCronAPI.Client.RaiseOnConnected(Client, Server)

   End Sub

   ''' <summary>
   ''' Socket exception
   ''' </summary>
   Private Sub OnSocketError(ByVal Sender As ServerConnection, ByVal ex As SocketException)

      ' Clearing IsRunning makes ReadLoop leave its loop whatever the error code is.
      IsRunning = False

      VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Warning, StringDecoder.v("UwBvAGMAawBlAHQAIABlAHIAcgBvAHIALAAgAGUAcgByADoAIAA=") & ex.Message & StringDecoder.v("LAAgAG4AdQBtAGIAZQByADoAIAA=") & ex.ErrorCode.ToString())

      Select Case ex.ErrorCode

         Case SocketError.Success
            ' Only this code raises Disconnected, and only if the socket reports itself closed;
            ' every other code goes to the exception handler.
            If Not Tcp.Connected Then
               RaiseEvent Disconnected(Me)
            End If

         Case SocketError.HostNotFound
            VisualCronAPI.ExceptionHandler.RaiseException(ex)

         Case SocketError.ConnectionRefused
            VisualCronAPI.ExceptionHandler.RaiseException(ex)

         Case Else
            VisualCronAPI.ExceptionHandler.RaiseException(ex)

      End Select

   End Sub

   Friend Function MarkDisconnected() As Boolean

      IsRunning = False
      ' This waits up to 5 seconds for ReadLoop to see IsRunning cleared; after the timeout the
      ' disconnect goes ahead anyway.
      If ReadThread IsNot Nothing Then ReadThread.Join(5000)
      Disconnect(Me)
      Return True

   End Function

   ''' <summary>
   ''' Disconnect
   ''' </summary>
   Friend Sub Disconnect(ByVal Sender As ServerConnection)

      ' This undoes the SetBusy(True) made in OnConnected.
      Server.SetBusy(False)

      IsRunning = False
      PingTimer.Stop()

      VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Information, StringDecoder.v("UwBvAGMAawBlAHQAIABkAGkAcwBjAG8AbgBuAGUAYwB0AGUAZAA="))
      ' The stream is closed before the socket it wraps.
      CloseSecureStream()

      Try

         If Not Tcp Is Nothing Then
            Tcp.Close()
            Tcp = Nothing
         End If

         If Not Sender Is Nothing Then
            If Not Sender.Tcp Is Nothing Then
               Sender.Tcp.Close()
               Sender.Tcp = Nothing
            End If
            Sender = Nothing
         End If

         If Not ReadThread Is Nothing Then
            ReadThread = Nothing
         End If

         ' Frames still queued are dropped, not sent.
         If Not SendQueue Is Nothing Then
            SendQueue.Clear()
         End If

      Catch ex As Exception
         VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Warning, StringDecoder.v("TwBuAEQAaQBzAGMAbwBuAG4AZQBjAHQAIABlAHIAcgBvAHIAOgAgAA==") & ex.Message)
         RaiseEvent ErrorOccurred(Me, New SocketException)
      Finally
         ' Both notifications sit in Finally, so they are raised even when closing throws.
         VisualCronAPI.Client.RaiseOnDisconnect(Client, Server)
         RaiseEvent Disconnected(Me)
      End Try

   End Sub

#End Region

#Region "Thread"

#Region "readstream"

   ''' <summary>
   ''' System.Timers raises Elapsed on a pool thread, so pings are enqueued while ReadLoop runs;
   ''' SendLock keeps the queue consistent.
   ''' </summary>
   Private WithEvents PingTimer As New System.Timers.Timer

   Private ReadThread As Thread = Nothing
   Private SendQueue As New Queue(Of Byte())
   ''' <summary>
   ''' Read thread
   ''' </summary>
   Private Sub ReadLoop()

      ' A VB upper bound of 8192 allocates 8193 bytes.
      Dim receiveBuffer As Byte() = New Byte(8192) {}
      ' This initial buffer is never written, because hasData becomes true only after a dequeue
      ' replaces it.
      Dim sendBuffer As Byte() = New Byte(8192) {}
      Dim terminator As Byte = &H0
      Dim message As Byte() = Nothing
      Dim hasData As Boolean = False
      Dim bytesRead As Integer = -1

      Dim parts As List(Of Byte()) = New List(Of Byte())

      Dim offset As Integer
      Dim totalLength As Integer

      Try

         While Tcp.Connected And IsRunning

            ' A frame ends at its 0x00 byte (the payload is Base64, so it holds none); one read
            ' may end a frame, hold several or stop inside one. Inside a frame the read goes on,
            ' since SSL may hold the rest already read from the socket.
            If Tcp.Available > 0 OrElse parts.Count > 0 Then
               bytesRead = SecureStream.Read(receiveBuffer, 0, receiveBuffer.Length)
               ' No bytes: the remote side has closed the connection.
               If bytesRead = 0 Then
                  Disconnect(Me)
                  Exit Sub
               End If
               offset = 0
               For i As Integer = 0 To bytesRead - 1
                  If receiveBuffer(i) = terminator Then
                     ' Example: reading "AB\0CD" makes frame "AB" at i=2 and sets offset to 3, and
                     ' "CD" is kept in parts; a later read "E\0" yields "CDE". A 0x00 right at
                     ' offset gives an empty frame.
                     Dim piece As Byte() = New Byte(i - offset - 1) {}
                     Array.Copy(receiveBuffer, offset, piece, 0, piece.Length)
                     parts.Add(piece)
                     totalLength = 0
                     For Each part As Byte() In parts
                        totalLength += part.Length
                     Next
                     ' All pieces, from earlier reads and this one, are joined in order into one
                     ' message.
                     message = New Byte(totalLength - 1) {}
                     totalLength = 0
                     For Each part As Byte() In parts
                        Array.ConstrainedCopy(part, 0, message, totalLength, part.Length)
                        totalLength += part.Length
                     Next
                     parts.Clear()
                     HandleFrame(message)
                     offset = i + 1
                  End If
               Next
               If offset < bytesRead Then
                  Dim rest As Byte() = New Byte(bytesRead - offset - 1) {}
                  Array.Copy(receiveBuffer, offset, rest, 0, rest.Length)
                  parts.Add(rest)
               End If
            End If

            ' Dequeue and write take alternate passes, so a frame goes out on the pass after it is
            ' taken, and at most one frame is sent per two passes.
            If hasData Then
               SecureStream.Write(sendBuffer, 0, sendBuffer.Length)
               hasData = False
            Else
               SyncLock SendLock
                  If SendQueue.Count > 0 Then
                     sendBuffer = SendQueue.Dequeue()
                     hasData = True
                  End If
               End SyncLock
            End If

            ' The short sleep stops the loop from spinning when there is nothing to read or send.
            Thread.Sleep(7)
         End While

      Catch ex As System.IO.IOException
         ' A NullReferenceException can come from Disconnect setting Tcp to Nothing while this
         ' loop still runs; it is handled as a disconnect.
         Disconnect(Me)
      Catch ex As System.NullReferenceException
         Disconnect(Me)
      Catch ex As SocketException
         ' A socket error is reported without calling Disconnect here.
         RaiseEvent ErrorOccurred(Me, ex)
         Exit Sub
      Catch ex As Exception
         VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Warning, StringDecoder.v("UwBvAGMAawBlAHQAbABvAG8AcAAgAGUAcgByAG8AcgA6ACAA") & ex.ToString())

         If Me.Tcp.Connected Then
            VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Warning, StringDecoder.v("") & ex.ToString())
         End If
         Exit Sub
      End Try

      ' This is reached only when the loop ends on its condition; each Catch branch either calls
      ' Disconnect or exits first.
      RaiseEvent Disconnected(Me)

      VisualCronAPI.LogAPI.WriteLogEntry(VisualCronAPI.LogAPI.LogEventType.Information, StringDecoder.v("UwBvAGMAawBlAHQAIABlAHgAaQB0AGUAZAAhAA=="))

   End Sub

#End Region

#Region "send"

   Private SendLock As New Object
   ''' <summary>
   ''' Send data
   ''' </summary>
   Friend Sub SendMessage(ByVal data As Object, Optional ByVal SkipCompression As Boolean = False)

      Dim bytes As Byte() = Serialization.Formats.MessageSerializer.Serialize(data)
      If Server.ConnectionHandler.UseCompression = True And SkipCompression = False Then bytes = App.Compression.StringCodec.Compress(bytes)
      ' Base64 text is ASCII with no 0x00 byte, so the appended terminator cannot appear in the
      ' payload.
      bytes = System.Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(bytes))

      ' A loop that was never started cannot send, so the caller is told it is disconnected.
      If ReadThread Is Nothing Then
         RaiseEvent Disconnected(Me)
         Exit Sub
      End If

      ' A dead loop on a live socket would leave the frame in the queue forever.
      If Not ReadThread.IsAlive And IsSocketConnected() Then
         RaiseEvent Disconnected(Me)
         Exit Sub
      End If

      If Not IsSocketConnected() Then
         RaiseEvent ErrorOccurred(Me, New SocketException())
         Exit Sub
      End If

      SyncLock SendLock
         ' Resize copies into an array one byte longer, whose last byte becomes the frame
         ' terminator.
         Array.Resize(bytes, bytes.Length + 1)
         bytes(bytes.Length - 1) = 0
         SendQueue.Enqueue(bytes)
      End SyncLock

   End Sub

#End Region

#Region "connected"

   Public Function IsSocketConnected() As Boolean
      If Tcp Is Nothing Then Return False

      ' TcpClient.Connected reflects the last socket operation and does not probe the remote side.
      Return Tcp.Connected

   End Function

#End Region

#Region "ping"

   ''' <summary>
   ''' Ping timer
   ''' </summary>
   Private Sub PingTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles PingTimer.Elapsed
      ' Pings take the same path as other messages, including compression when it is enabled.
      Dim message As New VisualCron.MessageClass
      message.MessageType = VisualCron.MessageClass.MType.Ping
      message.Ping = New VisualCron.PingClass
      SendMessage(message, False)
   End Sub

#End Region

   ''' <summary>
   ''' These delegates define the signatures of the four events declared below.
   ''' </summary>
   Friend Class ConnectionEvents
      Public Delegate Sub ConnectingHandler(ByVal s As ServerConnection)
      Public Delegate Sub DisconnectedHandler(ByVal s As ServerConnection)
      Public Delegate Sub ErrorHandler(ByVal s As ServerConnection, ByVal ex As SocketException)
      Public Delegate Sub MessageHandler(ByVal s As ServerConnection, ByVal data As Object)
   End Class

   Public Event Connecting As ConnectionEvents.ConnectingHandler
   Public Event Disconnected As ConnectionEvents.DisconnectedHandler
   Public Event ErrorOccurred As ConnectionEvents.ErrorHandler
   Public Event MessageReceived As ConnectionEvents.MessageHandler

#End Region

End Class
End Namespace
