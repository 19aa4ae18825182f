' Declares a second managed view of the same dispatch picture interface as IPictureDisp, with the
' same GUID, DispIds and members, so a reference to that object can be cast to either. Calls go
' through IDispatch by DispId, and DefaultMember makes Handle the default property.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace VisualCronService.PrintPDFLib
<ComImport(), DefaultMember("Handle"), Guid("7BF80981-BF32-101A-8BBB-00AA00300CAB"), TypeLibType(CShort(4096)), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
Friend Interface Picture

    ' Methods
    <DispId(6)> Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, <MarshalAs(UnmanagedType.I4), ComConversionLoss()> ByVal prcWBounds As IntPtr)

    ' Properties
    <DispId(0)> ReadOnly Property Handle As Integer
    ''' <summary>
    ''' This property is settable, unlike the others, and a write is sent as a property put for
    ''' DispId 2.
    ''' </summary>
    <DispId(2)> Property hPal As Integer
    <DispId(3)> ReadOnly Property Type As Short
    <DispId(4)> ReadOnly Property Width As Integer
    <DispId(5)> ReadOnly Property Height As Integer
End Interface
End Namespace
