' Carries window-station and desktop handles plus error text, all initially empty.
Namespace VisualCronService
Public Class InitClass
    Public WinSta As IntPtr = IntPtr.Zero
    Public Desktop As IntPtr = IntPtr.Zero
    Public ErrorString As String = Nothing
End Class
End Namespace
