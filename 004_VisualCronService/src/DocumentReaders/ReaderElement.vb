' Provides a base for elements built from the current node of an XmlReader that a
' SvgToPdfConverter context hands out. The constructor takes either a parent element, whose
' context is inherited, or the converter itself. Read then pulls the ID registration, visibility
' flags, five attribute strings, an optional style table and an optional transform from that node.
' ResolveAttribute consults those sources plus the context's Document and parser in a fixed order.
' GetFullMatrix composes this element's transform with every ancestor's and caches the result,
' while Render is left to subclasses.
Imports SvgToPdf

Namespace DocumentReaders
    Friend MustInherit Class ReaderElement

#Region "Vars"
        ''' <summary>
        ''' Cached composite of this element's and all ancestors' transforms; stays Nothing until
        ''' the first GetFullMatrix call.
        ''' </summary>
        Protected _matrix As System.Drawing.Drawing2D.Matrix
        Protected _bbox As Bounds
        Protected _visible As Boolean = True

        Protected _enabled As Boolean = True
        ''' <summary>
        ''' Set only when Read finds the style attribute, so ResolveAttribute skips this step for
        ''' elements without one.
        ''' </summary>
        Protected _resources As ResourceTable
        Protected _context As SvgToPdfConverter
        Protected _name As String

        Protected _transform As System.Drawing.Drawing2D.Matrix

        Protected _parent As ReaderElement
        Protected _reader As System.Xml.XmlReader

#End Region

#Region "Vars2"
        Protected _featureValue As String
        Protected _formatValue As String
        Protected _optionValue As String
        Protected _choiceValue As String
        Protected _languageValue As String
#End Region

#Region "Properties"

        Public Overridable ReadOnly Property BBox() As Bounds
            Get
                Return _bbox

            End Get
        End Property

        ''' <summary>
        ''' Any other argument type returns early, leaving _context, _parent and _reader as Nothing.
        ''' </summary>
        Public Sub New(ByVal parentObject As Object)


            If TypeOf parentObject Is ReaderElement Then
                _parent = CType(parentObject, ReaderElement)
                _context = _parent.Context

            ElseIf TypeOf parentObject Is SvgToPdfConverter Then
                _context = CType(parentObject, SvgToPdfConverter)

            Else
                Return
            End If
            ' The reader is shared with the context, so every later attribute read reflects
            ' wherever that reader is positioned at the time.
            _reader = _context.GetReader()
        End Sub

#Region "ugly"
        ''' <summary>
        ''' Precedence is the style table, then the node's own attribute, then the context Document,
        ''' then the parser. The first non-Nothing value wins, and the parser's answer is returned
        ''' even when it is Nothing.
        ''' </summary>
        Friend Overridable Function ResolveAttribute(ByVal attrName As String) As String
            If _resources IsNot Nothing Then
                Dim styleValue As String = _resources.ykOcSmqfe(attrName)
                If styleValue IsNot Nothing Then
                    Return styleValue
                End If
            End If
            Dim attrValue As String = _reader.GetAttribute(attrName)
            If attrValue IsNot Nothing Then
                Return attrValue
            End If
            ' The Document lookup is keyed by this element's _name, another attribute of the
            ' current node and the requested name.
            attrValue = _context.Document.TOEQUNb0U(_name, _reader.GetAttribute(TextDecoder.ep("YwBsAGEAcwBzAA==")), attrName)
            If attrValue IsNot Nothing Then
                Return attrValue
            End If
            Return _context.GetParser().y2rcggS4h(attrName)

        End Function
        Protected Sub ReadAttributes()

            _formatValue = Me._reader.GetAttribute(TextDecoder.ep("cgBlAHEAdQBpAHIAZQBkAEYAZQBhAHQAdQByAGUAcwA="))
            _featureValue = Me._reader.GetAttribute(TextDecoder.ep("cgBlAHEAdQBpAHIAZQBkAEUAeAB0AGUAbgBzAGkAbwBuAHMA"))
            _languageValue = _reader.GetAttribute(TextDecoder.ep("cwB5AHMAdABlAG0ATABhAG4AZwB1AGEAZwBlAA=="))
            _choiceValue = Me._reader.GetAttribute(TextDecoder.ep("cgBlAHEAdQBpAHIAZQBkAEYAbwByAG0AYQB0AHMA"))
            _optionValue = Me._reader.GetAttribute(TextDecoder.ep("cgBlAHEAdQBpAHIAZQBkAEYAbwBuAHQAcwA="))
        End Sub
