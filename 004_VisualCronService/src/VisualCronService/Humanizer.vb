' Holds the server's shared settings, its logging, the trial check and the job table. SettingsAPI
' starts from field defaults, which Load can overwrite by reflection from an XML file. LogAPI
' keeps the latest lines in memory and, once InitLogFile names the server log, also appends each
' line to it; lines logged before that reach the file only when InitLogFile writes the backlog.
' ActivationAPI fixes when the trial ends and notes the volume serial, and JobAPI keeps the jobs
' by Id under JobLock and makes missed runs due at start.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Namespace VisualCronService

Public Class ActivationAPI

#Region "Fields"

    Shared SettingsSameTimeWait As Integer = 45
    Shared TextEncoderUTF8 As Encoding = Encoding.UTF8

    Shared ApplicationSettingsFile As String = AppDomain.CurrentDomain.BaseDirectory.ToString & Humanizer("һƑΏ˗̘МҤئ")
    Shared SystemDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.System) & Humanizer("̟ҷֱ")

    Private Declare Function GetTickCount Lib "Kernel32" () As Long

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Notes the volume the service runs from and its serial, which ties an activation to this
    ''' machine. Where the volume serial can't be read (outside Windows), that slot stays empty.
    ''' </summary>
    Public Shared Sub SetHDSerial()
        ' The root of the drive the program runs from, such as C:\ for a program under C:\Apps\;
        ' GetVolumeInformation needs a root with its trailing backslash.
        SettingsAPI.HDSerial(0) = Path.GetPathRoot(AppDomain.CurrentDomain.BaseDirectory)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            Dim serial, maxLength, flags As Integer
            ' Only the serial is wanted, so both name buffers are Nothing with size 0; a call that
            ' fails leaves serial at 0, stored as 00000000.
            GetVolumeInformation(SettingsAPI.HDSerial(0), Nothing, 0, serial, maxLength, flags, Nothing, 0)
            ' X8 gives eight hex digits, zero-padded: 0x1A2B3C4D gives 1A2B3C4D, and a negative
            ' Integer shows its two's complement, so -1 gives FFFFFFFF.
            SettingsAPI.HDSerial(1) = serial.ToString("X8")
        End If
    End Sub

    ''' <summary>
    ''' No activation is read or made here, so the server runs as a trial. The trial starts at the
    ''' first start on this machine (kept under RegAppName/RegSection) and ends TrialDays later.
    ''' </summary>
    Public Shared Sub VerifyLicense()
        ' The status is Trial whatever is found below.
        SettingsAPI.LicenseStatus = LicenseClass.LicStatus.Trial
        ' A missing key returns the default, so the first start on this machine stores the current
        ' time below.
        Dim started As String = GetSetting(SettingsAPI.RegAppName, SettingsAPI.RegSection, "TrialStart", "")
        If started = "" Then
            ' The round-trip "o" format keeps the full time and its kind, so the Parse below with
            ' RoundtripKind reads back the same instant in any culture.
            started = Now.ToString("o")
            SaveSetting(SettingsAPI.RegAppName, SettingsAPI.RegSection, "TrialStart", started)
        End If
        ' The trial ends TrialDays (30) days after that first start, at the same time of day.
        SettingsAPI.TrialEndTime = Date.Parse(started, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind).AddDays(TrialDays)
    End Sub

    Const TrialDays As Integer = 30

    Private Declare Auto Function GetVolumeInformation Lib "kernel32" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As StringBuilder, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As StringBuilder, ByVal nFileSystemNameSize As Integer) As Boolean

#End Region

#Region "Classes, Enums"

    Enum LicenseResult
        ActivationCodeOK
        ActivationCodeFailed
        ActivationCodeEmpty
        TrialOK
        TrialFailed
        LicenseFileTampered
        RegisterTampered
    End Enum

    Enum LoadLicenseFileResult
        FileLoadedOK
        FileTampered
        FileNotExist
    End Enum



#End Region

End Class

