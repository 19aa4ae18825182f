Namespace NumericAtoms
''' <summary>
''' This is an atom representing a _numeric value.
''' </summary>
<System.ComponentModel.Description("An atom representing a _numeric value.")> <System.ComponentModel.Category("Component")> Friend NotInheritable Class NumericAtom
    Inherits AtomBase
    ''' <summary>
    ''' Type id of the floating point value.
    ''' </summary>
    Friend Shared DoubleType As Int32
    ''' <summary>
    ''' Type id of the integer value.
    ''' </summary>
    Friend Shared IntType As Int32

    ''' <summary>
    ''' Initializes static properties.
    ''' </summary>
    Shared Sub New()

        ' The type ids are set once, before any instance is created, so every constructor and
        ' property below can use them.
        DoubleType = AtomBase.qhQWDjjC8(TextDecoder.ep("ZABiAGwAdgA="))
        IntType = AtomBase.qhQWDjjC8(TextDecoder.ep("aQBuAHQAdgA="))

    End Sub

    ''' <summary>
    ''' Creates a _number atom.
    ''' </summary>
    <System.ComponentModel.Description("Create a _number atom.")> <System.ComponentModel.Category("Settings")> Sub New()
        vr = AtomNativeMethods.JTjGhyPQX(1)
    End Sub

    ''' <summary>
    ''' Creates a _number atom from a floating point value.
    ''' </summary>
    ''' <param name="value">Value.</param>
    <System.ComponentModel.Description("Create a _number atom from a floating point value.")> <System.ComponentModel.Category("Settings")> Sub New(ByVal value As Double)
        vr = AtomNativeMethods.JTjGhyPQX(1)
        AtomNativeMethods.ua(vr, DoubleType, 0, value)

        ' Keeps this instance reachable until the native call that uses vr has returned, so the
        ' object cannot be collected while the call is still running.
        GC.KeepAlive(Me)
    End Sub

    ''' <summary>
    ''' Creates a _number atom from an integer.
    ''' </summary>
    ''' <param name="value">Value.</param>
    <System.ComponentModel.Description("Create a _number atom from an integer.")> <System.ComponentModel.Category("Settings")> Sub New(ByVal value As Int32)
        vr = AtomNativeMethods.JTjGhyPQX(1)
        ' The integer is stored under IntType, and DoubleValue reads under DoubleType, so the two
        ' values are kept under separate ids.
        AtomNativeMethods.TycpQnSpI(vr, IntType, 0, value)
        GC.KeepAlive(Me)
    End Sub

    ''' <summary>
    ''' Wraps an existing native atom.
    ''' </summary>
    ''' <param name="inAtom">Pointer to the native atom.</param>
    Friend Sub New(ByVal inAtom As IntPtr)
        ' Wraps the given pointer as it is; unlike the other constructors, no new native atom is
        ' created here.
        MyBase.New(inAtom)
    End Sub

    ''' <summary>
    ''' The integer value of the _number.
    ''' </summary>
    ''' <value>System.Int32.</value>
    <System.ComponentModel.Description("The integer value of the _number.")> <System.ComponentModel.Category("Settings")> Public Property IntValue() As Int32
        Get
            Dim result As Int32 = AtomNativeMethods.tz(vr, IntType, 0)
            GC.KeepAlive(Me)

            Return result
        End Get
        Set(ByVal Value As Int32)
            AtomNativeMethods.TycpQnSpI(vr, IntType, 0, Value)
            GC.KeepAlive(Me)
        End Set
    End Property

    ''' <summary>
    ''' The floating point value of the _number.
    ''' </summary>
    ''' <value>System.Double.</value>
    <System.ComponentModel.Description("The floating point value of the _number.")> <System.ComponentModel.Category("Settings")> Public Property DoubleValue() As Double
        Get
            Dim result As Double = AtomNativeMethods.EXqNC3m7x(vr, DoubleType, 0)
            GC.KeepAlive(Me)

            Return result
        End Get
        Set(ByVal Value As Double)
            AtomNativeMethods.ua(vr, DoubleType, 0, Value)
            GC.KeepAlive(Me)
        End Set
    End Property

End Class
End Namespace
