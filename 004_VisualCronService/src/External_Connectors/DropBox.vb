Imports VisualCron

Namespace External_Connectors
Partial Friend Class DropBox
    Implements IDisposable


    ''' <summary>
    ''' Connection settings; the handlers read its LogReceived flag to decide whether to write any
    ''' protocol detail to the log.
    ''' </summary>
    Private connection As ConnectionClass

    Private sshConnector As SSH_Connector
    Private taskProcess As TaskProcessClass

    ''' <summary>
    ''' Checked for Nothing in Ssh_OpenConnection before any server details are logged there.
    ''' </summary>
    Friend logBuilder As System.Text.StringBuilder
    ''' <summary>
    ''' Set to True by Ssh_Error and never cleared in this class.
    ''' </summary>
    Public ConnectionFailed As Boolean
    ''' <summary>
    ''' Must be set before Ssh_Error runs, because that handler writes StatusCode and LastError on
    ''' it without a null check.
    ''' </summary>
    Private ftpConnector As FTP_Connector
    ''' <summary>
    ''' Every handler that takes a SyncLock uses this object, so those handlers run one at a time
    ''' and their log lines do not interleave.
    ''' </summary>
    Private lockObject As Object

    ''' <summary>
    ''' Logs the negotiated server software and algorithms after the connection opens; the two
    ''' Version bits are tested separately, so both extra lines are written when both bits are set.
    ''' </summary>
    Private Sub Ssh_OpenConnection(ByVal sender As Object)
        SyncLock lockObject
            Try
                If Not logBuilder Is Nothing Then
                    If connection.LogReceived Then
                        WriteLog("")
                        WriteLog("ServerId: " & sshConnector.SSHOptions.ServerSoftwareName)
                        If (sshConnector.SSHOptions.Version And 1) > 0 Then
                            WriteLog("")
                        End If
                        If (sshConnector.SSHOptions.Version And 2) > 0 Then
                            WriteLog("")
                        End If
                        Me.WriteLog("Public key: " & sshConnector.SSHOptions.PublicKeyAlgorithm.ToString)
                        Me.WriteLog("Kex: " & sshConnector.SSHOptions.KexAlgorithm.ToString)
                        Me.WriteLog("EncryptionAlgorithmServerToClient: " & sshConnector.SSHOptions.EncryptionAlgorithmServerToClient.ToString)
                        Me.WriteLog("CompressionAlgorithmServerToClient: " & sshConnector.SSHOptions.CompressionAlgorithmServerToClient.ToString)
                        Me.WriteLog("MacAlgorithmServerToClient: " & sshConnector.SSHOptions.MacAlgorithmServerToClient.ToString)
                    End If
                End If
            Catch ex As Exception
                ' Any exception while reading the options deactivates the task process instead of
                ' propagating to the caller.
                taskProcess.Active = False
            End Try
        End SyncLock
    End Sub

    Private Sub Ssh_AuthenticationSuccess(ByVal sender As Object)
        SyncLock lockObject
            If connection.LogReceived Then
                WriteLog("")
            End If
            ' OnAuthenticated runs while the lock is still held, so other locked handlers wait
            ' until it returns.
            OnAuthenticated()
        End SyncLock
    End Sub

    Private Sub Ssh_Receive(ByVal sender As Object, ByVal data() As Byte)
        SyncLock lockObject
            If connection.LogReceived Then
                ' The bytes are decoded with the platform default code page, so binary data shows
                ' up as arbitrary characters.
                WriteLog("Raw received: " & System.Text.Encoding.Default.GetString(data))
            End If
        End SyncLock
    End Sub

    Private Sub Ssh_Error(ByVal sender As Object, ByVal errorCode As Integer)
        SyncLock lockObject
            Dim errorText As String

            ' The code is formatted in base 10, so errorCode 42 is logged as "Error code: 42.".
            errorText = "Error code: " & System.Convert.ToString(errorCode, 10)

            Me.WriteError(errorText & ".")

            ConnectionFailed = True

            If taskProcess IsNot Nothing Then taskProcess.Active = False

            ' Sets the FTP connector's status and last error so that code reading ftpConnector
            ' sees this SSH failure.
            ftpConnector.StatusCode = 77777

            ftpConnector.LastError = errorText

            If GlobalSettings.LogConnectionErrors Then
                ' When taskProcess is Nothing the process id is left out, giving "()" at the end
                ' of the message.
                LogHelper.WriteEvent(False, LogClass.EventT.Information, "Connection error in process """ & errorText & """. (" & If(taskProcess IsNot Nothing, CStr(taskProcess.VCProcess.TaskPId), "") & ")", taskProcess)
            End If

        End SyncLock
    End Sub

    Private Sub Ssh_NewKeysProcessed(ByVal sender As Object)
        SyncLock lockObject
            If connection.LogReceived Then
                Me.WriteLog("New keys issued by the server have been successfully processed")
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Unlike Ssh_Error, this only logs a warning event; it neither sets ConnectionFailed nor
    ''' deactivates the task.
    ''' </summary>
    Private Sub Ssh_ConnectionError(ByVal sender As Object, ByVal errorCode As Integer)
        SyncLock lockObject
            Dim errorText As String

            errorText = "Error code: " & System.Convert.ToString(errorCode, 10)

            Me.WriteError(errorText & ".")

            LogHelper.WriteEvent(False, LogClass.EventT.Warning, "Connection error: " & errorText, taskProcess)

        End SyncLock
    End Sub

    Private Sub Ssh_PasswordChangeRequest(ByVal sender As Object, ByVal prompts As SBStringList.TElStringList, ByVal echo() As Boolean, ByVal responses As SBStringList.TElStringList)
        ' Writes only to the console and leaves responses empty; this handler takes no lock.
        System.Console.WriteLine("The server has requested password change")
    End Sub

    Private Sub Ssh_KeyValidate(ByVal sender As Object, ByVal serverKey As SBSSHKeyStorage.TElSSHKey, ByRef validate As Boolean)
        SyncLock lockObject
            Dim algorithmName As String
            ' Algorithm 0 is named RSA and 1 DSA; any other value is logged as unknown.
            If serverKey.Algorithm = 0 Then
                algorithmName = "RSA"
            ElseIf serverKey.Algorithm = 1 Then
                algorithmName = "DSA"
            Else
                algorithmName = "unknown algorithm"
            End If
            If connection.LogReceived Then
                ' The MD5 fingerprint is turned into a string and split into groups separated by
                ' colons.
                WriteLog("The client has received untrusted server key: " & algorithmName & vbCrLf & "FP(MD5)=" & SBUtils.__Global.BeautifyBinaryString(SBUtils.__Global.DigestToStr128(serverKey.FingerprintMD5, True), ":"c))
            End If
            ' The key is accepted whatever its algorithm or fingerprint, and whether or not
            ' logging is on.
            validate = True
        End SyncLock

    End Sub

    Private Sub Ssh_AuthenticationAttempt(ByVal sender As Object, ByVal authType As Integer)
    End Sub

    Private Sub Ssh_AuthenticationNotice(ByVal sender As Object, ByVal authType As Integer, ByVal data As Object)
    End Sub

    Private Sub Ssh_AcceptKey(ByVal sender As Object, ByVal serverKey As SBSSHKeyStorage.TElSSHKey, ByRef validate As Boolean)
        ' Accepts every key without logging and without taking the lock.
        validate = True
    End Sub

End Class
End Namespace
