' Exposes a page text object's native properties as read-only .NET properties. A shared
' constructor resolves each property name into an integer id once. Each getter then passes that id
' with NativeHandle to NativeText to read an integer or a string, with 0 as the default.
' WrapObjects and PreviousText turn integer object ids back into wrappers through the object
' table, giving Nothing for any entry that is not a TextObject.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

Namespace PageText
	<System.ComponentModel.Description("A multistyled text object appearing on a page."), System.ComponentModel.Category("Component")> Friend Class TextObject
        Inherits bh.ContentElement
		Private Shared characterCountId As Integer
		Private Shared truncatedTextId As Integer
		Private Shared lineCountId As Integer
		Private Shared previousTextId As Integer
		Private Shared isTruncatedId As Integer
        ''' <summary>
        ''' Runs once before the type is first used, so every getter reuses the same ids instead of
        ''' looking names up on each call.
        ''' </summary>
        Shared Sub New()
            characterCountId = WHA2ZG6ZH23uKUyGUl5.PdfValue.GetPropertyId(TextDecoder.Decode("YwBoAGEAcgA="))
            truncatedTextId = WHA2ZG6ZH23uKUyGUl5.PdfValue.GetPropertyId(TextDecoder.Decode("ZQBuAHAAcwA="))
            lineCountId = WHA2ZG6ZH23uKUyGUl5.PdfValue.GetPropertyId(TextDecoder.Decode("bABpAG4AZQA="))
            previousTextId = WHA2ZG6ZH23uKUyGUl5.PdfValue.GetPropertyId(TextDecoder.Decode("cAByAGUAdgA="))
            isTruncatedId = WHA2ZG6ZH23uKUyGUl5.PdfValue.GetPropertyId(TextDecoder.Decode("dAByAHUAbgA="))
        End Sub

        Friend Sub New()
            MyBase.New
        End Sub

        Friend Sub New(ByVal inIndirectObject As IntPtr, ByVal objects As t50OjAmapCsGfRRP7jv.ObjectTable)
            MyBase.New(inIndirectObject, objects)
        End Sub

        ''' <summary>
        ''' Returns an array the same length as ids, keeping positions, so a slot whose entry isn't
        ''' a TextObject holds Nothing. A null ids or table gives Nothing rather than an empty
        ''' array, while an empty ids array gives a zero-length array.
        ''' </summary>
        Friend Shared Function WrapObjects(ByVal ids() As Integer, ByVal objectTable As t50OjAmapCsGfRRP7jv.ObjectTable) As TextObject()
            Dim i As Integer
            If ids Is Nothing OrElse objectTable Is Nothing Then
                Return Nothing
            End If
            Dim result(ids.Length() - 1) As TextObject
            For i = 0 To ids.Length() - 1
                Dim obj As WHA2ZG6ZH23uKUyGUl5.PdfValue = objectTable.Item(ids(i))
                ' The TypeOf test makes any other PdfValue subtype map to Nothing instead of
                ' failing the cast.
                result(i) = CType(IIf(TypeOf obj Is TextObject, obj, Nothing), TextObject)
            Next i
            Return result
        End Function

        <System.ComponentModel.Description("The number of characters appearing on the page."), System.ComponentModel.Category("Settings")> Public ReadOnly Property CharacterCount() As Integer
            Get
                Dim result As Integer = hDpJhqmIFQslPoWtEpx.NativeText.GetInteger(NativeHandle, characterCountId, 0)
                ' Keeps Me reachable until the native read has returned, so the handle is not
                ' released during the call.
                GC.KeepAlive(Me)
                Return result
            End Get
        End Property

        <System.ComponentModel.Description("Whether the text had to be truncated."), System.ComponentModel.Category("Settings")> Public ReadOnly Property TruncatedText() As App.Geometry.NativePoint
            Get
                Dim s As String = hDpJhqmIFQslPoWtEpx.NativeText.GetString(NativeHandle, truncatedTextId, 0)
                GC.KeepAlive(Me)
                ' The native string is handed straight to the NativePoint constructor, which does
                ' any parsing.
                Return New App.Geometry.NativePoint(s)
            End Get
        End Property

        <System.ComponentModel.Description("The number of lines appearing on the page."), System.ComponentModel.Category("Settings")> Public ReadOnly Property LineCount() As Integer
            Get
                Dim result As Integer = hDpJhqmIFQslPoWtEpx.NativeText.GetInteger(NativeHandle, lineCountId, 0)
                GC.KeepAlive(Me)
                Return result
            End Get
        End Property

        <System.ComponentModel.Description("The previous text object in the text chain."), System.ComponentModel.Category("Settings")> Public ReadOnly Property PreviousText() As TextObject
            Get
                ' The linked object is stored natively as an integer id, with 0 passed as the
                ' default.
                Dim id As Integer = hDpJhqmIFQslPoWtEpx.NativeText.GetInteger(NativeHandle, previousTextId, 0)
                Dim result As TextObject
                GC.KeepAlive(Me)
                ' Without an object table, the result is Nothing whatever the id is.
                Dim obj As WHA2ZG6ZH23uKUyGUl5.PdfValue = CType(If(Not Objects Is Nothing, Objects(id), Nothing), WHA2ZG6ZH23uKUyGUl5.PdfValue)
                If TypeOf obj Is TextObject Then
                    result = CType(obj, TextObject)
                Else
                    result = Nothing
                End If
                Return result
            End Get
        End Property

        <System.ComponentModel.Description("Whether the text had to be truncated."), System.ComponentModel.Category("Settings")> Public ReadOnly Property IsTruncated() As Boolean
            Get
                Dim result As Integer = hDpJhqmIFQslPoWtEpx.NativeText.GetInteger(NativeHandle, isTruncatedId, 0)
                GC.KeepAlive(Me)
                ' Any nonzero native value reads as True, for example 1 or -1. A value of 0, which
                ' is also the default, gives False.
                Return Not (result = 0)
            End Get
        End Property

    End Class
End Namespace
