' Holds a client's set of named server connections, along with events and a logging switch that
' are shared by every client instance. Connecting goes through Connect, which hands off to
' ConnectConnection. Disconnecting calls Disconnect on one server or on each entry in Servers. The
' shared Raise methods let other code in the assembly fire the connect and disconnect events, so a
' handler attached once hears every client. The unhandled-exception handler builds one report from
' the version, build, protocol and operating-system code, then writes it to the API log and the
' system event log.
Imports System.Collections.Generic
Imports System.Text
Imports VisualCron
Imports VisualCronAPI

Namespace VisualCronAPI
''' <summary>
''' Represents a client to connect to the API Server service using a custom protcol.
''' </summary>

<Microsoft.VisualBasic.ComClass()> _
Partial Public Class Client
    ''' <summary>
    ''' Keyed by string. DisconnectAll walks its values, so this must be assigned before that call
    ''' or a NullReferenceException follows.
    ''' </summary>
    Public Servers As Dictionary(Of String, Server)
    Private m_strId As String
    Private m_strProtocol As String
    ''' <summary>
    ''' Shared, so setting LogToFile on one client changes it for all clients in the process.
    ''' </summary>
    Friend Shared _logToFile As Boolean = False
    Private m_iCounter As Integer

    ''' <summary>
    ''' These events are Shared: a handler added once receives events from every Client, and the
    ''' Client and Server arguments identify which connection changed.
    ''' </summary>
    Public Shared Event EventOnDisconnect As DelegateOnDisconnect
    Public Shared Event EventOnConnect As DelegateOnConnect
    Public Shared Event EventOnConnected As DelegateOnConnected

    ''' <summary>
    ''' Friend so that other classes in the assembly can raise the shared events. Raising with no
    ''' handlers attached does nothing.
    ''' </summary>
    Friend Shared Sub RaiseOnConnect()
        RaiseEvent EventOnConnect()
    End Sub

    Friend Shared Sub RaiseOnConnected(ByVal c As Client, ByVal s As Server)
        RaiseEvent EventOnConnected(c, s)
    End Sub

    Friend Shared Sub RaiseOnDisconnect(ByVal c As Client, ByVal s As Server)
        RaiseEvent EventOnDisconnect(c, s)
    End Sub

    Public ReadOnly Property [Protocol]() As String
        Get
            Return m_strProtocol
        End Get
    End Property

    ''' <summary>
    ''' An instance property over a shared field, so reading or writing it through any client sees
    ''' the same value.
    ''' </summary>
    Public Property LogToFile() As Boolean
        Get
            Return _logToFile
        End Get
        Set(ByVal value As Boolean)
            _logToFile = value
        End Set
    End Property


    Public ReadOnly Property Id() As String
        Get
            Return m_strId
        End Get
    End Property

    ''' <summary>
    ''' Maps the platform and version numbers to the enum. For example, Win32NT 5.1 gives
    ''' Windows_XP, any 6.x gives Windows_Vista, and 10.0 falls through to Unknown.
    ''' </summary>
    Friend Shared Function GetOperatingSystem() As VisualCron.ServerSettingsClass.OperativeSystemT
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32S
                Return ServerSettingsClass.OperativeSystemT.Windows_3_11
            Case PlatformID.Win32Windows
                ' Within the 9x family, only the minor version separates the releases: 0, 10 and
                ' 90 are recognised, and anything else is Unknown.
                Select Case Environment.OSVersion.Version.Minor
                    Case 0
                        Return ServerSettingsClass.OperativeSystemT.Windows_95
                    Case 10
                        Return ServerSettingsClass.OperativeSystemT.Windows_98
                    Case 90
                        Return ServerSettingsClass.OperativeSystemT.Windows_ME
                    Case Else
                        Return ServerSettingsClass.OperativeSystemT.Unknown
                End Select
            Case PlatformID.Win32NT
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        Return ServerSettingsClass.OperativeSystemT.Windows_NT_3
                    Case 4
                        Return ServerSettingsClass.OperativeSystemT.Windows_NT
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                Return ServerSettingsClass.OperativeSystemT.Windows_2000
                            Case 1
                                Return ServerSettingsClass.OperativeSystemT.Windows_XP
                            Case 2
                                Return ServerSettingsClass.OperativeSystemT.Windows_2003
                            Case Else
                                Return ServerSettingsClass.OperativeSystemT.Unknown
                        End Select
                    Case 6
                        Return ServerSettingsClass.OperativeSystemT.Windows_Vista
                    Case Else
                        Return ServerSettingsClass.OperativeSystemT.Unknown
                End Select
            Case PlatformID.WinCE
                Return ServerSettingsClass.OperativeSystemT.Windows_CE
            Case Else
                Return ServerSettingsClass.OperativeSystemT.Unknown
        End Select
    End Function


    Private Function DisconnectSingle(ByVal s As Server) As Boolean
        Return s.Disconnect
    End Function

    Public Function Disconnect(ByVal s As Server) As Boolean
        Return DisconnectSingle(s)
    End Function

    ''' <summary>
    ''' Calls Disconnect on every server without stopping at a failure, so one False result still
    ''' lets the rest disconnect. An empty dictionary returns True.
    ''' </summary>
    Public Function DisconnectAll() As Boolean
        Dim bReturn As Boolean = True

        For Each s As Server In Servers.Values
            If s.Disconnect = False Then
                bReturn = False
            End If
        Next

        Return bReturn
    End Function


    ''' <summary>
    ''' Despite the name, this only converts the string through ByteConverter.GetBytes. DecodeBytes
    ''' is the matching GetString direction.
    ''' </summary>
    Public Function Encrypt(ByVal strToEncrypt As String) As Byte()
        Return Helpers.ByteConverter.GetBytes(strToEncrypt)
    End Function

    Friend Function DecodeBytes(ByVal bToDecode() As Byte) As String
        Return Helpers.ByteConverter.GetString(bToDecode)
    End Function

    ''' <summary>
    ''' Passes the synchronize flag to ConnectConnection unchanged. The flag defaults to True.
    ''' </summary>
    Public Function Connect(ByVal conn As Connection, Optional ByVal SynchronizeServerObjects As Boolean = True) As Server
        Return ConnectConnection(conn, SynchronizeServerObjects)
    End Function


    ''' <summary>
    ''' Both handlers take a Client and a Server and only set the server's connected flag: True
    ''' after authentication and False otherwise.
    ''' </summary>
    Private Sub ConnectionAuthenticated(ByVal c As Client, ByVal s As Server)
        s.SetConnected(True)
    End Sub

    Private Sub ConnectionNotAuthenticated(ByVal c As Client, ByVal s As Server)
        s.SetConnected(False)
    End Sub

    Private Function GetBuild() As String
        ' Expects four dot-separated parts. For 5.1.2.3045 the split yields four items and index 3
        ' returns 3045; fewer parts would throw IndexOutOfRangeException.
        Dim strVersion As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Dim arrParts() As String = strVersion.Split(New Char() {"."c})
        Return arrParts(3)
    End Function

    Private Function GetVersion() As String
        Dim strVersion As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Dim arrParts() As String = strVersion.Split(New Char() {"."c})
        ' Joins the first three version parts with a decoded separator, leaving the fourth part to
        ' GetBuild.
        Return arrParts(0) & StringDecoder.Decode("LgA=") & arrParts(1) & StringDecoder.Decode("LgA=") & arrParts(2)
    End Function

    Private Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = CType(e.ExceptionObject, Exception)
        Dim strVersion As String = StringDecoder.Decode("VgBpAHMAdQBhAGwAQwByAG8AbgAgAEEAUABJACAAdgBlAHIAcwBpAG8AbgA6ACAA") & Me.GetVersion() & StringDecoder.Decode("LAAgAGIAdQBpAGwAZAA6ACAA") & Me.GetBuild()
        Dim strProtocol As String = StringDecoder.Decode("UAByAG8AdABvAGMAbwBsADoAIAA=") & Me.Protocol
        ' The operating system is reported as the enum's integer value, not its name.
        Dim strOS As String = StringDecoder.Decode("TwBTADoAIAA=") & CStr(CInt(GetOperatingSystem()))
        ' Any failure while writing the API log or the event log is caught and dropped, so the
        ' handler itself raises nothing further.
        Try
            Dim strMessage As String = StringDecoder.Decode("QQBuACAAdQBuAGgAYQBuAGQAbABlAGQAIABlAHIAcgBvAHIAIABoAGEAcwAgAG8AYwBjAHUAcgBlAGQAIAAoAHAAbABlAGEAcwBlACAAcwBlAG4AZAAgAHQAaABlACAAaQBuAGYAbwByAG0AYQB0AGkAbwBuACAAYgBlAGwAbwB3ACAAdABvACAAcwB1AHAAcABvAHIAdABAAHYAaQBzAHUAYQBsAGMAcgBvAG4ALgBjAG8AbQApADoAIAANAAoADQAKAA==") & strVersion & StringDecoder.Decode("DQAKAA==") & strProtocol & StringDecoder.Decode("DQAKAA==") & strOS & StringDecoder.Decode("DQAKAA0ACgANAAoA") & ex.ToString()
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Error, strMessage)
            System.Diagnostics.EventLog.WriteEntry(StringDecoder.Decode("VgBpAHMAdQBhAGwAQwByAG8AbgAgAEEAUABJAA=="), strMessage, EventLogEntryType.Error)
        Catch exLog As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Signals a failed login and carries a message supplied by the caller.
    ''' </summary>
    <VisualCron.DoNotObfuscate()> _
    Public Class ClientLoginFailedException
        Inherits Exception

        Public Sub New(ByVal strException As String)
            MyBase.New(strException)
        End Sub
    End Class

    <VisualCron.DoNotObfuscate()> _
    Public Class ConnectionLimitedException
        Inherits Exception

        Public Sub New(ByVal strException As String)
            MyBase.New(strException)
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the other exceptions here, this one takes no argument and always uses one fixed
    ''' decoded message.
    ''' </summary>
    <VisualCron.DoNotObfuscate()> _
    Public Class ConnectionTypeNotSupportedException
        Inherits Exception

        Public Sub New()
            MyBase.New(StringDecoder.Decode("VABoAGkAcwAgAGMAbwBuAG4AZQBjAHQAaQBvAG4AIAB0AHkAcABlACAAaQBzACAAbgBvAHQAIAB5AGUAdAAgAHMAdQBwAHAAbwByAHQAZQBkAC4A"))
        End Sub
    End Class

    <VisualCron.DoNotObfuscate()> _
    Public Class ProtocolObsoleteException
        Inherits Exception

        Public Sub New(ByVal strException As String)
            MyBase.New(strException)
        End Sub
    End Class

End Class
End Namespace
