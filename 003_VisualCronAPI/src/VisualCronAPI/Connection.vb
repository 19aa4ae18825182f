' Holds the settings for one connection to a VisualCron server, along with the live handles that
' connection uses. Outside callers set the connection type, address, port, compression,
' credentials, timeout and client type. IsLocallyConnected, IpcClient and ChannelHandle can be
' written only from inside this assembly, so they hold state that assembly code records. Every
' property reads or writes its backing field directly, with no checks.
Imports VisualCron

Namespace VisualCronAPI
''' <summary>
''' ComClass exposes the public members to COM callers as well as to .NET code.
''' </summary>
<ComClass()>
Public Class Connection
    Public Enum ConnectionT
        Local = 0
        Remote = 1
    End Enum

    ''' <summary>
    ''' New instances default to a remote connection, so a local connection must be chosen
    ''' explicitly.
    ''' </summary>
    Private m_ConnectionType As ConnectionT = ConnectionT.Remote
    Private m_Address As String = StringDecoder.v("")
    ''' <summary>
    ''' This is the default port unless Port is assigned. The setter accepts any integer without a
    ''' range check.
    ''' </summary>
    Private m_Port As Integer = 16444
    Private m_UseCompression As Boolean = False
    Private m_IsLocallyConnected As Boolean = False
    Private m_TimeOut As Integer = 60
    Private m_UserName As String = StringDecoder.v("YQBkAG0AaQBuAA==")
    Private m_PassWord As String = String.Empty
    Public Property ConnectionType() As ConnectionT
        Get
            Return Me.m_ConnectionType
        End Get
        Set(ByVal value As ConnectionT)
            Me.m_ConnectionType = value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return Me.m_Address
        End Get
        Set(ByVal value As String)
            Me.m_Address = value
        End Set
    End Property
    Public Property Port() As Integer
        Get
            Return Me.m_Port
        End Get
        Set(ByVal value As Integer)
            Me.m_Port = value
        End Set
    End Property
    Public Property UseCompression() As Boolean
        Get
            Return Me.m_UseCompression
        End Get
        Set(ByVal value As Boolean)
            Me.m_UseCompression = value
        End Set
    End Property
    Public Property IsLocallyConnected() As Boolean
        Get
            Return Me.m_IsLocallyConnected
        End Get
        Friend Set(ByVal value As Boolean)
            Me.m_IsLocallyConnected = value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return Me.m_UserName
        End Get
        Set(ByVal value As String)
            Me.m_UserName = value
        End Set
    End Property
    Public Property PassWord() As String
        Get
            Return Me.m_PassWord
        End Get
        Set(ByVal value As String)
            Me.m_PassWord = value
        End Set
    End Property
    ''' <summary>
    ''' This property is Friend and is not exposed through COM. It stays Nothing until assembly code
    ''' assigns a client.
    ''' </summary>
    Friend Property IpcClient() As VisualCronAPI.IConnect.IPC.Client
        Get
            Return Me.m_IpcClient
        End Get
        Set(ByVal value As VisualCronAPI.IConnect.IPC.Client)
            Me.m_IpcClient = value
        End Set
    End Property
    Private m_IpcClient As VisualCronAPI.IConnect.IPC.Client = Nothing
    ''' <summary>
    ''' Like IpcClient, this starts as Nothing and is set only from inside the assembly.
    ''' </summary>
    Friend Property ChannelHandle() As RemoteConnection.ServerConnection
        Get
            Return Me.m_ChannelHandle
        End Get
        Set(ByVal value As RemoteConnection.ServerConnection)
            Me.m_ChannelHandle = value
        End Set
    End Property
    Private m_ChannelHandle As RemoteConnection.ServerConnection = Nothing
    ''' <summary>
    ''' New instances identify themselves as a TrayClient unless ClientType is changed.
    ''' </summary>
    Private m_ClientType As ClientConnectionClass.ClientT = ClientConnectionClass.ClientT.TrayClient
    Public Property ClientType() As ClientConnectionClass.ClientT
        Get
            Return Me.m_ClientType
        End Get
        Set(ByVal value As ClientConnectionClass.ClientT)
            Me.m_ClientType = value
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as given with no validation, so zero or negative values reach whatever
    ''' code reads TimeOut.
    ''' </summary>
    Public Property TimeOut() As Integer
        Get
            Return Me.m_TimeOut
        End Get
        Set(ByVal value As Integer)
            Me.m_TimeOut = value
        End Set
    End Property
End Class
End Namespace
