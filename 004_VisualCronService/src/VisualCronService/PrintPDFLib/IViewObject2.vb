Imports System.Runtime.InteropServices

Namespace VisualCronService.PrintPDFLib
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("00000127-0000-0000-C000-000000000046")> _
Friend Interface IViewObject2
    Inherits IViewObject
    ''' <summary>
    ''' ptd crosses as a native array pointer, and Nothing passes a null pointer. The callee writes
    ''' lpSizel.
    ''' </summary>
    Sub GetExtent(ByVal dwDrawAspect As UInteger, ByVal lindex As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0, SizeConst:=1)> ByVal ptd() As TargetDevice, <Out()> ByRef lpSizel As Global.Size)

End Interface

End Namespace
