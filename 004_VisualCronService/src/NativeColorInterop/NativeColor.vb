' Exposes the Engine.dll color object to managed code through a flat, handle-based API. Create
' obtains an IntPtr handle from NColor_New. Each getter and setter takes that handle as its first
' argument and forwards to the matching NColor_get_ or NColor_put_ export, and Delete hands it to
' NColor_Delete. The handle is neither stored nor checked here, so its lifetime is entirely the
' caller's concern. Each public method is a one-line pass-through to a private DllImport
' declaration that fixes the calling convention and string marshalling.
Imports System.Runtime.InteropServices

Namespace NativeColorInterop
''' <summary>
''' Holds no state and has only Shared members, so calls on different handles share nothing on the
''' managed side.
''' </summary>
Friend NotInheritable Class NativeColor
    ''' <summary>
    ''' Cdecl makes the caller clean up the arguments, which must match how Engine.dll exports these
    ''' functions. ExactSpelling stops the runtime from probing A- or W-suffixed names, so each
    ''' export must be named exactly as in its EntryPoint.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_Delete", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeDelete(ByVal handle As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' As in every declaration here, SetLastError:=True makes the runtime capture the native
    ''' last-error code right after the call, so it can be read with Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_get_Alpha", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetAlpha(ByVal handle As IntPtr) As Int32
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Black", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetBlack(ByVal handle As IntPtr) As Int32
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Blue", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetBlue(ByVal handle As IntPtr) As Int32
    End Function

    ''' <summary>
    ''' ColorSpace travels as a plain Int32: no enumeration or range check is applied, so values
    ''' pass to and from the engine unchanged.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_get_ColorSpace", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetColorSpace(ByVal handle As IntPtr) As Int32
    End Function

    ''' <summary>
    ''' The cyan, magenta, yellow and black channels live on the same handle as red, green, blue,
    ''' gray and alpha. Nothing in this class ties a channel to a particular ColorSpace value.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_get_Cyan", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetCyan(ByVal handle As IntPtr) As Int32
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Gray", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetGray(ByVal handle As IntPtr) As Int32
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Green", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetGreen(ByVal handle As IntPtr) As Int32
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Magenta", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetMagenta(ByVal handle As IntPtr) As Int32
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Red", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetRed(ByVal handle As IntPtr) As Int32
    End Function

    ''' <summary>
    ''' The return is marshalled as a BSTR: the runtime copies it into a managed String and then
    ''' frees the native string with SysFreeString. The engine therefore has to allocate it as a
    ''' BSTR. A null BSTR comes back as Nothing.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_get_String", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetString(ByVal handle As IntPtr) As <MarshalAs(UnmanagedType.BStr)> String
    End Function

    <DllImport("Engine.dll", EntryPoint:="NColor_get_Yellow", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetYellow(ByVal handle As IntPtr) As Int32
    End Function

    ''' <summary>
    ''' Takes no arguments and returns the raw handle. IntPtr.Zero is not checked for anywhere in
    ''' this class.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_New", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeNew() As IntPtr
    End Function

    ''' <summary>
    ''' Setters are declared as Subs, so any native return value is not read.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_put_Alpha", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetAlpha(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Black", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetBlack(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Blue", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetBlue(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_ColorSpace", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetColorSpace(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Cyan", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetCyan(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Gray", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetGray(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Green", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetGreen(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Magenta", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetMagenta(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Red", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetRed(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    ''' <summary>
    ''' With CharSet.Unicode the String is passed as a null-terminated UTF-16 pointer that is valid
    ''' only for the duration of the call, so the engine must copy the text if it keeps it. Nothing
    ''' is sent as a null pointer.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NColor_put_String", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetString(ByVal handle As IntPtr, ByVal value As String)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NColor_put_Yellow", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativeSetYellow(ByVal handle As IntPtr, ByVal value As Int32)
    End Sub

    ''' <summary>
    ''' Returns whatever NColor_Delete returns without interpreting it. The caller's handle variable
    ''' is not cleared and still holds the old value afterwards.
    ''' </summary>
    Public Shared Function Delete(ByVal handle As IntPtr) As IntPtr
        Return NativeDelete(handle)
    End Function

    ''' <summary>
    ''' Each getter reads one Int32 channel straight from the engine. No range such as 0 to 255 is
    ''' enforced on the managed side.
    ''' </summary>
    Public Shared Function GetAlpha(ByVal handle As IntPtr) As Int32
        Return NativeGetAlpha(handle)
    End Function

    Public Shared Function GetBlack(ByVal handle As IntPtr) As Int32
        Return NativeGetBlack(handle)
    End Function

    Public Shared Function GetBlue(ByVal handle As IntPtr) As Int32
        Return NativeGetBlue(handle)
    End Function

    Public Shared Function GetColorSpace(ByVal handle As IntPtr) As Int32
        Return NativeGetColorSpace(handle)
    End Function

    Public Shared Function GetCyan(ByVal handle As IntPtr) As Int32
        Return NativeGetCyan(handle)
    End Function

    Public Shared Function GetGray(ByVal handle As IntPtr) As Int32
        Return NativeGetGray(handle)
    End Function

    Public Shared Function GetGreen(ByVal handle As IntPtr) As Int32
        Return NativeGetGreen(handle)
    End Function

    Public Shared Function GetMagenta(ByVal handle As IntPtr) As Int32
        Return NativeGetMagenta(handle)
    End Function

    Public Shared Function GetRed(ByVal handle As IntPtr) As Int32
        Return NativeGetRed(handle)
    End Function

    ''' <summary>
    ''' Can return Nothing when the engine hands back a null BSTR (see NativeGetString).
    ''' </summary>
    Public Shared Function GetString(ByVal handle As IntPtr) As String
        Return NativeGetString(handle)
    End Function

    Public Shared Function GetYellow(ByVal handle As IntPtr) As Int32
        Return NativeGetYellow(handle)
    End Function

    ''' <summary>
    ''' The returned handle is what every other method in this class expects as its first argument.
    ''' </summary>
    Public Shared Function Create() As IntPtr
        Return NativeNew()
    End Function

    ''' <summary>
    ''' Values are forwarded as-is: negative or oversized inputs are not clamped or rejected before
    ''' they reach the engine.
    ''' </summary>
    Public Shared Sub SetAlpha(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetAlpha(handle, value)
    End Sub

    Public Shared Sub SetBlack(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetBlack(handle, value)
    End Sub

    Public Shared Sub SetBlue(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetBlue(handle, value)
    End Sub

    ''' <summary>
    ''' Stored channel values are not touched from the managed side when the color space changes.
    ''' </summary>
    Public Shared Sub SetColorSpace(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetColorSpace(handle, value)
    End Sub

    Public Shared Sub SetCyan(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetCyan(handle, value)
    End Sub

    Public Shared Sub SetGray(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetGray(handle, value)
    End Sub

    Public Shared Sub SetGreen(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetGreen(handle, value)
    End Sub

    Public Shared Sub SetMagenta(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetMagenta(handle, value)
    End Sub

    Public Shared Sub SetRed(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetRed(handle, value)
    End Sub

    ''' <summary>
    ''' Passing Nothing sends a null pointer (see NativeSetString).
    ''' </summary>
    Public Shared Sub SetString(ByVal handle As IntPtr, ByVal value As String)
        NativeSetString(handle, value)
    End Sub

    Public Shared Sub SetYellow(ByVal handle As IntPtr, ByVal value As Int32)
        NativeSetYellow(handle, value)
    End Sub
End Class
End Namespace
