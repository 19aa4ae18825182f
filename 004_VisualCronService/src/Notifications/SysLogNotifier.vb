' Sends a notification as a single syslog message over UDP. The configured host is resolved and
' only its first address is used. The message, with variables already substituted, gets a priority
' prefix built from the facility and level, is ASCII-encoded and sent to port 514. Resolution
' failures and send errors are logged against the current job, and against the current task when
' one is set, and are not rethrown. Dispose only records that it ran.
Imports VisualCron

Namespace Notifications
Class SysLogNotifier
    Inherits JobBase

    Implements IDisposable

    Public Sub SendSysLog()

        ' Log calls pass the task id only when a task is running, because CurrentTask can be
        ' Nothing when the notification belongs to a job alone.
        If Me.CurrentTask Is Nothing Then
            AppLogger.EventLogger.WriteLog(False, LogClass.EventT.Debug, "Trying run Notification (SysLog)", Me.CurrentJob.Id, Nothing)
        Else
            AppLogger.EventLogger.WriteLog(False, LogClass.EventT.Debug, "Trying run Notification (SysLog)", Me.CurrentJob.Id, Me.CurrentTask.Id)
        End If

        ' Variables are replaced before encoding, so any substituted values also pass through the
        ' ASCII conversion below.
        Dim strMessage As String = Me.ReplaceVariables(Me.Notification.SysLog.Message)
        Dim udpClient As Net.Sockets.UdpClient = Nothing
        Dim asciiEncoding As New Text.ASCIIEncoding

        Dim _strFrom As String = Net.Dns.GetHostName & " "
        Dim _strTo As String = String.Empty

        ' A failed or empty resolution is logged below as an unresolved address.
        Dim addresses() As Net.IPAddress = Nothing
        Try
            addresses = Net.Dns.GetHostEntry(Me.Notification.SysLog.Host).AddressList
        Catch
        End Try
        ' Only the first resolved address is used, so other addresses of a multi-homed host are
        ' never tried.
        If Not addresses Is Nothing AndAlso addresses.Length > 0 Then
            _strTo = addresses(0).ToString()
        Else
            If Not Me.CurrentTask Is Nothing Then
                AppLogger.EventLogger.WriteLog(False, LogClass.EventT.Error, "Could not resolve ip in Notification.", Me.CurrentJob.Id, Me.CurrentTask.Id)
            Else
                AppLogger.EventLogger.WriteLog(False, LogClass.EventT.Error, "Could not resolve ip in Notification.", Me.CurrentJob.Id, Nothing)
            End If

            ' Nothing is sent when the host cannot be resolved; the error log entry is the only
            ' trace.
            Return
        End If

        Try

            udpClient = New Net.Sockets.UdpClient(_strTo, 514)

            ' The syslog priority is facility times eight plus level; for example facility 1 and
            ' level 5 give the prefix "<13>".
            Dim result As String = String.Format("<{0}>{1}", CInt(Me.Notification.SysLog.Facility * 8 + Me.Notification.SysLog.Level), strMessage)

            ' ASCIIEncoding turns any character outside ASCII into "?", so accented or other
            ' non-ASCII text in the message arrives altered.
            Dim data() As Byte = asciiEncoding.GetBytes(String.Concat(result))

            udpClient.Send(data, data.Length)
            udpClient.Close()
            udpClient = Nothing

        Catch ex As Exception

            ' The client is closed here only if it was created before the failure, for example
            ' when Send throws.
            If Not udpClient Is Nothing Then udpClient.Close()

            If Not Me.CurrentTask Is Nothing Then
                AppLogger.EventLogger.WriteLog(False, LogClass.EventT.Error, "Error in SysLog Notification: " & ex.ToString(), Me.CurrentJob.Id, Me.CurrentTask.Id)
            Else
                AppLogger.EventLogger.WriteLog(False, LogClass.EventT.Error, "Error in SysLog Notification: " & ex.ToString(), Me.CurrentJob.Id, Nothing)
            End If

        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        ' The flag is set unconditionally because the class holds no resources of its own to
        ' release.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
