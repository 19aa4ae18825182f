' Carries out operating-system actions for scheduled tasks: suspend or hibernate, shut down,
' restart, lock, switch the monitor on or off, arm a wake timer, and check whether a user session
' instance exists or is active. Local suspend goes through Windows Forms, while remote suspend,
' shutdown and restart go through WMI. Remote calls first decrypt the credential fields and build
' a user name that is domain-qualified when a domain is present. GetConnectedScope then opens the
' connection. The power methods rethrow any failure as a new Exception with a fixed message
' prefix, while CheckUserInstance logs the failure and returns False.
Imports System.Management
Imports System.Windows.Forms
Imports VisualCron
Imports VisualCronAPI

Namespace TaskProcessing
    Partial Friend Class OperatingSystemTaskProcessClass
        Private Const HWND_BROADCAST As Integer = &HFFFF
        Private Const WM_SYSCOMMAND As Integer = &H112
        Private Const SC_MONITORPOWER As Integer = &HF170

        Private m_Description As String

        Public Sub New()
            ServiceGlobals.Instance.Initialize()
        End Sub

        ''' <summary>
        ''' Opens a WMI scope on the named computer with privileges enabled. The computer name is
        ''' formatted into a fixed path template. When asadmin is True, no user name or password is
        ''' set, so the connection runs under the calling process identity. Connect throws if the
        ''' connection fails, so a returned scope has already connected. With debug logging on, the
        ''' connection state is written to the log.
        ''' </summary>
        Public Shared Function GetConnectedScope(ByVal computer As String, ByVal username As String, ByVal password As String, ByVal asadmin As Boolean) As ManagementScope
            Dim connection As ConnectionOptions
            Dim path As ManagementPath
            Dim scope As ManagementScope

            connection = New ConnectionOptions()
            connection.EnablePrivileges = True
            If Not asadmin Then
                connection.Username = username
                connection.Password = password
            End If

            Dim lookupPath As String = String.Format(StringProtection.StringTable.GetString(144944), computer)
            path = New ManagementPath(lookupPath)

            scope = New ManagementScope(path, connection)
            scope.Connect()
            If ServiceSettings.DebugLogging Then
                LogWriter.Write(False, CType(3, LogClass.EventT), StringProtection.StringTable.GetString(132156) & CStr(scope.IsConnected), Nothing)
            End If

            Return scope
        End Function

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

        ''' <summary>
        ''' Returns True when a matching instance is found. With userInstances set, any count above
        ''' zero counts as found. Otherwise the instance must open successfully and then report as
        ''' active. Every exception is logged and turned into False instead of being thrown.
        ''' </summary>
        Public Shared Function CheckUserInstance(ByVal iswindows2003 As Boolean, ByVal showHiddenInstances As Boolean, ByVal server As String, ByVal userInstances As Boolean, ByVal instance As String, ByVal networkcredential As NetworkCredentialClass) As Boolean
            Dim sessionHelper As UserSessionHelper
            Dim impersonation As ImpersonationClass
            Dim handle As IntPtr
            Dim result As Integer

            sessionHelper = New UserSessionHelper()
            handle = IntPtr.Zero
            impersonation = New ImpersonationClass()

            Try
                ' Impersonation applies only when credentials are supplied, and the Finally block
                ' undoes it under the same condition.
                If Not networkcredential Is Nothing Then
                    impersonation.Impersonate(CredentialCrypto.Decrypt(networkcredential.UserName), CredentialCrypto.Decrypt(networkcredential.PassWord), CredentialCrypto.Decrypt(networkcredential.Domain), True, False, False, False, False, False, CType(9, NetworkCredentialClass.LOGON_TYPE), CType(0, NetworkCredentialClass.LOGON_PROVIDER), Nothing)
                End If

                ' This branch only counts instances and returns early, so OpenInstance never runs
                ' and handle stays IntPtr.Zero when the Finally block closes it.
                If userInstances Then
                    If sessionHelper.CountInstances(instance, iswindows2003) > 0 Then
                        Return True
                    End If
                    Return False
                End If

                result = sessionHelper.OpenInstance(instance, server, handle, iswindows2003)
                ' A result of -1 from OpenInstance marks a failed open. Any other value is passed
                ' on to IsInstanceActive together with the handle it filled in.
                If result = -1 Then
                    LogWriter.Write(False, CType(2, LogClass.EventT), StringProtection.StringTable.GetString(144980), Nothing)
                    Return False
                End If

                Dim isActive As Boolean = sessionHelper.IsInstanceActive(result, handle)
                If Not isActive Then
                    LogWriter.Write(False, CType(2, LogClass.EventT), StringProtection.StringTable.GetString(145086), Nothing)
                    Return isActive
                End If

                Return True
            Catch ex As Exception
                LogWriter.Write(False, CType(2, LogClass.EventT), StringProtection.StringTable.GetString(145196) & ex.ToString, Nothing)
                Return False
            Finally
                ' Runs on every exit path, including the early returns, so the handle is closed
                ' and impersonation is undone even after an exception.
                UserSessionHelper.CloseHandle(handle)
                If Not networkcredential Is Nothing AndAlso Not impersonation Is Nothing Then
                    impersonation.UndoImpersonation(True, True)
                    impersonation = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' When local is True, the machine suspends or hibernates through
        ''' Application.SetSuspendState, and the result is whatever that call returns. Otherwise
        ''' networkcredential must be non-null, because its fields are decrypted unguarded. The
        ''' remote call's returned string is ignored, so the remote path reports True whenever no
        ''' exception occurs.
        ''' </summary>
        Public Shared Function SuspendComputer(ByVal local As Boolean, ByVal safestate As SafeStateT, ByVal computer As String, ByVal networkcredential As NetworkCredentialClass, ByVal force As Boolean, ByVal disableWake As Boolean) As Boolean
            Dim result As Boolean

            Try
                If local Then
                    If safestate = SafeStateT.Hibernate Then
                        result = Application.SetSuspendState(PowerState.Hibernate, force, disableWake)
                    Else
                        result = Application.SetSuspendState(PowerState.Suspend, force, disableWake)
                    End If
                Else
                    ' The user name becomes Domain, a separator and UserName when the decrypted
                    ' domain is non-empty, and the bare user name otherwise.
                    Dim nd As String = CredentialCrypto.Decrypt(networkcredential.UserName)
                    If Not CredentialCrypto.Decrypt(networkcredential.Domain) = String.Empty Then
                        nd = CredentialCrypto.Decrypt(networkcredential.Domain) & StringProtection.StringTable.GetString(2704) & CredentialCrypto.Decrypt(networkcredential.UserName)
                    End If
                    InvokeRemoteMethod(StringProtection.StringTable.GetString(145244), computer, nd, CredentialCrypto.Decrypt(networkcredential.PassWord))
                    result = True
                End If
            Catch ex As Exception
                ' Callers see a plain Exception that carries the original message text after a
                ' fixed prefix. The original exception is not attached.
                Throw New Exception(StringProtection.StringTable.GetString(145324) & ex.Message)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Broadcasts SC_MONITORPOWER to all top-level windows. State 1 sends an lParam of 2 and
        ''' state 0 sends -1, which under the SC_MONITORPOWER convention turn the display off and
        ''' on. Any other state value sends nothing.
        ''' </summary>
        Public Shared Sub SetMonitorState(ByVal state As EnumClass.MonitorStateT)
            Select Case state
                Case 1
                    WindowsAPI.Win32.SendMessage(New IntPtr(HWND_BROADCAST), WM_SYSCOMMAND, SC_MONITORPOWER, New IntPtr(2))
                Case 0
                    WindowsAPI.Win32.SendMessage(New IntPtr(HWND_BROADCAST), WM_SYSCOMMAND, SC_MONITORPOWER, New IntPtr(-1))
            End Select
        End Sub

        ''' <summary>
        ''' Arms the wake timer and then suspends the local machine. The wake time is the current
        ''' local time plus delay: at 10:00:00 with a 90-second delay, the timer is set to 10:01:30,
        ''' converted to a FILETIME. If disableWake is True, the suspend request asks Windows to
        ''' ignore wake events, which can keep this timer from waking the machine.
        ''' </summary>
        Public Shared Function SuspendComputer(ByVal safestate As SafeStateT, ByVal force As Boolean, ByVal disableWake As Boolean, ByVal delay As TimeSpan) As Boolean
            Dim result As Boolean

            Try
                Dim sd As Date = Date.Now
                Dim wakeTime As Date = sd.AddSeconds(delay.TotalSeconds)
                Dim stop_datetime_ft As Long = wakeTime.ToFileTime
                WakeTimer.SetWakeTime(stop_datetime_ft)

                ' Passes local True and no credentials, so only the local suspend branch can run.
                result = SuspendComputer(True, safestate, String.Empty, Nothing, force, disableWake)
            Catch ex As Exception
                Throw New Exception(StringProtection.StringTable.GetString(145324) & ex.Message)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Same as the delay overload, but the caller gives an absolute wake time. ToFileTime
        ''' treats a time of unspecified kind as local time.
        ''' </summary>
        Public Shared Function SuspendComputer(ByVal safestate As SafeStateT, ByVal force As Boolean, ByVal disableWake As Boolean, ByVal wakeupdatetime As DateTime) As Boolean
            Try
                WakeTimer.SetWakeTime(wakeupdatetime.ToFileTime)
                Return SuspendComputer(True, safestate, String.Empty, Nothing, force, disableWake)
            Catch ex As Exception
                Throw New Exception(StringProtection.StringTable.GetString(145324) & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Waits timeout seconds, runs the query against a local or remote scope, and invokes the
        ''' power method only on the first returned object. An empty result set returns False.
        ''' Timeout 30 sleeps 30000 ms. A negative timeout, or a product above Integer range, throws
        ''' inside the Try and is rethrown with the fixed prefix.
        ''' </summary>
        Public Shared Function ShutdownComputer(ByVal isLocal As Boolean, ByVal networkcredential As NetworkCredentialClass, ByVal computer As String, ByVal force As Boolean, ByVal timeout As Integer) As Boolean
            Dim result As Boolean

            Try
                Dim obj As ObjectQuery = New ObjectQuery(StringProtection.StringTable.GetString(145356))
                Dim searcher As ManagementObjectSearcher = Nothing
                Dim scope As ManagementScope = Nothing
                If isLocal Then
                    scope = New ManagementScope()
                    scope.Options.EnablePrivileges = True
                Else
                    Dim domainuser As String = CredentialCrypto.Decrypt(networkcredential.UserName)
                    If Not CredentialCrypto.Decrypt(networkcredential.Domain) = String.Empty Then domainuser = CredentialCrypto.Decrypt(networkcredential.Domain) & StringProtection.StringTable.GetString(2704) & CredentialCrypto.Decrypt(networkcredential.UserName)
                    scope = GetConnectedScope(computer, domainuser, CredentialCrypto.Decrypt(networkcredential.PassWord), False)
                End If
                ' This blocks the calling thread for the whole wait, before any query runs.
                Threading.Thread.Sleep(timeout * 1000)

                WindowsAPI.Win32.HeldPrivileges(CType(0, WindowsAPI.Win32.PrivilegieT))

                searcher = New ManagementObjectSearcher(scope, obj)
                Dim col As ManagementObjectCollection = searcher.Get

                For Each ltr As ManagementObject In col
                    ' Force adds 4 to the control code, giving 1 or 5 here and 2 or 6 in
                    ' RestartComputer. The code is passed as text together with a second fixed
                    ' argument.
                    Dim controlcode As Integer = 1
                    If force Then controlcode = 5
                    Dim argaMeNtS(1) As String
                    argaMeNtS(0) = controlcode.ToString
                    argaMeNtS(1) = StringProtection.StringTable.GetString(56192)
                    Dim par As String() = argaMeNtS
                    ltr.InvokeMethod(StringProtection.StringTable.GetString(145430), par)
                    result = True
                    Exit For
                Next
            Catch ex As Exception
                Throw New Exception(StringProtection.StringTable.GetString(145324) & ex.Message)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Mirrors ShutdownComputer in its wait, scope selection and first-object-only invocation.
        ''' It differs in using control code 2, or 6 when force is set, and in enabling privileges
        ''' on the remote scope after connecting.
        ''' </summary>
        Public Shared Function RestartComputer(ByVal isLocal As Boolean, ByVal networkcredential As NetworkCredentialClass, ByVal computer As String, ByVal force As Boolean, ByVal timeout As Integer) As Boolean
            Dim result As Boolean

            Try
                Dim obj As ObjectQuery = New ObjectQuery(StringProtection.StringTable.GetString(145356))
                Dim searcher As ManagementObjectSearcher = Nothing
                Dim scope As ManagementScope = Nothing
                If isLocal Then
                    scope = New ManagementScope()
                    scope.Options.EnablePrivileges = True
                Else
                    Dim domainuser As String = CredentialCrypto.Decrypt(networkcredential.UserName)
                    If Not CredentialCrypto.Decrypt(networkcredential.Domain) = String.Empty Then domainuser = CredentialCrypto.Decrypt(networkcredential.Domain) & StringProtection.StringTable.GetString(2704) & CredentialCrypto.Decrypt(networkcredential.UserName)
                    scope = GetConnectedScope(computer, domainuser, CredentialCrypto.Decrypt(networkcredential.PassWord), False)
                    scope.Options.EnablePrivileges = True
                End If
                Threading.Thread.Sleep(timeout * 1000)

                WindowsAPI.Win32.HeldPrivileges(CType(0, WindowsAPI.Win32.PrivilegieT))

                searcher = New ManagementObjectSearcher(scope, obj)
                Dim col As ManagementObjectCollection = searcher.Get

                For Each ltr As ManagementObject In col
                    Dim controlcode As Integer = 2
                    If force Then controlcode = 6
                    Dim argaMeNtS(1) As String
                    argaMeNtS(0) = controlcode.ToString
                    argaMeNtS(1) = StringProtection.StringTable.GetString(56192)
                    Dim par As String() = argaMeNtS
                    ltr.InvokeMethod(StringProtection.StringTable.GetString(145430), par)
                    result = True
                    Exit For
                Next
            Catch ex As Exception
                Throw New Exception(StringProtection.StringTable.GetString(145324) & ex.Message)
            End Try

            Return result
        End Function

        Public Shared Function LockComputer() As Boolean
            Return WindowsAPI.Win32.LockTheComputer()
        End Function

        Public Function LogOffUser(ByVal networkcredential As NetworkCredentialClass) As Boolean
            Dim result As Boolean
            Return result
        End Function

        ''' <summary>
        ''' Connects to a fixed WMI class path on the remote computer using the given credentials.
        ''' It builds a ManagementClass on that same path and sets one input parameter of a named
        ''' method to value before invoking the method. The returned text joins two output
        ''' properties of the call with fixed labels. A failed Connect or invocation throws to the
        ''' caller.
        ''' </summary>
        Private Shared Function InvokeRemoteMethod(ByVal value As String, ByVal computer As String, ByVal localusername As String, ByVal password As String) As String
            Dim map As ManagementClass
            Dim op As ManagementBaseObject
            Dim oGet As ObjectGetOptions
            Dim remoteConn As ConnectionOptions
            Dim retval As ManagementBaseObject
            Dim p As ManagementPath
            Dim scope As ManagementScope

            remoteConn = New ConnectionOptions
            remoteConn.Username = localusername
            remoteConn.Password = password
            p = New ManagementPath(StringProtection.StringTable.GetString(81918) & computer & StringProtection.StringTable.GetString(145460))
            scope = New ManagementScope(p, remoteConn)
            scope.Connect()

            oGet = New ObjectGetOptions()
            map = New ManagementClass(scope, p, oGet)
            op = map.GetMethodParameters(StringProtection.StringTable.GetString(130932))

            op(StringProtection.StringTable.GetString(130948)) = value
            retval = map.InvokeMethod(StringProtection.StringTable.GetString(130932), op, Nothing)

            Return StringProtection.StringTable.GetString(145514) & retval.Item(StringProtection.StringTable.GetString(130974)).ToString & StringProtection.StringTable.GetString(145542) & retval.Item(StringProtection.StringTable.GetString(131194)).ToString
        End Function

        ''' <summary>
        ''' Arms the wake timer at now plus delay without suspending. It always returns True, and
        ''' any exception from WakeTimer propagates unwrapped, unlike the SuspendComputer overloads.
        ''' </summary>
        Public Shared Function SetWakeUp(ByVal delay As TimeSpan) As Boolean
            Dim startTime As Date = Date.Now
            Dim wakeTime As Date = startTime.AddSeconds(delay.TotalSeconds)
            Dim stop_datetime_ft As Long = wakeTime.ToFileTime
            WakeTimer.SetWakeTime(stop_datetime_ft)
            Return True
        End Function

        ''' <summary>
        ''' Despite the parameter name, delay is an absolute date. It is converted with ToFileTime
        ''' and passed straight to the wake timer.
        ''' </summary>
        Public Shared Function SetWakeUp(ByVal delay As Date) As Boolean
            WakeTimer.SetWakeTime(delay.ToFileTime)
            Return True
        End Function

        Friend Shared Function ReturnsTrue() As Boolean
            Return True
        End Function

        Friend Shared Function ReturnsFalse() As Boolean
            Return False
        End Function
    End Class

End Namespace
