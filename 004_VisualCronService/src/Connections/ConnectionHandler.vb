' Copies the proxy settings of a VisualCron connection definition onto whichever client object in
' the shared Clients field matches the connection's protocol. The five FTP and FTPS variants
' configure the FTP client, SFTP configures the SFTP client, HTTP configures the HTTP client, and
' the four S3 operations configure the S3 client; any other protocol type passes through without
' changes. Host, user name and password are run through VariableTranslator.Translate before
' assignment, while the port is copied unchanged. The matching client must already exist in
' Clients before this runs, since each branch writes straight to its properties.
Imports System.Runtime.CompilerServices

Namespace Connections
    Partial Friend Class ConnectionHandler
        Implements IDisposable

        ''' <summary>
        ''' Holds the protocol-specific client objects that ApplyProxySettings configures; this code
        ''' only reads the field and never assigns it.
        ''' </summary>
        Private Clients As ConnectionClients

        ''' <summary>
        ''' Stops the JIT from inlining this method into its callers, so it always runs in its own
        ''' stack frame.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Sub ApplyProxySettings(ByVal b As VisualCron.ConnectionClass)
            ' Protocol types not named in any Case fall through the whole Select, so their clients
            ' are not touched.
            Select Case b.ProtocolType
                ' All five FTP and FTPS variants share the single FTP client, so the transport
                ' security choice does not affect how the proxy is applied.
                Case VisualCron.ConnectionClass.ProtocolT.Ftp,
                     VisualCron.ConnectionClass.ProtocolT.Ftps_Explicit_SSL,
                     VisualCron.ConnectionClass.ProtocolT.Ftps_Explicit_TLS,
                     VisualCron.ConnectionClass.ProtocolT.Ftps_Implicit_SSL,
                     VisualCron.ConnectionClass.ProtocolT.Ftps_Implicit_TLS
                    ' With no proxy object the method leaves at once, before any FTP client
                    ' property is read or set.
                    If b.Proxy Is Nothing Then
                        Return
                    End If
                    ' A ProxyType of None, or any value not listed below, matches no Case, so no
                    ' FTP proxy property changes.
                    Select Case b.Proxy.ProxyType
                        ' An HTTP proxy is applied through the web tunnel properties, not the
                        ' SOCKS ones.
                        Case VisualCron.ProxyClass.ProxyT.HTTP
                            Clients.FtpClient.UseWebTunneling = True
                            Clients.FtpClient.WebTunnelAddress = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.FtpClient.WebTunnelPort = b.Proxy.Port
                            ' WebTunnelAuthentication is set to 1 together with the user name and
                            ' password, and to 0 when credentials are off; the SOCKS branches use
                            ' the same 1 and 0 pairing for SocksAuthentication.
                            If b.Proxy.UseCredentials Then
                                Clients.FtpClient.WebTunnelAuthentication = 1
                                Clients.FtpClient.WebTunnelUserId = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.FtpClient.WebTunnelPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.FtpClient.WebTunnelAuthentication = 0
                            End If
                        ' SOCKS4 and SOCKS5 differ only in SocksVersion, which is 0 here and 1 in
                        ' the SOCKS5 branch; every other property is set the same way.
                        Case VisualCron.ProxyClass.ProxyT.Socks4
                            Clients.FtpClient.UseSocks = True
                            Clients.FtpClient.SocksVersion = 0
                            ' SocksResolveAddress is set to True in every SOCKS branch for all
                            ' three clients, whatever the SOCKS version.
                            Clients.FtpClient.SocksResolveAddress = True
                            Clients.FtpClient.SocksServer = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.FtpClient.SocksPort = b.Proxy.Port
                            ' When credentials are off, only the authentication flag is cleared,
                            ' so a user code and password set earlier on this client stay in
                            ' place.
                            If b.Proxy.UseCredentials Then
                                Clients.FtpClient.SocksAuthentication = 1
                                Clients.FtpClient.SocksUserCode = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.FtpClient.SocksPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.FtpClient.SocksAuthentication = 0
                            End If
                        Case VisualCron.ProxyClass.ProxyT.Socks5
                            Clients.FtpClient.UseSocks = True
                            Clients.FtpClient.SocksVersion = 1
                            Clients.FtpClient.SocksResolveAddress = True
                            Clients.FtpClient.SocksServer = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.FtpClient.SocksPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.FtpClient.SocksAuthentication = 1
                                Clients.FtpClient.SocksUserCode = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.FtpClient.SocksPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.FtpClient.SocksAuthentication = 0
                            End If
                    End Select

                ' SFTP handles the same three proxy types as FTP, just listed in a different
                ' order, so the result for each proxy type matches the FTP branch.
                Case VisualCron.ConnectionClass.ProtocolT.Sftp
                    ' A missing proxy leaves the SFTP client unchanged, as in the FTP branch.
                    If b.Proxy Is Nothing Then
                        Return
                    End If
                    Select Case b.Proxy.ProxyType
                        Case VisualCron.ProxyClass.ProxyT.Socks4
                            Clients.SftpClient.UseSocks = True
                            Clients.SftpClient.SocksVersion = 0
                            Clients.SftpClient.SocksResolveAddress = True
                            Clients.SftpClient.SocksServer = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.SftpClient.SocksPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.SftpClient.SocksAuthentication = 1
                                Clients.SftpClient.SocksUserCode = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.SftpClient.SocksPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.SftpClient.SocksAuthentication = 0
                            End If
                        ' Example: a SOCKS5 proxy with credentials sets UseSocks True,
                        ' SocksVersion 1, the translated host and the port, SocksAuthentication 1,
                        ' and the translated user code and password.
                        Case VisualCron.ProxyClass.ProxyT.Socks5
                            Clients.SftpClient.UseSocks = True
                            Clients.SftpClient.SocksVersion = 1
                            Clients.SftpClient.SocksResolveAddress = True
                            Clients.SftpClient.SocksServer = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.SftpClient.SocksPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.SftpClient.SocksAuthentication = 1
                                Clients.SftpClient.SocksUserCode = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.SftpClient.SocksPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.SftpClient.SocksAuthentication = 0
                            End If
                        ' An HTTP proxy on an SFTP connection also goes through web tunneling
                        ' rather than SOCKS.
                        Case VisualCron.ProxyClass.ProxyT.HTTP
                            Clients.SftpClient.UseWebTunneling = True
                            Clients.SftpClient.WebTunnelAddress = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.SftpClient.WebTunnelPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.SftpClient.WebTunnelAuthentication = 1
                                Clients.SftpClient.WebTunnelUserId = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.SftpClient.WebTunnelPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.SftpClient.WebTunnelAuthentication = 0
                            End If
                    End Select

                ' The HTTP client gets the same per-type mapping as the FTP client, with the same
                ' early return when no proxy is set.
                Case VisualCron.ConnectionClass.ProtocolT.Http
                    If b.Proxy Is Nothing Then
                        Return
                    End If
                    Select Case b.Proxy.ProxyType
                        Case VisualCron.ProxyClass.ProxyT.HTTP
                            Clients.HttpClient.UseWebTunneling = True
                            Clients.HttpClient.WebTunnelAddress = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.HttpClient.WebTunnelPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.HttpClient.WebTunnelAuthentication = 1
                                Clients.HttpClient.WebTunnelUserId = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.HttpClient.WebTunnelPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.HttpClient.WebTunnelAuthentication = 0
                            End If
                        Case VisualCron.ProxyClass.ProxyT.Socks4
                            Clients.HttpClient.UseSocks = True
                            Clients.HttpClient.SocksVersion = 0
                            Clients.HttpClient.SocksResolveAddress = True
                            Clients.HttpClient.SocksServer = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.HttpClient.SocksPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.HttpClient.SocksAuthentication = 1
                                Clients.HttpClient.SocksUserCode = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.HttpClient.SocksPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.HttpClient.SocksAuthentication = 0
                            End If
                        Case VisualCron.ProxyClass.ProxyT.Socks5
                            Clients.HttpClient.UseSocks = True
                            Clients.HttpClient.SocksVersion = 1
                            Clients.HttpClient.SocksResolveAddress = True
                            Clients.HttpClient.SocksServer = VariableTranslator.Translate(b.Proxy.Host)
                            Clients.HttpClient.SocksPort = b.Proxy.Port
                            If b.Proxy.UseCredentials Then
                                Clients.HttpClient.SocksAuthentication = 1
                                Clients.HttpClient.SocksUserCode = VariableTranslator.Translate(b.Proxy.UserName)
                                Clients.HttpClient.SocksPassword = VariableTranslator.Translate(b.Proxy.PassWord)
                            Else
                                Clients.HttpClient.SocksAuthentication = 0
                            End If
                    End Select

                ' S3 is set up differently: one Proxy property takes a ProxyComponent enum value,
                ' and there are separate enable flags for the user and the password.
                Case VisualCron.ConnectionClass.ProtocolT.AmazonWebServices_S3_GET_Object,
                     VisualCron.ConnectionClass.ProtocolT.AmazonWebServices_S3_List_Contents_Of_Bucket,
                     VisualCron.ConnectionClass.ProtocolT.AmazonWebServices_S3_PUT_Object,
                     VisualCron.ConnectionClass.ProtocolT.AmazonWebServices_S3_Delete_Object
                    ' Unlike the other branches, a missing proxy explicitly resets the S3 client's
                    ' Proxy to None before returning.
                    If b.Proxy Is Nothing Then
                        Clients.S3Client.Proxy = ProxyComponent.Proxy.ProxyType.None
                        Return
                    End If
                    ' Each VisualCron proxy type maps one to one onto a ProxyComponent type; an
                    ' unlisted value leaves the current Proxy value in place but still reaches the
                    ' assignments below.
                    Select Case b.Proxy.ProxyType
                        Case VisualCron.ProxyClass.ProxyT.None
                            Clients.S3Client.Proxy = ProxyComponent.Proxy.ProxyType.None
                        Case VisualCron.ProxyClass.ProxyT.HTTP
                            Clients.S3Client.Proxy = ProxyComponent.Proxy.ProxyType.Http
                        Case VisualCron.ProxyClass.ProxyT.Socks4
                            Clients.S3Client.Proxy = ProxyComponent.Proxy.ProxyType.Socks4
                        Case VisualCron.ProxyClass.ProxyT.Socks5
                            Clients.S3Client.Proxy = ProxyComponent.Proxy.ProxyType.Socks5
                    End Select
                    ' Port and server are set even when the type is None, so the proxy type alone
                    ' decides whether they are used.
                    Clients.S3Client.ProxyPort = b.Proxy.Port
                    Clients.S3Client.ProxyServer = VariableTranslator.Translate(b.Proxy.Host)
                    ' Without credentials the method returns here, so the user and password enable
                    ' flags are not set and keep whatever values they already had.
                    If Not b.Proxy.UseCredentials Then
                        Return
                    End If
                    ' Each enable flag is set before its matching value, and the user name and
                    ' password are translated in the same way as the host.
                    Clients.S3Client.ProxyUserEnable = True
                    Clients.S3Client.ProxyUser = VariableTranslator.Translate(b.Proxy.UserName)
                    Clients.S3Client.ProxyPasswordEnable = True
                    Clients.S3Client.ProxyPassword = VariableTranslator.Translate(b.Proxy.PassWord)
            End Select
        End Sub
    End Class
End Namespace
