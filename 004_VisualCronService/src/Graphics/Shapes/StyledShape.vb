' Reads styling attributes for a drawable element and pushes them onto a DrawTarget. Read runs the
' base reader and then LoadAttributes, which fills the protected fields from resolved attributes
' and leaves Nothing or the -1 sentinel where an attribute is absent. Render applies the element
' transform, then sends paints, fill rule, caps, joins, width, dashes and opacities to the target.
' ApplyPaint picks one of four paint operations from which paints exist and then ends the path.
' Both methods read only what LoadAttributes set, so a shape that was never read has no paints and
' its path is discarded.
Imports System.Drawing.Drawing2D

Namespace Graphics.Shapes
    MustInherit Class StyledShape
        Inherits DocumentReaders.ReaderElement

        Protected StrokePaint As Offset
        ''' <summary>
        ''' The opacity fields use -1 to mean unset, and Render forwards them only when they are
        ''' zero or above.
        ''' </summary>
        Private primaryOpacity As Double = -1

        Protected FillValue As String

        Protected FillPaint As Offset

        Protected DashArray() As Dimension

        ''' <summary>
        ''' Defaults to a zero offset so that SetDash always receives an offset, even when only the
        ''' dash array attribute is present.
        ''' </summary>
        Protected DashOffset As New Dimension(0)

        Protected LineCap As String
        Protected LineJoin As String

        ''' <summary>
        ''' -1 means unset, and LoadAttributes also maps any parsed value below 1 to -1.
        ''' </summary>
        Protected StrokeWidth As Double = -1

        Private secondaryOpacity As Double = -1

        Protected FillRule As Dimension

        Sub New(parent As Object)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' The four branches are mutually exclusive on whether each paint exists, so exactly one
        ''' paint or discard call runs per invocation.
        ''' </summary>
        Public Sub ApplyPaint(e As DrawTarget)
            Dim hasFill As Boolean = Me.FillPaint IsNot Nothing
            Dim hasStroke As Boolean = Me.StrokePaint IsNot Nothing

            If hasFill AndAlso hasStroke Then
                ' FillValue selects the even-odd variant and is consulted only when StrokePaint
                ' exists; a fill-only shape ignores it.
                If Me.FillValue = TextDecoder.Decode("ZQB2AGUAbgBvAGQAZAA=") Then
                    e.PaintBothEvenOdd()
                Else
                    e.PaintBoth()
                End If
            End If

            If hasFill AndAlso Not hasStroke Then
                e.PaintFillOnly()
            End If

            If Not hasFill AndAlso hasStroke Then
                If Me.FillValue = TextDecoder.Decode("ZQB2AGUAbgBvAGQAZAA=") Then
                    e.PaintStrokeOnlyEvenOdd()
                Else
                    e.PaintStrokeOnly()
                End If
            End If

            If Not hasFill AndAlso Not hasStroke Then
                e.DiscardPath()
            End If

            ' EndPath runs in every case, including after DiscardPath.
            e.EndPath()
        End Sub

        Public Sub LoadAttributes()
            Dim value As String = Me.ResolveAttribute(TextDecoder.Decode("ZgBpAGwAbAA="))
            ' The paint stays Nothing when the attribute is absent or equals this comparison
            ' string, and ApplyPaint then treats that paint as missing.
            If value IsNot Nothing AndAlso value <> TextDecoder.Decode("bgBvAG4AZQA=") Then
                Me.StrokePaint = New Offset(Me, value, TextDecoder.Decode("ZgBpAGwAbAA="))
            End If

            value = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUA"))
            If value IsNot Nothing AndAlso value <> TextDecoder.Decode("bgBvAG4AZQA=") Then
                Me.FillPaint = New Offset(Me, value, TextDecoder.Decode("cwB0AHIAbwBrAGUA"))
            End If

            value = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQB3AGkAZAB0AGgA"))
            If value IsNot Nothing Then
                Me.FillRule = Dimension.Parse(value)
            End If

            Me.FillValue = Me.ResolveAttribute(TextDecoder.Decode("ZgBpAGwAbAAtAHIAdQBsAGUA"))
            Me.LineCap = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQBsAGkAbgBlAGMAYQBwAA=="))
            Me.LineJoin = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQBsAGkAbgBlAGoAbwBpAG4A"))

            value = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQBtAGkAdABlAHIAbABpAG0AaQB0AA=="))
            If value IsNot Nothing Then
                Me.StrokeWidth = ValueParser.ParseNumber(value)
                ' For example, a parsed 0.5 becomes -1, so Render's greater-than-zero check skips
                ' SetStrokeWidth and the target keeps its current width.
                If Me.StrokeWidth < 1 Then
                    Me.StrokeWidth = -1
                End If
            End If

            value = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQBkAGEAcwBoAGEAcgByAGEAeQA="))
            ' When the value is absent or matches the comparison string, DashArray stays Nothing
            ' and Render skips SetDash entirely.
            If value IsNot Nothing AndAlso value <> TextDecoder.Decode("bgBvAG4AZQA=") Then
                Me.DashArray = ValueParser.ParseDimensionList(value)
            End If

            value = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQBkAGEAcwBoAG8AZgBmAHMAZQB0AA=="))
            If value IsNot Nothing Then
                Me.DashOffset = Dimension.Parse(value)
            End If

            value = Me.ResolveAttribute(TextDecoder.Decode("ZgBpAGwAbAAtAG8AcABhAGMAaQB0AHkA"))
            If value IsNot Nothing Then
                Me.primaryOpacity = ValueParser.ParseOpacity(value)
            End If

            value = Me.ResolveAttribute(TextDecoder.Decode("cwB0AHIAbwBrAGUALQBvAHAAYQBjAGkAdAB5AA=="))
            If value IsNot Nothing Then
                Me.secondaryOpacity = ValueParser.ParseOpacity(value)
            End If
        End Sub

        Public Overrides Sub Read()
            ' The base Read runs first, and only then are this element's attributes resolved into
            ' fields.
            MyBase.Read()

            Me.LoadAttributes()
        End Sub

        Public Sub Render(e As DrawTarget)
            ' The transform is applied before any paint server is prepared, so the target already
            ' carries it when paints are set.
            If Me.TransformMatrix IsNot Nothing Then
                e.ApplyTransform(Me.TransformMatrix)
            End If

            If Me.StrokePaint IsNot Nothing Then
                If Me.StrokePaint.IsReference() Then
                    ' A referenced paint server is prepared with the full matrix and element
                    ' bounds before it is handed to the target; the False here and True for
                    ' FillPaint tell the target which slot it fills.
                    Me.StrokePaint.GetReference().Prepare(GetFullMatrix(), Me.ElementBounds)
                    e.SetPaintServer(Me.StrokePaint.GetReference(), False)
                ElseIf Me.StrokePaint.HasAdapter() Then
                    Dim color As Offset = Me.StrokePaint.GetAdapter().Resolve()
                    ' The adapter's opacity overwrites the field, replacing any value parsed in
                    ' LoadAttributes, and it is the value forwarded at the end of this method and
                    ' on later calls.
                    Me.primaryOpacity = Me.StrokePaint.GetAdapter().GetOpacity()
                    e.SetPrimaryColor(color.GetRed(), color.GetGreen(), color.GetBlue())
                Else
                    e.SetPrimaryColor(Me.StrokePaint.GetRed(), Me.StrokePaint.GetGreen(), Me.StrokePaint.GetBlue())
                End If
            End If

            If Me.FillPaint IsNot Nothing Then
                If Me.FillPaint.IsReference() Then
                    Me.FillPaint.GetReference().Prepare(GetFullMatrix(), Me.ElementBounds)
                    e.SetPaintServer(Me.FillPaint.GetReference(), True)
                ElseIf Me.FillPaint.HasAdapter() Then
                    Dim color As Offset = Me.FillPaint.GetAdapter().Resolve()
                    Me.secondaryOpacity = Me.FillPaint.GetAdapter().GetOpacity()
                    e.SetSecondaryColor(color.GetRed(), color.GetGreen(), color.GetBlue())
                Else
                    e.SetSecondaryColor(Me.FillPaint.GetRed(), Me.FillPaint.GetGreen(), Me.FillPaint.GetBlue())
                End If
            End If

            If Me.FillRule IsNot Nothing Then
                e.SetFillRule(Me.FillRule.GetValue())
            End If

            If Me.LineCap IsNot Nothing Then
                e.SetLineCap(Me.LineCap)
            End If
            If Me.LineJoin IsNot Nothing Then
                e.SetLineJoin(Me.LineJoin)
            End If

            If Me.StrokeWidth > 0 Then
                e.SetStrokeWidth(Me.StrokeWidth)
            End If

            If Me.DashArray IsNot Nothing Then
                e.SetDash(Me.DashArray, Me.DashOffset)
            End If

            ' A value still at -1 means no opacity attribute and no adapter, so the target's
            ' current opacity is left unchanged.
            If Me.primaryOpacity >= 0 Then
                e.SetPrimaryOpacity(Me.primaryOpacity)
            End If
            If Me.secondaryOpacity >= 0 Then
                e.SetSecondaryOpacity(Me.secondaryOpacity)
            End If
        End Sub

    End Class
End Namespace