Public Class LogAPI

#Region "Fields"

    ''' <summary>
    ''' Nothing until InitLogFile sets it; while it is Nothing, Log writes no file.
    ''' </summary>
    Public Shared LOG_EXECUTE_FILE As String

#End Region

#Region "Properties"

    Shared LastHeartBeatCheck As Long = 0
    Shared SysLogLog As System.IO.StreamWriter
    ''' <summary>
    ''' Also the lock object of Log and InitLogFile.
    ''' </summary>
    Public Shared ArrLog As New ArrayList
    Public Shared LogSizeLimit As Integer = 1000
    Public Shared InStartUp As Boolean
    Public Shared StartupLogFile As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c) & Humanizer("ȵȺǰ̚˿̞͛ɨʖʼΚվԭοԱ̂ʯϣ")

#End Region

#Region "Methods"

    ''' <summary>
    ''' Keeps the last LogSizeLimit lines in ArrLog and, once InitLogFile has named the log file
    ''' and the settings allow it, appends the line to that file.
    ''' </summary>
    Public Shared Sub Log(ByVal type As EventType, ByVal text As String, ByVal id As Object)
        ' Time, event type and text separated by tabs, plus a tab and the id when there is one.
        Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & type.ToString & vbTab & text & If(id Is Nothing, "", vbTab & id.ToString)
        SyncLock ArrLog
            ArrLog.Add(line)
            ' Adding one line and dropping the oldest keeps the count at LogSizeLimit: the 1001st
            ' line pushes out the first.
            If ArrLog.Count > LogSizeLimit Then
                ArrLog.RemoveAt(0)
            End If
            ' Written inside the lock, so lines from different threads reach the file in the same
            ' order as in ArrLog and never interleave.
            If SettingsAPI.ServerLogToFile AndAlso LOG_EXECUTE_FILE IsNot Nothing Then
                File.AppendAllText(LOG_EXECUTE_FILE, line & Environment.NewLine)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' A start step: also written to the startup log, which needs no settings.
    ''' </summary>
    Public Shared Sub LogStart(ByVal type As EventType, ByVal text As String)
        InStartUp = True
        ' Appended whether ServerLogToFile is set or not, so start steps are recorded even before
        ' the settings are loaded.
        File.AppendAllText(StartupLogFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & type.ToString & vbTab & text & Environment.NewLine)
        Log(type, text, Nothing)
    End Sub

    ''' <summary>
    ''' Names the server log file (log/server.log beside the program) and writes to it the lines
    ''' logged before it was named.
    ''' </summary>
    Public Shared Sub InitLogFile()
        Dim logFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log")
        Directory.CreateDirectory(logFolder)
        ' The file is named and the backlog written inside one lock, so no line logged meanwhile
        ' is lost or written twice.
        SyncLock ArrLog
            LOG_EXECUTE_FILE = Path.Combine(logFolder, "server.log")
            For Each line As String In ArrLog
                ' The backlog holds at most LogSizeLimit lines; older ones were already dropped
                ' from memory and are not written.
                File.AppendAllText(LOG_EXECUTE_FILE, line & Environment.NewLine)
            Next
        End SyncLock
    End Sub

#End Region

#Region "Classes, Enums"

    Public Enum EventType
        Info = 1
        Err = 2
        Debug = 3
        Comm = 4
    End Enum

    Public Enum Source
        Server = 1
        Client = 2
    End Enum

#End Region

End Class

Partial Public Class SettingsAPI

#Region "Properties"

    Public Shared Build As String = DetectVersion()
    Public Shared ServerVersion As String = DetectServerVersion()
    Public Shared BuildDate As String = Humanizer("ÍÏÏÉÒÏÊÒÌÎ")
    Public Shared ProtocolVersion As String = Humanizer("ÌÑÊÑÌ")
    Public Shared AppPath As String = Application.StartupPath
    Public Shared IsCluster As Boolean = False

    ''' <summary>
    ''' Two slots, filled by SetHDSerial: 0 the volume root, 1 the volume serial.
    ''' </summary>
    Public Shared HDSerial As String() = New String(1) {}

    ''' <summary>
    ''' MinValue until VerifyLicense sets the end of the trial.
    ''' </summary>
    Public Shared TrialEndTime As DateTime = DateTime.MinValue
    Public Shared TrialTimeCheck As DateTime = Now.Subtract(TimeSpan.FromHours(5))
    Public Shared Serial As String
    Public Shared ServerId As String
    Public Shared ServerName As String
    Public Shared ActivationCode As String
    Public Shared LicenseStatus As LicenseClass.LicStatus = LicenseClass.LicStatus.Trial
    ''' <summary>
    ''' Set when SettingsAPI's shared fields are first initialized; RunMissed takes it as the start
    ''' of the service.
    ''' </summary>
    Public Shared ServerStarted As DateTime = Now

#End Region

#Region "Fields"

    Public Shared AffiliateId As String = Humanizer("Ï")

#End Region

#Region "Server"

    Public Shared ServerPort As Integer = 16444
    Public Shared ServerOn As Boolean = True
    Public Shared ServerLanguageId As Integer = 11
    Public Shared ServerLogToFile As Boolean = True
    Public Shared SendServerLogEvents As Boolean = True
    ''' <summary>
    ''' False by default, so Start listens on every interface.
    ''' </summary>
    Public Shared AllowLocalConnectionsOnly As Boolean

    Public Shared AutoDetectProxy As Boolean = True
    Public Shared ProxyServer As String
    Public Shared ProxyPort As Integer
    Public Shared UseNetworkCredentials As Boolean
    Public Shared NetworkUserName As String
    Public Shared NetworkPassWord As String
    Public Shared NetworkDomain As String

    Public Shared SMTPHost As String
    Public Shared SMTPPort As Integer = 25
    Public Shared SMTPUserName As String
    Public Shared SMTPPassWord As String
    Public Shared SMTPUseAuthentication As Boolean
    Public Shared SMTPToEmail As String
    Public Shared SMTPFromEmail As String
    Public Shared SMTPFromName As String

    ''' <summary>
    ''' Registry app name and section under which VerifyLicense keeps TrialStart; being constants,
    ''' Load can't change them.
    ''' </summary>
    Public Const RegAppName As String = "V-C"
    Public Const RegSection As String = "Xtr"

    Public Shared NetworkCredentials As Dictionary(Of String, NetworkCredentialClass) = CredentialManagement.CredentialStore.Credentials
    Public Shared SuccesfulStart As Boolean = True
    Public Shared MaximumExecutionTime As New TimeSpan

    Public Shared Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
    Public Shared CompiledForBetaUsers As Boolean = False
    ''' <summary>
    ''' Type.GetType finds Mono.Runtime only under Mono, where the Windows identity call is left out
    ''' and UserSID stays Nothing.
    ''' </summary>
    Public Shared UserSID As System.Security.Principal.SecurityIdentifier = If(Type.GetType("Mono.Runtime") Is Nothing, System.Security.Principal.WindowsIdentity.GetCurrent().User, Nothing)

