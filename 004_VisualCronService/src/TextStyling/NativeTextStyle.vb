' Wraps a native text-style object from Engine.dll that managed code sees only as an opaque IntPtr
' handle. A caller gets a handle from CreateStyle, reads and writes its properties through paired
' Get/Set methods, and finally passes it to Release. Each public method passes the handle
' unchanged to the matching NTextStyle_get_, NTextStyle_put_, NTextStyle_New or NTextStyle_Delete
' export. The managed side stores no values: every property lives in the native object, so the
' handle is the only shared state. Nothing here checks the handle, so its validity is up to the
' caller.
Imports System.Runtime.InteropServices

Namespace TextStyling
''' <summary>
''' Every member is Shared and the class declares no fields, so it holds no state of its own. Two
''' handles never share data through this class. Any change made through one handle is visible only
''' through that same handle.
''' </summary>
Friend NotInheritable Class NativeTextStyle

#Region "Dll Imports"
    ''' <summary>
    ''' The attribute settings repeat on every import. Cdecl means the caller cleans the stack, so
    ''' it must match how the export was built. ExactSpelling stops the runtime from trying
    ''' A/W-suffixed names. SetLastError lets Marshal.GetLastWin32Error read the native error code
    ''' after the call. CharSet.Unicode matters only where a String is passed. The IntPtr this
    ''' returns is handed back as is and is not interpreted here.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_Delete", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeDelete(ByVal Text As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' A Boolean return uses default P/Invoke marshaling as a 4-byte Win32 BOOL. The export must
    ''' return a 32-bit value, and any nonzero result becomes True.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Bold", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetBold(ByVal Text As IntPtr) As Boolean
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_CharSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetCharSpacing(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Indent", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetIndent(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Italic", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetItalic(ByVal Text As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Justification comes back as a raw Double, not an enumeration, so callers must interpret the
    ''' number themselves.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Justification", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetJustification(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_LeftMargin", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetLeftMargin(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_LineSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetLineSpacing(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Outline", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetOutline(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_ParaSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetParaSpacing(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Size", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetSize(ByVal Text As IntPtr) As Double
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Strike", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetStrike(ByVal Text As IntPtr) As Boolean
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Strike2", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetStrike2(ByVal Text As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Because the return is marked BStr, the marshaler copies the native BSTR into a managed
    ''' String and then frees the BSTR. The caller therefore gets an independent copy and has
    ''' nothing to free.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_String", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetString(ByVal Text As IntPtr) As <MarshalAs(UnmanagedType.BStr)> String
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_Underline", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetUnderline(ByVal Text As IntPtr) As Boolean
    End Function
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_get_WordSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeGetWordSpacing(ByVal Text As IntPtr) As Double
    End Function
    ''' <summary>
    ''' Takes no arguments. The returned pointer is the handle that every other import in this class
    ''' expects as its first argument.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_New", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function NativeNew() As IntPtr
    End Function
    ''' <summary>
    ''' Default marshaling turns the Boolean argument into a 4-byte BOOL, so True is passed as 1 and
    ''' False as 0.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Bold", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutBold(ByVal Text As IntPtr, ByVal Value As Boolean)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_CharSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutCharSpacing(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Indent", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutIndent(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Italic", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutItalic(ByVal Text As IntPtr, ByVal Value As Boolean)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Justification", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutJustification(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_LeftMargin", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutLeftMargin(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_LineSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutLineSpacing(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Outline", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutOutline(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_ParaSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutParaSpacing(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Size", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutSize(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Strike", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutStrike(ByVal Text As IntPtr, ByVal Value As Boolean)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Strike2", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutStrike2(ByVal Text As IntPtr, ByVal Value As Boolean)
    End Sub
    ''' <summary>
    ''' With CharSet.Unicode and no MarshalAs, the String is passed as a null-terminated UTF-16
    ''' pointer that is valid only for the duration of the call. Nothing is passed as a null
    ''' pointer.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_String", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutString(ByVal Text As IntPtr, ByVal Value As String)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_Underline", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutUnderline(ByVal Text As IntPtr, ByVal Value As Boolean)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NTextStyle_put_WordSpacing", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Sub NativePutWordSpacing(ByVal Text As IntPtr, ByVal Value As Double)
    End Sub

#End Region

    ''' <summary>
    ''' Pass only a handle obtained from CreateStyle. The value returned by the delete export is
    ''' passed back to the caller untouched, and this class gives it no meaning.
    ''' </summary>
    Public Shared Function Release(ByVal style As IntPtr) As IntPtr
        Return NativeTextStyle.NativeDelete(style)
    End Function
    ''' <summary>
    ''' Each getter is a direct forward with no caching, so each call crosses into native code and
    ''' reflects the object's current state. IntPtr.Zero is not rejected here and reaches the export
    ''' as is.
    ''' </summary>
    Public Shared Function GetBold(ByVal style As IntPtr) As Boolean
        Return NativeTextStyle.NativeGetBold(style)
    End Function
    ''' <summary>
    ''' Returns the native Double unchanged, with no unit conversion or rounding applied on the
    ''' managed side. The same holds for every Double getter below.
    ''' </summary>
    Public Shared Function GetCharSpacing(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetCharSpacing(style)
    End Function
    Public Shared Function GetIndent(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetIndent(style)
    End Function
    Public Shared Function GetItalic(ByVal style As IntPtr) As Boolean
        Return NativeTextStyle.NativeGetItalic(style)
    End Function
    Public Shared Function GetJustification(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetJustification(style)
    End Function
    Public Shared Function GetLeftMargin(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetLeftMargin(style)
    End Function
    Public Shared Function GetLineSpacing(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetLineSpacing(style)
    End Function
    ''' <summary>
    ''' Outline is read as a Double, while Bold, Italic, Strike, Strike2 and Underline are Booleans,
    ''' so it is not a simple on/off flag in this interface.
    ''' </summary>
    Public Shared Function GetOutline(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetOutline(style)
    End Function
    Public Shared Function GetParaSpacing(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetParaSpacing(style)
    End Function
    Public Shared Function GetSize(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetSize(style)
    End Function
    Public Shared Function GetStrike(ByVal style As IntPtr) As Boolean
        Return NativeTextStyle.NativeGetStrike(style)
    End Function
    ''' <summary>
    ''' Reads a flag kept separately from GetStrike. Each has its own export, so the two can hold
    ''' different values.
    ''' </summary>
    Public Shared Function GetStrike2(ByVal style As IntPtr) As Boolean
        Return NativeTextStyle.NativeGetStrike2(style)
    End Function
    ''' <summary>
    ''' The result is a fresh managed string on every call. Comparing two results requires value
    ''' equality, not reference equality.
    ''' </summary>
    Public Shared Function GetString(ByVal style As IntPtr) As String
        Return NativeTextStyle.NativeGetString(style)
    End Function
    Public Shared Function GetUnderline(ByVal style As IntPtr) As Boolean
        Return NativeTextStyle.NativeGetUnderline(style)
    End Function
    Public Shared Function GetWordSpacing(ByVal style As IntPtr) As Double
        Return NativeTextStyle.NativeGetWordSpacing(style)
    End Function
    ''' <summary>
    ''' Each call asks NTextStyle_New for a new native object. The class has no finalizer and does
    ''' not implement IDisposable, so the caller owns the handle and must pair it with exactly one
    ''' Release.
    ''' </summary>
    Public Shared Function CreateStyle() As IntPtr
        Return NativeTextStyle.NativeNew()
    End Function
    ''' <summary>
    ''' The setters write straight through to the native object and return nothing. Any range
    ''' checking or clamping is left to the export, so a caller cannot tell from here whether a
    ''' value was accepted.
    ''' </summary>
    Public Shared Sub SetBold(ByVal style As IntPtr, ByVal value As Boolean)
        NativeTextStyle.NativePutBold(style, value)
    End Sub
    Public Shared Sub SetCharSpacing(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutCharSpacing(style, value)
    End Sub
    Public Shared Sub SetIndent(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutIndent(style, value)
    End Sub
    Public Shared Sub SetItalic(ByVal style As IntPtr, ByVal value As Boolean)
        NativeTextStyle.NativePutItalic(style, value)
    End Sub
    ''' <summary>
    ''' Justification is written as a raw Double. The caller must supply a value the native side
    ''' understands, because no mapping or validation happens here.
    ''' </summary>
    Public Shared Sub SetJustification(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutJustification(style, value)
    End Sub
    Public Shared Sub SetLeftMargin(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutLeftMargin(style, value)
    End Sub
    Public Shared Sub SetLineSpacing(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutLineSpacing(style, value)
    End Sub
    Public Shared Sub SetOutline(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutOutline(style, value)
    End Sub
    Public Shared Sub SetParaSpacing(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutParaSpacing(style, value)
    End Sub
    ''' <summary>
    ''' Size goes across unchanged, so a value such as 12.0 reaches the native object as 12.0.
    ''' Reading it back with GetSize returns whatever the native object then holds.
    ''' </summary>
    Public Shared Sub SetSize(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutSize(style, value)
    End Sub
    Public Shared Sub SetStrike(ByVal style As IntPtr, ByVal value As Boolean)
        NativeTextStyle.NativePutStrike(style, value)
    End Sub
    ''' <summary>
    ''' Writes only the flag read by GetStrike2 and leaves the one behind GetStrike alone.
    ''' </summary>
    Public Shared Sub SetStrike2(ByVal style As IntPtr, ByVal value As Boolean)
        NativeTextStyle.NativePutStrike2(style, value)
    End Sub
    ''' <summary>
    ''' The native side receives a pointer to a temporary UTF-16 buffer. After this returns, later
    ''' changes to the managed string cannot affect the style, since .NET strings are immutable
    ''' anyway.
    ''' </summary>
    Public Shared Sub SetString(ByVal style As IntPtr, ByVal value As String)
        NativeTextStyle.NativePutString(style, value)
    End Sub
    Public Shared Sub SetUnderline(ByVal style As IntPtr, ByVal value As Boolean)
        NativeTextStyle.NativePutUnderline(style, value)
    End Sub
    ''' <summary>
    ''' Like the other Double setters, this writes the value straight through to the native object.
    ''' Reading WordSpacing back uses GetWordSpacing, which makes a separate native call.
    ''' </summary>
    Public Shared Sub SetWordSpacing(ByVal style As IntPtr, ByVal value As Double)
        NativeTextStyle.NativePutWordSpacing(style, value)
    End Sub
End Class
End Namespace
