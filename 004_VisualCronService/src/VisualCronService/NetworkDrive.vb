' Wraps the Windows networking functions in mpr.dll to map and unmap a drive letter to a share, to
' restore saved connections and to enumerate resources on the network. Connection settings sit in
' private fields behind properties. Enumeration works through a handle that WNetOpenEnum opens,
' WNetEnumResource reads and WNetCloseEnum closes.
Imports System.Runtime.InteropServices

Namespace VisualCronService
Public Class NetworkDrive

    ' Win32 API calls
    Private Structure NetResourceA
        ''' <summary>
        ''' Fields are marshaled by position, so their order must follow the native NETRESOURCE
        ''' layout. The strings go across as ANSI pointers because the Declare names no character
        ''' set.
        ''' </summary>
        Dim Scope As Integer
        Dim ResourceType3 As Integer
        Dim Usage As Integer
        Dim DisplayType As Integer
        Dim LocalName As String
        Dim RemoteName As String
        Dim Comment As String
        Dim Provider As String
    End Structure


    ' Connect to a network resource
    Private Declare Function WNetAddConnection2 Lib "mpr.dll" Alias "WNetAddConnection2A" _
        (ByRef lpNetResource As NetResourceA, ByVal lpPassword As String, ByVal lpUsername As String, ByVal dwFlags As Integer) As Integer
    ' Disconnect from NetDrive
    Private Declare Function WNetCancelConnection2 Lib "mpr.dll" Alias "WNetCancelConnection2A" (ByVal lpName As String, _
    ByVal dwFlags As Integer, ByVal fForce As Integer) As Integer
    ' Restored saved connections
    Private Declare Unicode Function WNetRestoreConnection Lib "mpr.dll" Alias "WNetRestoreConnectionW" (ByVal hwndOwner As Integer, ByVal lpszDevice As String) As Integer

    ' Win32 API calls to enumerate the servers in your NetNeighborhood
    Private Declare Function WNetOpenEnum Lib "mpr.dll" Alias "WNetOpenEnumA" _
        (ByVal dwScope As ResourceScope, ByVal dwType As ResourceType, _
        ByVal dwUsage As ResourceUsage, ByVal lpNetResource As NetworkResource, ByRef lphEnum As IntPtr) As ErrorCodes

    ''' <summary>
    ''' Every handle that WNetOpenEnum returns must be closed here, including after an error partway
    ''' through enumeration, or the handle stays open.
    ''' </summary>
    Private Declare Function WNetCloseEnum Lib "mpr.dll" _
    (ByVal hEnum As IntPtr) As ErrorCodes

    ''' <summary>
    ''' lpCount and lpBufferSize work in both directions. On entry they give the number of entries
    ''' wanted and the buffer size. On return they give the number of entries written and, when the
    ''' buffer was too small, the size required.
    ''' </summary>
    Private Declare Function WNetEnumResource Lib "mpr.dll" Alias "WNetEnumResourceA" _
        (ByVal hEnum As IntPtr, ByRef lpCount As UInt32, ByVal lpBuffer As IntPtr, ByRef lpBufferSize As UInt32) As ErrorCodes


    'This enumeration is returned by the functions. 
    Public Enum ErrorCodes As Integer
        NO_ERROR = 0
        ''' <summary>
        ''' WNetEnumResource returns 259 once all entries have been read, so an enumeration loop
        ''' should end on this value as normal completion rather than as a failure.
        ''' </summary>
        ERROR_NO_MORE_ITEMS = 259
    End Enum

    Public Enum ResourceScope As Integer
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET = 2
        RESOURCE_REMEMBERED = 3
        RESOURCE_RECENT = 4
        RESOURCE_CONTEXT = 5
    End Enum
    Public Enum ResourceType As Integer
        RESOURCETYPE_ANY = 0
        RESOURCETYPE_DISK = 1
        RESOURCETYPE_PRINT = 2
        RESOURCETYPE_RESERVED = 8
    End Enum
    Public Enum ResourceUsage As Integer
        RESOURCEUSAGE_CONNECTABLE = 1
        RESOURCEUSAGE_CONTAINER = 2
        RESOURCEUSAGE_NOLOCALDEVICE = 4
        RESOURCEUSAGE_SIBLING = 8
        RESOURCEUSAGE_ATTACHED = 16
        ''' <summary>
        ''' This evaluates to 1 Or 2 Or 16 = 19, covering connectable, container and attached
        ''' resources, while leaving out NOLOCALDEVICE (4) and SIBLING (8).
        ''' </summary>
        RESOURCEUSAGE_ALL = (RESOURCEUSAGE_CONNECTABLE Or RESOURCEUSAGE_CONTAINER Or RESOURCEUSAGE_ATTACHED)
    End Enum

    Public Enum ResourceDisplayType As Integer
        RESOURCEDISPLAYTYPE_GENERIC = 0
        RESOURCEDISPLAYTYPE_DOMAIN = 1
        RESOURCEDISPLAYTYPE_SERVER = 2
        RESOURCEDISPLAYTYPE_SHARE = 3
        RESOURCEDISPLAYTYPE_FILE = 4
        RESOURCEDISPLAYTYPE_GROUP = 5
        RESOURCEDISPLAYTYPE_NETWORK = 6
        RESOURCEDISPLAYTYPE_ROOT = 7
        RESOURCEDISPLAYTYPE_SHAREADMIN = 8
        RESOURCEDISPLAYTYPE_DIRECTORY = 9
        RESOURCEDISPLAYTYPE_TREE = 10
        RESOURCEDISPLAYTYPE_NDSCONTAINER = 11
    End Enum


    ' The class to describe a resource
    <StructLayout(LayoutKind.Sequential)> _
   Private Class NetworkResource
        ''' <summary>
        ''' A class with sequential layout passed ByVal is marshaled as a pointer to the structure,
        ''' so Nothing can stand for the network root when calling WNetOpenEnum.
        ''' </summary>
        Public Scope As ResourceScope
        Public ResourceType2 As ResourceType
        Public DisplayType As ResourceDisplayType
        Public Usage As ResourceUsage
        Public LocalName As String
        Public RemoteName As String
        Public Comment As String
        Public Provider As String
    End Class

    ' Class level variables
    Private m_cEnum As ArrayList
    Private mShareProperty As Integer
    Private mRememberProperty As Integer
    Private mConnectedProperty As Integer
    Private mRecentProperty As Integer
    Private mContextProperty As Integer
    Private mTypeProperty As Integer
    Private mUsageProperty As Integer
    Private m_bSaveCredentials As Boolean
    Private m_bPersistent As Boolean
    Private m_bForce As Boolean
    Private m_bPromptForCredentials As Boolean
    Private m_sLocalDrive As String
    Private m_sShareName As String

    Public Property SaveCredentials() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property Persistent() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property Force() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property PromptForCredentials() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property LocalDrive() As String
        Get
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property ShareName() As String
        Get
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Sub MapDrive()
    End Sub

    Public Sub MapDrive(ByVal Password As String)
    End Sub

    ''' <summary>
    ''' WNetAddConnection2 takes the password before the user name, which is the reverse of this
    ''' overload's parameter order, so the arguments must be swapped when passed to it.
    ''' </summary>
    Public Sub MapDrive(ByVal Username As String, ByVal Password As String)
    End Sub

    ''' <summary>
    ''' WNetCancelConnection2 treats a nonzero fForce as a request to disconnect even while files
    ''' are open.
    ''' </summary>
    Public Sub UnMapDrive()
    End Sub

    ''' <summary>
    ''' WNetRestoreConnectionW is declared Unicode, so strings reach it as UTF-16, which its W entry
    ''' point expects.
    ''' </summary>
    Public Sub RestoreDrives()
    End Sub

    Private Sub ConnectUncPath(ByVal Path As String, ByVal Driveletter As String)
    End Sub

    Private Sub EnumServers(ByVal bingo As Boolean)
    End Sub

    Private Sub EnumServers()
    End Sub

    Private Sub EnumServers(ByVal resource As NetworkResource, ByVal dwScope As ResourceScope, ByVal dwType As ResourceType, ByVal dwUsage As ResourceUsage, ByVal dwDisplayType As ResourceDisplayType)
    End Sub

    ''' <summary>
    ''' Public entry point that takes the scope, type and usage values WNetOpenEnum accepts, plus a
    ''' display type.
    ''' </summary>
    Public Sub EnumServers(ByVal scope As ResourceScope, ByVal type As ResourceType, ByVal usage As ResourceUsage, ByVal displayType As ResourceDisplayType)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return Nothing
    End Function
End Class
End Namespace
