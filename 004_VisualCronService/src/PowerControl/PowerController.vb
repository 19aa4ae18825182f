' Wraps Windows power and session actions: local suspend or hibernate, switching monitors off and
' on by a broadcast message, locking the workstation, and WMI connections to other machines.
' SetSleepState is the hub: SleepForDuration and SleepAtTime compute a wake file time and then
' call it for the local host, while its remote branch decrypts stored credentials and passes a
' fixed string to CreateRemoteProcess as the query. RunImpersonated can run under decrypted
' credentials while it drives an Impersonation.ImpersonationToken, and its Finally block releases
' the handle and undoes the impersonation. Every member except ServerName and CheckCredential is
' Shared and reads no field, so the shared calls carry no state from one call to the next.
Imports VisualCron
Imports VisualCronAPI

Namespace PowerControl
Friend Class PowerController
    ''' <summary>
    ''' Standard Win32 values: a broadcast window handle and the monitor-power command sent through
    ''' WM_SYSCOMMAND.
    ''' </summary>
    Private Const HWND_BROADCAST = &HFFFF
    Private Const SC_MONITORPOWER = &HF170

    Private Const WM_SYSCOMMAND As Short = &H112

    Private m_serverName As String

    ''' <summary>
    ''' Members with explicit values keep their numbers if reordered, but None (0) and Impersonate
    ''' (1) take theirs from their position, so inserting a member above them changes their values.
    ''' </summary>
    Public Enum PowerOperation As Integer
        None
        Impersonate
        Sleep = 5
        MonitorPower = 2
        TimedSleep = 4
        ScheduledSleep = 6
        Reboot = 8
        Shutdown = 12
    End Enum

    Public Enum SleepState As Integer
        Suspend
        Hibernate
    End Enum

    ''' <summary>
    ''' Builds and connects a WMI scope on servername; Connect throws if the machine cannot be
    ''' reached, so callers get either a connected scope or an exception.
    ''' </summary>
    Public Shared Function ConnectScope(ByVal servername As String, ByVal username As String, ByVal password As String, ByVal store As Boolean) As Management.ManagementScope
        Dim options As New Management.ConnectionOptions
        options.EnablePrivileges = True

        ' When store is True no user name is set, so the connection runs as the current process
        ' identity rather than the supplied account.
        If store = False Then

            options.Username = username
            options.Password = password

        End If
        Dim ConStr As String = TextDecoder.ep("XABcAHsAMAB9AFwAcgBvAG8AdABcAGMAaQBtAHYAMgA=")

        Dim path As New Management.ManagementPath(String.Format(ConStr, servername))
        Dim scope As New Management.ManagementScope(path, options)
        scope.Connect()

        ' Logging happens only when that setting is True; the double negative reads as "if setting
        ' is True".
        If Not AppSettings.AppSettings.uxpmtPQVp = False Then

            Diagnostics2.EventLogger.Yk7oErSLD(False, VisualCron.LogClass.EventT.Information, TextDecoder.ep("UwBjAG8AcABlACAASQBzAEMAbwBuAG4AZQBjAHQAZQBkADoAIAA=") & scope.IsConnected, Nothing)

        End If

        Return scope

    End Function

    Public ReadOnly Property ServerName() As String
        Get
            Return Me.m_serverName
        End Get
    End Property

    ''' <summary>
    ''' Returns False on any failure, including exceptions, which are logged rather than rethrown.
    ''' </summary>
    Public Shared Function RunImpersonated(ByVal host As Boolean,
                        ByVal url As Boolean,
                        ByVal protocol As String,
                        ByVal async As Boolean,
                        ByVal filename As String,
                        ByVal ncct As VisualCron.NetworkCredentialClass) As Boolean

        Dim index As Integer
        Dim token As New Impersonation.ImpersonationToken
        Dim tokenHandle As IntPtr = IntPtr.Zero
        Dim imp As New VisualCronAPI.ImpersonationClass

        Try

            ' Impersonation starts only when credentials are supplied, and the Finally block
            ' undoes it under the same condition, so the two stay paired.
            If ncct Is Nothing = False Then

                imp.Impersonate(Security.Encryption.TripleDesCipher.DecryptToString(ncct.UserName),
                             Security.Encryption.TripleDesCipher.DecryptToString(ncct.PassWord),
                             Security.Encryption.TripleDesCipher.DecryptToString(ncct.Domain),
                             True, False, False)

            End If

            ' In async mode the result rests on a single call and the loop below is skipped; a
            ' result above zero counts as success.
            If async = True Then

                If token.ale(filename, host) > 0 Then
                    Return True
                Else
                    Return False
                End If

            End If

            ' Each pass fetches an index and then acts on it with the same handle; a -1 index or a
            ' False result ends the method with False.
            Do While index <> -1

                index = token.d0K6btpCP(filename, protocol, tokenHandle, host)

                If index = -1 Then
                    Return False
                End If

                Dim ok As Boolean = token.NYIOG55g4(index, tokenHandle)

                If Not ok Then
                    Return ok
                End If

            Loop

            Return True

        Catch ex As Exception
            Diagnostics2.EventLogger.Yk7oErSLD(False, VisualCron.LogClass.EventT.Error, TextDecoder.ep("RQByAHIAbwByACAAaQBuACAAbABvAGcAbwBmAGYALAAgAGUAcgByADoAIAA=") & ex.ToString, Nothing)
            Return False

        Finally

            ' Runs on every exit path, including early returns and exceptions, so tokenHandle is
            ' always passed here even if it is still IntPtr.Zero.
            Impersonation.ImpersonationToken.Yk7oErSLD(tokenHandle)

            If Not ncct Is Nothing Then
                If Not imp Is Nothing Then
                    imp.UndoImpersonation()
                    imp = Nothing
                End If
            End If

        End Try

    End Function

    Public Shared Function SetSleepState(ByVal host As Boolean,
                        ByVal opt As SleepState,
                        ByVal servername As String,
                        ByVal ncct As VisualCron.NetworkCredentialClass,
                        ByVal forcegs As Boolean, ByVal disableGs As Boolean) As Boolean
        Try

            ' The local path returns SetSuspendState's own result and never reads ncct, so callers
            ' may pass Nothing for it.
            If host = True Then

                If opt = SleepState.Hibernate Then

                    ' The second and third arguments are SetSuspendState's force and
                    ' disable-wake-event flags.
                    Return System.Windows.Forms.Application.SetSuspendState(System.Windows.Forms.PowerState.Hibernate, forcegs, disableGs)

                Else

                    Return System.Windows.Forms.Application.SetSuspendState(System.Windows.Forms.PowerState.Suspend, forcegs, disableGs)

                End If

            End If

            ' On the remote path ncct must not be Nothing; a null ncct throws here and surfaces as
            ' the wrapped exception below.
            Dim user As String = Security.Encryption.TripleDesCipher.DecryptToString(ncct.UserName)

            ' When a domain is stored, the user name is rebuilt as the domain, a separator string,
            ' then the user name.
            If Security.Encryption.TripleDesCipher.DecryptToString(ncct.Domain) <> String.Empty Then
                user = Security.Encryption.TripleDesCipher.DecryptToString(ncct.Domain) & TextDecoder.ep("XAA=") & Security.Encryption.TripleDesCipher.DecryptToString(ncct.UserName)
            End If

            Dim pwr As String = TextDecoder.ep("cgB1AG4AZABsAGwAMwAyACAAcABvAHcAcgBwAHIAbwBmAC4AZABsAGwALAAgAFMAZQB0AFMAdQBzAHAAZQBuAGQAUwB0AGEAdABlAA==")
            ' The returned message in ops is not read, so True means only that the remote call
            ' finished without throwing.
            Dim ops As String = PowerController.CreateRemoteProcess(pwr, servername, user, Security.Encryption.TripleDesCipher.DecryptToString(ncct.PassWord))

            Return True

        Catch ex As Exception

            ' Only the message of the original exception is kept; its type and stack trace are not
            ' attached as an inner exception.
            Throw New Exception(TextDecoder.ep("RQByAHIAbwByACAAbwBjAGMAdQByAGUAZAA6AA==") & ex.Message)

        End Try

    End Function

    Public Shared Sub SetMonitorState(ByVal st As VisualCron.EnumClass.MonitorStateT)

        ' Any state other than ScreenOff and ScreenOn sends nothing.
        Select Case st

            Case VisualCron.EnumClass.MonitorStateT.ScreenOff

                Dim hWnd As IntPtr = CType(HWND_BROADCAST, IntPtr)

                ' Under the Win32 monitor-power convention an lParam of 2 turns displays off, and
                ' -1 below turns them on.
                VisualCronAPI.Win32.SendMessage(hWnd _
                                            , WM_SYSCOMMAND _
                                            , SC_MONITORPOWER _
                                            , CType(2, IntPtr))

            Case VisualCron.EnumClass.MonitorStateT.ScreenOn

                Dim hWnd As IntPtr = CType(HWND_BROADCAST, IntPtr)

                VisualCronAPI.Win32.SendMessage(hWnd _
                                            , WM_SYSCOMMAND _
                                            , SC_MONITORPOWER _
                                            , CType(-1, IntPtr))

        End Select

    End Sub

    Public Shared Function SleepForDuration(ByVal type As SleepState, ByVal forceshutdown As Boolean, ByVal DisableAutoshutdown As Boolean, ByVal duration As System.TimeSpan) As Boolean
        Try

            Dim currentTime As DateTime

            currentTime = DateTime.Now

            ' TimeSpan.Seconds is only the seconds component (0–59), so a 1 min 30 s duration adds
            ' 30 seconds, not 90.
            Dim unitsOfTime As Double = duration.Seconds

            Dim automaticWakeUpTime As DateTime = currentTime.AddSeconds(unitsOfTime)
            ' ToFileTime converts local time to UTC ticks of 100 ns since 1601.
            Dim automaticWakeUpFileTime As Long = automaticWakeUpTime.ToFileTime()

            Dim automaticWakeUpRelativeValue As Int64 = automaticWakeUpFileTime
            Dim isValid As Boolean = Validation.FileTimeValidator.qt(automaticWakeUpRelativeValue)

            ' Always takes SetSleepState's local path with no server or credentials.
            Return SetSleepState(True, type, String.Empty, Nothing, forceshutdown, DisableAutoshutdown)
        Catch ex As Exception
            Throw New Exception(TextDecoder.ep("RQByAHIAbwByACAAbwBjAGMAdQByAGUAZAA6AA==") & ex.Message)
        End Try
    End Function
    Public Shared Function SleepAtTime(ByVal type As SleepState, ByVal forceshutdown As Boolean, ByVal DisableAutoshutdown As Boolean, ByVal wakeTime As DateTime) As Boolean
        Try
            Dim automaticWakeUpFileTime As Long = wakeTime.ToFileTime()

            Dim isValid As Boolean = Validation.FileTimeValidator.qt(automaticWakeUpFileTime)

            ' As in SleepForDuration, the sleep is local, and the result is SetSleepState's.
            Return SetSleepState(True, type, String.Empty, Nothing, forceshutdown, DisableAutoshutdown)
        Catch ex As Exception
            Throw New Exception(TextDecoder.ep("RQByAHIAbwByACAAbwBjAGMAdQByAGUAZAA6AA==") & ex.Message)
        End Try
    End Function

    Public Shared Function LockWorkstation() As Boolean

        Return VisualCronAPI.Win32.LockTheComputer()

    End Function

    Public Function CheckCredential(ByVal ncct As VisualCron.NetworkCredentialClass) As Boolean

    End Function

    ''' <summary>
    ''' The connection uses explicit user and password, unlike ConnectScope; the path joins a
    ''' prefix, the machine name passed as CIMnamespace, and a class suffix.
    ''' </summary>
    Private Shared Function CreateRemoteProcess(ByVal query As String, ByVal CIMnamespace As String, ByVal user As String, ByVal pass As String) As String

        Dim co As New Management.ConnectionOptions
        co.Username = user
        co.Password = pass

        Dim oc As Management.ObjectGetOptions
        Dim mp As New Management.ManagementPath(TextDecoder.ep("XABcAA==") & CIMnamespace & TextDecoder.ep("XAByAG8AbwB0AFwAYwBpAG0AdgAyADoAVwBpAG4AMwAyAF8AUAByAG8AYwBlAHMAcwA="))
        Dim ms As New Management.ManagementScope(mp, co)
        ms.Connect()
        oc = New Management.ObjectGetOptions
        Dim mc As New Management.ManagementClass(ms, mp, oc)
        ' The method named by this string is invoked with one input parameter set to query and
        ' default invoke options.
        Dim miParams As Management.ManagementBaseObject = mc.GetMethodParameters(TextDecoder.ep("QwByAGUAYQB0AGUA"))
        miParams(TextDecoder.ep("QwBvAG0AbQBhAG4AZABMAGkAbgBlAA==")) = query
        Dim mo As Management.ManagementBaseObject = mc.InvokeMethod(TextDecoder.ep("QwByAGUAYQB0AGUA"), miParams, Nothing)

        ' Builds a single message from two output properties of the invocation result; it is
        ' returned to the caller rather than checked here.
        Dim rv As String = TextDecoder.ep("UgBlAHQAdQByAG4AVgBhAGwAdQBlADoA") & mo(TextDecoder.ep("cgBlAHQAdQByAG4AVgBhAGwAdQBlAA==")).ToString() & TextDecoder.ep("IABQAHIAbwBjAGUAcwBzACAASQBEADoAIAB7ADAAfQA=") & mo(TextDecoder.ep("cAByAG8AYwBlAHMAcwBJAGQA")).ToString()

        Return rv

    End Function

#Region " Page "

    ''' <summary>
    ''' Computes a wake file time the same way as SleepForDuration, but always returns True whatever
    ''' buffer holds.
    ''' </summary>
    Public Shared Function IsDurationReached(ByVal buffer As System.TimeSpan) As Boolean

        Dim currentTime As DateTime

        currentTime = DateTime.Now

        Dim unitsOfTime As Double = buffer.Seconds

        Dim automaticWakeUpTime As DateTime = currentTime.AddSeconds(unitsOfTime)
        Dim automaticWakeUpFileTime As Long = automaticWakeUpTime.ToFileTime()

        Dim automaticWakeUpRelativeValue As Int64 = automaticWakeUpFileTime
        Dim isValid As Boolean = Validation.FileTimeValidator.qt(automaticWakeUpRelativeValue)

        Return True

    End Function

    ''' <summary>
    ''' Always returns True regardless of buffer.
    ''' </summary>
    Public Shared Function IsTimeReached(ByVal buffer As DateTime) As Boolean

        Dim automaticWakeUpFileTime As Long = buffer.ToFileTime()
        Dim isValid As Boolean = Validation.FileTimeValidator.qt(automaticWakeUpFileTime)

        Return True

    End Function

#End Region

End Class
End Namespace
