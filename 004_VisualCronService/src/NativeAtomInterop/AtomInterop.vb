' Exposes the native atom API of Engine.dll to managed code as shared pass-through methods over
' opaque IntPtr handles. A caller creates an atom with NewAtomFromString or NewAtomFromType, reads
' and writes its values through the getters and setters, and passes the handle to DeleteAtom. The
' class keeps no state, so the caller tracks each handle's lifetime. Values are addressed either
' by a string name or by an Int32 property number, each paired with an Int32 kind, and come in
' Double, Int32, IntPtr and String variants. The public wrappers add no checks or conversions.
Imports System.Runtime.InteropServices

Namespace NativeAtomInterop
''' <summary>
''' NotInheritable with only Shared members, and Friend, so the raw handle API is reachable only
''' from inside this assembly.
''' </summary>
Friend NotInheritable Class AtomInterop

    ''' <summary>
    ''' All imports share these settings. ExactSpelling stops the marshaller from probing for A- or
    ''' W-suffixed entry names. CharSet.Unicode passes strings as null-terminated UTF-16.
    ''' SetLastError lets a caller read Marshal.GetLastWin32Error right after the call. Cdecl has
    ''' the caller clean up the stack, which must match how Engine.dll exports these functions.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_Delete", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeDelete(ByVal handle As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' The returned IntPtr comes straight from the native call and is not inspected or acted on
    ''' here.
    ''' </summary>
    Public Shared Function DeleteAtom(ByVal handle As IntPtr) As IntPtr
        Return NativeDelete(handle)
    End Function

    ''' <summary>
    ''' Named getters identify the value by the string name together with kind. The name is
    ''' marshalled as a UTF-16 pointer that is valid only for the duration of the call.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_get_NamedDouble", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetNamedDouble(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String) As Double
    End Function
    ''' <summary>
    ''' Integer and Int32 are the same 32-bit type in Visual Basic, so kind passes through without
    ''' conversion.
    ''' </summary>
    Public Shared Function GetNamedDouble(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String) As Double
        Return NativeGetNamedDouble(handle, kind, name)
    End Function

    <DllImport("Engine.dll", EntryPoint:="NAtom_get_NamedInt32", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetNamedInt32(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String) As Int32
    End Function
    Public Shared Function GetNamedInt32(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String) As Integer
        Return NativeGetNamedInt32(handle, kind, name)
    End Function

    ''' <summary>
    ''' IntPtr is 4 bytes in a 32-bit process and 8 in a 64-bit one, so the native return value has
    ''' to be pointer-sized in both builds.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_get_NamedIntPtr", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetNamedIntPtr(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String) As IntPtr
    End Function
    Public Shared Function GetNamedIntPtr(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String) As IntPtr
        Return NativeGetNamedIntPtr(handle, kind, name)
    End Function

    ''' <summary>
    ''' The BStr attribute makes the runtime copy the native BSTR into a managed String and then
    ''' free it with SysFreeString. Without it, the marshaller would read a plain null-terminated
    ''' string and free it with CoTaskMemFree. A null BSTR comes back as Nothing.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_get_NamedString", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetNamedString(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String) As <MarshalAs(UnmanagedType.BStr)> String
    End Function
    Public Shared Function GetNamedString(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String) As String
        Return NativeGetNamedString(handle, kind, name)
    End Function

    ''' <summary>
    ''' Property getters address the value by an Int32 property number instead of a name, with the
    ''' same kind argument as the named getters.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_get_PropDouble", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetPropDouble(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32) As Double
    End Function
    Public Shared Function GetPropDouble(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer) As Double
        Return NativeGetPropDouble(handle, kind, prop)
    End Function

    <DllImport("Engine.dll", EntryPoint:="NAtom_get_PropInt32", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetPropInt32(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32) As Int32
    End Function
    Public Shared Function GetPropInt32(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer) As Integer
        Return NativeGetPropInt32(handle, kind, prop)
    End Function

    <DllImport("Engine.dll", EntryPoint:="NAtom_get_PropIntPtr", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetPropIntPtr(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32) As IntPtr
    End Function
    Public Shared Function GetPropIntPtr(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer) As IntPtr
        Return NativeGetPropIntPtr(handle, kind, prop)
    End Function

    ''' <summary>
    ''' Uses the same BStr return handling as GetNamedString, so the native side must hand back a
    ''' BSTR here too.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_get_PropString", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeGetPropString(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32) As <MarshalAs(UnmanagedType.BStr)> String
    End Function
    Public Shared Function GetPropString(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer) As String
        Return NativeGetPropString(handle, kind, prop)
    End Function

    ''' <summary>
    ''' Builds an atom from text passed as UTF-16 and returns its handle.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_NewFromString", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeNewFromString(ByVal text As String) As IntPtr
    End Function
    ''' <summary>
    ''' The returned handle is the one passed to every getter and setter and finally to DeleteAtom.
    ''' Nothing in this class frees it automatically.
    ''' </summary>
    Public Shared Function NewAtomFromString(ByVal text As String) As IntPtr
        Return NativeNewFromString(text)
    End Function

    ''' <summary>
    ''' Builds an atom from an Int32 type code rather than from text. The code is passed through
    ''' unchanged.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_NewFromType", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Function NativeNewFromType(ByVal atomType As Int32) As IntPtr
    End Function
    Public Shared Function NewAtomFromType(ByVal atomType As Integer) As IntPtr
        Return NativeNewFromType(atomType)
    End Function

    ''' <summary>
    ''' The setters mirror the getters, taking the same handle, kind and name arguments plus the
    ''' value. They return nothing, so there is no result to check.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_set_NamedDouble", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetNamedDouble(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String, ByVal value As Double)
    End Sub
    Public Shared Sub SetNamedDouble(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String, ByVal value As Double)
        NativeSetNamedDouble(handle, kind, name, value)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NAtom_set_NamedInt32", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetNamedInt32(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String, ByVal value As Int32)
    End Sub
    Public Shared Sub SetNamedInt32(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String, ByVal value As Integer)
        NativeSetNamedInt32(handle, kind, name, value)
    End Sub

    ''' <summary>
    ''' The value is passed as a raw pointer-sized number. The marshaller neither tracks nor frees
    ''' whatever it may refer to.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_set_NamedIntPtr", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetNamedIntPtr(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String, ByVal value As IntPtr)
    End Sub
    Public Shared Sub SetNamedIntPtr(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String, ByVal value As IntPtr)
        NativeSetNamedIntPtr(handle, kind, name, value)
    End Sub

    ''' <summary>
    ''' Both name and value are marshalled as UTF-16 inputs for the duration of the call. Unlike the
    ''' string getters' results, value is not converted to a BSTR.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_set_NamedString", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetNamedString(ByVal handle As IntPtr, ByVal kind As Int32, ByVal name As String, ByVal value As String)
    End Sub
    Public Shared Sub SetNamedString(ByVal handle As IntPtr, ByVal kind As Integer, ByVal name As String, ByVal value As String)
        NativeSetNamedString(handle, kind, name, value)
    End Sub

    <DllImport("Engine.dll", EntryPoint:="NAtom_set_PropDouble", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetPropDouble(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32, ByVal value As Double)
    End Sub
    Public Shared Sub SetPropDouble(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer, ByVal value As Double)
        NativeSetPropDouble(handle, kind, prop, value)
    End Sub

    ''' <summary>
    ''' The value goes across as 32 bits by value, matching the Integer taken by the wrapper.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_set_PropInt32", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetPropInt32(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32, ByVal value As Int32)
    End Sub
    Public Shared Sub SetPropInt32(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer, ByVal value As Integer)
        NativeSetPropInt32(handle, kind, prop, value)
    End Sub

    ''' <summary>
    ''' Same pointer-sized pass-through as SetNamedIntPtr, with the property number in place of the
    ''' name.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_set_PropIntPtr", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetPropIntPtr(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32, ByVal value As IntPtr)
    End Sub
    Public Shared Sub SetPropIntPtr(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer, ByVal value As IntPtr)
        NativeSetPropIntPtr(handle, kind, prop, value)
    End Sub

    ''' <summary>
    ''' Same input marshalling as SetNamedString, with the property number in place of the name.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NAtom_set_PropString", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> Private Shared Sub NativeSetPropString(ByVal handle As IntPtr, ByVal kind As Int32, ByVal prop As Int32, ByVal value As String)
    End Sub
    ''' <summary>
    ''' Passes value straight through. A Nothing value reaches the native code as a null pointer.
    ''' </summary>
    Public Shared Sub SetPropString(ByVal handle As IntPtr, ByVal kind As Integer, ByVal prop As Integer, ByVal value As String)
        NativeSetPropString(handle, kind, prop, value)
    End Sub

End Class
End Namespace
