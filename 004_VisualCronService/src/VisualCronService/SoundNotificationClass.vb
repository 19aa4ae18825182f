Namespace VisualCronService
Friend Class SoundNotificationClass
    Implements IDisposable

    ''' <summary>
    ''' The job whose reminder sound (ReminderSound, a wav file) plays.
    ''' </summary>
    Private Job As Job

    Public Sub New(ByVal j As Job)
        Job = j
    End Sub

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
        LogAPI.Log(LogAPI.EventType.Info, "Trying run Notification (Sound)", Job.Id)
        Dim filepath As String = Job.ReminderSound
        LogAPI.Log(LogAPI.EventType.Info, "Trying to play sound: " & Job.Name & "(" & filepath & ")", Job.Id)
        PlaySoundFile(filepath)
    End Sub

    Private Function PlaySoundFile(ByVal filepath As String) As Integer
        Try
            ' Async makes PlaySound return as soon as playback starts, so the job does not wait
            ' for the sound to finish. FileName makes the first argument a file path.
            Return PlaySound(filepath, IntPtr.Zero, PlaySoundFlags.Async Or PlaySoundFlags.FileName)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Can't play file, error: " & ex.ToString, Job.Id)
        End Try
        ' This is reached only after an exception. Otherwise PlaySound's own result is returned.
        Return -1
    End Function

End Class
End Namespace