#End Region


        ''' <summary>
        ''' Fills the element's state from the reader's current node, so it must run while the
        ''' reader is still on that node. Without the transform attribute, _transform stays Nothing
        ''' and GetFullMatrix falls back to the identity.
        ''' </summary>
        Public Overridable Sub Read()
            Call RegisterId()

            Call ReadVisibility()
            Call ReadAttributes()
            Dim sStyleTxt As String = _reader.GetAttribute(TextDecoder.ep("cwB0AHkAbABlAA=="))
            If sStyleTxt IsNot Nothing Then
                _resources = New ResourceTable(sStyleTxt)

            End If
            Dim sTransf As String = _reader.GetAttribute(TextDecoder.ep("dAByAGEAbgBzAGYAbwByAG0A"))
            If sTransf IsNot Nothing Then
                _transform = ElementLocator.LEJcNiNkI(sTransf)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Uses the first attribute and only falls back to the second when the first is absent. The
        ''' map entry for that key is then set to this element.
        ''' </summary>
        Public Sub RegisterId()
            Dim id As String = _reader.GetAttribute(TextDecoder.ep("aQBkAA=="))
            If id Is Nothing Then id = _reader.GetAttribute(TextDecoder.ep("eABtAGwAOgBpAGQA"))
            If id IsNot Nothing Then
                _context.NamespaceMap(id) = Me

            End If
        End Sub

        ''' <summary>
        ''' Both flags keep their default True when their attribute is missing.
        ''' </summary>
        Public Sub ReadVisibility()

            Dim visibility As String = _reader.GetAttribute(TextDecoder.ep("dgBpAHMAaQBiAGkAbABpAHQAeQA="))
            If visibility IsNot Nothing Then
                ' Enabled only on an exact match with the comparison string, so any other present
                ' value disables the element.
                _enabled = visibility = TextDecoder.ep("dgBpAHMAaQBiAGwAZQA=")

            End If
            Dim disply As String = _reader.GetAttribute(TextDecoder.ep("ZABpAHMAcABsAGEAeQA="))
            ' Visible unless the value equals the comparison string exactly.
            If disply IsNot Nothing Then _visible = disply <> TextDecoder.ep("bgBvAG4AZQA=")

        End Sub

        Public Property Visible() As Boolean
            Get
                Return _visible

            End Get
            Set(ByVal value As Boolean)
                _visible = value

            End Set
        End Property

        Public ReadOnly Property Parent() As ReaderElement
            Get
                Return _parent

            End Get
        End Property

        Public ReadOnly Property FeatureValue() As String
            Get
                Return _featureValue

            End Get
        End Property

        Public ReadOnly Property FormatValue() As String
            Get
                Return _formatValue

            End Get
        End Property

        Public ReadOnly Property OptionValue() As String
            Get
                Return _optionValue

            End Get
        End Property

        Public ReadOnly Property ChoiceValue() As String
            Get
                Return _choiceValue

            End Get
        End Property

        Public ReadOnly Property Context() As SvgToPdfConverter
            Get
                Return _context

            End Get
        End Property

        Public ReadOnly Property LanguageValue() As String
            Get
                Return _languageValue

            End Get
        End Property

        Public Property Enabled() As Boolean
            Set(ByVal value As Boolean)
                _enabled = value

            End Set
            Get
                Return _enabled

            End Get
        End Property

        ''' <summary>
        ''' Computed once and cached, so later changes to _transform or the parent chain are not
        ''' seen. Cloning keeps Multiply from changing _transform. With Append, the local transform
        ''' applies first, then the parent's. For example, a local translate of (10,0) under a
        ''' parent scale of 2 maps (1,0) to (11,0) and then to (22,0).
        ''' </summary>
        Public Function GetFullMatrix() As System.Drawing.Drawing2D.Matrix
            If _matrix Is Nothing Then
                _matrix = If(_transform Is Nothing, New System.Drawing.Drawing2D.Matrix(), _transform.Clone())

                If Parent IsNot Nothing Then
                    _matrix.Multiply(Parent.GetFullMatrix(), System.Drawing.Drawing2D.MatrixOrder.Append)
                End If

            End If
            Return _matrix

        End Function

        ''' <summary>
        ''' Each concrete element draws itself onto the target, using the supplied path builder.
        ''' </summary>
        Public MustOverride Sub Render(ByVal target As DrawTarget, ByVal p1 As PathBuilder)

    End Class

End Namespace
