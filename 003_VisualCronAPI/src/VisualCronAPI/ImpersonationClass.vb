' Logs a Windows account on with LogonUser, impersonates it on the current thread, and can also
' load its user profile and suppress execution-context flow; UndoImpersonation reverses these
' steps. Impersonate stores the token, impersonation context, profile handle and flow-control
' object in fields, and UndoImpersonation reads those same fields, so each instance should pair
' one Impersonate call with one UndoImpersonation call. Both methods catch and log exceptions
' instead of throwing, so callers see a failed logon through IsLoggedOn and the log.
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports VisualCron

Namespace VisualCronAPI
Public Class ImpersonationClass
    ''' <summary>
    ''' Holds the context returned by WindowsIdentity.Impersonate; it stays Nothing until a logon
    ''' succeeds, and UndoImpersonation skips Undo while it is Nothing.
    ''' </summary>
    Private Impersonation_Conetext As WindowsImpersonationContext
    Public IsLoggedOn As Boolean
    ''' <summary>
    ''' Set only when LoadUserProfile succeeds, telling UndoImpersonation that a profile must be
    ''' unloaded.
    ''' </summary>
    Private Created_Impersonation As Boolean
    ''' <summary>
    ''' Filled ByRef by LogonUser and copied to Impersonation_Token when non-zero, which is the
    ''' handle UndoImpersonation later closes.
    ''' </summary>
    Private Worker_Thread_Token As IntPtr
    Private Impersonation_Token As IntPtr
    Private Profile_Token As IntPtr
    Private Flow_Control As System.Threading.AsyncFlowControl
    ''' <summary>
    ''' True only when this instance called SuppressFlow itself, so UndoImpersonation never undoes a
    ''' suppression it did not make.
    ''' </summary>
    Private Flow_Suppressed As Boolean

    Public Sub Impersonate(ByVal strUserName As String, ByVal strPassWord As String, ByVal strDomain As String, Optional ByVal SuppressFlow As Boolean = True, Optional ByVal DoLogonUser As Boolean = False, Optional ByVal NetworkLogon As Boolean = False)
        Try
            Dim Current_WindowsIdentity As WindowsIdentity = WindowsIdentity.GetCurrent
            Dim Current_WindowsPrincipal As New WindowsPrincipal(Current_WindowsIdentity)
            ' If the current principal already holds the role formed from the domain and user name
            ' joined by a decoded string, no logon happens, so no token, context or flow change is
            ' left for UndoImpersonation to release.
            If Current_WindowsPrincipal.IsInRole(strDomain + StringDecoder.v("XAA=") + strUserName) = True Then
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Information, StringDecoder.v("SQBtAHAAZQByAHMAbwBuAGEAdABpAG8AbgAgAHcAYQBzACAAcwBrAGkAcABwAGUAZAAgAGIAZQBjAGEAdQBzAGUAIAB0AGgAZQAgAGMAdQByAHIAZQBuAHQAIAB1AHMAZQByACAAaQBzACAAYQBsAHIAZQBhAGQAeQAgAHQAaABlACAAcwBwAGUAYwBpAGYAaQBlAGQAIAB1AHMAZQByAC4A"))
                Exit Sub
            End If

            ' Windows 7 and Server 2008 R2 use interactive logon (type 2) after the
            ' assign-primary-token privilege call; other systems use service logon (5) when
            ' NetworkLogon is set, and otherwise new-credentials logon (9) without the privilege
            ' call. Example: another OS with NetworkLogon False passes 9.
            Select Case ComputerInfoAPI.OperativeSystem
                Case ServerSettingsClass.OperativeSystemT.Windows7
                    Win32.HeldPrivileges(Win32.PrivilegieT.SE_ASSIGNPRIMARYTOKEN_NAME)
                    Me.IsLoggedOn = LogonUser(strUserName, strDomain, strPassWord, LOGON_TYPE.LOGON32_LOGON_INTERACTIVE, LOGON_PROVIDER.LOGON32_PROVIDER_DEFAULT, Worker_Thread_Token)
                Case ServerSettingsClass.OperativeSystemT.Server2008R2
                    Win32.HeldPrivileges(Win32.PrivilegieT.SE_ASSIGNPRIMARYTOKEN_NAME)
                    Me.IsLoggedOn = LogonUser(strUserName, strDomain, strPassWord, LOGON_TYPE.LOGON32_LOGON_INTERACTIVE, LOGON_PROVIDER.LOGON32_PROVIDER_DEFAULT, Worker_Thread_Token)
                Case Else
                    If NetworkLogon = True Then
                        Win32.HeldPrivileges(Win32.PrivilegieT.SE_ASSIGNPRIMARYTOKEN_NAME)
                        Me.IsLoggedOn = LogonUser(strUserName, strDomain, strPassWord, LOGON_TYPE.LOGON32_LOGON_SERVICE, LOGON_PROVIDER.LOGON32_PROVIDER_DEFAULT, Worker_Thread_Token)
                    Else
                        Me.IsLoggedOn = LogonUser(strUserName, strDomain, strPassWord, LOGON_TYPE.LOGON32_LOGON_NEW_CREDENTIALS, LOGON_PROVIDER.LOGON32_PROVIDER_DEFAULT, Worker_Thread_Token)
                    End If
            End Select

            If Me.IsLoggedOn = True Then
                Dim tempWindowsIdentity As New WindowsIdentity(Me.Worker_Thread_Token)
                Me.Impersonation_Conetext = tempWindowsIdentity.Impersonate()
                If Me.Worker_Thread_Token <> IntPtr.Zero Then
                    Me.Impersonation_Token = Me.Worker_Thread_Token
                End If
                If DoLogonUser Then
                    Dim pi As New PROFILEINFO
                    ' This runs after Impersonate, so GetCurrent returns the logged-on account's
                    ' name rather than the caller's.
                    pi.UserName = System.Security.Principal.WindowsIdentity.GetCurrent.Name
                    ' The native call reads Size first, so it must hold the marshalled size of the
                    ' structure before LoadUserProfile is called.
                    pi.Size = Marshal.SizeOf(pi)
                    If LoadUserProfile(Me.Worker_Thread_Token, pi) Then
                        Me.Profile_Token = pi.ProfileHandle
                        Me.Created_Impersonation = True
                    End If
                End If

                LogAPI.WriteLogEntry(LogAPI.LogEventType.Debug, StringDecoder.v("SQBtAHAAZQByAHMAbwBuAGEAdABlAGQAIABhAHMAOgAgAA==") + tempWindowsIdentity.Name)
                If SuppressFlow = True Then
                    ' When flow is already suppressed the method returns without taking a
                    ' flow-control object, leaving Flow_Suppressed False.
                    If System.Threading.ExecutionContext.IsFlowSuppressed Then
                        Exit Sub
                    Else
                        Me.Flow_Control = System.Threading.ExecutionContext.SuppressFlow()
                        Me.Flow_Suppressed = True
                    End If
                End If
            Else
                Dim ErrorMessage As String = StringDecoder.v("SQBtAHAAZQByAHMAbwBuAGEAdABpAG8AbgAgAGUAcgByAG8AcgA6ACAA")
                ' Declare sets SetLastError, so this reads the error from the failed LogonUser
                ' call; nothing between that call and this line makes another native call.
                Dim ErrorCode As Integer = Marshal.GetLastWin32Error
                ErrorMessage += ExitCodes.GetDescription(ErrorCode)
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Debug, ErrorMessage)
            End If

        Catch ex As Exception
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.v("VQBuAGgAYQBuAGQAbABlAGQAIABJAG0AcABlAHIAcwBvAG4AYQB0AGkAbwBuACAAZQByAHIAbwByADoAIAA=") + ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Resolves the current identity's SID to an account name, returning an empty string when the
    ''' translation yields Nothing.
    ''' </summary>
    Private Function GetCurrentUserName() As String
        Dim p As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim sid As System.Security.Principal.SecurityIdentifier = p.User
        Dim user As System.Security.Principal.NTAccount = (DirectCast(sid.Translate(GetType(System.Security.Principal.NTAccount)), System.Security.Principal.NTAccount))
        If user IsNot Nothing Then
            Return user.ToString()
        Else
            Return String.Empty
        End If
    End Function


    Public Sub UndoImpersonation()
        Try
            ' The profile is unloaded first, while Impersonation_Token is still open, because
            ' UnloadUserProfile needs that token.
            If Me.Created_Impersonation = True Then
                UnloadUserProfile(Me.Impersonation_Token, Me.Profile_Token)
            End If
            If Me.Impersonation_Conetext Is Nothing Then
            Else
                Me.Impersonation_Conetext.Undo()
            End If
            ' The token is closed only after the context is undone, so the thread is no longer
            ' running as that token when its handle is released.
            If Me.Impersonation_Token <> IntPtr.Zero Then
                Win32.CloseHandle(Me.Impersonation_Token)
            End If
            If Me.Flow_Suppressed = True Then
                ' The flag is cleared before Undo, so a failing Undo is not tried again by a later
                ' call; AsyncFlowControl.Undo must run on the thread that suppressed the flow.
                Me.Flow_Suppressed = False
                Me.Flow_Control.Undo()
            End If
        Catch ex As Exception
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.v("VQBuAGgAYQBuAGQAbABlAGQAIABVAG4AZABvAEkAbQBwAGUAcgBzAG8AbgBhAHQAaQBvAG4AIABlAHIAcgBvAHIAOgAgAA==") + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Auto chooses the Unicode or ANSI entry point; on success the new token handle is written to
    ''' phToken.
    ''' </summary>
    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As [String], ByVal lpszDomain As [String], ByVal lpszPassword As [String], ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean
    Private Declare Function FormatMessage Lib "Kernel32.dll" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As IntPtr, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As System.Text.StringBuilder, ByVal nSize As Integer, ByVal Arguments As IntPtr) As Integer

    Public Enum LOGON_PROVIDER As Integer
        LOGON32_PROVIDER_DEFAULT = 0
        LOGON32_PROVIDER_WINNT35 = 1
        LOGON32_PROVIDER_WINNT40 = 2
        LOGON32_PROVIDER_WINNT50 = 3
    End Enum
    Public Enum LOGON_TYPE As Integer
        LOGON32_LOGON_INTERACTIVE = 2
        LOGON32_LOGON_NETWORK = 3
        LOGON32_LOGON_BATCH = 4
        LOGON32_LOGON_SERVICE = 5
        LOGON32_LOGON_UNLOCK = 7
        LOGON32_LOGON_NETWORK_CLEARTEXT = 8
        LOGON32_LOGON_NEW_CREDENTIALS = 9
    End Enum
    Public Enum SecurityImpersonationLevel
        SecurityAnonymous = 0
        SecurityIdentification = 1
        SecurityImpersonation = 2
        SecurityDelegation = 3
    End Enum
    ''' <summary>
    ''' Sequential layout keeps the fields in the order the native profile structure expects, and
    ''' its strings follow the Auto character set of LoadUserProfile.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), ComVisible(False)> _
    Public Structure PROFILEINFO
        Friend Size As Int32
        Friend Flags As Int32
        Friend UserName As String
        Friend ProfilePath As String
        Friend DefaultPath As String
        Friend ServerName As String
        Friend PolicyPath As String
        Friend ProfileHandle As IntPtr
    End Structure

    Public Declare Function DuplicateToken Lib "advapi32.dll" (ByVal ExistingTokenHandle As IntPtr, _
            ByVal SECURITY_IMPERSONATION_LEVEL As SecurityImpersonationLevel, _
            ByRef DuplicateTokenHandle As IntPtr) As Boolean

    ''' <summary>
    ''' On success the native call fills ProfileHandle in the structure passed ByRef, which
    ''' Impersonate then keeps in Profile_Token.
    ''' </summary>
    Public Declare Auto Function LoadUserProfile Lib "userenv" (ByVal hToken As IntPtr, ByRef lpProfileInfo As PROFILEINFO) As [Boolean]
    Public Declare Auto Function UnloadUserProfile Lib "userenv" (ByVal hToken As IntPtr, ByVal hProfile As IntPtr) As [Boolean]
End Class
End Namespace
