' Builds the stop list for a shape whose anchors and size are read as attributes, resolved against
' either a unit box or the page size. The constructor stores the reference id and calls Read,
' which fills the five Dimension fields. ResolveReferences copies anchors and segments from the
' referenced element. BuildSegments turns the Dimensions into the Double fields and returns the
' adjusted stops. The getters expose those Doubles, so they hold their initial values until
' BuildSegments has run.
Namespace Geometry.Layout
Friend Class ShapeNode
    Inherits LayoutElement
    ''' <summary>
    ''' Raw anchor and size values; Read replaces them, and BuildSegments converts them into the
    ''' Double fields below.
    ''' </summary>
    Protected LeftAnchor As Dimension = CType(0, Dimension)
    Protected TopAnchor As Dimension = CType(0, Dimension)
    Protected RightAnchor As Dimension = CType(0, Dimension)
    Protected BottomAnchor As Dimension = CType(0, Dimension)
    Protected SizeFactor As Dimension = CType(1, Dimension)

    ''' <summary>
    ''' Computed results, rewritten on every BuildSegments call.
    ''' </summary>
    Protected Left As Double = 0
    Protected Top As Double = 0
    Protected Width As Double = 0
    Protected Height As Double = 0
    Protected Scale As Double = 1

    Public Sub New(ByVal parentGradientId As String, ByVal parentObject As Object)
        MyBase.New(parentObject)
        ' ReferenceId is set before Read, so ResolveReferences can look it up later.
        Me.ReferenceId = parentGradientId
        Me.Read()
    End Sub

    Public Overrides Function BuildSegments() As ArrayList
        Dim index As Integer
        Dim boxList As ArrayList
        Dim zoomFactor As Double = 1
        boxList = New ArrayList()

        ' In box units each Dimension resolves against 1; otherwise the page width, height or the
        ' page diagonal / √2 is used, e.g. a 300×400 page gives 500/√2 ≈ 353.6.
        If UsesBoundingBoxUnits() Then
            Me.Scale = Me.SizeFactor.ToValue(1)
            Me.Left = Me.LeftAnchor.ToValue(1)
            Me.Top = Me.TopAnchor.ToValue(1)
            Me.Width = Me.RightAnchor.ToValue(1)
            Me.Height = Me.BottomAnchor.ToValue(1)
        Else
            Me.Scale = Me.SizeFactor.ToValue(Math.Sqrt(Me.Converter.GetPageSize().Width * Me.Converter.GetPageSize().Width +
                Me.Converter.GetPageSize().Height * Me.Converter.GetPageSize().Height) / Math.Sqrt(2))
            Me.Left = Me.LeftAnchor.ToValue(Me.Converter.GetPageSize().Width)
            Me.Top = Me.TopAnchor.ToValue(Me.Converter.GetPageSize().Height)
            Me.Width = Me.RightAnchor.ToValue(Me.Converter.GetPageSize().Width)
            Me.Height = Me.BottomAnchor.ToValue(Me.Converter.GetPageSize().Height)
        End If

        ' The Double fields are already updated even when fewer than two stops make this return
        ' Nothing.
        If Me.SegmentList.Count <= 1 Then
            Return Nothing
        End If

        ' zoomFactor is the farthest reach divided by Scale: 2/Scale in box units, else the
        ' largest Distance from (Left, Top) to the four page corners.
        If UsesBoundingBoxUnits() Then
            zoomFactor = 2 / Me.Scale
        Else
            Dim pageBounds As Bounds = Me.Converter.GetPageSize()
            Dim distWidth As Double = Math.Max(Distance(Me.Left, Me.Top, pageBounds.Left, pageBounds.Bottom),
                Distance(Me.Left, Me.Top, pageBounds.Left, pageBounds.Top))
            Dim distHeight As Double = Math.Max(Distance(Me.Left, Me.Top, pageBounds.Right, pageBounds.Bottom),
                Distance(Me.Left, Me.Top, pageBounds.Right, pageBounds.Top))
            zoomFactor = Math.Max(distWidth, distHeight) / Me.Scale
        End If

        ' Example: Scale 0.5 in box units gives zoomFactor 4 and Scale 2; factors of 1 or less
        ' leave Scale unchanged.
        If zoomFactor > 1 Then
            Me.Scale = Me.Scale * zoomFactor
        Else
            zoomFactor = 1
        End If

        ' A first stop above 0 is copied to position 0 so the list starts at 0.
        If Me.SegmentList.Count > 0 AndAlso TryCast(Me.SegmentList(0), Segment).GetPosition() > 0 Then
            Dim firstSegment As Segment = TryCast(Me.SegmentList(0), Segment).Clone()
            firstSegment.SetPosition(0)
            boxList.Add(firstSegment)
        End If

        Dim lastSegment As Segment = Nothing
        For index = 0 To Me.SegmentList.Count - 1
            ' Stops closer than 0.001 collapse, keeping the last of the run: 0.2, 0.2005, 0.5 emit
            ' 0.2005 and 0.5. Advancing index here also advances the For loop.
            While index + 1 < Me.SegmentList.Count AndAlso
                Math.Abs(TryCast(Me.SegmentList(index), Segment).GetPosition() -
                    TryCast(Me.SegmentList(index + 1), Segment).GetPosition()) < 0.001
                index += 1
            End While
            lastSegment = TryCast(Me.SegmentList(index), Segment)
            ' Positions shrink by zoomFactor, e.g. 1 becomes 0.25 when zoomFactor is 4.
            boxList.Add(New Segment(lastSegment.GetPosition() / zoomFactor, lastSegment.GetOffset(), Me.Converter))
        Next

        ' After shrinking, the last color is repeated at position 1 to fill the rest of the range.
        If zoomFactor > 1 AndAlso lastSegment IsNot Nothing Then
            boxList.Add(New Segment(1, lastSegment.GetOffset(), Me.Converter))
        End If

        Return boxList
    End Function

    Public Overrides Sub ResolveReferences()
        Dim referenced As LayoutElement = Nothing
        If Me.ReferenceId IsNot Nothing Then
            ' The id is looked up in the converter's NamespaceMap; an id with no LayoutElement
            ' there leaves the node unchanged apart from IsResolved.
            referenced = TryCast(Me.GetConverter().NamespaceMap(Me.ReferenceId), LayoutElement)
        End If

        If Not Me.IsResolved AndAlso referenced IsNot Nothing Then
            ' The referenced element is resolved first, so any values it inherits are present
            ' before they are copied.
            referenced.ResolveReferences()
            Dim referencedNode As ShapeNode = TryCast(referenced, ShapeNode)

            ' Only fields still Nothing take the referenced node's value, or a fixed default when
            ' that is missing too.
            If Me.LeftAnchor Is Nothing Then
                Me.LeftAnchor = If(referencedNode IsNot Nothing AndAlso referencedNode.LeftAnchor IsNot Nothing,
                    referencedNode.LeftAnchor, New Dimension(0))
            End If
            If Me.TopAnchor Is Nothing Then
                Me.TopAnchor = If(referencedNode IsNot Nothing AndAlso referencedNode.TopAnchor IsNot Nothing,
                    referencedNode.TopAnchor, New Dimension(0))
            End If
            If Me.RightAnchor Is Nothing Then
                Me.RightAnchor = If(referencedNode IsNot Nothing AndAlso referencedNode.RightAnchor IsNot Nothing,
                    referencedNode.RightAnchor, New Dimension(1))
            End If
            If Me.BottomAnchor Is Nothing Then
                Me.BottomAnchor = If(referencedNode IsNot Nothing AndAlso referencedNode.BottomAnchor IsNot Nothing,
                    referencedNode.BottomAnchor, New Dimension(0))
            End If
            If Me.SizeFactor Is Nothing Then
                Me.SizeFactor = If(referencedNode IsNot Nothing AndAlso referencedNode.SizeFactor IsNot Nothing,
                    referencedNode.SizeFactor, New Dimension(0))
            End If

            ' Referenced stops are appended after this node's own stops.
            For index As Integer = 0 To referenced.SegmentList.Count - 1
                Me.SegmentList.Add(referenced.SegmentList(index))
            Next
        End If

        ' Set even when nothing was copied, so later calls skip the copy.
        Me.IsResolved = True
    End Sub

    Public Overrides Sub Read()
        Dim gradientIddata As String

        ' Each attribute name is decoded at run time; a missing attribute falls back to a decoded
        ' default.
        gradientIddata = Me.Reader.GetAttribute(TextDecoder.Decode("YwB4AA=="))
        If gradientIddata IsNot Nothing Then
            Me.LeftAnchor = Dimension.Parse(gradientIddata)
        Else
            Me.LeftAnchor = New Dimension(TextDecoder.Decode("MAAuADUA"))
        End If

        gradientIddata = Me.Reader.GetAttribute(TextDecoder.Decode("YwB5AA=="))
        If gradientIddata IsNot Nothing Then
            Me.TopAnchor = Dimension.Parse(gradientIddata)
        Else
            Me.TopAnchor = New Dimension(TextDecoder.Decode("MAAuADUA"))
        End If

        gradientIddata = Me.Reader.GetAttribute(TextDecoder.Decode("ZgB4AA=="))
        If gradientIddata IsNot Nothing Then
            Me.RightAnchor = Dimension.Parse(gradientIddata)
        Else
            ' Without its own attribute, RightAnchor shares the LeftAnchor instance, and
            ' BottomAnchor below shares TopAnchor.
            Me.RightAnchor = Me.LeftAnchor
        End If

        gradientIddata = Me.Reader.GetAttribute(TextDecoder.Decode("ZgB5AA=="))
        If gradientIddata IsNot Nothing Then
            Me.BottomAnchor = Dimension.Parse(gradientIddata)
        Else
            Me.BottomAnchor = Me.TopAnchor
        End If

        gradientIddata = Me.Reader.GetAttribute(TextDecoder.Decode("cgA="))
        If gradientIddata IsNot Nothing Then
            Me.SizeFactor = Dimension.Parse(gradientIddata)
        Else
            Me.SizeFactor = New Dimension(TextDecoder.Decode("MAAuADUA"))
        End If

        ' The base Read runs only after this node's attributes are parsed.
        MyBase.Read()
    End Sub

    Public Function GetLeft() As Double
        Return Me.Left
    End Function

    Public Function GetTop() As Double
        Return Me.Top
    End Function

    Public Function GetWidth() As Double
        Return Me.Width
    End Function

    Public Function GetHeight() As Double
        Return Me.Height
    End Function

    Public Function GetScale() As Double
        Return Me.Scale
    End Function

End Class
End Namespace
