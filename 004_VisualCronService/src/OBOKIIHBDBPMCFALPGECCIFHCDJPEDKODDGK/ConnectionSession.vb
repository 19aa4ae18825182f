' Holds the client objects for one connection (FTPS, SFTP, SSH and terminal) and the file-matching
' options used with them, and applies a connection's transfer type to whichever client its
' protocol uses. The one-argument overload reads both settings from the connection and delegates
' to the two-argument one. Any failure while setting the mode is logged as a warning and not
' rethrown.
Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
Friend Class ConnectionSession
    Public FileSystem As SBSimpleFTPS.TElSimpleFTPSClient
    Public Sftp As SBSimpleSftp.TElSimpleSFTPClient
    Public SSH As SBSimpleSSH.TElSimpleSSHClient
    Public Term As Communications.Terminal
    Public FileMaskedCharacter As String
    Friend FilePattern As String
    Friend FileUsePattern As String
    Public FileDeleteSubItems As Boolean
    Public AddFullPath As Boolean

    Public Sub SetTransferType(ByVal Connection As VisualCron.ConnectionClass)
        SetTransferType(Connection.TransferType, Connection.ProtocolType)
    End Sub

    Public Sub SetTransferType(ByVal TransferType As VisualCron.ConnectionClass.TransferT, ByVal Protocol As VisualCron.ConnectionClass.ProtocolT)
        Try
            Select Case Protocol
                ' SFTP takes a simple Boolean flag, so Ascii sets ASCIIMode and Binary clears it.
                Case VisualCron.ConnectionClass.ProtocolT.Sftp
                    Select Case TransferType
                        Case VisualCron.ConnectionClass.TransferT.Ascii
                            Sftp.ASCIIMode = True
                        Case VisualCron.ConnectionClass.TransferT.Binary
                            Sftp.ASCIIMode = False
                    End Select
                ' Every protocol other than Sftp goes to the FTPS client, where Ascii maps to 0
                ' and Binary to 1; the value is written only when it holds the opposite one, so
                ' any other value is left untouched.
                Case Else
                    Select Case TransferType
                        Case VisualCron.ConnectionClass.TransferT.Ascii
                            If FileSystem.TransferType = 1 Then
                                FileSystem.TransferType = 0
                            End If
                        Case VisualCron.ConnectionClass.TransferT.Binary
                            If FileSystem.TransferType = 0 Then
                                FileSystem.TransferType = 1
                            End If
                    End Select
            End Select
        Catch ex As Exception
            ' The error is swallowed; the message carries the requested type and the exception
            ' text, passed with a Warning event type.
            Dim TMPs As String = "TransferType set for " & TransferType.ToString() & " set failed: " & ex.Message
            IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, VisualCron.LogClass.EventT.Warning, TMPs, Nothing)
        End Try
    End Sub

    Friend Shared Function AlwaysTrue() As Boolean
        Return True
    End Function

    Friend Shared Function AlwaysFalse() As Boolean
        Return False
    End Function

End Class
End Namespace
