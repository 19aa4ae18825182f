' Arms a Windows waitable timer through kernel32 so the machine can wake at a given due time.
' SetWakeUp creates a manual-reset timer, subscribes OnTimerFired to the shared FIRE event, then
' sets the timer and returns the native success flag. Exceptions are rethrown with the last Win32
' error code and the original message appended.
Imports System.Runtime.InteropServices

Namespace PowerManagement
Class WakeUpTimer
    Private Shared Event FIRE()

    Public Sub New()
        ProtectionRuntime.Loader.Initialize()
    End Sub

    Public Shared Function SetWakeUp(ByVal dueTime As Long) As Boolean

        Try
            Dim timerHandle As IntPtr = CreateWaitableTimer(IntPtr.Zero, True, String.Empty)

            AddHandler FIRE, AddressOf OnTimerFired

            ' Period 0 makes the timer fire once, and the final True asks Windows to resume the
            ' system from sleep when it expires.
            Return SetWaitableTimer(timerHandle, dueTime, 0, Nothing, IntPtr.Zero, True)
        Catch ex As Exception
            Throw New Exception(ProtectionString.ProtectionString.Initialize(144656) + Marshal.GetLastWin32Error().ToString() + ProtectionString.ProtectionString.Initialize(144680) + ex.Message)
        End Try

    End Function

    Private Shared Sub OnTimerFired()

    End Sub

    <DllImport("kernel32.dll", EntryPoint:="CreateWaitableTimer", SetLastError:=True)>
    Private Shared Function CreateWaitableTimer(ByVal lpTimerAttributes As IntPtr, ByVal bManualReset As Boolean, ByVal lpTimerName As String) As IntPtr

    End Function

    <DllImport("kernel32.dll", EntryPoint:="SetWaitableTimer", SetLastError:=True)>
    Private Shared Function SetWaitableTimer(ByVal hTimer As IntPtr, ByRef pDueTime As Long, ByVal lPeriod As Integer, ByVal pfnCompletionRoutine As FIREEventHandler, ByVal lpArgToCompletionRoutine As IntPtr, ByVal fResume As Boolean) As Boolean

    End Function

End Class
End Namespace
