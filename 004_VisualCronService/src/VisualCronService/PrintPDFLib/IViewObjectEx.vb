' Declares the extended view-object interface, which reports an object's rectangle and view
' status, tests points and rectangles against it, and asks for a natural size. Its members bind by
' slot position. The placeholder ahead of GetRect holds the inherited drawing and extent slots,
' and every later method depends on that order being kept.
Imports System.Runtime.InteropServices

Namespace VisualCronService.PrintPDFLib
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComConversionLoss(), Guid("3AF24292-0C96-11CE-A0CF-00AA00600AB8")> _
Friend Interface IViewObjectEx
    Inherits IViewObject
    Inherits IViewObject2

    ' Methods
    Sub _VtblGap1_7()
    Sub GetRect(ByVal dwAspect As UInteger, <Out()> ByRef pRect As ElementAdapter14)
    Sub GetViewStatus(<Out()> ByRef pdwStatus As UInteger)
    ''' <summary>
    ''' pRectBounds is [In] by reference, so it is passed as a pointer but is not copied back, while
    ''' pHitResult is written back after the call.
    ''' </summary>
    Sub QueryHitPoint(ByVal dwAspect As UInteger, <[In]()> ByRef pRectBounds As ElementAdapter14, ByVal ptlLoc As Point2, ByVal lCloseHint As Integer, <Out()> ByRef pHitResult As UInteger)
    Sub QueryHitRect(ByVal dwAspect As UInteger, <[In]()> ByRef pRectBounds As ElementAdapter14, <[In]()> ByRef pRectLoc As ElementAdapter14, ByVal lCloseHint As Integer, <Out()> ByRef pHitResult As UInteger)
    Sub GetNaturalExtent(ByVal dwAspect As UInteger, ByVal lindex As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal ptd() As TargetDevice, ByVal hicTargetDev As IntPtr, <[In]()> ByRef pExtentInfo As ExtentInfo, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByRef pSizel() As Global.Size)
End Interface
End Namespace
