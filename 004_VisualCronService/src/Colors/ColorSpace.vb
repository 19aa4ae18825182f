' Wraps a native PDF color space object and builds its definition from a chosen kind. Its
' properties are read and written through ImageInterop, using property ids that are looked up once
' when the type loads. Each constructor starts from /DeviceRGB, optionally applies a kind through
' SetType, and then registers the instance in the given container. CreateArray turns container ids
' back into ColorSpace wrappers. Assigning IccProfile adds the stream to the container if needed,
' switches Kind to ICCBased and stores the stream's container id, which the getter later resolves
' through Objects.
Namespace Colors
''' <summary>
''' Represents a color space in a PDF document.
''' </summary>
<System.ComponentModel.Category("Component")> _
<System.ComponentModel.Description("A color space.")> _
Friend Class ColorSpace
    Inherits PdfNativeObject

    ''' <summary>
    ''' Property ids are resolved once per type from four-character keys and shared by all
    ''' instances. Every native get or set below passes one of them together with index 0.
    ''' </summary>
    Private Shared TypeId As Integer = PdfNativeObject.GetPropertyId("csty")
    Private Shared ComponentsId As Integer = PdfNativeObject.GetPropertyId("comp")
    Private Shared IccProfileId As Integer = PdfNativeObject.GetPropertyId("iccp")
    Private Shared NameId As Integer = PdfNativeObject.GetPropertyId("name")
    Private Shared SpaceId As Integer = PdfNativeObject.GetPropertyId("spac")

#Region "Constructors"

    ''' <summary>
    ''' ColorSpace constructor.  
    ''' </summary>
    ''' <param name="soup">The container where the object will exist.</param>
    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.Description("ColorSpace constructor.")> _
    Public Sub New(ByVal soup As ObjectContainer)
        MyBase.New("/DeviceRGB")

        ' A null container is accepted, and the object is then not added to any container.
        If Not soup Is Nothing Then
            Dim x As Integer = soup.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' ColorSpace constructor. 
    ''' </summary>
    ''' <param name="soup">The container where the object will exist.</param>
    ''' <param name="type">Defines the appropriate ColorSpace type.</param>
    <System.ComponentModel.Description("ColorSpace constructor.")> _
    <System.ComponentModel.Category("Settings")> _
    Public Sub New(ByVal soup As ObjectContainer, ByVal type As ColorSpaceType)
        MyBase.New("/DeviceRGB")

        ' SetType runs before the object is added, so the container receives it with its
        ' definition already in place.
        Me.SetType(type)

        If Not soup Is Nothing Then
            Dim x As Integer = soup.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' Used internally to instantiate this object from an existing native object.
    ''' </summary>
    ''' <param name="inIndirectObject">References the native object that is being wrapped.</param>
    ''' <param name="objects">References the object container</param>
    Friend Sub New(ByVal inIndirectObject As IntPtr, ByVal objects As ObjectContainer)

        ' Wraps a native object that already exists, so no default definition is applied and the
        ' container is not added to.
        MyBase.New(inIndirectObject, objects)

    End Sub

#End Region

#Region "Internal Functions"

    ''' <summary>
    ''' Returns Nothing when ids or the container is null. Otherwise it returns one slot per id, in
    ''' the same order. An id whose object is not a ColorSpace gives Nothing through TryCast instead
    ''' of an exception; for example, ids {3, 7} where 7 holds an IccStream give {colorspace 3,
    ''' Nothing}. An empty ids array gives a zero-length array, because the bound is -1.
    ''' </summary>
    Friend Shared Function CreateArray(ByVal ids As Integer(), ByVal soup As ObjectContainer) As ColorSpace()
        If ids Is Nothing OrElse soup Is Nothing Then
            Return Nothing
        End If

        Dim cs(ids.Length - 1) As ColorSpace

        For z As Integer = 0 To ids.Length - 1
            Dim instance As PdfNativeObject = soup(ids(z))
            cs(z) = TryCast(instance, ColorSpace)
        Next

        Return cs
    End Function

    ''' <summary>
    ''' Set the default ColorSpace based upon the ColorSpaceType.
    ''' </summary>
    ''' <param name="type">Defines the appropriate ColorSpace type.</param>
    Friend Sub SetType(ByVal type As ColorSpaceType)
        ' Replaces Atom, the object's definition, with a fixed default for the kind. The three
        ' device kinds become plain names, and the others are parsed from PDF text by
        ' AtomBase.FromString, where the tabs and line breaks only lay out the text. Any value not
        ' listed falls back to DeviceRGB.
        Select Case type
            Case ColorSpaceType.DeviceGray
                Atom = New NameObject("DeviceGray")
            Case ColorSpaceType.DeviceRGB
                Atom = New NameObject("DeviceRGB")
            Case ColorSpaceType.DeviceCMYK
                Atom = New NameObject("DeviceCMYK")
            Case ColorSpaceType.CalGray
                Atom = AtomBase.FromString("[ /CalGray << " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/WhitePoint [0.9505 1.0000 1.0890] " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/Gamma 2.222 " & vbCrLf & _
                        New String(ControlChars.Tab, 7) & ">> " & vbCrLf & _
                        New String(ControlChars.Tab, 6) & "]")
            Case ColorSpaceType.CalRGB
                Atom = AtomBase.FromString("[ /CalRGB << " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/WhitePoint [0.9505 1.0000 1.0890] " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/Gamma [1.8000 1.8000 1.8000] " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/Matrix [ 0.4497 0.2446 0.0252 0.3163 0.6720 0.1412 0.1845 0.0833 0.9227 ]" & vbCrLf & _
                        New String(ControlChars.Tab, 7) & ">> " & vbCrLf & _
                        New String(ControlChars.Tab, 6) & "]")
            Case ColorSpaceType.ICCBased
                ' The profile slot stays null here and is filled by assigning IccProfile.
                Atom = AtomBase.FromString("[ /ICCBased null ]")
            Case ColorSpaceType.Lab
                Atom = AtomBase.FromString("[ /Lab << " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/WhitePoint [0.9505 1.0000 1.0890] " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/Range [-128 127 -128 127]" & vbCrLf & _
                        New String(ControlChars.Tab, 7) & ">> " & vbCrLf & _
                        New String(ControlChars.Tab, 6) & "]")
            Case ColorSpaceType.Indexed
                Atom = AtomBase.FromString("[ /Indexed << " & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "/DeviceRGB" & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "5" & vbCrLf & _
                        New String(ControlChars.Tab, 8) & "<000000 FF0000 00FF00 0000FF FFFFFF>" & vbCrLf & _
                        New String(ControlChars.Tab, 7) & ">> " & vbCrLf & _
                        New String(ControlChars.Tab, 6) & "]")
            Case ColorSpaceType.Pattern
                Atom = AtomBase.FromString("[/Pattern /DeviceRGB]")
            Case ColorSpaceType.Separation
                ' Separation and DeviceN are both parsed with null as their last element.
                Atom = AtomBase.FromString("[ /Separation /None /DeviceCMYK null ]")
            Case ColorSpaceType.DeviceN
                Atom = AtomBase.FromString("[ /DeviceN [ /None ] /DeviceCMYK null ]")
            Case Else
                Atom = New NameObject("DeviceRGB")
        End Select
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Defines the appropriate ColorSpace type.
    ''' </summary>
    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.Description("The type of color space.")> _
    Public Property Kind() As ColorSpaceType
        Get
            ' Reads the stored integer and casts it without a range check, so a value that matches
            ' no ColorSpaceType member still comes back as that number.
            Dim value As Integer = ImageInterop.GetInt(Me.Handle, TypeId, 0)
            ' Keeps the wrapper reachable until the native call that uses its handle has returned.
            GC.KeepAlive(Me)
            Return CType(value, ColorSpaceType)
        End Get
        Set(ByVal Value As ColorSpaceType)
            ' The definition is rebuilt only when the kind actually changes. Setting the current
            ' kind again therefore keeps whatever definition is already in place, such as an
            ' assigned profile.
            If Not Value = Kind Then
                SetType(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Number of color components in the color space.
    ''' </summary>
    <System.ComponentModel.Description("The number of color components in the color space.")> _
    <System.ComponentModel.Category("Settings")> _
    Public ReadOnly Property ComponentCount() As Integer
        Get
            Dim value As Integer = ImageInterop.GetInt(Me.Handle, ComponentsId, 0)
            GC.KeepAlive(Me)
            Return value
        End Get
    End Property

    ''' <summary>
    ''' Any ICC Color Profile associated with this color space.
    ''' </summary>
    <System.ComponentModel.Description("Any ICC Color Profile associated with this color space.")> _
    <System.ComponentModel.Category("Settings")> _
    Public Overridable Property IccProfile() As IccStream
        Get
            ' The profile is stored as a container id rather than as an object.
            Dim id As Integer = ImageInterop.GetInt(Me.Handle, IccProfileId, 0)
            GC.KeepAlive(Me)
            ' The getter yields Nothing when there is no container or when the id does not resolve
            ' to an IccStream.
            Dim item As PdfNativeObject = If(Me.Objects IsNot Nothing, Me.Objects(id), Nothing)
            If TypeOf item Is IccStream Then
                Return CType(item, IccStream)
            End If
            Return Nothing
        End Get

        Set(ByVal value As IccStream)
            ' Object.Equals handles Nothing on either side, so assigning the current profile, or
            ' Nothing when there is none, returns with no change.
            If Object.Equals(value, Me.IccProfile) Then
                Return
            End If

            ' A container is required because the profile is referenced by its container id.
            If Me.Objects Is Nothing Then
                Throw PdfException.Create("ColorSpace does not exist within an ObjectSoup.")
            End If

            ' Adding the stream gives it an Id that the getter can resolve through Objects.
            If Not Me.Objects.Contains(value) Then
                Dim x As Integer = Me.Objects.Add(value)
            End If

            ' Kind is switched before the id is written, so any rebuild that SetType does comes
            ' before the profile reference is stored, not after.
            Me.Kind = ColorSpaceType.ICCBased

            ImageInterop.SetInt(Me.Handle, IccProfileId, 0, value.Id)

            ' Validity is checked by reading the profile back through the getter. When this
            ' throws, the stream is already in the container and its id is already stored.
            If Not Me.IccProfile.IsValid() Then
                Throw PdfException.Create("IccProfile is corrupt or invalid.")
            End If

            GC.KeepAlive(Me)
        End Set
    End Property

    ''' <summary>
    ''' Any name associated with the color space.
    ''' </summary>
    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.Description("Any name associated with the color space.")> _
    Public Overridable ReadOnly Property Name() As String
        Get
            ' Read from the native object under NameId and returned unchanged.
            Dim value As String = ImageInterop.GetString(Me.Handle, NameId, 0)
            GC.KeepAlive(Me)
            Return value
        End Get
    End Property

    ''' <summary>
    ''' Returns the native string form of the space, read under its own id and separate from the
    ''' Kind enum.
    ''' </summary>
    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.Description("The type of color space.")> _
    Public Overridable ReadOnly Property Space() As String
        Get
            Dim value As String = ImageInterop.GetString(Me.Handle, SpaceId, 0)
            GC.KeepAlive(Me)
            Return value
        End Get
    End Property
#End Region

End Class
End Namespace
