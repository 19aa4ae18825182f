' Handles events from an SSH client and its tunnel channel, and closes that tunnel. Received
' channel bytes are decoded to text and handed to one method. Extended data also records the
' connection's exit status, exit signal and exit message. Errors and closes are logged only when
' logging is enabled. Every event handler except Channel_OnNeedDataOut takes the same lock, so
' those handlers never run at the same time on this object.
Imports SBSSHCommon
Imports Messenger

Imports VisualCron
Imports VisualCronCommon

Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
Partial Class OBNIPPAGHDDHPOBHOGBJLEANJJPFMKFFKJEF
    Implements IDisposable

    ''' <summary>
    ''' The error code is written only when LogReceived is set; otherwise the event is ignored.
    ''' </summary>
    Private Sub Client_OnSSHError(ByVal sender As Object, ByVal ErrorCode As Integer)
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG

            If Me.CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN.LogReceived Then
                Me.DIOAMMEIPPAPJIAOHFFKJCEHLMJDGNEHNMND("SSHError: " & ErrorCode.ToString)
            End If

        End SyncLock
    End Sub
    Private Sub Client_OnClose(ByVal sender As Object, ByVal e As SBSSHCommon.TSSHCloseType)
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG

            If Me.CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN.LogReceived Then
                Me.DIOAMMEIPPAPJIAOHFFKJCEHLMJDGNEHNMND("Close: ")
            End If

        End SyncLock

    End Sub
    Private Sub Channel_OnData(ByVal sender As Object, ByVal buffer() As Byte)
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG
            Dim DataString As String

            ' Each buffer is decoded on its own with the system default code page, not with a
            ' fixed encoding.
            DataString = System.Text.Encoding.Default.GetString(buffer)
            Me.CGFKBEIAMNCPEOAMGIIIKLAECLIECHEHCAPE(DataString)

            ' Trace logging includes the decoded text and the task's process id, and happens only
            ' when this flag is on.
            If DNIKJOPGFECCBCCDJLGCJELOJOLMFDAAMPOL.NHPNBNHLMFMBIEHNHBINAPNDMACFMAIAMLPB Then
                IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, LogClass.EventT.Trace, "Channel read: " & DataString & " (Process ID: " & Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.VCProcess.TaskPId & ")", Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' In SSH, extended data is normally the remote stderr stream. The exit details are read from
    ''' the connection before the buffer itself is decoded.
    ''' </summary>
    Private Sub Channel_OnExtendedData(ByVal sender As Object, ByVal buffer() As Byte)
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG
            Dim DataString As String
            Dim oSender As SBSSHCommon.TElSSHTunnelConnection

            oSender = CType(sender, SBSSHCommon.TElSSHTunnelConnection)

            ' An exit status of 0 is never stored, so a stored non-zero value is not reset by a
            ' later zero. For example, ExitStatus 127 stores 127 and traces "SSH exit status:
            ' 127".
            If oSender.ExitStatus <> 0 Then
                Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP = oSender.ExitStatus

                If DNIKJOPGFECCBCCDJLGCJELOJOLMFDAAMPOL.NHPNBNHLMFMBIEHNHBINAPNDMACFMAIAMLPB Then
                    IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, LogClass.EventT.Trace, "SSH exit status: " & oSender.ExitStatus & " (Process ID: " & Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.VCProcess.TaskPId & ")", Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
                End If
            End If

            ' The signal and the message are each passed on with a trailing newline, through a
            ' different method from the one that receives decoded buffer text.
            If oSender.ExitSignal IsNot Nothing Then
                Me.NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD(oSender.ExitSignal & System.Environment.NewLine)
                If DNIKJOPGFECCBCCDJLGCJELOJOLMFDAAMPOL.NHPNBNHLMFMBIEHNHBINAPNDMACFMAIAMLPB Then
                    IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, LogClass.EventT.Trace, "SSH exit signal: " & oSender.ExitSignal & " (Process ID: " & Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.VCProcess.TaskPId & ")", Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
                End If
            End If

            If oSender.ExitMessage IsNot Nothing Then
                Me.NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD(oSender.ExitMessage & System.Environment.NewLine)
                If DNIKJOPGFECCBCCDJLGCJELOJOLMFDAAMPOL.NHPNBNHLMFMBIEHNHBINAPNDMACFMAIAMLPB Then
                    IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, LogClass.EventT.Trace, "" & oSender.ExitMessage & " (Process ID: " & Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.VCProcess.TaskPId & ")", Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
                End If
            End If

            ' Extended data goes to the same method as normal channel data, so both streams end up
            ' in one place.
            DataString = System.Text.Encoding.Default.GetString(buffer)
            Me.CGFKBEIAMNCPEOAMGIIIKLAECLIECHEHCAPE(DataString)
        End SyncLock
    End Sub
    Private Sub Channel_OnError(ByVal sender As Object, ByVal ErrorCode As Integer)
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG

            If DNIKJOPGFECCBCCDJLGCJELOJOLMFDAAMPOL.NHPNBNHLMFMBIEHNHBINAPNDMACFMAIAMLPB Then
                IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, LogClass.EventT.Trace, "Error: " & ErrorCode & " (Process ID: " & Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.VCProcess.TaskPId & ")", Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
            End If

        End SyncLock
    End Sub
    ''' <summary>
    ''' Removing all four handlers stops the closed connection from calling back into this object.
    ''' Re-using the connection would need them added again.
    ''' </summary>
    Private Sub Channel_OnClose(ByVal sender As Object, ByVal e As SBSSHCommon.TSSHCloseType)
        Dim cl As SBSSHCommon.TElSSHTunnelConnection
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG

            ' This assigns Object to a typed variable, which relies on implicit conversion and
            ' fails at run time if the sender is another type.
            cl = sender
            RemoveHandler cl.OnData, AddressOf Channel_OnData
            RemoveHandler cl.OnExtendedData, AddressOf Channel_OnExtendedData
            RemoveHandler cl.onError, AddressOf Channel_OnError
            RemoveHandler cl.OnClose, AddressOf Channel_OnClose

        End SyncLock
    End Sub
    Private Sub CloseTunnel()

        Try

            ' Any exception from this first call is swallowed after Active is set to False, and
            ' teardown still continues.
            Me.NHHBHILAKBBIMCFMMKPFNJKIFDJEKJPMJEDJ()

        Catch ex As Exception
            Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Active = False
        End Try

        Me.CPFFHNNLAPGIBEPPCOCHHGFIGFHGJLNBNDLG()

        Try
            ' The flag is cleared before the channel is closed.
            Me.FEDKOLHHENNAGDLDLCFJHNKKGNKKPNDJFPJP = False

            'close Tunnel channel
            If Not Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then
                ' Close(False) runs only on an active channel. The reference is cleared either
                ' way, so a repeated call finds Nothing and skips this block.
                If Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Active Then Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Close(False)
                Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK = Nothing

            End If
        Catch ex As Exception
            Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Active = False
        End Try
    End Sub
    ''' <summary>
    ''' This only records when the channel last asked for outgoing data. Buffer and Count are left
    ''' unchanged.
    ''' </summary>
    Private Sub Channel_OnNeedDataOut(ByVal sender As Object, ByRef Buffer() As Byte, ByVal Offset As Integer, ByRef Count As Integer)
        Me.JEGAADCOKILFJDFAGCIFKANFAJPFDMPJALCC = Now
    End Sub

End Class
End Namespace
