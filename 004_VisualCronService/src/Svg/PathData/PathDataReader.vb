' Reads path data from the element's attributes when constructed, then on each Render walks that
' text in SVG path syntax and turns moves, lines, cubic and quadratic curves and elliptical arcs
' into MoveTo, LineTo, BezierTo and CloseFigure calls on a DrawTarget. ParseSegments dispatches on
' each character, and ReadNumber moves the shared Position cursor through the text. The command
' handlers share the current point, the subpath start and the last-control offset, and later
' commands depend on all three. Quadratics and arcs become cubic Béziers, and every emitted point
' also goes to a PathLineSink whose bounds become _bounds. Render must create that sink before
' ParseSegments runs.
Imports System.Globalization
Imports Ltr0PObP8l8vYOHwbna
Imports OK4iPmmrOdAaVETglue
Imports RjGUDlIMjouXR0pu5pd
Imports Z3KZC16l2rCgvHq7d3i

Namespace Svg.PathData
    Friend Class PathDataReader
        Inherits Global.Graphics.Shapes.StyledShape

        ' Methods
        Public Sub New(ByVal parent As Object)
            MyBase.New(parent)
            _name = TextDecoder.Decode("cABhAHQAaAA=")
            ' Read runs inside the constructor, so _pathData is already filled from the attributes
            ' before any Render; if no matching attribute exists it stays Nothing and
            ' ParseSegments returns without drawing.
            Read()
        End Sub

        Public Sub AppendArc(ByVal rx As Double, ByVal ry As Double, ByVal angle As Double, ByVal largeArc As Double, ByVal sweep As Double, ByVal endX As Double, ByVal endY As Double, ByVal startX As Double, ByVal startY As Double)
            ' The signs of the radii are dropped, so a negative rx or ry draws the same arc as its
            ' positive value.
            rx = Math.Abs(rx)
            ry = Math.Abs(ry)
            ' Identical endpoints draw nothing; a zero radius draws a straight line.
            If startX = endX AndAlso startY = endY Then
                Return
            End If
            If rx = 0.0 OrElse ry = 0.0 Then
                Output.LineTo(endX, endY)
                _sink.AddPoint(endX, endY)
                Return
            End If
            ' Angle is converted from degrees to radians, then the half-chord is rotated by minus
            ' that angle, so x1, y1 is the start point measured from the chord midpoint in the
            ' ellipse's unrotated frame.
            Dim sinAngle As Double = Math.Sin(angle * 0.0174532925199433)
            Dim cosAngle As Double = Math.Cos(angle * 0.0174532925199433)
            Dim halfDx As Double = (startX - endX) / 2.0
            Dim halfDy As Double = (startY - endY) / 2.0
            Dim x1 As Double = cosAngle * halfDx + sinAngle * halfDy
            Dim y1 As Double = -sinAngle * halfDx + cosAngle * halfDy
            Dim rxSquared As Double = rx * rx
            Dim rySquared As Double = ry * ry
            Dim x1Squared As Double = x1 * x1
            Dim y1Squared As Double = y1 * y1
            ' A scale above 1 means the radii are too small to reach both endpoints; multiplying
            ' both by its square root makes it exactly 1. Example: rx = ry = 1, start (0,0), end
            ' (4,0), angle 0 gives x1 = -2, scale = 4, so both radii become 2.
            Dim scale As Double = x1Squared / rxSquared + y1Squared / rySquared
            If scale > 1.0 Then
                rx = rx * Math.Sqrt(scale)
                ry = ry * Math.Sqrt(scale)
            End If
            ' This matrix rotates by minus the angle and divides by the radii, mapping user space
            ' to a space where the ellipse is a unit circle; AppendArcSegment applies the inverse.
            Dim a00 As Double = cosAngle / rx
            Dim a01 As Double = sinAngle / rx
            Dim a10 As Double = -sinAngle / ry
            Dim a11 As Double = cosAngle / ry
            Dim p0x As Double = a00 * startX + a01 * startY
            Dim p0y As Double = a10 * startX + a11 * startY
            Dim p1x As Double = a00 * endX + a01 * endY
            Dim p1y As Double = a10 * endX + a11 * endY
            ' For a unit circle, the centre sits on the chord's perpendicular bisector at factor
            ' times the chord length, with factor = sqrt(1/d² − 1/4); clamping at zero absorbs
            ' rounding when the endpoints are a full diameter apart.
            Dim distanceSquared As Double = (p1x - p0x) * (p1x - p0x) + (p1y - p0y) * (p1y - p0y)
            Dim factorSquared As Double = 1.0 / distanceSquared - 0.25
            If factorSquared < 0.0 Then
                factorSquared = 0.0
            End If
            Dim factor As Double = Math.Sqrt(factorSquared)
            ' Of the two possible centres, equal sweep and large-arc flags pick the one on the
            ' other side of the chord.
            If sweep = largeArc Then
                factor = -factor
            End If
            ' Continuing the example: the mapped points are (0,0) and (2,0), so d² = 4, factor = 0
            ' and the centre is the midpoint (1,0).
            Dim centerX As Double = 0.5 * (p0x + p1x) - factor * (p1y - p0y)
            Dim centerY As Double = 0.5 * (p0y + p1y) + factor * (p1x - p0x)
            Dim theta0 As Double = Math.Atan2(p0y - centerY, p0x - centerX)
            Dim thetaArc As Double = Math.Atan2(p1y - centerY, p1x - centerX) - theta0
            ' The sweep angle is forced positive when sweep is nonzero and negative when it is
            ' zero, adding or subtracting a full turn as needed.
            If thetaArc < 0.0 AndAlso sweep <> 0.0 Then
                thetaArc += 6.28318530717959
            ElseIf thetaArc > 0.0 AndAlso sweep = 0.0 Then
                thetaArc -= 6.28318530717959
            End If
            ' The arc is split into equal pieces no wider than the divisor; for example, thetaArc
            ' = 3.14159 gives 1.9987, which rounds up to 2 segments.
            Dim segments As Integer = CInt(Math.Ceiling(Math.Abs(thetaArc / 1.5717963267949)))
            ' Each segment starts where the previous one ended, so the pieces join without gaps
            ' and the last one ends at theta0 + thetaArc.
            For i As Integer = 0 To segments - 1
                AppendArcSegment(centerX, centerY, theta0 + i * thetaArc / segments, theta0 + (i + 1) * thetaArc / segments, rx, ry, angle)
            Next
        End Sub

        ''' <summary>
        ''' The flags are read as plain numbers and compared numerically in AppendArc. The start
        ''' point is captured before the current point moves, and the end offset is added to it.
        ''' </summary>
        Private Sub ArcRelative()
            Dim rx As Double = ReadNumber()
            Dim ry As Double = ReadNumber()
            Dim angle As Double = ReadNumber()
            Dim largeArc As Double = ReadNumber()
            Dim sweep As Double = ReadNumber()
            Dim fromX As Double = _currentX
            Dim fromY As Double = _currentY
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            AppendArc(rx, ry, angle, largeArc, sweep, _currentX, _currentY, fromX, fromY)
        End Sub

        Private Sub ArcAbsolute()
            Dim rx As Double = ReadNumber()
            Dim ry As Double = ReadNumber()
            Dim angle As Double = ReadNumber()
            Dim largeArc As Double = ReadNumber()
            Dim sweep As Double = ReadNumber()
            Dim fromX As Double = _currentX
            Dim fromY As Double = _currentY
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            AppendArc(rx, ry, angle, largeArc, sweep, _currentX, _currentY, fromX, fromY)
        End Sub

        ''' <summary>
        ''' RestoreStart returns the current point to the subpath start, so later relative commands
        ''' measure from it. The increment skips the Z letter itself, because ClosePath reads no
        ''' numbers.
        ''' </summary>
        Private Sub ClosePath()
            RestoreStart()
            Position = Position + 1
            Output.CloseFigure()
        End Sub

        ''' <summary>
        ''' Every offset is taken from the point where the command began, because _currentX and
        ''' _currentY change only after both control points are read.
        ''' </summary>
        Private Sub CurveRelative()
            Dim x1 As Double = _currentX + ReadNumber()
            Dim y1 As Double = _currentY + ReadNumber()
            Dim x2 As Double = _currentX + ReadNumber()
            Dim y2 As Double = _currentY + ReadNumber()
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            ' The offset from the second control point to the end is kept so a following S command
            ' can mirror that control point.
            _controlDeltaX = _currentX - x2
            _controlDeltaY = _currentY - y2
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        Private Sub CurveAbsolute()
            Dim x1 As Double = ReadNumber()
            Dim y1 As Double = ReadNumber()
            Dim x2 As Double = ReadNumber()
            Dim y2 As Double = ReadNumber()
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            _controlDeltaX = _currentX - x2
            _controlDeltaY = _currentY - y2
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        ''' <summary>
        ''' Only X changes; the line stays at the current Y.
        ''' </summary>
        Private Sub HorizontalRelative()
            _currentX = _currentX + ReadNumber()
            Output.LineTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
        End Sub

        Private Sub HorizontalAbsolute()
            _currentX = ReadNumber()
            Output.LineTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
        End Sub

        Private Sub LineRelative()
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            Output.LineTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
        End Sub

        Private Sub LineAbsolute()
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            Output.LineTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
        End Sub

        ''' <summary>
        ''' A move adds a point to the sink like any drawn point, and RecordStart keeps it as the
        ''' subpath start only if no start is pending.
        ''' </summary>
        Private Sub MoveRelative()
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            Output.MoveTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            RecordStart()
        End Sub

        Private Sub MoveAbsolute()
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            Output.MoveTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            RecordStart()
        End Sub

        ''' <summary>
        ''' All state is reset here, so each Render parses the same text from the beginning with the
        ''' current point at the origin.
        ''' </summary>
        Protected Sub ParseSegments(ByVal path As DrawTarget)
            If _pathData Is Nothing Then
                Return
            End If
            Output = path
            Dim previous As Char = " "c
            Position = 0
            _currentX = 0.0
            _currentY = 0.0
            _startX = 0.0
            _startY = 0.0
            _startPending = True
            _lastCommand = Nothing
            _controlDeltaX = 0.0
            _controlDeltaY = 0.0
            ' Each pass either consumes one separator or runs a handler whose ReadNumber calls
            ' advance Position; the handler's first ReadNumber also skips the command letter,
            ' since letters are not number starts.
            Do While Position < _pathData.Length
                Dim command As Char = _pathData(Position)
                ' previous lags one character behind, so when a command letter is reached
                ' _lastCommand still holds the letter before it; the smooth handlers rely on this
                ' to check what came just before.
                If Char.IsLetter(previous) Then
                    _lastCommand = previous
                End If
                If Char.IsLetter(command) Then
                    previous = command
                End If
                ' A number where a letter is expected repeats the last command. For example, in "L
                ' 1 2 3 4" the pair 3 4 runs L again.
                If Char.IsDigit(command) OrElse command = "-"c OrElse command = "."c Then
                    If _lastCommand <> " "c Then
                        command = _lastCommand
                        ' Extra pairs after a move are implicit lines.
                        If command = "M"c Then
                            command = "L"c
                        ElseIf command = "m"c Then
                            command = "l"c
                        End If
                    End If
                End If
                Select Case command
                    Case "A"c
                        ArcAbsolute()
                    Case "C"c
                        CurveAbsolute()
                    Case "H"c
                        HorizontalAbsolute()
                    ' Separators are skipped one character at a time.
                    Case ","c
                        Position = Position + 1
                    Case ControlChars.Tab
                        Position = Position + 1
                    Case ControlChars.Lf
                        Position = Position + 1
                    Case ControlChars.Cr
                        Position = Position + 1
                    Case " "c
                        Position = Position + 1
                    Case "L"c
                        LineAbsolute()
                    Case "M"c
                        MoveAbsolute()
                    Case "Q"c
                        QuadAbsolute()
                    Case "S"c
                        SmoothCurveAbsolute()
                    Case "T"c
                        SmoothQuadAbsolute()
                    Case "V"c
                        VerticalAbsolute()
                    Case "Z"c
                        ClosePath()
                    Case "a"c
                        ArcRelative()
                    Case "c"c
                        CurveRelative()
                    Case "l"c
                        LineRelative()
                    Case "m"c
                        MoveRelative()
                    Case "q"c
                        QuadRelative()
                    Case "s"c
                        SmoothCurveRelative()
                    Case "t"c
                        SmoothQuadRelative()
                    Case "v"c
                        VerticalRelative()
                    Case "z"c
                        ClosePath()
                    Case "h"c
                        HorizontalRelative()
                    ' Any other character, such as an unknown letter or a leading plus sign, ends
                    ' parsing with an exception.
                    Case Else
                        Throw New Exception(TextDecoder.Decode("SQBuAHYAYQBsAGkAZAAgAHAAYQB0AGgAIABkAGEAdABhAA=="))
                End Select
            Loop
        End Sub

        ''' <summary>
        ''' Draws one arc piece as a cubic Bézier on the unit circle around the mapped centre, then
        ''' maps it back with the inverse of AppendArc's matrix. It emits no start point and relies
        ''' on the current point already being at the piece's start.
        ''' </summary>
        Protected Sub AppendArcSegment(ByVal centerX As Double, ByVal centerY As Double, ByVal theta0 As Double, ByVal theta1 As Double, ByVal rx As Double, ByVal ry As Double, ByVal angle As Double)
            Dim sinAngle As Double = Math.Sin(angle * 0.0174532925199433)
            Dim cosAngle As Double = Math.Cos(angle * 0.0174532925199433)
            Dim a00 As Double = cosAngle * rx
            Dim a01 As Double = -sinAngle * ry
            Dim a10 As Double = sinAngle * rx
            Dim a11 As Double = cosAngle * ry
            Dim halfArc As Double = 0.5 * (theta1 - theta0)
            ' The handle length equals 4/3 times the tangent of a quarter of the piece's angle;
            ' for a piece near 1.5708 radians it is about 0.5523.
            Dim handle As Double = 2.66666666666667 * Math.Sin(halfArc * 0.5) * Math.Sin(halfArc * 0.5) / Math.Sin(halfArc)
            ' The control points lie along the circle's tangents at each end, one handle length in
            ' from the endpoints.
            Dim x1 As Double = centerX + Math.Cos(theta0) - handle * Math.Sin(theta0)
            Dim y1 As Double = centerY + Math.Sin(theta0) + handle * Math.Cos(theta0)
            Dim x3 As Double = centerX + Math.Cos(theta1)
            Dim y3 As Double = centerY + Math.Sin(theta1)
            Dim x2 As Double = x3 + handle * Math.Sin(theta1)
            Dim y2 As Double = y3 - handle * Math.Cos(theta1)
            ' The rotation and radii map each unit-space point back to user space.
            Dim control1X As Double = a00 * x1 + a01 * y1
            Dim control1Y As Double = a10 * x1 + a11 * y1
            Dim control2X As Double = a00 * x2 + a01 * y2
            Dim control2Y As Double = a10 * x2 + a11 * y2
            Dim endX As Double = a00 * x3 + a01 * y3
            Dim endY As Double = a10 * x3 + a11 * y3
            Output.BezierTo(control1X, control1Y, control2X, control2Y, endX, endY)
            _sink.AddPoint(control1X, control1Y)
            _sink.AddPoint(control2X, control2Y)
            _sink.AddPoint(endX, endY)
        End Sub

        ''' <summary>
        ''' The quadratic is raised to a cubic with control points two thirds of the way from each
        ''' end toward the quadratic control. Example: from 0, control 3, end 6 gives cubic controls
        ''' 2 and 4.
        ''' </summary>
        Private Sub QuadRelative()
            Dim fromX As Double = _currentX
            Dim fromY As Double = _currentY
            Dim controlX As Double = _currentX + ReadNumber()
            Dim controlY As Double = _currentY + ReadNumber()
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            ' The offset from the quadratic control, not from a cubic control, is what a following
            ' T mirrors.
            _controlDeltaX = _currentX - controlX
            _controlDeltaY = _currentY - controlY
            Dim x1 As Double = fromX - 2.0 * (fromX - controlX) / 3.0
            Dim y1 As Double = fromY - 2.0 * (fromY - controlY) / 3.0
            Dim x2 As Double = _currentX - 2.0 * (_currentX - controlX) / 3.0
            Dim y2 As Double = _currentY - 2.0 * (_currentY - controlY) / 3.0
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        Private Sub QuadAbsolute()
            Dim fromX As Double = _currentX
            Dim fromY As Double = _currentY
            Dim controlX As Double = ReadNumber()
            Dim controlY As Double = ReadNumber()
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            _controlDeltaX = _currentX - controlX
            _controlDeltaY = _currentY - controlY
            Dim x1 As Double = fromX - 2.0 * (fromX - controlX) / 3.0
            Dim y1 As Double = fromY - 2.0 * (fromY - controlY) / 3.0
            Dim x2 As Double = _currentX - 2.0 * (_currentX - controlX) / 3.0
            Dim y2 As Double = _currentY - 2.0 * (_currentY - controlY) / 3.0
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        ''' <summary>
        ''' Walks every attribute, keeps the path text from one and parses a Dimension from another,
        ''' then returns the reader from the attributes to the element.
        ''' </summary>
        Public Overrides Sub Read()
            MyBase.Read()
            If Not _reader.HasAttributes Then
                Return
            End If
            Dim value As String = ""
            Do While _reader.MoveToNextAttribute()
                value = _reader.Value
                Dim attributeName As String = _reader.Name
                If attributeName = TextDecoder.Decode("ZAA=") Then
                    _pathData = value
                ElseIf attributeName = TextDecoder.Decode("cABhAHQAaABMAGUAbgBnAHQAaAA=") Then
                    _pathLength = Dimension.Parse(value)
                End If
            Loop
            _reader.MoveToElement()
        End Sub

        ''' <summary>
        ''' Skips every character that cannot start a number, then extends endPos over digits, at
        ''' most one decimal point, exponent letters and a sign that follows an exponent letter.
        ''' </summary>
        Private Function ReadNumber() As Double
            Do While Position < _pathData.Length
                If Char.IsDigit(_pathData(Position)) OrElse _pathData(Position) = "-"c OrElse _pathData(Position) = "."c Then
                    Exit Do
                End If
                Position = Position + 1
            Loop
            ' endPos starts one past Position because the first character is already known to
            ' start a number.
            Dim endPos As Integer = Position + 1
            Do While endPos < _pathData.Length
                ' A sign directly after e or E belongs to the exponent, as in 1e-5, rather than
                ' starting the next number.
                If endPos > 0 AndAlso (_pathData(endPos) = "-"c OrElse _pathData(endPos) = "+"c) AndAlso (_pathData(endPos - 1) = "E"c OrElse _pathData(endPos - 1) = "e"c) Then
                    endPos = endPos + 1
                    Continue Do
                End If
                ' A lone minus followed by spaces absorbs the spaces, so "- 5" reads as one
                ' number; the spaces are removed before parsing.
                If Position + 1 = endPos AndAlso _pathData(Position) = "-"c AndAlso _pathData(endPos) = " "c Then
                    Do
                        endPos = endPos + 1
                    Loop While endPos < _pathData.Length AndAlso Char.IsWhiteSpace(_pathData(endPos))
                    If endPos >= _pathData.Length Then
                        Exit Do
                    End If
                End If
                ' A second point ends the number, so "0.5.5" reads as 0.5 and then .5.
                If Char.IsDigit(_pathData(endPos)) OrElse (_pathData(endPos) = "."c AndAlso _pathData.IndexOfAny(New Char() {"."c, "e"c, "E"c}, Position, endPos - Position) < 0) OrElse _pathData(endPos) = "e"c OrElse _pathData(endPos) = "E"c Then
                    endPos = endPos + 1
                Else
                    Exit Do
                End If
            Loop
            ' Reaching the end without finding a number start means a command is missing operands.
            If _pathData.Length = Position AndAlso endPos > Position Then
                Throw New Exception(TextDecoder.Decode("SQBuAHYAYQBsAGkAZAAgAHAAYQB0AGgAIABkAGEAdABhAA=="))
            End If
            Dim text As String = _pathData.Substring(Position, endPos - Position)
            Dim format As NumberFormatInfo = NumberFormatInfo.CurrentInfo
            ' The text is passed through the current culture's decimal separator so Double.Parse
            ' reads it under any locale.
            Dim result As Double = Double.Parse(text.Replace(TextDecoder.Decode("LgA="), format.NumberDecimalSeparator).Replace(TextDecoder.Decode("LAA="), format.NumberDecimalSeparator).Replace(TextDecoder.Decode("IAA="), ""))
            Position = endPos
            Return result
        End Function

        ''' <summary>
        ''' Marking the start as pending lets the next move after a close set a new subpath start.
        ''' </summary>
        Private Sub RestoreStart()
            _startPending = True
            _currentX = _startX
            _currentY = _startY
        End Sub

        ''' <summary>
        ''' Only the first move after construction or a close records the start; later moves in the
        ''' same subpath leave it unchanged.
        ''' </summary>
        Private Sub RecordStart()
            If _startPending Then
                _startX = _currentX
                _startY = _currentY
                _startPending = False
            End If
        End Sub

        Private Sub SmoothCurveRelative()
            Dim x1 As Double
            Dim y1 As Double
            ' The first control point mirrors the previous curve's second control point only when
            ' the command before was a cubic; otherwise it coincides with the current point.
            If _lastCommand = "c"c OrElse _lastCommand = "C"c OrElse _lastCommand = "s"c OrElse _lastCommand = "S"c Then
                x1 = _currentX + _controlDeltaX
                y1 = _currentY + _controlDeltaY
            Else
                x1 = _currentX
                y1 = _currentY
            End If
            Dim x2 As Double = _currentX + ReadNumber()
            Dim y2 As Double = _currentY + ReadNumber()
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            _controlDeltaX = _currentX - x2
            _controlDeltaY = _currentY - y2
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        Private Sub SmoothCurveAbsolute()
            Dim x1 As Double
            Dim y1 As Double
            If _lastCommand = "c"c OrElse _lastCommand = "C"c OrElse _lastCommand = "s"c OrElse _lastCommand = "S"c Then
                x1 = _currentX + _controlDeltaX
                y1 = _currentY + _controlDeltaY
            Else
                x1 = _currentX
                y1 = _currentY
            End If
            Dim x2 As Double = ReadNumber()
            Dim y2 As Double = ReadNumber()
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            _controlDeltaX = _currentX - x2
            _controlDeltaY = _currentY - y2
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        ''' <summary>
        ''' The control is mirrored only after a quadratic or smooth quadratic, and the new offset
        ''' is stored, so a chain of T commands keeps reflecting.
        ''' </summary>
        Private Sub SmoothQuadRelative()
            Dim controlX As Double
            Dim controlY As Double
            If _lastCommand = "q"c OrElse _lastCommand = "Q"c OrElse _lastCommand = "t"c OrElse _lastCommand = "T"c Then
                controlX = _currentX + _controlDeltaX
                controlY = _currentY + _controlDeltaY
            Else
                controlX = _currentX
                controlY = _currentY
            End If
            Dim fromX As Double = _currentX
            Dim fromY As Double = _currentY
            _currentX = _currentX + ReadNumber()
            _currentY = _currentY + ReadNumber()
            _controlDeltaX = _currentX - controlX
            _controlDeltaY = _currentY - controlY
            Dim x1 As Double = fromX - 2.0 * (fromX - controlX) / 3.0
            Dim y1 As Double = fromY - 2.0 * (fromY - controlY) / 3.0
            Dim x2 As Double = _currentX - 2.0 * (_currentX - controlX) / 3.0
            Dim y2 As Double = _currentY - 2.0 * (_currentY - controlY) / 3.0
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        Private Sub SmoothQuadAbsolute()
            Dim controlX As Double
            Dim controlY As Double
            If _lastCommand = "q"c OrElse _lastCommand = "Q"c OrElse _lastCommand = "t"c OrElse _lastCommand = "T"c Then
                controlX = _currentX + _controlDeltaX
                controlY = _currentY + _controlDeltaY
            Else
                controlX = _currentX
                controlY = _currentY
            End If
            Dim fromX As Double = _currentX
            Dim fromY As Double = _currentY
            _currentX = ReadNumber()
            _currentY = ReadNumber()
            _controlDeltaX = _currentX - controlX
            _controlDeltaY = _currentY - controlY
            Dim x1 As Double = fromX - 2.0 * (fromX - controlX) / 3.0
            Dim y1 As Double = fromY - 2.0 * (fromY - controlY) / 3.0
            Dim x2 As Double = _currentX - 2.0 * (_currentX - controlX) / 3.0
            Dim y2 As Double = _currentY - 2.0 * (_currentY - controlY) / 3.0
            Output.BezierTo(x1, y1, x2, y2, _currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
            _sink.AddPoint(x1, y1)
            _sink.AddPoint(x2, y2)
        End Sub

        ''' <summary>
        ''' The sink is created before parsing because every handler adds points to it, and _bounds
        ''' is set from it before the base Render and painting use the shape.
        ''' </summary>
        Public Overrides Sub Render(ByVal target As DrawTarget, ByVal builder As PathBuilder)
            target.Save()
            _sink = New PathLineSink()
            Dim path As DrawTarget = target.CreatePath()
            ParseSegments(path)
            _bounds = _sink.GetBounds()
            Render(target)
            target.AddPath(path)
            ApplyPaint(target)
        End Sub

        Private Sub VerticalRelative()
            _currentY = _currentY + ReadNumber()
            Output.LineTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
        End Sub

        Private Sub VerticalAbsolute()
            _currentY = ReadNumber()
            Output.LineTo(_currentX, _currentY)
            _sink.AddPoint(_currentX, _currentY)
        End Sub

        ' Fields
        Private _currentX As Double
        Private _currentY As Double
        ''' <summary>
        ''' Collects every end and control point emitted during a parse; its bounds include control
        ''' points.
        ''' </summary>
        Protected _sink As PathLineSink
        ''' <summary>
        ''' True until a move records the subpath start; ClosePath sets it again.
        ''' </summary>
        Private _startPending As Boolean = True
        Protected Output As DrawTarget
        Private _pathData As String
        Private _startX As Double = 0.0
        Private _startY As Double = 0.0
        ''' <summary>
        ''' The command letter before the one being handled, used to repeat commands and to decide
        ''' whether smooth curves mirror.
        ''' </summary>
        Private _lastCommand As Char
        Private _pathLength As Dimension
        ''' <summary>
        ''' Character index into _pathData shared by ParseSegments and ReadNumber.
        ''' </summary>
        Protected Position As Integer
        ''' <summary>
        ''' End point minus the last control point, added to the current point to mirror that
        ''' control for S and T.
        ''' </summary>
        Private _controlDeltaX As Double
        Private _controlDeltaY As Double

    End Class
End Namespace
