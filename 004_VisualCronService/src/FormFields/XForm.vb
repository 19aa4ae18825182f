' Exposes a document's form fields and its form-related settings. Fields builds the top-level
' FieldCollection on first access and caches it in FieldCache. Item walks that cache down a dotted
' name, while StampFields and ClearFieldCache drop the cache so the next read rebuilds it from
' Document.ObjectSoup. The three Boolean settings are stored through Document.GetInfo and SetInfo
' as the strings "1" and "0".
Imports System.ComponentModel

Namespace FormFields
<System.ComponentModel.Description("XForm Class."), System.ComponentModel.Category("Component")> Friend Class XForm
    Friend Document As PdfDocument
    Friend FieldCache As FieldCollection
    Friend Sub New(ByVal inDoc As PdfDocument)
        Me.Document = inDoc
    End Sub

    <System.ComponentModel.Description("The full names of all the fields in the document."), System.ComponentModel.Category("Settings")> Public Function GetFieldNames() As String()

        Return Me.Document.ObjectSoup.DaBKqjIfE.ReadFieldNames()
    End Function

    <System.ComponentModel.Description("Refresh and reload the document fields."), System.ComponentModel.Category("Settings")> Public Sub ClearFieldCache()

        Me.FieldCache = Nothing
    End Sub

    <System.ComponentModel.Description("Stamp all fields into the document."), System.ComponentModel.Category("Settings")> Public Sub StampFields()

        Dim Root As Integer = Me.Document.Root
        Dim GenAp As String = Me.Document.GetInfo((Root), "GenerateAppearances")
        Dim i_Field As FormField
        ' Calls HoXLSIJKC on each non-null top-level field. Reading Me.Fields here builds the
        ' cache first if it is empty.
        For Each i_Field In Me.Fields
            If i_Field IsNot Nothing Then
                i_Field.HoXLSIJKC()
            End If
        Next
        ' Drops the cache after stamping, so a later read of Fields rebuilds the collection from
        ' the document instead of returning the field objects used in this loop.
        Me.FieldCache = Nothing
    End Sub

    <System.ComponentModel.Description("All top level fields in the form."), System.ComponentModel.Category("Settings")> Public Overridable ReadOnly Property Fields() As FieldCollection

        Get
            ' FieldCache stays Nothing until the first read. It is built again after StampFields
            ' or ClearFieldCache sets it back to Nothing.
            If (Me.FieldCache Is Nothing) Then

                Me.FieldCache = FormField.vScS23tVH(0, Me.Document.ObjectSoup)
            End If
            Return Me.FieldCache
        End Get
    End Property

    <System.ComponentModel.Description("Whether values should be formatted before insertion into fields."), System.ComponentModel.Category("Settings")> Public Overridable Property FormatFields() As Boolean

        Get
            Dim FieldFormatting As Integer = 0
            Dim ffs As String = Me.Document.GetInfo((FieldFormatting), "FormatFields")
            ' Only the exact string "1" reads as True; any other stored value reads as False.
            Return (ffs = "1")
        End Get

        Set(ByVal Value As Boolean)

            Dim FieldFormattingOption As Integer = 0
            ' True is stored as "1" and False as "0", matching the check in the getter.
            Dim ffopt As String = IIf(Value, "1", "0")
            Me.Document.SetInfo((FieldFormattingOption), "FormatFields", CStr(ffopt))
        End Set
    End Property

    <System.ComponentModel.Description("Whether field appearances should be pre-generated."), System.ComponentModel.Category("Settings")> Public Overridable Property GenerateAppearances() As Boolean

        Get
            Dim nGFields As Integer = 0
            Dim ffe As String = Me.Document.GetInfo((nGFields), "GenerateAppearances")

            Return (ffe = "1")
        End Get

        Set(ByVal Value As Boolean)

            Dim nSAFields As Integer = 0
            Dim ffae As String = IIf(Value, "1", "0")
            Me.Document.SetInfo((nSAFields), "GenerateAppearances", CStr(ffae))
        End Set
    End Property

    <System.ComponentModel.Description("Returns a particular field referenced by full name."), System.ComponentModel.Category("Settings")> Default Public Overloads ReadOnly Property Item(ByVal sFieldName As String) As FormField

        Get
            Dim mField As FormField = Nothing
            Dim delims As Char() = New Char() {"."c}
            ' Splits the full name on dots. For "a.b.c", the first pass looks up "a" among the
            ' top-level Fields, and each later pass looks up the next part with adg on afb of the
            ' field found in the previous pass.
            Dim parts As String() = sFieldName.Split(delims)
            Dim i As Integer
            For i = 0 To parts.Length - 1
                Dim RootField As Boolean = (i = 0)
                mField = If(RootField, Me.Fields.adg(parts(i)), mField.afb.adg(parts(i)))
                ' Stops with Nothing at the first part that is not found, so no later pass
                ' dereferences a Nothing mField.
                If (mField Is Nothing) Then Return Nothing
            Next
            Return mField
        End Get
    End Property

    <System.ComponentModel.Description("Whether the viewer should automatically regenerate field appearances."), System.ComponentModel.Category("Settings")> Public Overridable Property NeedAppearances() As Boolean

        Get
            Dim FieldsAreDynamic As Integer = 0
            Dim nap As String = Me.Document.GetInfo((FieldsAreDynamic), "NeedAppearances")
            Return (nap = "1")
        End Get

        Set(ByVal Value As Boolean)

            Dim FieldsAreStatic As Integer = 0
            Dim dnap As String = IIf(Value, "1", "0")
            Me.Document.SetInfo((FieldsAreStatic), "NeedAppearances", CStr(dnap))
        End Set
    End Property
End Class
End Namespace
