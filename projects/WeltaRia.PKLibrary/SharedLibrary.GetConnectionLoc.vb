' Finds the corner point where two offset profile segments (lines or arcs) meet, and builds
' surround bands and DO boundaries from offset segment sets. GetConnectionLoc offsets each segment
' with OffsetLine or OffsetRadius and trims the offset pair with Fillet. Fillet uses
' GetConnectionPoint for two lines and GetLineRadiusConnection for a line and an arc;
' GetConnectionLoc then reads the joint off the trimmed ends. When both segments are arcs,
' GetConnectionLoc works out the joint with its own arc-to-arc geometry. GetLineRadiusConnection
' uses GetSweepAngle to measure how far along an arc each candidate intersection lies.
' DrawSurround runs CalcCompLengths twice, once with the DLO offsets and once with width minus
' offset, and fills one closed region per segment between the two results.
Option Strict Off
Option Explicit On

Imports ZALDETIA.Controls.RenderControl.Primes
Imports WeltaRia
Imports ZALDETIA.PlusLibrary

Partial Public Class SharedLibrary
    Inherits WeltaRia.VSAPKLibrary


#Region "Comp Len/Width Logic"

    Partial Public Class CalcComLengthHelpers
        Inherits WeltaRia.VSACommon


#Region "Comp Adjusted Segments, Intersection Point Logic"


        ''' <summary>
        ''' Connection Point of Two Segments thru DoFill logic
        ''' </summary>
        ''' <param name="oCompSeg1">CompSeg1</param>
        ''' <param name="oCompSeg2">CompSeg2</param>
        ''' <param name="CompOffset1">OffsetDistance of Segment1</param>
        ''' <param name="CompOffset2">OffsetDistance of Segment2</param>
        ''' <returns></returns>
        ''' <remarks>Only Rectangular Method uses this function</remarks>
        Public Shared Function GetConnectionLoc(ByVal oCompSeg1 As CompSegment,
                                                ByVal oCompSeg2 As CompSegment,
                                                ByVal CompOffset1 As Single,
                                                ByVal CompOffset2 As Single) As Point

            ' LSeg and RSeg hold the offset versions of the two segments, index 0 for the first
            ' segment and 1 for the second. tISeg holds fresh copies of them that Fillet trims.
            ' RSeg stays untrimmed so that the arc-to-arc branch below can use the offset centres,
            ' radii and angles.
            Dim LSeg(1) As LineSegment,
                RSeg(1) As RadiusSegment,
                tISeg(1) As WeltaRia.ISegment, oConPoint As New Point

            ' Stores a typed view of the generic Seg in LineSeg or RadSeg, so the offset step
            ' below can pass a LineSegment or RadiusSegment directly. A segment type other than
            ' line or radius sets neither.
            If oCompSeg1.Seg.SegmentType = WeltaRia.SegmentTypes.stLine Then

                oCompSeg1.LineSeg = CType(oCompSeg1.Seg, WeltaRia.LineSegment)

            ElseIf oCompSeg1.Seg.SegmentType = WeltaRia.SegmentTypes.stRadius Then

                oCompSeg1.RadSeg = CType(oCompSeg1.Seg, WeltaRia.RadiusSegment)

            End If

            If oCompSeg2.Seg.SegmentType = WeltaRia.SegmentTypes.stLine Then

                oCompSeg2.LineSeg = CType(oCompSeg2.Seg, WeltaRia.LineSegment)

            ElseIf oCompSeg2.Seg.SegmentType = WeltaRia.SegmentTypes.stRadius Then

                oCompSeg2.RadSeg = CType(oCompSeg2.Seg, WeltaRia.RadiusSegment)

            End If

            If oCompSeg1.Seg.SegmentType = WeltaRia.SegmentTypes.stLine Then

                ' The offset is negated before OffsetLine, which shifts along (sin a, -cos a). For
                ' a line drawn left to right (angle 0) with CompOffset1 = 2, the copy therefore
                ' moves to y + 2.
                LSeg(0) = OffsetLine(oCompSeg1.LineSeg, -CompOffset1)
                ' A new segment is built from the offset coordinates, and Fillet may move this
                ' copy's end.
                tISeg(0) = New WeltaRia.LineSegment(LSeg(0).StartX, LSeg(0).StartY, LSeg(0).EndX, LSeg(0).EndY)

            Else

                ' EndAngle acts as the signed sweep here: Fillet builds a reversed arc as
                ' StartAngle + EndAngle with sweep -EndAngle. The sign of the sweep picks the
                ' offset sign. OffsetRadius subtracts its argument, so radius 10 with offset 2
                ' becomes 12 for a positive sweep and 8 for a negative one.
                If oCompSeg1.RadSeg.EndAngle > 0 Then

                    RSeg(0) = OffsetRadius(oCompSeg1.RadSeg, -CompOffset1)

                Else
                    RSeg(0) = OffsetRadius(oCompSeg1.RadSeg, CompOffset1)

                End If
                tISeg(0) = New WeltaRia.RadiusSegment(RSeg(0).Radius, RSeg(0).CenterX, RSeg(0).CenterY, RSeg(0).StartAngle, RSeg(0).EndAngle)

            End If

            ' The same offset rules apply to the second segment, with its results stored in index
            ' 1.
            If oCompSeg2.Seg.SegmentType = WeltaRia.SegmentTypes.stLine Then

                LSeg(1) = OffsetLine(oCompSeg2.LineSeg, -CompOffset2)
                tISeg(1) = New WeltaRia.LineSegment(LSeg(1).StartX, LSeg(1).StartY, LSeg(1).EndX, LSeg(1).EndY)

            Else

                If oCompSeg2.RadSeg.EndAngle > 0 Then

                    RSeg(1) = OffsetRadius(oCompSeg2.RadSeg, -CompOffset2)

                Else

                    RSeg(1) = OffsetRadius(oCompSeg2.RadSeg, CompOffset2)

                End If

                tISeg(1) = New WeltaRia.RadiusSegment(RSeg(1).Radius, RSeg(1).CenterX, RSeg(1).CenterY, RSeg(1).StartAngle, RSeg(1).EndAngle)

            End If

            ' Fillet leaves two arcs untouched. For line-line it moves the first line's end and
            ' the second line's start to their intersection. For a line and an arc it moves the
            ' line's end that meets the circle.
            Fillet(tISeg(0), tISeg(1))

            ' After Fillet the joint is the first segment's end if that segment is a line, or
            ' otherwise the second segment's start. If Fillet found no intersection, for example
            ' with parallel lines, this is just the offset line's unchanged end.
            If tISeg(0).SegmentType = WeltaRia.SegmentTypes.stLine Then

                oConPoint.X = CType(tISeg(0), WeltaRia.LineSegment).EndX
                oConPoint.Y = CType(tISeg(0), WeltaRia.LineSegment).EndY

            ElseIf tISeg(1).SegmentType = WeltaRia.SegmentTypes.stLine Then

                oConPoint.X = CType(tISeg(1), WeltaRia.LineSegment).StartX
                oConPoint.Y = CType(tISeg(1), WeltaRia.LineSegment).StartY

            ElseIf RSeg(0).CenterX = RSeg(1).CenterX And RSeg(0).CenterY = RSeg(1).CenterY Then
                'Both Connectors are concentrioc
                oConPoint.X = RSeg(0).CenterX + RSeg(0).Radius * Math.Cos(RSeg(0).StartAngle)
                ' When the two arcs share a centre exactly, the joint is taken as the first arc's
                ' start point on its offset radius.
                oConPoint.Y = RSeg(0).CenterY + RSeg(0).Radius * Math.Sin(RSeg(0).StartAngle)
            Else
                ' Up to three passes: unshifted, then the first arc's start angle raised by 2π,
                ' then the second's. This lets an angle-wrap mismatch between the two arcs still
                ' match. The shifted angles feed only the comparisons; the point formulas use the
                ' original angles.
                Dim SAngle1, SAngle2 As Double, oCount As Integer = 0
                Do While oCount <= 2

                    SAngle1 = RSeg(0).StartAngle
                    If oCount = 1 Then SAngle1 = SAngle1 + (2 * Math.PI)

                    SAngle2 = RSeg(1).StartAngle
                    If oCount = 2 Then SAngle2 = SAngle2 + (2 * Math.PI)


                    ' The first arc's end angle (start + sweep) agrees with the second arc's start
                    ' within 2^-5 rad (0.03125). The joint is then the first arc's end point.
                    If (SAngle1 + RSeg(0).EndAngle + 2 ^ -5 > SAngle2) And (SAngle1 + RSeg(0).EndAngle - 2 ^ -5 < SAngle2) Then
                        oConPoint.X = RSeg(0).CenterX + RSeg(0).Radius * Math.Cos(RSeg(0).StartAngle + RSeg(0).EndAngle)
                        oConPoint.Y = RSeg(0).CenterY + RSeg(0).Radius * Math.Sin(RSeg(0).StartAngle + RSeg(0).EndAngle)
                    ElseIf (SAngle2 + RSeg(1).EndAngle + 2 ^ -5 > SAngle1) And (SAngle2 + RSeg(1).EndAngle - 2 ^ -5 < SAngle1) Then
                        ' The second arc ends where the first starts, so the joint is the first
                        ' arc's start point.
                        oConPoint.X = RSeg(0).CenterX + RSeg(0).Radius * Math.Cos(RSeg(0).StartAngle)
                        oConPoint.Y = RSeg(0).CenterY + RSeg(0).Radius * Math.Sin(RSeg(0).StartAngle)
                    Else
                        ' Neither pair of arc ends matches, so the joint falls back to where the
                        ' two offset circles intersect.
                        Dim CenterDistance As Double = Math.Sqrt(((RSeg(0).CenterX - RSeg(1).CenterX) ^ 2) + ((RSeg(0).CenterY - RSeg(1).CenterY) ^ 2))

                        ' The circles lie apart. Only a gap of at most 2^-5 counts as touching; a
                        ' larger gap assigns nothing on this pass.
                        If CenterDistance > RSeg(0).Radius + RSeg(1).Radius Then
                            If CenterDistance <= (RSeg(0).Radius + RSeg(1).Radius + 2 ^ -5) Then
                                ' For external tangency the touching point lies on the line of
                                ' centres, at the first radius from the first centre.
                                Dim ConAngle As Double = DrawingHelpers.GetAngle(RSeg(0).CenterX, RSeg(0).CenterY, RSeg(1).CenterX, RSeg(1).CenterY)

                                oConPoint.X = RSeg(0).CenterX + RSeg(0).Radius * Math.Cos(ConAngle)
                                oConPoint.Y = RSeg(0).CenterY + RSeg(0).Radius * Math.Sin(ConAngle)
                            End If

                        ElseIf CenterDistance >= Math.Abs(RSeg(0).Radius - RSeg(1).Radius) Then

                            ' x is the distance from the first centre, along the line of centres,
                            ' to the chord joining the two intersections. Example: centres (0,0)
                            ' and (6,0), both radii 5, give x = (25 - 25 + 36) / 12 = 3.
                            Dim x As Double = ((RSeg(0).Radius ^ 2) - (RSeg(1).Radius ^ 2) + (CenterDistance ^ 2)) / (2 * CenterDistance)
                            Dim Dir As Point = New Point()

                            ' Dir is the chord midpoint; in the example it is (3,0).
                            Dir.X = CSng(RSeg(0).CenterX + x * (RSeg(1).CenterX - RSeg(0).CenterX) / CenterDistance)
                            Dir.Y = CSng(RSeg(0).CenterY + x * (RSeg(1).CenterY - RSeg(0).CenterY) / CenterDistance)

                            ' om is half the chord length: sqrt(25 - 9) = 4 in the example.
                            Dim om As Double = Math.Sqrt((RSeg(0).Radius ^ 2) - (x ^ 2))

                            Dim usol As Point = New Point()
                            Dim dsol As Point = New Point()

                            ' The two intersections lie om either side of Dir, perpendicular to
                            ' the line of centres: (3,-4) and (3,4) in the example.
                            usol.X = CSng(Dir.X + om * (RSeg(1).CenterY - RSeg(0).CenterY) / CenterDistance)
                            usol.Y = CSng(Dir.Y - om * (RSeg(1).CenterX - RSeg(0).CenterX) / CenterDistance)

                            dsol.X = CSng(Dir.X - om * (RSeg(1).CenterY - RSeg(0).CenterY) / CenterDistance)
                            dsol.Y = CSng(Dir.Y + om * (RSeg(1).CenterX - RSeg(0).CenterX) / CenterDistance)

                            Dim CurrentPoint As Point = New Point()

                            ' The intersection nearer the first arc's start point is kept.
                            CurrentPoint.X = CSng(RSeg(0).CenterX + RSeg(0).Radius * Math.Cos(RSeg(0).StartAngle))
                            CurrentPoint.Y = CSng(RSeg(0).CenterY + RSeg(0).Radius * Math.Sin(RSeg(0).StartAngle))

                            Dim uDist As Double = Math.Sqrt(((usol.X - CurrentPoint.X) ^ 2) + ((usol.Y - CurrentPoint.Y) ^ 2))
                            Dim dDist As Double = Math.Sqrt(((dsol.X - CurrentPoint.X) ^ 2) + ((dsol.Y - CurrentPoint.Y) ^ 2))

                            If uDist < dDist Then
                                oConPoint.X = usol.X
                                oConPoint.Y = usol.Y
                            Else
                                oConPoint.X = dsol.X
                                oConPoint.Y = dsol.Y
                            End If
                        End If
                    End If
                    ' A point counts as found only when both coordinates are positive. oConPoint
                    ' is not reset between passes, so after three failed passes it keeps whatever
                    ' was last assigned, or (0,0) if nothing was.
                    If oConPoint.X > 0 And oConPoint.Y > 0 Then Exit Do
                    oCount += 1
                Loop
            End If

            Return oConPoint

        End Function

        ''' <summary>
        ''' Fillet support function
        ''' </summary>
        ''' <param name="ISeg1"></param>
        ''' <param name="ISeg2"></param>
        ''' <returns></returns>
        ''' <remarks>ISeg1, Iseg2 are output.</remarks>
        Public Shared Function Fillet(ByRef ISeg1 As WeltaRia.ISegment, ByRef ISeg2 As WeltaRia.ISegment) As Boolean

            Dim IntersectionRadius(1) As WeltaRia.RadiusSegment, ix As Double, iy As Double

            ' Only line-line and mixed line/arc pairs are handled. Two arcs, or a Nothing
            ' argument, pass through with no change.
            If Not ISeg1 Is Nothing And Not ISeg2 Is Nothing Then

                If ISeg1.SegmentType = WeltaRia.SegmentTypes.stLine And ISeg2.SegmentType = WeltaRia.SegmentTypes.stLine Then

                    Dim LSeg As WeltaRia.LineSegment = CType(ISeg1, WeltaRia.LineSegment)
                    Dim LSeg1 As WeltaRia.LineSegment = CType(ISeg2, WeltaRia.LineSegment)

                    ' Intersects the two infinite lines. The first line's end and the second
                    ' line's start both move to the intersection. If the lines are parallel or
                    ' both vertical, they are left as they were.
                    If GetConnectionPoint(LSeg, LSeg1, ix, iy) Then
                        LSeg.EndX = CSng(ix)
                        LSeg.EndY = CSng(iy)
                        LSeg1.StartX = CSng(ix)
                        LSeg1.StartY = CSng(iy)
                    End If

                ElseIf (ISeg1.SegmentType = WeltaRia.SegmentTypes.stLine And ISeg2.SegmentType = WeltaRia.SegmentTypes.stRadius) Or
                       (ISeg1.SegmentType = WeltaRia.SegmentTypes.stRadius And ISeg2.SegmentType = WeltaRia.SegmentTypes.stLine) Then

                    Dim RSeg, RSeg1 As WeltaRia.RadiusSegment, LSeg, LSeg1 As WeltaRia.LineSegment

                    If ISeg1.SegmentType = WeltaRia.SegmentTypes.stLine Then

                        LSeg = CType(ISeg1, WeltaRia.LineSegment)
                        RSeg = CType(ISeg2, WeltaRia.RadiusSegment)
                        ' The line's end is moved onto the circle. With InDirectionOfLine False,
                        ' the chosen intersection is the one nearer the arc's end point.
                        GetLineRadiusConnection(LSeg, RSeg, False)

                    Else

                        ' For an arc followed by a line, both are reversed so that the
                        ' line-then-arc routine applies. The line runs end to start, and the arc
                        ' starts at its old end with the sweep negated.
                        LSeg1 = CType(ISeg2, WeltaRia.LineSegment)
                        LSeg = New WeltaRia.LineSegment(LSeg1.EndX, LSeg1.EndY, LSeg1.StartX, LSeg1.StartY)
                        RSeg1 = CType(ISeg1, WeltaRia.RadiusSegment)
                        RSeg = New WeltaRia.RadiusSegment(RSeg1.Radius, RSeg1.CenterX, RSeg1.CenterY, RSeg1.StartAngle + RSeg1.EndAngle, -RSeg1.EndAngle)

                        GetLineRadiusConnection(LSeg, RSeg, False)

                        ' Reverses the trimmed copy back, so the intersection becomes the line's
                        ' start. Assigning it to the ByRef ISeg2 hands it back to the caller. The
                        ' arc in ISeg1 is not modified.
                        LSeg1.StartX = LSeg.EndX
                        LSeg1.StartY = LSeg.EndY
                        LSeg1.EndX = LSeg.StartX
                        LSeg1.EndY = LSeg.StartY
                        ISeg2 = LSeg1

                    End If

                End If

            End If

        End Function

        ''' <summary>
        ''' ComLengtHelper support function
        ''' </summary>
        ''' <param name="oLine"></param>
        ''' <param name="oDist"></param>
        ''' <returns></returns>
        ''' <remarks>Use for Rectangular Method</remarks>
        Public Shared Function OffsetLine(ByVal oLine As LineSegment, ByVal oDist As Single) As LineSegment

            Dim adjLSeg As New LineSegment
            ' The line's direction angle is fed straight to Math.Sin and Math.Cos. Both endpoints
            ' shift by the same vector, so the length and direction are kept.
            Dim Angle As Double = DrawingHelpers.GetAngle(oLine)

            ' (sin a, -cos a) is the direction rotated -90°. A positive oDist moves a
            ' left-to-right line down, and a negative oDist moves it up.
            adjLSeg.StartX = CSng(oLine.StartX + oDist * Math.Sin(Angle))
            adjLSeg.StartY = CSng(oLine.StartY - oDist * Math.Cos(Angle))
            adjLSeg.EndX = CSng(oLine.EndX + oDist * Math.Sin(Angle))
            adjLSeg.EndY = CSng(oLine.EndY - oDist * Math.Cos(Angle))

            Return adjLSeg

        End Function

        ''' <summary>
        ''' Offset Rad Direction taken into account and then radius paramiter will be accordingly changed.
        ''' </summary>
        Public Shared Function OffsetRadius(ByVal oRadius As RadiusSegment, ByVal Dist As Single) As RadiusSegment

            Dim adjRSeg As New RadiusSegment
            adjRSeg.CenterX = oRadius.CenterX
            adjRSeg.CenterY = oRadius.CenterY
            adjRSeg.EndAngle = oRadius.EndAngle
            ' Only the radius changes; the centre and both angles are copied. A Dist equal to or
            ' above Radius gives a zero or negative radius, which is passed on as it is.
            adjRSeg.Radius = oRadius.Radius - Dist
            adjRSeg.StartAngle = oRadius.StartAngle

            Return adjRSeg

        End Function

        ''' <summary>
        ''' Intersection Point of Two Line. 
        ''' Actually the line extended... as the intersection point doesn't on either of the segments...
        ''' </summary>
        ''' <param name="Line1"></param>
        ''' <param name="Line2"></param>
        ''' <param name="XCoord"></param>
        ''' <param name="YCoord"></param>
        ''' <returns></returns>
        ''' <remarks>Used in Fillet Func. and Offset Method</remarks>
        Public Shared Function GetConnectionPoint(ByVal Line1 As WeltaRia.LineSegment,
                                                  ByVal Line2 As WeltaRia.LineSegment,
                                                  ByRef XCoord As Double,
                                                  ByRef YCoord As Double) As Boolean

            Dim Intercept1, Intercept2, Slope1, Slope2, LineAngle As Double, LineFound As Boolean

            ' Exactly-vertical lines are found by exact X equality, because their slope would
            ' divide by zero.
            If Line1.StartX = Line1.EndX Or Line2.StartX = Line2.EndX Then

                ' Two vertical lines never meet, so LineFound stays False. If only one is
                ' vertical, X is that line's X, and Y comes from the other line through its start
                ' point using tan of its angle.
                If Line1.StartX <> Line1.EndX Or Line2.StartX <> Line2.EndX Then

                    Dim VertLine, NonVertLine As LineSegment
                    If Line1.StartX = Line1.EndX Then
                        VertLine = Line1
                        NonVertLine = Line2
                    Else
                        VertLine = Line2
                        NonVertLine = Line1
                    End If

                    LineAngle = DrawingHelpers.GetAngle(NonVertLine)
                    LineFound = True
                    XCoord = VertLine.StartX
                    YCoord = NonVertLine.StartY + (XCoord - NonVertLine.StartX) * Math.Tan(LineAngle)

                End If

            Else

                ' Slopes use exact comparison, so nearly parallel lines give a very distant
                ' intersection rather than a failure.
                Slope1 = (Line1.EndY - Line1.StartY) / (Line1.EndX - Line1.StartX)
                Slope2 = (Line2.EndY - Line2.StartY) / (Line2.EndX - Line2.StartX)

                If Slope1 <> Slope2 Then
                    'Slope1 = Slope2 then they are parallel

                    Intercept1 = (Line1.EndY - Line1.StartY) / (Line1.EndX - Line1.StartX) * (-Line1.StartX) + Line1.StartY
                    ' Intercept is b = y1 - m·x1. Example: (0,0)-(2,2) gives m = 1, b = 0, and
                    ' (0,4)-(4,0) gives m = -1, b = 4.
                    Intercept2 = (Line2.EndY - Line2.StartY) / (Line2.EndX - Line2.StartX) * (-Line2.StartX) + Line2.StartY

                    If Line1.EndX = Line1.StartX Then
                        XCoord = Line1.StartX
                    ElseIf Line2.EndX = Line2.StartX Then
                        XCoord = Line2.StartX
                    Else
                        ' X = (b2 - b1) / (m1 - m2); for the example, (4 - 0) / (1 + 1) = 2, and
                        ' then Y = 1·2 + 0 = 2.
                        XCoord = (Intercept2 - Intercept1) / (Slope1 - Slope2)
                    End If

                    If Line1.EndX = Line1.StartX Then
                        YCoord = Slope2 * XCoord + Intercept2
                    Else
                        YCoord = Slope1 * XCoord + Intercept1
                    End If

                    LineFound = True

                End If

            End If

            ' When no intersection was found, the function returns the Boolean default, False, and
            ' leaves XCoord and YCoord untouched.
            If LineFound Then GetConnectionPoint = True

        End Function

        ''' <summary>
        ''' For Fillet to Compute at the End-Point...
        ''' </summary>
        ''' <param name="LineSeg"></param>
        ''' <param name="RadiusSeg"></param>
        ''' <returns></returns>
        ''' <remarks>Used in Fillet Func. , Called UsingDoFillMehtod logic</remarks>
        Public Shared Function GetLineRadiusConnection(ByRef LineSeg As LineSegment, ByRef RadiusSeg As RadiusSegment, Optional ByVal InDirectionOfLine As Boolean = True) As LineSegment
            Dim deltaX, deltaY, DistanceBetweenPoints, Determinant As Double, iPoint, Sign As Integer
            ' The line is moved into coordinates centred on the arc, so the circle sits at the
            ' origin for the line-circle formula below.
            Dim X1 As Single = LineSeg.StartX - RadiusSeg.CenterX,
                Y1 As Single = LineSeg.StartY - RadiusSeg.CenterY,
                X2 As Single = LineSeg.EndX - RadiusSeg.CenterX,
                Y2 As Single = LineSeg.EndY - RadiusSeg.CenterY

            deltaX = X2 - X1
            deltaY = Y2 - Y1
            DistanceBetweenPoints = Math.Sqrt(deltaX ^ 2 + deltaY ^ 2)
            ' Determinant D = x1·y2 - x2·y1 of the translated endpoints. The discriminant below,
            ' r²·dr² - D², is negative when there is no crossing, zero for tangency and positive
            ' for two crossings.
            Determinant = X1 * Y2 - X2 * Y1

            Dim r As Single = RadiusSeg.Radius
            ' Sign is 1 when deltaY is zero, so a horizontal line still separates its two roots
            ' through deltaX.
            If deltaY < 0 Then
                Sign = -1
            Else
                Sign = 1
            End If

            Dim ILPoint(2) As WeltaRia.Point
            ILPoint(1) = New WeltaRia.Point()
            ILPoint(2) = New WeltaRia.Point()

            ' Example: circle r = 5 and the line (-10,3)-(10,3) give dx = 20, dy = 0, D = -60 and
            ' eq = 25·400 - 3600 = 6400. The roots are x = ±20·80/400 = ±4 and y = 60·20/400 = 3.
            Dim eq As Double = (r ^ 2) * (DistanceBetweenPoints ^ 2) - Determinant ^ 2
            ' A discriminant just below zero (above -0.5) is treated as tangency, so a near-miss
            ' from rounding still snaps the line onto the circle. Lower values change nothing.
            If eq < 0 And eq > -0.5 Then eq = 0

            If eq >= 0 Then

                If eq = 0 Then

                    ' With eq = 0 both square-root terms vanish, and the line's end is set to the
                    ' single touching point, translated back by the centre.
                    ILPoint(1).X = CSng((Determinant * deltaY + Sign * deltaX * Math.Sqrt(eq)) / DistanceBetweenPoints ^ 2)
                    ILPoint(1).Y = CSng((-Determinant * deltaX + Math.Abs(deltaY) * Math.Sqrt(eq)) / DistanceBetweenPoints ^ 2)

                    LineSeg.EndX = ILPoint(1).X + RadiusSeg.CenterX
                    LineSeg.EndY = ILPoint(1).Y + RadiusSeg.CenterY

                Else

                    ' These are the two crossings relative to the centre; each is added back to
                    ' the centre before use.
                    ILPoint(1).X = CSng((Determinant * deltaY + Sign * deltaX * Math.Sqrt(r ^ 2 * DistanceBetweenPoints ^ 2 - Determinant ^ 2)) / DistanceBetweenPoints ^ 2)
                    ILPoint(2).X = CSng((Determinant * deltaY - Sign * deltaX * Math.Sqrt(r ^ 2 * DistanceBetweenPoints ^ 2 - Determinant ^ 2)) / DistanceBetweenPoints ^ 2)

                    ILPoint(1).Y = CSng((-Determinant * deltaX + Math.Abs(deltaY) * Math.Sqrt(r ^ 2 * DistanceBetweenPoints ^ 2 - Determinant ^ 2)) / DistanceBetweenPoints ^ 2)
                    ILPoint(2).Y = CSng((-Determinant * deltaX - Math.Abs(deltaY) * Math.Sqrt(r ^ 2 * DistanceBetweenPoints ^ 2 - Determinant ^ 2)) / DistanceBetweenPoints ^ 2)

                    Dim nSweep As Double = DrawingHelpers.GetAngle(LineSeg)

                    Dim PointAngle(2), ArcSweep As Double

                    Dim InDir(2) As Boolean, Nsweep2 As Double
                    InDir(1) = True : InDir(2) = True

                    Nsweep2 = DrawingHelpers.GetAngle(LineSeg)

                    For iPoint = 1 To 2
                        PointAngle(iPoint) = DrawingHelpers.GetAngle(LineSeg.StartX, LineSeg.StartY, RadiusSeg.CenterX + ILPoint(iPoint).X, RadiusSeg.CenterY + ILPoint(iPoint).Y)
                        If Math.Abs(Nsweep2 - PointAngle(iPoint)) < (Math.PI / 180) Then
                            'It is going in Same Direction of the Line
                        Else
                            InDir(iPoint) = False
                        End If
                    Next

                    Dim cPoint(1) As Point
                    Dim Point1Distance As Double = DrawingHelpers.GetAngle(0, 0, ILPoint(1).X, ILPoint(1).Y)
                    Point1Distance = GetSweepAngle(RadiusSeg.EndAngle, RadiusSeg.StartAngle, Point1Distance)
                    Dim Point2Distance As Double = DrawingHelpers.GetAngle(0, 0, ILPoint(2).X, ILPoint(2).Y)
                    Point2Distance = GetSweepAngle(RadiusSeg.EndAngle, RadiusSeg.StartAngle, Point2Distance)

                    If RadiusSeg.EndAngle > 0 Then

                        If Point1Distance > Point2Distance Then

                            InDir(1) = False

                        Else

                            InDir(2) = False

                        End If

                    Else

                        If Point2Distance > Point1Distance Then

                            InDir(1) = False

                        Else

                            InDir(2) = False

                        End If

                    End If

                    ' With InDirectionOfLine False, the candidates are ranked by distance from the
                    ' arc's end point (start + sweep), which is also centre-relative. If those
                    ' distances differ by less than 1 unit, the ranking uses distance from the
                    ' line's start instead.
                    If Not InDirectionOfLine Then

                        Dim BAX As Double = RadiusSeg.Radius * Math.Cos(RadiusSeg.StartAngle + RadiusSeg.EndAngle)
                        Dim BAY As Double = RadiusSeg.Radius * Math.Sin(RadiusSeg.StartAngle + RadiusSeg.EndAngle)
                        Point1Distance = Math.Sqrt((BAX - ILPoint(1).X) ^ 2 + (BAY - ILPoint(1).Y) ^ 2)
                        Point2Distance = Math.Sqrt((BAX - ILPoint(2).X) ^ 2 + (BAY - ILPoint(2).Y) ^ 2)

                        If Math.Abs(Point1Distance - Point2Distance) < 1 Then

                            Point1Distance = Math.Sqrt((RadiusSeg.CenterX + ILPoint(1).X - LineSeg.StartX) ^ 2 + (RadiusSeg.CenterY + ILPoint(1).Y - LineSeg.StartY) ^ 2)
                            Point2Distance = Math.Sqrt((RadiusSeg.CenterX + ILPoint(2).X - LineSeg.StartX) ^ 2 + (RadiusSeg.CenterY + ILPoint(2).Y - LineSeg.StartY) ^ 2)

                        End If

                    Else

                        ' With InDirectionOfLine True, each candidate is ranked by how far it lies
                        ' along the arc from the arc's start, in the arc's sweep direction.
                        Point1Distance = DrawingHelpers.GetAngle(0, 0, ILPoint(1).X, ILPoint(1).Y)
                        Point1Distance = GetSweepAngle(RadiusSeg.EndAngle, RadiusSeg.StartAngle, Point1Distance)
                        Point2Distance = DrawingHelpers.GetAngle(0, 0, ILPoint(2).X, ILPoint(2).Y)
                        Point2Distance = GetSweepAngle(RadiusSeg.EndAngle, RadiusSeg.StartAngle, Point2Distance)

                    End If

                    ' The smaller measure wins, and a tie goes to point 1. The chosen point
                    ' becomes the line's end in world coordinates.
                    If Point1Distance > Point2Distance Then
                        LineSeg.EndX = ILPoint(2).X + RadiusSeg.CenterX
                        LineSeg.EndY = ILPoint(2).Y + RadiusSeg.CenterY
                    Else
                        LineSeg.EndX = ILPoint(1).X + RadiusSeg.CenterX
                        LineSeg.EndY = ILPoint(1).Y + RadiusSeg.CenterY
                    End If

                End If

            End If

        End Function


        ''' <summary>
        ''' Adjusted the sweep angle to enter/exit the radius to the pre-defined radius
        ''' </summary>
        ''' <param name="OrigSweep"></param>
        ''' <param name="StartAngle"></param>
        ''' <param name="EndAngle"></param>
        ''' <returns></returns>
        ''' <remarks>GetLineRadiusConnection used this to get the accurate distance in +ve Pos...</remarks>
        Public Shared Function GetSweepAngle(ByVal OrigSweep As Double,
                                             ByVal StartAngle As Double,
                                             ByVal EndAngle As Double) As Double

            Dim NewSweep As Double

            ' Here the arguments are the arc's sweep, the arc's start angle and a point's angle. A
            ' positive sweep lowers the start by 2π until it is no greater than the point angle.
            ' Example: start 3π/2 (4.712) and point 0.5 give start -1.571 and a result of 2.071.
            If OrigSweep > 0 Then
                ' The start angle is only moved down. A start more than 2π below the point angle
                ' is left alone, and the result then exceeds 2π.
                Do While StartAngle > EndAngle
                    StartAngle -= 2 * Math.PI
                Loop
                NewSweep = EndAngle - StartAngle
            Else
                ' A negative sweep lowers the point angle until it is no greater than the start,
                ' giving a result in (-2π, 0].
                Do While StartAngle < EndAngle
                    EndAngle -= 2 * Math.PI
                Loop
                NewSweep = EndAngle - StartAngle
            End If

            ' Coincident angles are treated as a full turn, +2π, for either sweep sign.
            If NewSweep = 0 Then NewSweep = 2 * Math.PI
            Return NewSweep

        End Function

        ''' <summary>
        ''' Create the Surround and DO boundries of glass
        ''' </summary>
        ''' <param name="oSegs">Cut Segments</param>
        ''' <param name="oLayer"></param>
        ''' <param name="oFill"></param>
        ''' <param name="SurroundSillOffsetfromDLO"></param>
        ''' <param name="SurroundSideOffsetfromDLO"></param>
        ''' <param name="SurroundHeadOffsetfromDLO"></param>
        ''' <param name="SurroundSillWidth"></param>
        ''' <param name="SurroundSideWidth"></param>
        ''' <param name="SurroundHeadWidth"></param>
        ''' <param name="oGlass">Glass Object</param>
        ''' <remarks></remarks>
        Public Shared Sub DrawSurround(oSegs() As CompSegment, ByRef oLayer As LayerContainer, ByRef oFill As PrimeFill,
                                       SurroundSillOffsetfromDLO As Single, SurroundSideOffsetfromDLO As Single, SurroundHeadOffsetfromDLO As Single,
                                       SurroundSillWidth As Single, SurroundSideWidth As Single, SurroundHeadWidth As Single,
                                       Optional ByVal oGlass As WeltaRia.Glass = Nothing)

            Dim z As Integer

            Dim Values As CompSettings
            ' Negated DLO offsets give the segments on which the DO boundary is built.
            With Values
                .HeadO = -SurroundHeadOffsetfromDLO
                .LeftSideO = -SurroundSideOffsetfromDLO
                .RightSideO = -SurroundSideOffsetfromDLO
                .SillO = -SurroundSillOffsetfromDLO
            End With

            Dim tempSegs() As CompSegment,
                tempSR As CompSegment() = Nothing

            tempSegs = CalcCompLengths(oSegs, Values)

            Dim tempSL() As CompSegment

            'Keep a copy of the DLO offset segments
            For z = 0 To UBound(tempSegs)
                ReDim Preserve tempSR(z)
                tempSR(z).EndPoint = New Point()
                tempSR(z).StartPoint = New Point()
                tempSR(z).JoineryEndAngle = tempSegs(z).JoineryEndAngle
                tempSR(z).EndPoint.X = tempSegs(z).EndPoint.X
                tempSR(z).EndPoint.Y = tempSegs(z).EndPoint.Y
                tempSR(z).ISRadius = tempSegs(z).ISRadius
                tempSR(z).Orientation = tempSegs(z).Orientation
                tempSR(z).OSRadius = tempSegs(z).OSRadius
                tempSR(z).JoineryStartAngle = tempSegs(z).JoineryStartAngle
                tempSR(z).StartPoint.X = tempSegs(z).StartPoint.X
                tempSR(z).StartPoint.Y = tempSegs(z).StartPoint.Y
                tempSR(z).RadiusEndAngle = tempSegs(z).RadiusEndAngle
                tempSR(z).RadiusStartAngle = tempSegs(z).RadiusStartAngle
                tempSR(z).RadiusSweepAngle = tempSegs(z).RadiusSweepAngle
                tempSR(z).LineSeg = tempSegs(z).LineSeg
                tempSR(z).RadSeg = tempSegs(z).RadSeg
            Next

            ' Overall width and height are taken only from element 0.
            tempSR(0).OAWidth = tempSegs(0).OAWidth
            tempSR(0).OAHeight = tempSegs(0).OAHeight

            'if UBound(oSegs) = UBound(tempSegs) then means no shapes have been drawn
            If UBound(oSegs) = UBound(tempSegs) Then

                ' Width minus offset places the second set on the far side of the surround band.
                ' Both branches set the same values and differ only in whether oSegs is replaced.
                With Values
                    .HeadO = SurroundHeadWidth - SurroundHeadOffsetfromDLO
                    .LeftSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
                    .RightSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
                    .SillO = SurroundSillWidth - SurroundSillOffsetfromDLO
                End With

            Else

                With Values
                    .HeadO = SurroundHeadWidth - SurroundHeadOffsetfromDLO
                    .LeftSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
                    .RightSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
                    .SillO = SurroundSillWidth - SurroundSillOffsetfromDLO
                End With
                ' Replacing the ByVal array only changes which segments feed the second
                ' CalcCompLengths call; the caller's array variable is not affected.
                oSegs = tempSegs

            End If

            ' tempSL is indexed with tempSR's bounds below, so this result must have at least as
            ' many elements.
            tempSL = CalcCompLengths(oSegs, Values)

            If Not oGlass Is Nothing Then '~~> Set the DO start point, width and height

                ' The DO origin, width and height come from the first DLO-offset segment.
                oGlass.DOStartX = tempSR(0).StartPoint.X
                oGlass.DOStartY = tempSR(0).StartPoint.Y
                oGlass.DOWidth = tempSR(0).OAWidth
                oGlass.DOHeight = tempSR(0).OAHeight

            End If

            For z = 0 To UBound(tempSR)
                Dim oDrawPath As New DrawRegion(oFill)

                ' A positive outside radius marks an arc segment. The band is then closed as: arc
                ' along the outer set from its start, a line across at the ends, the inner arc
                ' traced back from its end with the sweep negated, and a line back across at the
                ' starts.
                If tempSR(z).OSRadius > 0.0 Then
                    tempSL(z).RadSeg.Radius = tempSL(z).OSRadius
                    tempSR(z).RadSeg.Radius = tempSR(z).OSRadius

                    Dim Value1 As Double = tempSL(z).RadiusEndAngle
                    Dim Value2 As Double = tempSL(z).RadiusStartAngle
                    Dim Value3 As Double = tempSL(z).RadiusSweepAngle

                    oDrawPath.AddArc(tempSL(z).RadSeg.CenterX, tempSL(z).RadSeg.CenterY, tempSL(z).OSRadius, CSng(Value2), CSng(Value3))
                    oDrawPath.AddLine(tempSL(z).EndPoint.X, tempSL(z).EndPoint.Y, tempSR(z).EndPoint.X, tempSR(z).EndPoint.Y)

                    Value1 = tempSR(z).RadiusEndAngle
                    Value2 = tempSR(z).RadiusStartAngle
                    Value3 = tempSR(z).RadiusSweepAngle

                    oDrawPath.AddArc(tempSR(z).RadSeg.CenterX, tempSR(z).RadSeg.CenterY, tempSR(z).OSRadius, CSng(Value1), CSng(-Value3))
                    oDrawPath.AddLine(tempSR(z).StartPoint.X, tempSR(z).StartPoint.Y, tempSL(z).StartPoint.X, tempSL(z).StartPoint.Y)
                    ' Value2 and Value3 now hold tempSR's start angle and sweep, so the DO arc
                    ' follows the DLO-offset edge.
                    If Not oGlass Is Nothing Then oGlass.DOSegments.AddRadiusSegment(tempSR(z).RadSeg.Radius, tempSR(z).RadSeg.CenterX, tempSR(z).RadSeg.CenterY, CSng(Value2), CSng(Value3))

                Else

                    ' A straight segment becomes a four-line closed region between the two offset
                    ' copies. Only the DLO-offset edge is added to DOSegments.
                    oDrawPath.AddLine(tempSL(z).StartPoint.X, tempSL(z).StartPoint.Y, tempSL(z).EndPoint.X, tempSL(z).EndPoint.Y)
                    oDrawPath.AddLine(tempSL(z).EndPoint.X, tempSL(z).EndPoint.Y, tempSR(z).EndPoint.X, tempSR(z).EndPoint.Y)
                    oDrawPath.AddLine(tempSR(z).EndPoint.X, tempSR(z).EndPoint.Y, tempSR(z).StartPoint.X, tempSR(z).StartPoint.Y)
                    oDrawPath.AddLine(tempSR(z).StartPoint.X, tempSR(z).StartPoint.Y, tempSL(z).StartPoint.X, tempSL(z).StartPoint.Y)
                    If Not oGlass Is Nothing Then oGlass.DOSegments.AddLineSegment(tempSR(z).StartPoint.X, tempSR(z).StartPoint.Y, tempSR(z).EndPoint.X, tempSR(z).EndPoint.Y)

                End If

                oLayer.AddPrime(oDrawPath)

            Next

        End Sub

        ''' <summary>
        ''' Draw Surround with SegmentCollection Object
        ''' </summary>
        ''' <param name="oGlass">Glass Object</param>
        ''' <param name="SurroundSillOffset">Sill Offset</param>
        ''' <param name="SurroundSideOffset">Side Offset</param>
        ''' <param name="SurroundHeadOffset">Head Offset</param>
        ''' <param name="SurroundSillWidth">Sill Width</param>
        ''' <param name="SurroundSideWidth">Side Width</param>
        ''' <param name="SurroundHeadWidth">Head Width</param>
        ''' <param name="ISSurround"></param>
        ''' <returns></returns>
        ''' <remarks>Surround Segments accessed via glass.GrillBars</remarks>
        Public Shared Function DrawSurround(ByVal oGlass As WeltaRia.Glass,
                                                       ByVal SurroundSillOffset As Single,
                                                       ByVal SurroundSideOffset As Single,
                                                       ByVal SurroundHeadOffset As Single,
                                                       ByVal SurroundSillWidth As Single,
                                                       ByVal SurroundSideWidth As Single,
                                                       ByVal SurroundHeadWidth As Single,
                                                       Optional ByRef ISSurround As WeltaRia.SegmentList = Nothing) As WeltaRia.GrilleBarList

            ' Forwards the glass's DO segments and shape, with all six measures and ISSurround, to
            ' the overload taking that parameter list, and returns whatever that call returns.
            Return DrawSurround(oGlass.DOSegments, oGlass.GlassShape, SurroundSillOffset, SurroundSideOffset, SurroundHeadOffset, SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, ISSurround)

        End Function

#End Region

    End Class


#End Region

End Class
