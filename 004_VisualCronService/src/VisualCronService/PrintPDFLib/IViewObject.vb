' Declares the vtable-bound view-object interface, which draws an object onto a device context and
' manages color sets, freezing and advise sinks. Members are called by slot position in
' declaration order. IViewObject2 repeats these six slots in the same order ahead of its own
' method.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace VisualCronService.PrintPDFLib
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("0000010D-0000-0000-C000-000000000046"), ComConversionLoss()> _
Friend Interface IViewObject

    ' Methods
    Sub Draw(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, ByVal pvAspect As IntPtr, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal ptd() As TargetDevice, ByVal hdcTargetDev As IntPtr, ByVal hdcDraw As IntPtr, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal lprcBounds() As ElementAdapter14, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal lprcWBounds() As ElementAdapter14, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal pContinue As ContinueCallback, ByVal dwContinue As IntPtr)
    Function GetColorSet(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, ByVal pvAspect As IntPtr, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal ptd() As TargetDevice, ByVal hicTargetDev As IntPtr, <Out()> ByRef ppColorSet As IntPtr) As Integer
    ''' <summary>
    ''' The key written to pdwFreeze is the value that Unfreeze later takes.
    ''' </summary>
    Function Freeze(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, ByVal pvAspect As IntPtr, <Out()> ByRef pdwFreeze As UInteger) As Integer
    Sub Unfreeze(ByVal dwFreeze As UInteger)
    Sub SetAdvise(ByVal aspects As UInteger, ByVal advf As UInteger, ByVal pAdvSink As IAdviseSink)
    Sub GetAdvise(<Out()> ByRef pAspects As UInteger, <Out()> ByRef pAdvf As UInteger, <Out()> ByRef ppAdvSink As IAdviseSink)
End Interface
End Namespace
