Imports System.Threading
Imports System.Net.Sockets
Imports System.Net.Security

Namespace RemoteConnection
Partial Friend Class ServerConnection

   ''' <summary>
   ''' Opens the TCP connection to the server's address and port, secures it with SSL (the
   ''' server's certificate must pass ValidateServerCertificate) and starts the read thread.
   ''' </summary>
   Friend Sub Connect()

      Dim conn As VisualCronAPI.Connection = Server.ConnectionHandler
      RaiseEvent Connecting(Me)
      Try
         Tcp = New TcpClient(conn.Address, conn.Port)
         SecureStream = New SslStream(Tcp.GetStream(), False, AddressOf ValidateServerCertificate)
         SecureStream.AuthenticateAsClient(conn.Address)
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
   Private Sub ak()
      If SecureStream IsNot Nothing Then
         SecureStream.Close()
         SecureStream = Nothing
      End If
   End Sub

   ''' <summary>
   ''' One whole frame from the server: unpacked (when the connection uses compression), turned
   ''' back into its object and handed on.
   ''' </summary>
   Private Sub rHX51QJ6B(ByVal bytes As Byte())
      If Server.ConnectionHandler.UseCompression = True Then bytes = App.Compression.StringCodec.Decompress(bytes)
      Dim data As Object = Compression2.Compressor.Deserialize(bytes)
      RaiseEvent MessageReceived(Me, data)
      If TypeOf data Is VisualCron.MessageClass Then
         ServerMessaging.MessageDispatcher.DispatchMessage(DirectCast(data, VisualCron.MessageClass), Server)
      End If
   End Sub

End Class
End Namespace
