Imports System.ComponentModel
Namespace Imaging
	<Description("A view onto a larger underlying graphic."), Category("Component")> _
	Friend Class PagedImageView
		Inherits ImageViewBase

		Private Shared pageHeightKey As Integer
		Private Shared pageOffsetKey As Integer
		Private Shared scrollHeightKey As Integer
		Private Shared scrollWidthKey As Integer
		Private Shared truncatedKey As Integer

		''' <summary>
		''' Key ids are resolved once per type, before any property getter on any instance can run.
		''' </summary>
		Shared Sub New()
   pageHeightKey = PdfNativeObject.GetKeyId("pagh")
   pageOffsetKey = PdfNativeObject.GetKeyId("pago")
   scrollHeightKey = PdfNativeObject.GetKeyId("scrh")
   scrollWidthKey = PdfNativeObject.GetKeyId("scrw")
   truncatedKey = PdfNativeObject.GetKeyId("trun")
		End Sub

		Friend Sub New()
		End Sub

		Friend Sub New(ByVal inIndirectObject As IntPtr, ByVal objects As ObjectContainer)
			MyBase.New(inIndirectObject, objects)
		End Sub

		''' <summary>
		''' Each result slot matches the same index in ints; an id whose object is not a
		''' PagedImageView leaves Nothing there rather than raising an error.
		''' </summary>
		Friend Shared Shadows Function FromArray(ByVal ints() As Integer, ByVal Objects As ObjectContainer) As PagedImageView()

			' A missing argument gives Nothing, not an empty array.
			If ints Is Nothing OrElse Objects Is Nothing Then
				Return Nothing
			End If

			Dim i As Integer
			Dim temp(ints.Length - 1) As PagedImageView
			Dim item As PdfNativeObject

			For i = 0 To ints.Length - 1
				item = Objects(ints(i))
				temp(i) = If(TypeOf item Is PagedImageView, CType(item, PagedImageView), Nothing)
			Next i

			Return temp
		End Function


      <Description("The height of content on the current page."), Category("Settings")> _
      Overridable ReadOnly Property PageHeight() As Integer
         Get
            Dim result As Integer = ImageInterop.GetIntProperty(Me.NativeHandle, pageHeightKey, 0)
            ' Keeps this object reachable until the native read returns, so it cannot be collected
            ' while its handle is in use.
            GC.KeepAlive(Me)
            Return result
         End Get
      End Property

      <Description("The offset to the top of the current page."), Category("Settings")> _
      Overridable ReadOnly Property PageOffset() As Integer
         Get
            Dim result As Integer = ImageInterop.GetIntProperty(Me.NativeHandle, pageOffsetKey, 0)
            GC.KeepAlive(Me)
            Return result
         End Get
      End Property

      <Description("The entire visible height of the image."), Category("Settings")> _
      Overridable ReadOnly Property ScrollHeight() As Integer
         Get
            Dim result As Integer = ImageInterop.GetIntProperty(Me.NativeHandle, scrollHeightKey, 0)
            GC.KeepAlive(Me)
            Return result
         End Get
      End Property

      <Description("The entire visible width of the image."), Category("Settings")> _
      Overridable ReadOnly Property ScrollWidth() As Integer
         Get
            Dim result As Integer = ImageInterop.GetIntProperty(Me.NativeHandle, scrollWidthKey, 0)
            GC.KeepAlive(Me)
            Return result
         End Get
      End Property

      <Description("Whether the image is truncated."), Category("Settings")> _
      Overridable ReadOnly Property Truncated() As Boolean
         Get
            ' Any nonzero value counts as truncated, not only 1.
            Dim result As Integer = ImageInterop.GetIntProperty(Me.NativeHandle, truncatedKey, 0)
            GC.KeepAlive(Me)
            Return result <> 0
         End Get
      End Property

   End Class
End Namespace
