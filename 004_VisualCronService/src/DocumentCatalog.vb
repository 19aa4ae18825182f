' Wraps a native catalog object and reads document-wide data from it: eForm field names, field
' objects, a field name by number, and the outline and pages roots. The shared constructor
' resolves five integer keys once. Each accessor then passes the inherited FItty2s1f value and one
' of those keys to ImageInterop and converts the raw result. Strings are split with n2Dnan2Ob, or
' with ki3CSTurT and KRLLs6I65, and integer ids are looked up in the inherited y7SfG1OyS
' container.
Imports System.ComponentModel
Imports System.ComponentModel.Design

<System.ComponentModel.Category("Component"), System.ComponentModel.Description("The Catalog for the document.")> Friend Class DocumentCatalog
    Inherits PdfNativeObject

    ''' <summary>
    ''' The shared constructor fills each of these keys from PdfNativeObject.m0wSCVTGP before any
    ''' instance is created. Every ImageInterop call below then passes one of them as its selector.
    ''' </summary>
    Private Shared l_FieldIds As Integer
    Private Shared l_FieldNames As Integer
    Private Shared l_FieldNameById As Integer
    Private Shared l_OutlineRoot As Integer
    Private Shared l_Pages As Integer

    Shared Sub New()

        DocumentCatalog.l_FieldIds = PdfNativeObject.m0wSCVTGP("flid")
        DocumentCatalog.l_FieldNames = PdfNativeObject.m0wSCVTGP("flna")
        DocumentCatalog.l_FieldNameById = PdfNativeObject.m0wSCVTGP("flds")
        DocumentCatalog.l_OutlineRoot = PdfNativeObject.m0wSCVTGP("outl")
        DocumentCatalog.l_Pages = PdfNativeObject.m0wSCVTGP("pags")
    End Sub

    Friend Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(ByVal inIndirectObject As System.IntPtr, ByVal objects As ObjectContainer)
        MyBase.New(inIndirectObject, objects)
    End Sub

    <System.ComponentModel.Description("The names of all the eForm fields in the document."), System.ComponentModel.Category("Settings")> Public Function ReadFieldNames() As String()

        Dim FieldNamesText As String = ImageInterop.IeyVLIsRC(Me.FItty2s1f, DocumentCatalog.l_FieldNames, 0)
        Dim fieldNames As String = FieldNamesText

        ' GC.KeepAlive keeps Me reachable until the native call has returned, so the object cannot
        ' be collected while its handle is being read.
        GC.KeepAlive(Me)
        Return PdfNativeObject.n2Dnan2Ob(fieldNames)
    End Function

    <System.ComponentModel.Description("Get all the eForm fields in the document."), System.ComponentModel.Category("Settings")> Public Function GetFields() As PdfNativeObject()

        Dim FieldIdsText As String = ImageInterop.IeyVLIsRC(Me.FItty2s1f, DocumentCatalog.l_FieldIds, 0)
        Dim fieldIds As String = FieldIdsText

        GC.KeepAlive(Me)
        Return PdfNativeObject.KRLLs6I65(PdfNativeObject.ki3CSTurT(fieldIds), Me.y7SfG1OyS)
    End Function

    Friend Function GetFieldNameById(ByVal num As Integer) As String

        Dim FieldNameText As String = ImageInterop.IeyVLIsRC(Me.FItty2s1f, DocumentCatalog.l_FieldNameById, num)
        Dim fieldName As String = FieldNameText

        GC.KeepAlive(Me)
        Return fieldName
    End Function

    <System.ComponentModel.Description("The root Outline Object."), System.ComponentModel.Category("Settings")> Public ReadOnly Property OutlineRoot() As OutlineObject

        Get
            Dim outlineId As Integer = ImageInterop.UasAlRhDQ(Me.FItty2s1f, DocumentCatalog.l_OutlineRoot, (0))
            ' If y7SfG1OyS is Nothing the root is Nothing. Otherwise the id read with the
            ' l_OutlineRoot key is looked up there, and the TryCast below also yields Nothing when
            ' the found object is not an OutlineObject.
            Dim root As PdfNativeObject = If((Me.y7SfG1OyS IsNot Nothing), Me.y7SfG1OyS(outlineId), Nothing)

            GC.KeepAlive(Me)
            Return (TryCast(root, OutlineObject))
        End Get
    End Property

    <System.ComponentModel.Description("The root Pages Object."), System.ComponentModel.Category("Settings")> Public ReadOnly Property PagesRoot() As PagesObject

        Get
            Dim objId As Integer = ImageInterop.UasAlRhDQ(Me.FItty2s1f, DocumentCatalog.l_Pages, (0))
            ' Works like OutlineRoot but uses the l_Pages key: a missing container, or a result
            ' that is not a PagesObject, gives Nothing.
            Dim root As PdfNativeObject = If((Me.y7SfG1OyS IsNot Nothing), Me.y7SfG1OyS(objId), Nothing)

            GC.KeepAlive(Me)
            Return (TryCast(root, PagesObject))
        End Get
    End Property
End Class