#End Region

#Region "Methods"

    Public Shared Function DetectVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Function

    Public Shared Function DetectServerVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(3)
    End Function

    ''' <summary>
    ''' Reads settings/serversettings.xml: each element names a Shared field of this class and
    ''' holds its value as text. Without the file the fields keep their defaults.
    ''' </summary>
    Public Shared Sub Load()
        Dim settingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings", "serversettings.xml")
        If Not File.Exists(settingsFile) Then
            LogAPI.Log(LogAPI.EventType.Info, "No settings file, using the default settings", Nothing)
            Return
        End If
        Dim doc As New System.Xml.XmlDocument
        doc.Load(settingsFile)
        ' Each child of the root element maps by its name onto a public shared field:
        ' <ServerPort>8080</ServerPort> sets ServerPort to 8080.
        For Each node As System.Xml.XmlNode In doc.DocumentElement.ChildNodes
            ' The name is matched with case, and an element with no such field is skipped.
            Dim f As Reflection.FieldInfo = GetType(SettingsAPI).GetField(node.Name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            ' Constants are literal fields and can't be set, so they are skipped.
            If f IsNot Nothing AndAlso Not f.IsLiteral Then
                ' Text is converted with the invariant culture, so decimals use "." and Booleans
                ' read True or False. Text that doesn't convert, or a field type with no
                ' conversion from text such as TimeSpan, throws, and the fields set before it keep
                ' their new values.
                f.SetValue(Nothing, Convert.ChangeType(node.InnerText, f.FieldType, Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        LogAPI.Log(LogAPI.EventType.Info, "Settings loaded", Nothing)
    End Sub

    Public Shared Sub GetComputerName()
        ServerName = Environment.MachineName
    End Sub

#End Region

End Class

Public Class Encryption

#Region "Fields"

    Private Shared key() As Byte = {1, 1, 1, 1, 1, 1, 1, 1, 2, 2, 2, 2, 2, 2, 2, _
                                     2, 3, 3, 3, 3, 3, 3, 3, 3}
    Private Shared IV() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

#End Region

End Class

Public Class RegistryClass

#Region "Fields"

#End Region

#Region "Properties"

#End Region

#Region "Methods"

#End Region

#Region "Classes, Enums"

#End Region

End Class

Partial Public Class ConditionsAPI

#Region "Fields"

    Shared ConditionsFile As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory, Humanizer("΍ҩִϊϪɰҹؕՃ˷̜͗ϼ"))

#End Region

#Region "Properties"

    Shared ConditionSets As New Dictionary(Of String, ConditionSetClass)
    Shared Conditions As New ArrayList
    Shared ConditionsLock, _arrConditions As New Object

#End Region

#Region "Methods"

#End Region

End Class

Public Class ImpersonationClass

#Region "Fields"

    Private impersonationContext As System.Security.Principal.WindowsImpersonationContext

    Public IsLoggedOn As Boolean
    Private isProfileLoaded As Boolean

    Private tokenHandle As IntPtr
    Private duplicateTokenHandle As IntPtr
    Private profileHandle As IntPtr

    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean

    Private Declare Function FormatMessage Lib "Kernel32.dll" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As IntPtr, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As System.Text.StringBuilder, ByVal nSize As Integer, ByVal Arguments As IntPtr) As Integer

    Public Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean

    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    Public Declare Function DuplicateToken Lib "advapi32.dll" (ByVal ExistingTokenHandle As IntPtr, ByVal SECURITY_IMPERSONATION_LEVEL As SecurityImpersonationLevel, ByRef DuplicateTokenHandle As IntPtr) As Boolean

    Public Declare Auto Function LoadUserProfile Lib "userenv" (ByVal hToken As IntPtr, ByRef lpProfileInfo As PROFILEINFO) As Boolean

    Public Declare Auto Function UnloadUserProfile Lib "userenv" (ByVal hToken As IntPtr, ByVal hProfile As IntPtr) As Boolean

#End Region

#Region "Classes, Enums"

    ''' <summary>
    ''' Laid out as the Windows PROFILEINFO structure taken by LoadUserProfile, whose dwSize must
    ''' hold the size of the structure before the call.
    ''' </summary>
    Structure PROFILEINFO
        Friend dwSize As Integer
        Friend dwFlags As Integer
        Friend lpUserName As String
        Friend lpProfilePath As String
        Friend lpDefaultPath As String
        Friend lpServerName As String
        Friend lpPolicyPath As String
        Friend hProfile As IntPtr
    End Structure

    Enum SecurityImpersonationLevel
        SecurityAnonymous = 0
        SecurityIdentification = 1
        SecurityImpersonation = 2
        SecurityDelegation = 3
    End Enum

    ''' <summary>
    ''' Holds the default logon provider value 0 together with the logon types that LogonUser takes.
    ''' </summary>
    Public Enum LOGON_TYPE
        LOGON32_PROVIDER_DEFAULT = 0
        LOGON32_LOGON_INTERACTIVE = 2
        LOGON32_LOGON_NETWORK = 3
        LOGON32_LOGON_BATCH = 4
        LOGON32_LOGON_SERVICE = 5
        LOGON32_LOGON_UNLOCK = 7
        LOGON32_LOGON_NETWORK_CLEARTEXT = 8
        LOGON32_LOGON_NEW_CREDENTIALS = 9
    End Enum

#End Region

End Class

Public Class JobAPI

#Region "Fields"

    ''' <summary>
    ''' Guards Jobs; each method in this document that walks or changes Jobs takes it.
    ''' </summary>
    Public Shared JobLock As Object = New Object
    Shared SaveJobLock As New Object
    Public Shared JobFilePath As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory, Humanizer("ϖԖ˂ΈؓҶʦΰϨ̴Ёԝ"))
    Shared DSJobs As New DataSet

