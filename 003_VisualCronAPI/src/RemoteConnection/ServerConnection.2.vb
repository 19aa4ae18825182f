Imports System.Threading
Imports System.Net.Sockets
Imports System.Net.Security

Namespace RemoteConnection
Partial Friend Class ServerConnection

   ''' <summary>
   ''' Opens the TCP connection to the server's address and port and starts the read thread. The
   ''' server's first byte tells whether SSL follows (1) or not (0); with SSL its certificate must
   ''' pass ValidateServerCertificate.
   ''' </summary>
   Friend Sub Connect()

      Dim conn As VisualCronAPI.Connection = Server.ConnectionHandler
      RaiseEvent Connecting(Me)
      Try
         Tcp = New TcpClient(conn.Address, conn.Port)
         If Tcp.GetStream().ReadByte() = 1 Then
            Dim ssl As New SslStream(Tcp.GetStream(), False, AddressOf ValidateServerCertificate)
            ssl.AuthenticateAsClient(conn.Address)
            SecureStream = ssl
         Else
            SecureStream = Tcp.GetStream()
         End If
      Catch ex As SocketException
         OnSocketError(Me, ex)
         Exit Sub
      End Try

      IsRunning = True
      ReadThread = New Thread(AddressOf ReadLoop)
      ReadThread.IsBackground = True
      ReadThread.Start()
      OnConnected(Me)

   End Sub

   ''' <summary>Closes the secured stream.</summary>
   Private Sub CloseSecureStream()
      If SecureStream IsNot Nothing Then
         SecureStream.Close()
         SecureStream = Nothing
      End If
   End Sub

   ''' <summary>
   ''' One whole frame from the server (Base64 text without its 0x00 end): decoded, unpacked (when
   ''' the connection uses compression), turned back into its object and handed on.
   ''' </summary>
   Private Sub HandleFrame(ByVal bytes As Byte())
      bytes = Convert.FromBase64String(System.Text.Encoding.ASCII.GetString(bytes))
      If Server.ConnectionHandler.UseCompression = True Then bytes = App.Compression.StringCodec.Decompress(bytes)
      Dim data As Object = Serialization.Formats.MessageSerializer.Deserialize(bytes)
      RaiseEvent MessageReceived(Me, data)
      If TypeOf data Is VisualCron.MessageClass Then
         ServerMessaging.MessageDispatcher.DispatchMessage(DirectCast(data, VisualCron.MessageClass), Server)
      End If
   End Sub

End Class
End Namespace
