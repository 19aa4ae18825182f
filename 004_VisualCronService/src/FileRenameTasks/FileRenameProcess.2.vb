' Disposes the process's timer and then the inherited resources, using the standard dispose
' pattern with a flag so the cleanup work runs at most once.
Imports VisualCron

Namespace FileRenameTasks
Partial Friend Class FileRenameProcess
    Inherits Dpdu50iVRox2lnJRIec.m6WIKUieyYhc1PRbqRk
    Implements IDisposable
    Implements ITaskProcess

    Private Timer As System.Threading.Timer
    Private TimerCallback As System.Threading.TimerCallback
    Private TimeSpan As System.TimeSpan
    Private disposed As Boolean

    ''' <summary>
    ''' Cleanup runs only for a first call from Dispose(); the flag is set either way, so any later
    ''' call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposed AndAlso disposing Then
            If Not Timer Is Nothing Then
                Timer.Dispose()
            End If
            VjTIQucth()
        End If
        disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
