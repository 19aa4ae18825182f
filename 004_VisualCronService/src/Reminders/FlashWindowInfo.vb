Namespace Reminders
    ''' <summary>
    ''' FLASHWINFO of user32's FlashWindowEx (Windows only), with which ReminderForm flashes its window.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
    Friend Structure FlashWindowInfo
        Public cbSize As Integer
        Public hwnd As IntPtr
        Public dwFlags As VisualCronService.FlashWindowFlags
        Public uCount As Integer
        Public dwTimeout As Integer

        Public Sub New(ByVal hwnd As IntPtr, ByVal flags As VisualCronService.FlashWindowFlags, ByVal count As Integer)
            Me.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(FlashWindowInfo))
            Me.hwnd = hwnd
            Me.dwFlags = flags
            Me.uCount = count
            Me.dwTimeout = 0
        End Sub

        Private Declare Function FlashWindowEx Lib "user32" (ByRef pwfi As FlashWindowInfo) As Boolean

        ''' <summary>
        ''' Flashes the window as the info says.
        ''' </summary>
        Public Shared Function Flash(ByRef info As FlashWindowInfo) As Boolean
            Return FlashWindowEx(info)
        End Function
    End Structure
End Namespace

Namespace VisualCronService
    ''' <summary>
    ''' The dwFlags of FLASHWINFO.
    ''' </summary>
    Public Enum FlashWindowFlags As Integer
        FLASHW_STOP = 0
        FLASHW_CAPTION = 1
        FLASHW_TRAY = 2
        FLASHW_ALL = 3
        FLASHW_TIMER = 4
        FLASHW_TIMERNOFG = 12
    End Enum
End Namespace
