Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace App.Geometry
	''' <summary>
	''' The NativePoint class is a wrapper for an internal point that is maintained as part of the NativePoint class.
	''' </summary>
	<Category("Component"), Description("XPoint class.")> _
	Friend Class NativePoint

		Implements IDisposable
		''' <summary>
		''' A reference to the enclosing container building the unmanaged structure for the point. May be null if the 
		''' wrapper was instantiated independently of the container.
		''' </summary>
		Private _container As Ig9xLJ06ui3iThwl0M8.Bounds

		''' <summary>
		''' Keeps track of whether this wrapper has been disposed explicitly.
		''' </summary>
		Friend _isDisposed As Boolean = False

		''' <summary>
		''' A reference to the owner of the unmanaged structure for the point. May be null and may remain null even if a 
		''' container is present.
		''' </summary>
		Private _owner As Object

		''' <summary>
		''' A reference to the unmanaged structure holding the point. May be null if the underlying structure has been 
		''' freed by an external owner.
		''' </summary>
		Private _handle As IntPtr

		''' <summary>
		''' Instantiate a new NativePoint object.
		''' </summary>
		<Category("Settings"), Description("XPoint constructor.")> _
		Public Sub New()

			Me._handle = khSRqHm6eZcrbfcqKok.NativePointMethods.LWlYtPpA0()
			' A zero handle means no structure was created, so construction fails rather than
			' leaving a wrapper with no point.
			If Me._handle = IntPtr.Zero Then
				Throw ExceptionHelpers.ExceptionFactory.LEJcNiNkI(TextDecoder.ep("VQBuAGEAYgBsAGUAIAB0AG8AIABjAHIAZQBhAHQAZQAgAFgAUABvAGkAbgB0ACAAbwBiAGoAZQBjAHQALgA="))
			End If
			' With no owner, Dispose releases the handle this constructor created.
			Me._owner = Nothing
			Me._container = Nothing
		End Sub

		''' <summary>
		''' Instantiate a new NativePoint object with the string representation of a point.
		''' </summary>
		''' <param name="value">The string holding the textual form of the point.</param>
		''' <remarks><p>The format</p>
		''' <code>(13,0.90)</code>
		''' </remarks>
		<Category("Settings"), Description("XPoint constructor.")> _
		Public Sub New(ByVal value As String)

			Me._handle = khSRqHm6eZcrbfcqKok.NativePointMethods.LWlYtPpA0()
			If Me._handle = IntPtr.Zero Then
				Throw ExceptionHelpers.ExceptionFactory.LEJcNiNkI(TextDecoder.ep("VQBuAGEAYgBsAGUAIAB0AG8AIABjAHIAZQBhAHQAZQAgAFgAUABvAGkAbgB0ACAAbwBiAGoAZQBjAHQALgA="))
			End If
			Me._owner = Nothing
			Me._container = Nothing
			khSRqHm6eZcrbfcqKok.NativePointMethods.wf(Me._handle, value)
			' Keeps the wrapper reachable until the native call returns, so the finalizer cannot
			' release the handle during the call.
			GC.KeepAlive(Me)
		End Sub


		''' <summary>
		''' Instantiate a new NativePoint object using a pointer to an unmanaged point structure. The parameter 
		''' inOwner determines whether the underlying structure is to be managed by the object and will be released 
		''' by the Dispose method. Also accepts a container for the underlying structure.
		''' </summary>
		''' <param name="point">A pointer to a point structure.</param>
		''' <param name="inContainer">A reference to the enclosing container of the point. Can be null if the 
		''' enclosing container is not known.</param>
		''' <param name="inOwner">The object that owns the underlying unmanaged structure.</param>
		Friend Sub New(ByVal point As IntPtr, ByVal inContainer As Ig9xLJ06ui3iThwl0M8.Bounds, ByVal inOwner As Object)

			' The pointer is stored as given, and Dispose releases it only when inOwner is
			' Nothing.
			Me._handle = point
			Me._owner = inOwner
			Me._container = inContainer
		End Sub

		''' <summary>
		''' Releases all resources used by the NativePoint object.
		''' </summary>
		''' <remarks>If the underlying unmanaged struct was instantiated by the NativePoint, the object will release 
		''' that memory.</remarks>
		<Description("Dispose of the XPoint."), Category("Settings")> _
		Public Overloads Sub Dispose() Implements IDisposable.Dispose

			Me.Dispose(True)
			' After an explicit Dispose the finalizer is not needed, so Dispose(False) does not
			' run a second time.
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Releases all resources used by the NativePoint object.
		''' </summary>
		''' <param name="disposing">If the disposing parameter is false, Dispose() has been called by the finalizer.</param>
		''' <remarks>If the underlying unmanaged struct was instantiated by the NativePoint, the object will release 
		''' that memory.</remarks>
		<Category("Settings"), Description("Dispose of the XPoint.")> _
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

			' This guard makes Dispose run once: a second call, or the finalizer after an explicit
			' Dispose, does nothing.
			If Not Me._isDisposed Then
				Me._isDisposed = True
				' The structure is released only when no owner was given, because an owner stays
				' responsible for freeing it.
				If Me._owner Is Nothing Then
					If Me._handle <> IntPtr.Zero Then Me._handle = khSRqHm6eZcrbfcqKok.NativePointMethods.wd(Me._handle)
				End If
				' The handle is cleared even when an owner exists, so the wrapper stops referring
				' to the structure after Dispose.
				Me._handle = IntPtr.Zero
				Me._owner = Nothing
			End If
			GC.KeepAlive(Me)
		End Sub

		''' <summary>
		''' Destructor for the NativePoint object.
		''' </summary>
		<Category("Settings"), Description("XPoint destructor.")> _
		Protected Overrides Sub Finalize()

			' If Dispose was never called, an owner-less handle is still released here.
			Me.Dispose(False)
		End Sub

		''' <summary>
		''' A string representation of the point.
		''' </summary>
		''' <returns>A string representation of the the point.</returns>
		''' <remarks><p>The format</p>
		''' <code>(13,0.90)</code></remarks>
		<Category("Settings"), Description("A string representation of the point.")> _
		Public Overrides Function ToString() As String

			Return Me.String
		End Function

		''' <summary>
		''' Create a Point object from an XPoint. Very useful for graphic library calls.
		''' </summary>
		<Category("Settings"), Description("The point as a System.Drawing Point.")> _
		Public Overridable Property Point() As System.Drawing.Point
			Get
				' With a container, Y is flipped against its height, e.g. Height 100 and Y 30 give
				' 70. CInt rounds to the nearest integer, with halves going to the even one, so
				' 2.5 gives 2.
				Return New System.Drawing.Point(CInt(Me.X), CInt(If(Me._container Is Nothing, Me.Y, Me._container.Height - Me.Y)))
			End Get
			Set(ByVal value As System.Drawing.Point)
				Me.X = value.X
                ' Applies the same flip as the getter, and the flip undoes itself, so setting and
                ' then reading a Point gives back the same Y, e.g. Height 100 and value.Y 70 store
                ' 30.
                Me.Y = If(Me._container Is Nothing, value.Y, Me._container.Height - value.Y)
			End Set
		End Property

		''' <summary>
		''' A string representation of the point.
		''' </summary>
		''' <remarks><p>The format</p>
		''' <code>(13,0.90)</code></remarks>
		<Category("Settings"), Description("A string representation of the point.")> _
		Public Overridable Property [String]() As String
			Get
				Return khSRqHm6eZcrbfcqKok.NativePointMethods.ch8SFMpUu(Me._handle)
			End Get
			Set(ByVal value As String)
				khSRqHm6eZcrbfcqKok.NativePointMethods.wf(Me._handle, value)
				GC.KeepAlive(Me)
			End Set
		End Property

		''' <summary>
		''' The horizontal offset of the point from the bottom left.
		''' </summary>
		<Category("Settings"), Description("The horizontal offset of the point from the bottom left.")> _
		Public Overridable Property X() As Double
			Get
				Return khSRqHm6eZcrbfcqKok.NativePointMethods.we(Me._handle)
			End Get
			Set(ByVal value As Double)
				khSRqHm6eZcrbfcqKok.NativePointMethods.hmqxiH8CZ(Me._handle, value)
				GC.KeepAlive(Me)
			End Set
		End Property

		''' <summary>
		''' The vertical offset of the point from the bottom left.
		''' </summary>
		<Category("Settings"), Description("The vertical offset of the point from the bottom left.")> _
		Public Overridable Property Y() As Double
			Get
				Return khSRqHm6eZcrbfcqKok.NativePointMethods.hZsrrVFba(Me._handle)
			End Get
			Set(ByVal value As Double)
				khSRqHm6eZcrbfcqKok.NativePointMethods.r5T0pHLYY(Me._handle, value)
				GC.KeepAlive(Me)
			End Set
		End Property

	End Class
End Namespace
