Imports System.Runtime.InteropServices

Namespace VisualCronAPI

    ''' <summary>
    ''' Windows host calls (kernel32, advapi32, pdh). They are declared for Windows; on another
    ''' host a call fails with DllNotFoundException or EntryPointNotFoundException.
    ''' </summary>
    Friend NotInheritable Class Win32

        Friend Enum PrivilegieT
            SE_ASSIGNPRIMARYTOKEN_NAME
        End Enum

        Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
        Private Const TOKEN_QUERY As Integer = &H8
        Private Const SE_PRIVILEGE_ENABLED As Integer = &H2

        <StructLayout(LayoutKind.Sequential, Pack:=4)>
        Private Structure TOKEN_PRIVILEGES
            Public PrivilegeCount As Integer
            Public Luid As Long
            Public Attributes As Integer
        End Structure

        <DllImport("kernel32.dll", SetLastError:=True)>
        Friend Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
        End Function

        <DllImport("kernel32.dll")>
        Private Shared Function GetCurrentProcess() As IntPtr
        End Function

        <DllImport("advapi32.dll", SetLastError:=True)>
        Private Shared Function OpenProcessToken(ByVal processHandle As IntPtr, ByVal desiredAccess As Integer, ByRef tokenHandle As IntPtr) As Boolean
        End Function

        <DllImport("advapi32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
        Private Shared Function LookupPrivilegeValue(ByVal systemName As String, ByVal name As String, ByRef luid As Long) As Boolean
        End Function

        <DllImport("advapi32.dll", SetLastError:=True)>
        Private Shared Function AdjustTokenPrivileges(ByVal tokenHandle As IntPtr, ByVal disableAll As Boolean, ByRef newState As TOKEN_PRIVILEGES, ByVal bufferLength As Integer, ByVal previousState As IntPtr, ByVal returnLength As IntPtr) As Boolean
        End Function

        <DllImport("pdh.dll", CharSet:=CharSet.Unicode)>
        Friend Shared Function PdhEnumObjectsW(ByVal dataSource As String, ByVal machineName As String, ByVal objectList As Char(), ByRef bufferSize As Integer, ByVal detailLevel As Integer, ByVal refresh As Integer) As Integer
        End Function

        <DllImport("pdh.dll", CharSet:=CharSet.Unicode)>
        Friend Shared Function PdhEnumObjectItemsW(ByVal dataSource As String, ByVal machineName As String, ByVal objectName As String, ByVal counterList As Char(), ByRef counterListLength As Integer, ByVal instanceList As Char(), ByRef instanceListLength As Integer, ByVal detailLevel As Integer, ByVal flags As Integer) As Integer
        End Function

        ''' <summary>Enables a privilege in this process's token. Returns True when it is held.</summary>
        Friend Shared Function HeldPrivileges(ByVal privilege As PrivilegieT) As Boolean
            Dim name As String = Nothing
            Select Case privilege
                Case PrivilegieT.SE_ASSIGNPRIMARYTOKEN_NAME
                    name = "SeAssignPrimaryTokenPrivilege"
            End Select

            Dim token As IntPtr = IntPtr.Zero
            If Not OpenProcessToken(GetCurrentProcess(), TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, token) Then Return False
            Try
                Dim tp As New TOKEN_PRIVILEGES
                tp.PrivilegeCount = 1
                tp.Attributes = SE_PRIVILEGE_ENABLED
                If Not LookupPrivilegeValue(Nothing, name, tp.Luid) Then Return False
                Return AdjustTokenPrivileges(token, False, tp, 0, IntPtr.Zero, IntPtr.Zero)
            Finally
                CloseHandle(token)
            End Try
        End Function
    End Class
End Namespace
