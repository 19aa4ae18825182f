' Declares the view-object interface that adds GetExtent, which reads an object's size for a draw
' aspect and target device. Inheriting an interface adds no slots to a COM import. The six
' inherited methods are therefore declared again under Base names, with raw pointer arguments, so
' that GetExtent stays in the seventh slot after IUnknown.
Imports System.Runtime.InteropServices

Namespace VisualCronService.PrintPDFLib
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("00000127-0000-0000-C000-000000000046")> _
Friend Interface IViewObject2
    Inherits IViewObject
    ' The IViewObject slots, in their native order, come before GetExtent.
    Sub BaseDraw(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, ByVal pvAspect As IntPtr, ByVal ptd As IntPtr, ByVal hdcTargetDev As IntPtr, ByVal hdcDraw As IntPtr, ByVal lprcBounds As IntPtr, ByVal lprcWBounds As IntPtr, ByVal pfnContinue As IntPtr, ByVal dwContinue As IntPtr)
    Sub BaseGetColorSet(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, ByVal pvAspect As IntPtr, ByVal ptd As IntPtr, ByVal hicTargetDev As IntPtr, <Out()> ByRef ppColorSet As IntPtr)
    Sub BaseFreeze(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, ByVal pvAspect As IntPtr, <Out()> ByRef pdwFreeze As UInteger)
    Sub BaseUnfreeze(ByVal dwFreeze As UInteger)
    Sub BaseSetAdvise(ByVal aspects As UInteger, ByVal advf As UInteger, ByVal pAdvSink As IntPtr)
    Sub BaseGetAdvise(<Out()> ByRef pAspects As UInteger, <Out()> ByRef pAdvf As UInteger, <Out()> ByRef ppAdvSink As IntPtr)
    ''' <summary>
    ''' lpSizel is passed by reference, and the native structure is copied back into it after the
    ''' call.
    ''' </summary>
    Sub GetExtent(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal ptd() As TargetDevice, <Out()> ByRef lpSizel As Global.Size)

End Interface

End Namespace
