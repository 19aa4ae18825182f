' Reads and writes settings held by the native Engine.dll through shared wrappers, each of which
' calls a single P/Invoke declaration. The wrappers keep no state and do no caching or checking.
' Returned strings come back as BSTRs, which the marshaller copies into .NET strings and then
' frees. Every import uses Cdecl and an exact export name, so each EntryPoint must match what the
' DLL exports.
Imports System.Runtime.InteropServices

Namespace EngineSettingsInterop
Friend NotInheritable Class EngineSettingsNative
    ''' <summary>
    ''' SetLastError makes the runtime save the native last-error code after each call, where
    ''' Marshal.GetLastWin32Error can read it.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NSettings_get_Key", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function NativeGetKey() As <MarshalAs(UnmanagedType.BStr)> String
    End Function
    <DllImport("Engine.dll", EntryPoint:="NSettings_get_License", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function NativeGetLicense() As <MarshalAs(UnmanagedType.BStr)> String
    End Function
    ''' <summary>
    ''' Without MarshalAs, the Boolean return is read as a four-byte Win32 BOOL, so any nonzero
    ''' value becomes True.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NSettings_get_LogErrors", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function NativeGetLogErrors() As Boolean
    End Function
    <DllImport("Engine.dll", EntryPoint:="NSettings_get_Version", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function NativeGetVersion() As Integer
    End Function

    ''' <summary>
    ''' Under CharSet.Unicode the string goes to native code as a UTF-16 pointer that is valid only
    ''' for the duration of the call.
    ''' </summary>
    <DllImport("Engine.dll", EntryPoint:="NSettings_put_License", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub NativeSetLicense(ByVal strKey As String)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NSettings_put_LogErrors", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub NativeSetLogErrors(ByVal NewValue As Boolean)
    End Sub
    <DllImport("Engine.dll", EntryPoint:="NSettings_Register", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function NativeRegister() As Integer
    End Function

	Public Shared Function GetKey() As String
		Return NativeGetKey()
	End Function
	Public Shared Function GetLicense() As String
        Return NativeGetLicense()
	End Function
	Public Shared Function GetLogErrors() As Boolean
        Return NativeGetLogErrors()
	End Function
	Public Shared Function GetVersion() As Integer
        Return NativeGetVersion()
	End Function
    Public Shared Sub SetLicense(ByVal Key As String)
        NativeSetLicense(Key)
    End Sub
    Public Shared Sub SetLogErrors(ByVal NewValue As Boolean)
        NativeSetLogErrors(NewValue)
    End Sub
    ''' <summary>
    ''' Returns the native integer unchanged, and nothing here interprets its value.
    ''' </summary>
    Public Shared Function Register() As Integer
        Return NativeRegister()
    End Function
End Class
End Namespace
