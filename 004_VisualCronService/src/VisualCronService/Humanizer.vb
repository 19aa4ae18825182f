Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports Definitions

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

    Public Shared LOG_EXECUTE_FILE As String

#End Region

#Region "Properties"

    Shared LastHeartBeatCheck As Long = 0
    Shared SysLogLog As System.IO.StreamWriter
    Public Shared ArrLog As New ArrayList
    Public Shared LogSizeLimit As Integer = 1000
    Public Shared InStartUp As Boolean
    Public Shared StartupLogFile As String = Application.StartupPath & Humanizer("ȵȺǰ̚˿̞͛ɨʖʼΚվԭοԱ̂ʯϣ")

#End Region

#Region "Methods"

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

    Public Shared HDSerial As String() = New String(1) {}

    Public Shared TrialEndTime As DateTime = DateTime.MinValue
    Public Shared TrialTimeCheck As DateTime = Now.Subtract(TimeSpan.FromHours(5))
    Public Shared Serial As String
    Public Shared ServerId As String
    Public Shared ServerName As String
    Public Shared ActivationCode As String
    Public Shared LicenseStatus As LicenseClass.LicStatus = LicenseClass.LicStatus.Trial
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

    Public Const RegAppName As String = "V-C"
    Public Const RegSection As String = "Xtr"

    Public Shared NetworkCredentials As New Dictionary(Of String, NetworkCredentialClass)
    Public Shared SuccesfulStart As Boolean = True
    Public Shared MaximumExecutionTime As New TimeSpan

    Public Shared Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
    Public Shared CompiledForBetaUsers As Boolean = False
    Public Shared UserSID As System.Security.Principal.SecurityIdentifier = System.Security.Principal.WindowsIdentity.GetCurrent().User

#End Region

#Region "Methods"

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

Public Class ConditionsAPI

#Region "Fields"

    Shared ConditionsFile As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory.ToString, Humanizer("΍ҩִϊϪɰҹؕՃ˷̜͗ϼ"))

#End Region

#Region "Properties"

    Shared ConditionSets As New Dictionary(Of String, ConditionSetClass)
    Shared Conditions As New ArrayList
    Shared _steConditions, _arrConditions As New Object

#End Region

#Region "Methods"

#End Region

End Class

Public Class ImpersonationClass

#Region "Fields"

    Private oWIC As System.Security.Principal.WindowsImpersonationContext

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

    Public Shared JobLock As Object = New Object
    Shared SaveJobLock As New Object
    Public Shared JobFilePath As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory.ToString, Humanizer("ϖԖ˂ΈؓҶʦΰϨ̴Ёԝ"))
    Shared DSJobs As New DataSet

#End Region

#Region "Properties"

    Public Shared Jobs As New Dictionary(Of String, JobClass)


#End Region

#Region "Methods"

#End Region

End Class

End Namespace
