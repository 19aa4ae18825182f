' Lists top-level windows through the Win32 EnumWindows call, recording each window's handle,
' title and class name, optionally filtered by title and class. Each public finder first resets
' the shared result list and the shared filter fields, then runs the enumeration. The callback
' reads those same shared fields for every window. Because all of this state is Shared, calls are
' not reentrant, and each call clears and refills the same list instance that earlier calls
' returned.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace WindowLookup
Partial Friend Class WindowInfo

    <DllImport("user32", EntryPoint:="EnumWindows", CharSet:=CharSet.Auto, SetLastError:=True)> _
   Public Shared Function EnumWindows( _
       ByVal lpEnumFunc As EnumWindowsProc, _
       ByVal lParam As IntPtr) As Boolean
    End Function

#Region "Private Fields"

    Private m_Handle As IntPtr
    Private m_Title As String
    Private m_ClassName As String

    ''' <summary>
    ''' Every finder returns this same instance, so a later search empties a list a caller may still
    ''' be holding.
    ''' </summary>
    Private Shared ListWindows As New List(Of WindowInfo)
    Private Shared listTital As String
    Private Shared listClassName As String
    Private Shared listReturnAll As Boolean

#End Region 'Private Fields

    Private Sub New()
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return m_Handle
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return m_Title
        End Get
    End Property

    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

    Public Shared Function GetAllWindows() As List(Of WindowInfo)
        ListWindows.Clear()
        listTital = String.Empty
        listClassName = String.Empty
        listReturnAll = False

        ' GC.KeepAlive keeps the delegate reachable until EnumWindows returns, so it is not
        ' collected while native code is still calling it.
        Dim callback As New EnumWindowsProc(AddressOf EnumWindowCallback)
        EnumWindows(callback, IntPtr.Zero)
        GC.KeepAlive(callback)

        Return ListWindows
    End Function

    ''' <summary>
    ''' An empty class name disables class filtering, which makes this behave like GetAllWindows.
    ''' </summary>
    Public Shared Function FindByClassName(ByVal p_className As String, ByVal p_returnAll As Boolean) As List(Of WindowInfo)
        ListWindows.Clear()
        listTital = String.Empty
        listClassName = p_className
        listReturnAll = p_returnAll

        Dim callback As New EnumWindowsProc(AddressOf EnumWindowCallback)
        EnumWindows(callback, IntPtr.Zero)
        GC.KeepAlive(callback)

        Return ListWindows
    End Function

    ''' <summary>
    ''' The title must match exactly and case-sensitively; an empty title skips the title check.
    ''' </summary>
    Public Shared Function FindByTitleAndClass(ByVal p_title As String, ByVal p_className As String, ByVal p_returnAll As Boolean) As List(Of WindowInfo)
        ListWindows.Clear()
        listTital = p_title
        listClassName = p_className
        listReturnAll = p_returnAll

        Dim callback As New EnumWindowsProc(AddressOf EnumWindowCallback)
        EnumWindows(callback, IntPtr.Zero)
        GC.KeepAlive(callback)

        Return ListWindows
    End Function


    ''' <summary>
    ''' Every window gets a WindowInfo, but only windows that pass both active filters are added to
    ''' the list.
    ''' </summary>
    Private Shared Function EnumWindowCallback(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean

        Dim sb As StringBuilder
        Dim hwndRef As New HandleRef(Nothing, hWnd)
        Dim ok As Boolean = True 'add window to list
        Dim sbClass As StringBuilder
        Dim length As Integer

        Dim win As New WindowInfo
        win.m_Handle = hWnd

        'get caption
        sb = New StringBuilder(NativeWindowApi.GetWindowTextLength(hwndRef) + 1)
        ' The capacity is the text length plus one for the terminating null; for example, a
        ' 5-character title needs 6.
        NativeWindowApi.GetWindowText(hwndRef, sb, sb.Capacity)
        win.m_Title = sb.ToString()

        If Not String.IsNullOrEmpty(listTital) Then
            If sb.ToString() <> listTital Then
                ok = False
            End If
        End If

        'get class name
        length = NativeWindowApi.GetClassNameLength(hwndRef) * 2
        sbClass = New StringBuilder(length)
        NativeWindowApi.GetClassName(hwndRef, sbClass, sbClass.Capacity)
        win.m_ClassName = sbClass.ToString()

        If Not String.IsNullOrEmpty(listClassName) Then
            ' Class matching is delegated to WindowQuery.IsMatch together with the returnAll flag,
            ' instead of an equality test.
            If Not WindowQuery.IsMatch(listClassName, sbClass.ToString(), listReturnAll) Then
                ok = False
            End If
        End If

        If ok Then
            ListWindows.Add(win)
        End If

        ' Returning True on every window keeps EnumWindows going, so every top-level window is
        ' visited.
        Return True

    End Function

End Class
End Namespace
