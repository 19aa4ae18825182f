' Holds state for one connection: four protocol client references, all starting as Nothing, a path
' separator that defaults to ".", and two flags.
Namespace ConnectionClients
Friend Class ConnectionHolder

    Public _ftpClient As Xceed.Ftp.FtpClient = Nothing
    Public _simpleSftpClient As SBSimpleSftp.TElSimpleSFTPClient = Nothing
    Public _simpleSshClient As SBSimpleSSH.TElSimpleSSHClient = Nothing
    Public _sshClient As SBSSHClient.TElSSHClient = Nothing
    Public _pathSeparator As String = "."
    Public _isEnabled As Boolean
    Public _isRecursive As Boolean

End Class

End Namespace