#End Region

#Region "Properties"

    ''' <summary>
    ''' Keyed by job Id, each value a Job.
    ''' </summary>
    Public Shared Jobs As New Hashtable


#End Region

#Region "Methods"

    ''' <summary>
    ''' Adds a job under its Id; an Id already there throws.
    ''' </summary>
    Public Shared Sub AddJobs(ByVal j As Job)
        SyncLock JobLock
            Jobs.Add(j.Id, j)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A job that has RunMissed set and whose run fell between its last run (or its creation)
    ''' and this start is made due now.
    ''' </summary>
    Public Shared Sub RunMissed()
        SyncLock JobLock
            For Each j As Job In Jobs.Values
                ' A job never run counts from its creation. Example: created at 08:00, with
                ' CalcNextExecution giving 09:00 from that and the service started at 10:30, the
                ' run at 09:00 was missed, so the job is made due.
                Dim since As Date = If(j.DateLastExecution = Date.MinValue, j.DateCreated, j.DateLastExecution)
                ' With both dates at Date.MinValue there is no point to count from, and the job is
                ' skipped.
                If j.RunMissed AndAlso j.Active AndAlso since <> Date.MinValue Then
                    Dim missed As Date = CalcNextExecution(since, j)
                    ' Compared with the start of the service, not Now, so a run that fell due
                    ' after the start is left to the picker.
                    If missed <> Date.MinValue AndAlso missed < SettingsAPI.ServerStarted Then
                        LogAPI.Log(LogAPI.EventType.Info, "Running missed job: " & j.Name & " (missed run " & missed.ToString("yyyy-MM-dd HH:mm:ss") & ")", j.Id)
                        ' The picker takes the job on its next tick, as DateNextExecution is then
                        ' at or before its lastTick.
                        j.DateNextExecution = Now
                    End If
                End If
            Next
        End SyncLock
    End Sub

#End Region

#Region "Classes, Enums"

    Public Enum Types
        Execute
        HTTP
        Kill
        SendKeys
        Reminder
    End Enum

    Public Enum KillTypes
        Kill
        CloseMainWindow
    End Enum

    ''' <summary>
    ''' How a job's credentials log on: with the user's profile, or for network access only.
    ''' </summary>
    Public Enum LogonTypes
        WithProfile
        NetworkCredentialsOnly
    End Enum

    ''' <summary>
    ''' Unit of KillAfterX; ProcessTaskExecuteClass reads any value but Second and Hour as minutes.
    ''' </summary>
    Public Enum TimeTypes
        Second
        Minute
        Hour
    End Enum

    ''' <summary>
    ''' Whether keys go to a window found by its application (title) name or by its process name.
    ''' A new job holds the first (0), since Job's constructor sets none.
    ''' </summary>
    Public Enum SendKeysTypes
        ApplicationName
        ProcessName
    End Enum

#End Region

End Class

End Namespace
