' Declares a late-bound dispatch interface with one notification that passes the name of a changed
' font property as a BSTR.
Imports System.Runtime.InteropServices

Namespace VisualCronService.PrintPDFLib
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(CShort(4112)), Guid("4EF6100A-AF88-11D0-9846-00C04FC29993")> _
Friend Interface IFontEventsDisp
    ''' <summary>
    ''' The call is bound by DispId 9, not by position.
    ''' </summary>
    <DispId(9)>
    Sub FontChanged(<MarshalAs(UnmanagedType.BStr)> ByVal PropertyName As String)
End Interface
End Namespace
