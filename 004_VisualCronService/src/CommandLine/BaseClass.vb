' Copies the credentials, protocol options and authentication settings of a stored VisualCron
' connection onto the SFTP or SSH client held in the shared wrapper. The connection's protocol
' type picks which of the two clients is configured, and the other is left untouched. Credentials
' are decrypted through CryptoHelper, and the private key path has its variables expanded by the
' class's variable replacer. Problems go either to AddError or to the log, with the current task
' process attached.
Imports System.IO

Namespace CommandLine
    Partial Friend Class BaseClass
        Implements IDisposable

        ''' <summary>
        ''' Holds the SFTP and SSH clients that CopyConnectionProperties writes into; it must be set
        ''' before that method runs, since each branch dereferences it without a check.
        ''' </summary>
        Dim clients As SshClientWrapper

        ''' <summary>
        ''' Passed to every log entry so each message is tied to the running task.
        ''' </summary>
        Dim taskProcess As VisualCron.TaskProcessClass

        ''' <summary>
        ''' Expands variables in the connection's private key path before the file is tested or
        ''' loaded.
        ''' </summary>
        Dim variableReplacer As VisualCronService.VariableReplacerClass

        ''' <summary>
        ''' A protocol type other than SFTP_SSH or SSH falls through the Select with only the key
        ''' path expanded, so no client settings are copied.
        ''' </summary>
        Private Sub CopyConnectionProperties(ByVal connection As VisualCron.ConnectionClass)
            Dim keyPath As String
            Dim sftpError As Integer
            Dim sshError As Integer
            Dim result As Integer

            If DebugSettings.DebugEnabled Then
                LogHelper.WriteLog(False, VisualCron.LogClass.EventT.Warning_Debug, "Username/password authentication not supported with PUBLICKEY authentication for " & VisualCronAPI.LangAPI.GetProtocolTypeString(connection.ProtocolType) & "." & VisualCronAPI.Connections.GetConnectionNameString(connection) & ".", taskProcess)
            End If

            ' Expanded once up front so both branches test and load the same resolved path; the
            ' two False arguments are passed exactly as given.
            keyPath = variableReplacer.SetVar(connection.PrivateKeyPath, False, False)

            Select Case connection.ProtocolType
                Case VisualCron.ConnectionClass.ProtocolT.SFTP_SSH
                    clients.SftpClient.Username = CryptoHelper.Decrypt(connection.UserName)
                    clients.SftpClient.Password = CryptoHelper.Decrypt(connection.PassWord)

                    ' Reset to zero first so flags from an earlier connection do not linger; with
                    ' auto authentication the value 20 replaces the individual choices outright,
                    ' otherwise the password and keyboard flags are ORed in one at a time.
                    clients.SftpClient.AuthenticationTypes = 0
                    If connection.AutoAuthentication Then
                        clients.SftpClient.AuthenticationTypes = 20
                    Else
                        If connection.PasswordAuthentication Then
                            clients.SftpClient.AuthenticationTypes = clients.SftpClient.AuthenticationTypes Or 4
                        End If
                        If connection.KeyboardAuthentication Then
                            clients.SftpClient.AuthenticationTypes = clients.SftpClient.AuthenticationTypes Or 16
                        End If
                    End If

                    ' Private key authentication adds its flag to those chosen above rather than
                    ' replacing them, and only when the key actually loads.
                    If connection.AuthenticationType = VisualCron.ConnectionClass.AuthenticationT.PrivateKey Then
                        If DebugSettings.DebugEnabled Then
                            LogHelper.WriteLog(False, VisualCron.LogClass.EventT.Warning_Debug, "Private key file for username " & keyPath & " does not exist: " & VisualCronAPI.LangAPI.GetProtocolTypeString(connection.ProtocolType) & "." & VisualCronAPI.Connections.GetConnectionNameString(connection) & ".", taskProcess)
                        End If

                        ' A missing file is recorded through AddError and the key storage is not
                        ' touched, so the client keeps whatever storage it already had.
                        If Not File.Exists(keyPath) Then
                            AddError("File does not exist: " & keyPath & ".")
                        Else
                            If DebugSettings.DebugEnabled Then
                                LogHelper.WriteLog(False, VisualCron.LogClass.EventT.Warning_Debug, "Loading private key for " & VisualCronAPI.LangAPI.GetProtocolTypeString(connection.ProtocolType) & "." & VisualCronAPI.Connections.GetConnectionNameString(connection) & ".", taskProcess)
                            End If

                            sftpError = 0
                            ' The old storage is cleared before loading, and a new storage is only
                            ' assigned on success, so a failed load leaves the client with an
                            ' empty storage rather than a stale key.
                            If clients.SftpClient.KeyStorage IsNot Nothing Then
                                clients.SftpClient.KeyStorage.Clear()
                            End If
                            Dim sftpKey As New SBSSHKeyStorage.TElSSHKey
                            result = sftpKey.LoadPrivateKey(keyPath, CryptoHelper.Decrypt(connection.PrivateKeyPassWord))
                            ' A return of 0 means the key loaded: it gets a fresh memory storage
                            ' and flag 2 is ORed into the authentication types. Any other code is
                            ' only logged, not passed to AddError, so the client still carries the
                            ' other flags.
                            If result = 0 Then
                                clients.SftpClient.KeyStorage = New SBSSHKeyStorage.TElSSHMemoryKeyStorage
                                clients.SftpClient.KeyStorage.Add(sftpKey)
                                clients.SftpClient.AuthenticationTypes = clients.SftpClient.AuthenticationTypes Or 2
                            Else
                                LogHelper.WriteLog(False, VisualCron.LogClass.EventT.Error, "Failed loading private key: " & result.ToString(), taskProcess)
                            End If

                            If sftpError = 3337 Then
                                AddError("Failed copying connection properties")
                            End If
                        End If
                    End If

                Case VisualCron.ConnectionClass.ProtocolT.SSH
                    ' Versions start at zero and each enabled version is ORed in; with both
                    ' UseSSHV1 and UseSSHV2 set the result is 3, and with neither it stays 0.
                    clients.SshClient.Versions = 0
                    If connection.UseSSHV1 Then
                        clients.SshClient.Versions = clients.SshClient.Versions Or 1S
                    End If
                    If connection.UseSSHV2 Then
                        clients.SshClient.Versions = clients.SshClient.Versions Or 2S
                    End If
                    clients.SshClient.ForceCompression = connection.UseCompression
                    clients.SshClient.Username = CryptoHelper.Decrypt(connection.UserName)
                    clients.SshClient.Password = CryptoHelper.Decrypt(connection.PassWord)

                    ' Uses the same flag logic as the SFTP branch: reset, then either 20 for auto
                    ' authentication or the individual password and keyboard flags.
                    clients.SshClient.AuthenticationTypes = 0
                    If connection.AutoAuthentication Then
                        clients.SshClient.AuthenticationTypes = 20
                    Else
                        If connection.PasswordAuthentication Then
                            clients.SshClient.AuthenticationTypes = clients.SshClient.AuthenticationTypes Or 4
                        End If
                        If connection.KeyboardAuthentication Then
                            clients.SshClient.AuthenticationTypes = clients.SshClient.AuthenticationTypes Or 16
                        End If
                    End If

                    If connection.AuthenticationType = VisualCron.ConnectionClass.AuthenticationT.PrivateKey Then
                        ' Unlike the SFTP branch, no debug entry is written before this check, and
                        ' the missing-file message does not include the resolved path.
                        If Not File.Exists(keyPath) Then
                            AddError("Could not find Private Key path in ScriptEngine")
                        Else
                            sshError = 0
                            If clients.SshClient.KeyStorage IsNot Nothing Then
                                clients.SshClient.KeyStorage.Clear()
                            End If
                            Dim sshKey As New SBSSHKeyStorage.TElSSHKey
                            ' As in the SFTP branch, a failed load here is logged with its
                            ' numeric code.
                            result = sshKey.LoadPrivateKey(keyPath, CryptoHelper.Decrypt(connection.PrivateKeyPassWord))
                            If result = 0 Then
                                clients.SshClient.KeyStorage = New SBSSHKeyStorage.TElSSHMemoryKeyStorage
                                clients.SshClient.KeyStorage.Add(sshKey)
                                clients.SshClient.AuthenticationTypes = clients.SshClient.AuthenticationTypes Or 2
                            Else
                                LogHelper.WriteLog(False, VisualCron.LogClass.EventT.Error, "Failed loading private key: " & result.ToString(), taskProcess)
                            End If

                            If sshError = 3337 Then
                                AddError("Failed copying connection properties")
                            End If
                        End If
                    End If
            End Select
        End Sub

    End Class
End Namespace
