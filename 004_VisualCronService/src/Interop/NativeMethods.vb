' Declares user32 functions for picking a window on screen. They capture the mouse, find the
' window under a point, read its text, class name, rectangle and owning process, and draw a focus
' rectangle on its device context. NativePoint and NativeRect give managed layouts for the point
' and rectangle those calls exchange. HandleRef parameters keep the managed owner of a handle
' alive until the native call returns.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Interop

    Friend Class NativeMethods

        ''' <summary>
        ''' Returns the window that held the capture before; ReleaseCapture ends it.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="SetCapture", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function SetCapture(ByVal hWnd As HandleRef) As IntPtr
        End Function

        <DllImport("user32.dll", EntryPoint:="SetFocus", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function SetFocus(ByVal hWnd As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' NativePoint goes by value as two 32-bit integers, X then Y.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="WindowFromPoint", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function WindowFromPoint(ByVal pt As NativePoint) As IntPtr
        End Function

        ''' <summary>
        ''' The length excludes the terminating null, so the buffer for GetWindowText needs one
        ''' more; a length of 5 needs capacity and maxCount 6.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetWindowTextLength", CharSet:=CharSet.Auto)>
        Public Shared Function GetWindowTextLength(ByVal hWnd As HandleRef) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="GetWindowText", CharSet:=CharSet.Auto)>
        Public Shared Function GetWindowText(ByVal hWnd As HandleRef, ByVal text As StringBuilder, ByVal maxCount As Integer) As Integer
        End Function

        ''' <summary>
        ''' With no CharSet, marshaling defaults to ANSI and the runtime also tries the
        ''' GetClassNameA entry point.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetClassName")>
        Public Shared Function GetClassName(ByVal hWnd As HandleRef, ByVal className As StringBuilder, ByVal maxCount As Integer) As Integer
        End Function

        ''' <summary>
        ''' Fills rect with the window bounds in screen coordinates.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetWindowRect", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function GetWindowRect(ByVal hWnd As HandleRef, <[In](), Out()> ByRef rect As NativeRect) As Boolean
        End Function

        ''' <summary>
        ''' A point on the left or top edge counts as inside; one on the right or bottom edge does
        ''' not.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="PtInRect", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function PtInRect(<Out()> ByRef rect As NativeRect, ByVal x As Integer, ByVal y As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Each DC obtained here must be returned with ReleaseDC.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetDC", CharSet:=CharSet.Auto)>
        Public Shared Function GetDC(ByVal hWnd As HandleRef) As IntPtr
        End Function

        ''' <summary>
        ''' Drawing is XOR, so drawing the same rectangle a second time erases it.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="DrawFocusRect", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function DrawFocusRect(ByVal hDC As HandleRef, <[In](), Out()> ByRef rect As NativeRect) As Boolean
        End Function

        ''' <summary>
        ''' Positive values grow every side; Left 10, Top 10, Right 20, Bottom 20 with dx 2 and dy 3
        ''' gives 8, 7, 22, 23.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="InflateRect", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function InflateRect(<Out()> ByRef rect As NativeRect, ByVal dx As Integer, ByVal dy As Integer) As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="ReleaseDC", CharSet:=CharSet.Auto)>
        Public Shared Function ReleaseDC(ByVal hWnd As HandleRef, ByVal hDC As HandleRef) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="ReleaseCapture", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function ReleaseCapture() As Boolean
        End Function

        ''' <summary>
        ''' Returns the creating thread id and writes the process id to processId; SetLastError lets
        ''' Marshal.GetLastWin32Error read a failure.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetWindowThreadProcessId", CharSet:=CharSet.Auto, SetLastError:=True)>
        Public Shared Function GetWindowThreadProcessId(ByVal hWnd As HandleRef, <Out()> ByRef processId As Integer) As Integer
        End Function

        ''' <summary>
        ''' VB structures are laid out sequentially by default, so field order must stay X then Y.
        ''' </summary>
        Public Structure NativePoint
            Public X As Integer
            Public Y As Integer

            Public Sub New(ByVal xCoord As Integer, ByVal yCoord As Integer)
                X = xCoord
                Y = yCoord
            End Sub
        End Structure

        ''' <summary>
        ''' Field order must stay Left, Top, Right, Bottom.
        ''' </summary>
        Public Structure NativeRect
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

    End Class

End Namespace
