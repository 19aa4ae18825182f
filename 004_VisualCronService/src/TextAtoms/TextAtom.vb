' Wraps a native atom handle as a text value. The constructors create a new atom or adopt an
' existing handle, and the Text property reads and writes the atom's string through the native
' interop, using a property id looked up once for the whole class.
Namespace TextAtoms
<System.ComponentModel.Category("Component"), System.ComponentModel.Description("An atom representing a textual value.")> Friend NotInheritable Class TextAtom
    Inherits AtomBase
    ''' <summary>
    ''' Looked up once when the class is initialised and shared by every instance. Each string call
    ''' passes it together with index 0.
    ''' </summary>
    Friend Shared AtomType As Integer = AtomBase.LookupProperty("text")
    <System.ComponentModel.Category("Settings"), System.ComponentModel.Description("Create a string atom.")> Public Sub New()
        AtomHandle = NativeAtomInterop.AtomInterop.NewAtomFromType(2)
    End Sub
    ''' <summary>
    ''' Adopts an existing native handle instead of creating a new one.
    ''' </summary>
    Friend Sub New(ByVal inAtom As IntPtr)
        MyBase.New(inAtom)
    End Sub
    <System.ComponentModel.Category("Settings"), System.ComponentModel.Description("Create a string atom from a string.")> Public Sub New(ByVal value As String)
        AtomHandle = NativeAtomInterop.AtomInterop.NewAtomFromType(2)
        NativeAtomInterop.AtomInterop.SetPropString(Me.AtomHandle, AtomType, 0, value)
        ' Keeps this object from being collected while the native call is still using its handle.
        GC.KeepAlive(Me)
    End Sub
    <System.ComponentModel.Category("Settings"), System.ComponentModel.Description("The text of the string.")> Public Property Text() As String
        Get
            Dim result As String = NativeAtomInterop.AtomInterop.GetPropString(Me.AtomHandle, AtomType, 0)
            GC.KeepAlive(Me)
            Return result
        End Get
        Set(ByVal value As String)
            NativeAtomInterop.AtomInterop.SetPropString(Me.AtomHandle, AtomType, 0, value)
            GC.KeepAlive(Me)
        End Set
    End Property
End Class
End Namespace
