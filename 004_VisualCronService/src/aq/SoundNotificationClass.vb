Namespace aq
Friend Class SoundNotificationClass
    Inherits JobBase
    Implements IDisposable

    ''' <summary>
    ''' PlaySound returns nonzero when the sound starts and zero when it cannot be played. Failures
    ''' come back through this value, not as exceptions.
    ''' </summary>
    Private Declare Ansi Function PlaySound Lib "winmm.dll" (ByVal szSound As String, ByVal hMod As IntPtr, ByVal dwFlags As PlaySoundFlags) As Integer

#Region " Enums "

    ''' <summary>
    ''' These values are combined with Or and passed straight to winmm, so they must keep the
    ''' numbers PlaySound expects.
    ''' </summary>
    Private Enum PlaySoundFlags As Integer
        Sync = 0
        Async = 1
        FileName = 131072
        Resource = 262148
    End Enum

#End Region

#Region "IDisposable Members"

    Private disposed As Boolean = False

    ' Implement IDisposable method
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' No resources are held, so this only records that Dispose has run.
        If Not Me.disposed Then
        End If
        ' No objects to clean up here
        Me.disposed = True
    End Sub

    ' Implement IDisposable method
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Removes this from the finalization queue and thus prevents the finalizer from being automatically called.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Sub PlayNotification()
        ' Task may be Nothing here, and the log entry then carries no task id.
        If Task Is Nothing Then
            AppLogger.EventLogger.Write(False, VisualCron.LogClass.EventT.Notice, "Trying run Notification (Sound)", Job.Id, Nothing)
        Else
            AppLogger.EventLogger.Write(False, VisualCron.LogClass.EventT.Notice, "Trying run Notification (Sound)", Job.Id, Task.Id)
        End If
        Dim result As Integer
        Dim filepath As String = String.Empty
        ' If SoundToPlay matches none of these cases, filepath stays String.Empty.
        Select Case Notification.Sound.SoundToPlay
            Case VisualCron.SoundNotificationClass.SoundType.Custom
                filepath = Notification.Sound.SoundPath
            Case VisualCron.SoundNotificationClass.SoundType.Reminder1
                ' Built-in reminder sounds are read from the sounds folder under ApplicationPath.
                filepath = MailSettings.ApplicationPath & "/sounds/reminder1.wav"
            Case VisualCron.SoundNotificationClass.SoundType.Reminder2
                filepath = MailSettings.ApplicationPath & "/sounds/reminder2.wav"
            Case VisualCron.SoundNotificationClass.SoundType.Reminder3
                filepath = MailSettings.ApplicationPath & "/sounds/reminder3.wav"
        End Select
        If Task Is Nothing Then
            AppLogger.EventLogger.Write(False, VisualCron.LogClass.EventT.Notice, "Trying to play sound: " & Job.Name & "(" & filepath & ")", Job.Id, Nothing)
        Else
            AppLogger.EventLogger.Write(False, VisualCron.LogClass.EventT.Notice, "Trying to play sound: " & Job.Name & "(" & filepath & ")", Job.Id, Task.Id)
        End If
        result = PlaySoundFile(filepath)
    End Sub

    Private Function PlaySoundFile(ByVal filepath As String) As Integer
        Try
            Dim x As IntPtr = IntPtr.Zero
            ' Async makes PlaySound return as soon as playback starts, so the job does not wait
            ' for the sound to finish. FileName makes the first argument a file path.
            Dim j As PlaySoundFlags = PlaySoundFlags.Async Or PlaySoundFlags.FileName
            Return PlaySound(filepath, x, j)
        Catch ex As Exception
            AppLogger.EventLogger.Write(False, VisualCron.LogClass.EventT.Exception, "Can't play file, error: " & ex.ToString, Job.Id, Task.Id)
            ClientRouter.ShowMessageBox(String.Empty, LocalizedStrings.GetString("MSG_SERVERMESSAGE", 65535) & " - " & Job.Name, LocalizedStrings.GetString("ERR_COULDNOTPLAY", 65535) & " " & ex.Message.ToString, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxButtons.OK)
        End Try
        ' This is reached only after an exception. Otherwise PlaySound's own result is returned.
        Return -1
    End Function

End Class
End Namespace
