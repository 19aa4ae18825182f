' Declares the vtable-bound picture interface, which reads a picture's handle, palette, type and
' size, draws it onto a device context and saves it to a stream. The interface is IUnknown-based,
' so the runtime calls each member by its slot position. The declaration order must therefore
' match the native layout exactly, because moving or inserting a member shifts every later call
' onto the wrong slot. None of the members uses PreserveSig, so a failing HRESULT is raised as a
' COMException, and each Function returns the native out value.
Imports System.Runtime.InteropServices

Namespace VisualCronService.PrintPDFLib
<ComImport(), TypeLibType(CShort(16)), Guid("7BF80980-BF32-101A-8BBB-00AA00300CAB"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Friend Interface IPicture
    Function Handle() As Integer
    Function hPal() As Integer
    Function Type() As Short
    Function Width() As Integer
    Function Height() As Integer
    Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, <MarshalAs(UnmanagedType.I4), ComConversionLoss()> ByVal prcWBounds As IntPtr)
    Sub put_hPal(ByVal phpal As Integer)
    Function CurDC() As Integer
    Sub SelectPicture(ByVal hdcIn As Integer, <Out()> ByRef phdcOut As Integer, <Out()> ByRef phbmpOut As Integer)
    ''' <summary>
    ''' VariantBool marshals this as a 16-bit value, with True as -1 and False as 0.
    ''' </summary>
    Function KeepOriginalFormat() As <MarshalAs(UnmanagedType.VariantBool)> Boolean
    Sub put_KeepOriginalFormat(<MarshalAs(UnmanagedType.VariantBool)> ByVal pfkeep As Boolean)
    Sub PictureChanged()
    Sub SaveAsFile(<MarshalAs(UnmanagedType.I4), ComConversionLoss()> ByVal pstm As IntPtr, <MarshalAs(UnmanagedType.VariantBool)> ByVal fSaveMemCopy As Boolean, <Out()> ByRef pcbSize As Integer)
    Function Attributes() As Integer
    Sub SetHdc(ByVal hdc As Integer)
End Interface
End Namespace
