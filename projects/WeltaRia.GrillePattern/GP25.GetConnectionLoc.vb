' Computes where two neighbouring outline segments, each a straight line or a circular arc, meet
' once both have been shifted sideways by given offsets, and trims a closed chain of such segments
' so that each line and its neighbouring arc end at their shared point. GetConnectionLoc offsets
' the pair with OffsetLine and OffsetRadius and lets Fillet pull their ends together through
' GetConnectionPoint or GetLineRadiusConnection. It then reads the meeting point off the moved
' line, or solves arc-to-arc meetings itself. TrimSegments walks the chain pairwise and gets
' line-circle crossings from GetLineRadiusConnectionPoints. It keeps the crossing that
' IsPointOnLine and IsPointOnArc accept, then cuts both segments back with TrimLineSegment and
' TrimRadiusSegment. Line-circle crossings are solved relative to the circle's center and
' translated back, and small fixed tolerances absorb rounding throughout.
Imports System.Math


Partial Public Class GP25
    Inherits clsGrillePattern

#Region "Private Methods"
    ''' <summary>
    ''' Returns the point where the two segments meet after each is shifted by its own offset. The
    ''' caller's segment geometry is not moved; only the LineSeg or RadSeg field is filled in. Lines
    ''' and line-arc pairs are resolved by Fillet, arc-arc pairs by the angle and circle tests
    ''' below. When no meeting point is found, the Point keeps the values New Point gave it.
    ''' </summary>
    Private Function GetConnectionLoc(ByRef oCompSeg1 As CompSegment, ByRef oCompSeg2 As CompSegment, ByVal CompOffset1 As Single, ByVal CompOffset2 As Single) As Point

        Dim Seg(1) As LineSegment
        Dim RadSegs(1) As RadiusSegment
        Dim ISeg(1) As ISegment 'IsegType

        Dim conloc As Point = New Point

        'If comp seg isn't set as a line/rad seg, set it's line/rad seg
        If (oCompSeg1.Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
            ' Both CompSegments are passed ByRef, so filling in LineSeg or RadSeg here is seen by
            ' the caller; any type other than a line is later read through RadSeg.
            oCompSeg1.LineSeg = oCompSeg1.Seg
        ElseIf (oCompSeg1.Seg.SegmentType = SegmentTypes.kRadiusSegmentType) Then
            oCompSeg1.RadSeg = oCompSeg1.Seg
        End If
        If (oCompSeg2.Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
            oCompSeg2.LineSeg = oCompSeg2.Seg
        ElseIf (oCompSeg2.Seg.SegmentType = SegmentTypes.kRadiusSegmentType) Then
            oCompSeg2.RadSeg = oCompSeg2.Seg
        End If

        'Create offset seg
        If (oCompSeg1.Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
            ' The offset is negated for lines: with OffsetLine, a line whose angle is 0 and a
            ' CompOffset1 of 0.5 moves from y to y + 0.5.
            Seg(0) = OffsetLine(oCompSeg1.LineSeg, CompOffset1 * -1)
            ISeg(0) = New LineSegment(Seg(0).StartX, Seg(0).StartY, Seg(0).EndX, Seg(0).EndY)
        Else
            ' The sign follows the arc's sweep. Because OffsetRadius subtracts its distance, a
            ' radius of 10 with offset 0.5 becomes 10.5 when EndAngle is positive and 9.5 when it
            ' is zero or negative.
            If (oCompSeg1.RadSeg.EndAngle > 0) Then
                RadSegs(0) = OffsetRadius(oCompSeg1.RadSeg, CompOffset1 * -1)
            Else
                RadSegs(0) = OffsetRadius(oCompSeg1.RadSeg, CompOffset1)
            End If
            ' ISeg holds new segments built from the offset results, and Fillet works on these,
            ' while RadSegs keeps the offset arcs that the arc-arc code below reads.
            ISeg(0) = New RadiusSegment(RadSegs(0).Radius, RadSegs(0).CenterX, RadSegs(0).CenterY, RadSegs(0).StartAngle, RadSegs(0).EndAngle)
        End If
        If (oCompSeg2.Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
            Seg(1) = OffsetLine(oCompSeg2.LineSeg, CompOffset2 * -1)
            ISeg(1) = New LineSegment(Seg(1).StartX, Seg(1).StartY, Seg(1).EndX, Seg(1).EndY)
        Else
            If (oCompSeg2.RadSeg.EndAngle > 0) Then
                RadSegs(1) = OffsetRadius(oCompSeg2.RadSeg, CompOffset2 * -1)
            Else
                RadSegs(1) = OffsetRadius(oCompSeg2.RadSeg, CompOffset2)
            End If
            ISeg(1) = New RadiusSegment(RadSegs(1).Radius, RadSegs(1).CenterX, RadSegs(1).CenterY, RadSegs(1).StartAngle, RadSegs(1).EndAngle)
        End If

        'Find equation for a line connecting the two lines
        Fillet(ISeg(0), ISeg(1))

        ' After Fillet, a line that came first has its end at the meeting point whenever one was
        ' found, so that end is the answer.
        If (ISeg(0).SegmentType = SegmentTypes.kLineSegmentType) Then
            Dim oSeg As LineSegment = ISeg(0)
            conloc.X = oSeg.EndX
            conloc.Y = oSeg.EndY
        ElseIf (ISeg(1).SegmentType = SegmentTypes.kLineSegmentType) Then
            Dim oSeg As LineSegment = ISeg(1)
            conloc.X = oSeg.StartX
            conloc.Y = oSeg.StartY
        Else
            ' The point is taken at arc 0's start angle on its offset radius, using cosine for x
            ' and sine for y, as every angle-to-point step in this file does.
            If (RadSegs(0).CenterX = RadSegs(1).CenterX) And (RadSegs(0).CenterY = RadSegs(1).CenterY) Then 'If radius centers are equal, a connection point is only possible with the radius' endpoints, and not on other points
                conloc.X = RadSegs(0).CenterX + RadSegs(0).Radius * Math.Cos(RadSegs(0).StartAngle)
                conloc.Y = RadSegs(0).CenterY + RadSegs(0).Radius * Math.Sin(RadSegs(0).StartAngle)
            Else
                Dim StartAngle, EndAngle As Double
                ' Three tries compare the arcs' end angles: first as they are, then with arc 0's
                ' start one turn higher, then with arc 1's start one turn higher, so ends that
                ' meet across the 0/2π seam still match.
                For n As Integer = 0 To 2
                    StartAngle = RadSegs(0).StartAngle : If n = 1 Then StartAngle += (2 * Math.PI)
                    EndAngle = RadSegs(1).StartAngle : If n = 2 Then EndAngle += (2 * Math.PI)
                    ' Arc 0's end angle, StartAngle plus its sweep EndAngle, must lie within 1/32
                    ' radian of arc 1's start, and the point is then placed at arc 0's end. For
                    ' example, start 0.5 with sweep 1.0 matches an arc 1 start anywhere in
                    ' (1.46875, 1.53125).
                    If ((StartAngle + RadSegs(0).EndAngle + (1.0R / 32) > EndAngle) And (StartAngle + RadSegs(0).EndAngle - (1.0R / 32) < EndAngle)) Then 'Radius0 starting point and radius1 ending point connect
                        conloc.X = RadSegs(0).CenterX + RadSegs(0).Radius * Math.Cos(RadSegs(0).StartAngle + RadSegs(0).EndAngle)
                        conloc.Y = RadSegs(0).CenterY + RadSegs(0).Radius * Math.Sin(RadSegs(0).StartAngle + RadSegs(0).EndAngle)
                    ElseIf ((EndAngle + RadSegs(1).EndAngle + (1.0R / 32) > StartAngle) And (EndAngle + RadSegs(1).EndAngle - (1.0R / 32) < StartAngle)) Then 'Radius1 starting point and radius0 ending point connect
                        conloc.X = RadSegs(0).CenterX + RadSegs(0).Radius * Math.Cos(RadSegs(0).StartAngle)
                        conloc.Y = RadSegs(0).CenterY + RadSegs(0).Radius * Math.Sin(RadSegs(0).StartAngle)
                    Else

                        'Find where two circles intersect
                        Dim d As Double = Sqrt((RadSegs(0).CenterX - RadSegs(1).CenterX) ^ 2 + (RadSegs(0).CenterY - RadSegs(1).CenterY) ^ 2)
                        ' Centers farther apart than the radius sum by at most 1/32 are treated as
                        ' touching. Any larger gap leaves conloc unchanged in this pass.
                        If (d > (RadSegs(0).Radius + RadSegs(1).Radius)) Then 'Circles are seperate, there is no connection (besides tangent line, which shouldn't be a problem)
                            If (d <= (RadSegs(0).Radius + RadSegs(1).Radius + (1.0R / 32))) Then 'Make a give on precision
                                ' The touching point lies on arc 0's circle in the direction
                                ' GetAngle gives from center 0 to center 1.
                                Dim TangentLineAngle As Double = GetAngle(RadSegs(0).CenterX, RadSegs(0).CenterY, RadSegs(1).CenterX, RadSegs(1).CenterY)
                                conloc.X = RadSegs(0).CenterX + RadSegs(0).Radius * Math.Cos(TangentLineAngle)
                                conloc.Y = RadSegs(0).CenterY + RadSegs(0).Radius * Math.Sin(TangentLineAngle)
                            End If
                        ElseIf (d < Math.Abs(RadSegs(0).Radius - RadSegs(1).Radius)) Then 'Circles are concentric and there is no connection
                        Else
                            ' A is the distance from center 0, along the center line, to the chord
                            ' joining the two crossings, and H is half that chord. With centers
                            ' (0,0) and (8,0), both radii 5 and d = 8: A = 64/16 = 4, the foot
                            ' point is (4,0), H = 3, giving crossings (4,-3) and (4,3).
                            Dim A As Double = (RadSegs(0).Radius ^ 2 - RadSegs(1).Radius ^ 2 + d ^ 2) / (2 * d)
                            Dim oIntersectingPoint As Point = New Point
                            oIntersectingPoint.X = RadSegs(0).CenterX + (A * (RadSegs(1).CenterX - RadSegs(0).CenterX)) / d
                            oIntersectingPoint.Y = RadSegs(0).CenterY + (A * (RadSegs(1).CenterY - RadSegs(0).CenterY)) / d

                            Dim H As Double = Math.Sqrt((RadSegs(0).Radius ^ 2) - (A ^ 2))
                            Dim ICLoc1 As Point = New Point
                            Dim ICLoc2 As Point = New Point
                            ' The two crossings sit H to either side of the foot point, along the
                            ' perpendicular (dy, -dx)/d to the center line and its opposite.
                            ICLoc1.X = oIntersectingPoint.X + (H * (RadSegs(1).CenterY - RadSegs(0).CenterY) / d)
                            ICLoc1.Y = oIntersectingPoint.Y - (H * (RadSegs(1).CenterX - RadSegs(0).CenterX) / d)
                            ICLoc2.X = oIntersectingPoint.X - (H * (RadSegs(1).CenterY - RadSegs(0).CenterY) / d)
                            ICLoc2.Y = oIntersectingPoint.Y + (H * (RadSegs(1).CenterX - RadSegs(0).CenterX) / d)

                            'FindPoint closest to start point. Choose this one
                            Dim oStartPoint As Point = New Point
                            ' Of the two crossings, the one nearer arc 0's start point wins; on
                            ' equal distances ICLoc2 is chosen.
                            oStartPoint.X = RadSegs(0).CenterX + RadSegs(0).Radius * Math.Cos(RadSegs(0).StartAngle)
                            oStartPoint.Y = RadSegs(0).CenterY + RadSegs(0).Radius * Math.Sin(RadSegs(0).StartAngle)
                            Dim DistanceToICLoc1 As Double = Math.Sqrt((ICLoc1.X - oStartPoint.X) ^ 2 + (ICLoc1.Y - oStartPoint.Y) ^ 2)
                            Dim DistanceToICLoc2 As Double = Math.Sqrt((ICLoc2.X - oStartPoint.X) ^ 2 + (ICLoc2.Y - oStartPoint.Y) ^ 2)
                            If (DistanceToICLoc1 < DistanceToICLoc2) Then
                                conloc.X = ICLoc1.X
                                conloc.Y = ICLoc1.Y
                            Else
                                conloc.X = ICLoc2.X
                                conloc.Y = ICLoc2.Y
                            End If
                        End If
                    End If
                    ' The loop ends early only once both coordinates are positive. A point with a
                    ' zero or negative coordinate lets the next angle shift be tried, and after n
                    ' = 2 whatever conloc last held is returned.
                    If ((conloc.X > 0) And (conloc.Y > 0)) Then Exit For
                Next
            End If
        End If

        Return conloc

    End Function
    ''' <summary>
    ''' Moves the ends of two adjacent segments onto their meeting point in place: two lines are
    ''' joined at their intersection, and a line and an arc at a line-circle crossing. Two arcs, a
    ''' Nothing argument, or lines with no intersection leave both segments as they were.
    ''' InDirectionOfLine is only passed on to GetLineRadiusConnection.
    ''' </summary>
    Private Function Fillet(ByRef ISeg1 As ISegment, ByRef ISeg2 As ISegment, Optional ByVal InDirectionOfLine As Boolean = False) As Boolean

        Dim XCoord, YCoord As Double

        If (ISeg1 Is Nothing = False) And (ISeg2 Is Nothing = False) Then
            If (ISeg1.SegmentType = SegmentTypes.kLineSegmentType) And (ISeg2.SegmentType = SegmentTypes.kLineSegmentType) Then

                'Fillet for two lines
                Dim LineSeg1 As LineSegment = ISeg1
                Dim LineSeg2 As LineSegment = ISeg2
                ' On success, the first line's end and the second line's start both become the
                ' intersection, so the first line leads into the second.
                Dim ConnectionPoint = GetConnectionPoint(LineSeg1, LineSeg2, XCoord, YCoord)
                If (ConnectionPoint = True) Then
                    LineSeg1.EndX = XCoord
                    LineSeg1.EndY = YCoord
                    LineSeg2.StartX = XCoord
                    LineSeg2.StartY = YCoord
                End If
            ElseIf (((ISeg1.SegmentType = SegmentTypes.kLineSegmentType) And (ISeg2.SegmentType = SegmentTypes.kRadiusSegmentType)) Or ((ISeg1.SegmentType = SegmentTypes.kRadiusSegmentType) And (ISeg2.SegmentType = SegmentTypes.kLineSegmentType))) Then

                If (ISeg1.SegmentType = SegmentTypes.kLineSegmentType) Then
                    ' When the line comes first, GetLineRadiusConnection moves the line's end onto
                    ' the circle.
                    GetLineRadiusConnection(CType(ISeg1, LineSegment), CType(ISeg2, RadiusSegment), InDirectionOfLine)
                Else
                    'flip lines so start point goes to smaller radius and find new connection point
                    Dim LineSeg2 As LineSegment = ISeg2
                    ' The line is rebuilt reversed, so its end is the original start. The arc is
                    ' rebuilt with start StartAngle + EndAngle and sweep -EndAngle, covering the
                    ' same span from the other end: start 1.0 with sweep 0.5 becomes start 1.5
                    ' with sweep -0.5, whose end angle is the original start 1.0.
                    Dim LineSeg1 As New LineSegment(LineSeg2.EndX, LineSeg2.EndY, LineSeg2.StartX, LineSeg2.StartY)
                    Dim RadSeg1 As RadiusSegment = ISeg1
                    Dim RadSeg2 As New RadiusSegment(RadSeg1.Radius, RadSeg1.CenterX, RadSeg1.CenterY, (RadSeg1.StartAngle + RadSeg1.EndAngle), -RadSeg1.EndAngle)

                    GetLineRadiusConnection(LineSeg1, RadSeg2, InDirectionOfLine)

                    ' The solved end of the reversed line becomes the start of the original line,
                    ' and ISeg2 is reassigned so the caller's variable holds it; the arc in ISeg1
                    ' is not changed.
                    LineSeg2.StartX = LineSeg1.EndX
                    LineSeg2.StartY = LineSeg1.EndY
                    LineSeg2.EndX = LineSeg1.StartX
                    LineSeg2.EndY = LineSeg1.StartY
                    ISeg2 = LineSeg2

                End If

            End If

        End If

    End Function
    ''' <summary>
    ''' Returns a copy of the line shifted sideways by oDist along (sin Theta, -cos Theta), the unit
    ''' vector perpendicular to direction (cos Theta, sin Theta), where Theta is GetAngle of the
    ''' line; length and angle are kept.
    ''' </summary>
    Private Function OffsetLine(ByVal oLine As LineSegment, ByVal oDist As Single) As LineSegment

        Dim oNewLine As LineSegment = New LineSegment

        Dim Theta As Double = GetAngle(oLine)

        ' For example, Theta = π/2 with oDist 2 moves both ends by (2, 0), and a negative oDist
        ' moves the line to the other side.
        oNewLine.StartX = oLine.StartX + oDist * Sin(Theta)
        oNewLine.StartY = oLine.StartY - oDist * Cos(Theta)
        oNewLine.EndX = oLine.EndX + oDist * Sin(Theta)
        oNewLine.EndY = oLine.EndY - oDist * Cos(Theta)

        Return oNewLine

    End Function
    ''' <summary>
    ''' Returns a concentric arc with the same angles and the radius reduced by Dist. A negative
    ''' Dist enlarges it, and a Dist above the radius gives a negative radius.
    ''' </summary>
    Private Function OffsetRadius(ByVal oRadius As RadiusSegment, ByVal Dist As Single) As RadiusSegment

        Dim Seg As RadiusSegment = New RadiusSegment

        Seg.CenterX = oRadius.CenterX
        Seg.CenterY = oRadius.CenterY
        Seg.EndAngle = oRadius.EndAngle
        Seg.Radius = oRadius.Radius - Dist
        Seg.StartAngle = oRadius.StartAngle
        Return Seg

    End Function
    ''' <summary>
    ''' Intersects the infinite lines through two segments, reports the point through XCoord and
    ''' YCoord, and returns True when a point was found. Two vertical lines or two equal slopes
    ''' return False and leave the coordinates untouched.
    ''' </summary>
    Private Function GetConnectionPoint(ByVal Line1 As LineSegment, ByVal Line2 As LineSegment, ByRef XCoord As Double, ByRef YCoord As Double) As Boolean

        Dim IntersectingLine As Boolean = False
        Dim AreLinesParallel As Boolean = False

        'Find if two lines are parallel
        Dim A1, A2 As Double
        ' With exactly one vertical line, x is taken from the vertical one, and y follows the
        ' other line from its start by tan(Theta) per unit of x.
        If (Line1.StartX = Line1.EndX) Or (Line2.StartX = Line2.EndX) Then
            If (Not ((Line1.StartX = Line1.EndX) And (Line2.StartX = Line2.EndX))) Then

                Dim oLine As LineSegment
                Dim xline As LineSegment
                If (Line1.StartX = Line1.EndX) Then
                    xline = Line1
                    oLine = Line2
                Else
                    oLine = Line1
                    xline = Line2
                End If

                Dim Theta As Double = GetAngle(oLine)
                IntersectingLine = True
                XCoord = xline.StartX
                YCoord = oLine.StartY + ((((XCoord - oLine.StartX) * (Math.Tan(Theta)))))
            End If
        Else
            ' Neither line is vertical here, so the slopes are finite; B1 and B2 below are the
            ' y-intercepts.
            A1 = (Line1.EndY - Line1.StartY) / (Line1.EndX - Line1.StartX)
            A2 = (Line2.EndY - Line2.StartY) / (Line2.EndX - Line2.StartX)
            If (A1 <> A2) Then
                Dim B1 As Double = (Line1.EndY - Line1.StartY) / (Line1.EndX - Line1.StartX) * -Line1.StartX + Line1.StartY
                Dim B2 As Double = (Line2.EndY - Line2.StartY) / (Line2.EndX - Line2.StartX) * -Line2.StartX + Line2.StartY
                If (Line1.EndX = Line1.StartX) Then
                    XCoord = Line1.StartX
                ElseIf (Line2.EndX = Line2.StartX) Then
                    XCoord = Line2.StartX
                Else
                    ' Example: (0,0)-(1,1) and (0,2)-(2,0) give A1 = 1, A2 = -1, B1 = 0 and B2 =
                    ' 2, so x = 2/2 = 1 and y = 1.
                    XCoord = (B2 - B1) / (A1 - A2)
                End If
                If (Line1.EndX = Line1.StartX) Then
                    YCoord = A2 * XCoord + B2
                Else
                    YCoord = A1 * XCoord + B1
                End If
                IntersectingLine = True
            End If
        End If

        If IntersectingLine Then Return True Else Return AreLinesParallel

    End Function
    ''' <summary>
    ''' Moves LineSeg's end to where the infinite line through it crosses RadiusSeg's circle, using
    ''' the line-circle formula in coordinates relative to the center; the result comes back through
    ''' the ByRef LineSeg. A line that misses the circle is not changed.
    ''' </summary>
    Private Function GetLineRadiusConnection(ByRef LineSeg As LineSegment, ByRef RadiusSeg As RadiusSegment, Optional ByVal InDirectionOfLine As Boolean = False) As LineSegment

        'Coordinates in relation to radius center
        Dim aX As Single = LineSeg.StartX - RadiusSeg.CenterX
        Dim aY As Single = LineSeg.StartY - RadiusSeg.CenterY
        Dim bX As Single = LineSeg.EndX - RadiusSeg.CenterX
        Dim bY As Single = LineSeg.EndY - RadiusSeg.CenterY

        ' dX, dY and dr are the line's direction and length; D is the cross product of the two
        ' relative endpoints.
        Dim dX As Double = bX - aX
        Dim dY As Double = bY - aY
        Dim dr As Double = Math.Sqrt(dX ^ 2 + dY ^ 2)

        Dim D As Double = aX * bY - bX * aY

        Dim R As Single = RadiusSeg.Radius
        Dim Sgn As Single
        If (dY < 0) Then : Sgn = -1 : Else : Sgn = 1 : End If
        Dim CLoc1 As Point = New Point
        Dim CLoc2 As Point = New Point
        ' DDegree is the discriminant: negative means the line misses, zero means it touches, and
        ' positive means it crosses twice. Values above -0.75 are treated as touching, which
        ' absorbs rounding from the Single inputs.
        Dim DDegree As Double = (R ^ 2 * dr ^ 2) - D ^ 2
        If (DDegree < 0) And (DDegree > -0.75) Then DDegree = 0
        ' A nearly vertical line, with |dX| at most 0.001, is judged by its x alone. Within 0.001
        ' of the circle's left or right edge it is tangent; strictly between the edges it is
        ' forced to two crossings.
        If (Math.Abs(dX) <= 0.001) Then
            If (Math.Abs(LineSeg.StartX - (RadiusSeg.CenterX + RadiusSeg.Radius)) < 0.001) Or (Math.Abs(LineSeg.StartX - (RadiusSeg.CenterX - RadiusSeg.Radius)) < 0.001) Then
                DDegree = 0
            ElseIf (((LineSeg.StartX) < RadiusSeg.CenterX + RadiusSeg.Radius) And ((LineSeg.StartX) > RadiusSeg.CenterX - RadiusSeg.Radius)) Then
                DDegree = 1
            End If
        End If
        If (DDegree >= 0) Then
            If (DDegree = 0) Then
                ' At a tangent, the square-root terms vanish, leaving the single touching point
                ' (D·dY, -D·dX)/dr², which is then translated back by the center.
                CLoc1.X = (D * dY + Sgn * dX * Math.Sqrt(DDegree)) / dr ^ 2
                CLoc1.Y = (-D * dX + Math.Abs(dY) * Math.Sqrt(DDegree)) / dr ^ 2
                LineSeg.EndX = CLoc1.X + RadiusSeg.CenterX
                LineSeg.EndY = CLoc1.Y + RadiusSeg.CenterY
            Else

                ' Example: center (0,0), R 5, line (-10,3)-(10,3). This gives dX 20, dY 0, dr 20,
                ' D -60, and discriminant 10000 - 3600 = 6400 with root 80. With Sgn 1, CLoc1 is
                ' (4,3) and CLoc2 is (-4,3).
                CLoc1.X = (D * dY + Sgn * dX * Math.Sqrt(R ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2
                CLoc2.X = (D * dY - Sgn * dX * Math.Sqrt(R ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2
                CLoc1.Y = (-D * dX + Math.Abs(dY) * Math.Sqrt(R ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2
                CLoc2.Y = (-D * dX - Math.Abs(dY) * Math.Sqrt(R ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2

                'Find whichever point closest to end of line seg
                Dim Angle As Double = GetAngle(LineSeg)
                Dim DistanceToCLoc1, DistanceToCLoc2 As Double
                ' By default, the crossing nearer the arc's end, at angle StartAngle + EndAngle,
                ' is kept; both crossings are still relative to the center here, and so is that
                ' end point.
                If (Not (InDirectionOfLine)) Then
                    Dim EndX As Double = RadiusSeg.Radius * Math.Cos(RadiusSeg.StartAngle + RadiusSeg.EndAngle)
                    Dim EndY As Double = RadiusSeg.Radius * Math.Sin(RadiusSeg.StartAngle + RadiusSeg.EndAngle)

                    DistanceToCLoc1 = Math.Sqrt((EndX - CLoc1.X) ^ 2 + (EndY - CLoc1.Y) ^ 2)
                    DistanceToCLoc2 = Math.Sqrt((EndX - CLoc2.X) ^ 2 + (EndY - CLoc2.Y) ^ 2)
                Else


                    ' With InDirectionOfLine, the crossing nearer the line's current end is kept,
                    ' measured in absolute coordinates.
                    DistanceToCLoc1 = Math.Sqrt(((RadiusSeg.CenterX + CLoc1.X) - LineSeg.EndX) ^ 2 + ((RadiusSeg.CenterY + CLoc1.Y) - LineSeg.EndY) ^ 2)
                    DistanceToCLoc2 = Math.Sqrt(((RadiusSeg.CenterX + CLoc2.X) - LineSeg.EndX) ^ 2 + ((RadiusSeg.CenterY + CLoc2.Y) - LineSeg.EndY) ^ 2)
                End If

                ' Equal distances keep CLoc1.
                If (DistanceToCLoc1 > DistanceToCLoc2) Then
                    LineSeg.EndX = CLoc2.X + RadiusSeg.CenterX
                    LineSeg.EndY = CLoc2.Y + RadiusSeg.CenterY
                Else
                    LineSeg.EndX = CLoc1.X + RadiusSeg.CenterX
                    LineSeg.EndY = CLoc1.Y + RadiusSeg.CenterY
                End If

            End If
        End If

    End Function
    ''' <summary>
    ''' Uses the same line-circle solution as GetLineRadiusConnection but returns both crossings in
    ''' absolute coordinates without choosing. Points are only assigned when found: a miss leaves
    ''' both as passed in, and a tangent sets Point1 alone.
    ''' </summary>
    Private Sub GetLineRadiusConnectionPoints(ByVal lineseg As LineSegment, ByVal RadiusSeg As RadiusSegment, ByRef Point1 As Point, ByRef Point2 As Point)

        'Coordinates in relation to radius center
        Dim aX As Single = lineseg.StartX - RadiusSeg.CenterX
        Dim aY As Single = lineseg.StartY - RadiusSeg.CenterY
        Dim bX As Single = lineseg.EndX - RadiusSeg.CenterX
        Dim bY As Single = lineseg.EndY - RadiusSeg.CenterY

        Dim dX As Double = bX - aX
        Dim dY As Double = bY - aY
        Dim dr As Double = Math.Sqrt(dX ^ 2 + dY ^ 2)

        Dim D As Double = aX * bY - bX * aY

        Dim r As Single = RadiusSeg.Radius
        Dim Sgn As Single
        If dY < 0 Then
            Sgn = -1
        Else
            Sgn = 1
        End If
        Dim DDegree As Double = (r ^ 2 * dr ^ 2) - D ^ 2

        If (DDegree < 0) And (DDegree > -0.75) Then DDegree = 0

        If DDegree < 0 Then
        ElseIf DDegree = 0 Then
            Point1 = New Point
            Point1.X = ((D * dY + Sgn * dX * Math.Sqrt(DDegree)) / dr ^ 2)
            Point1.Y = ((-D * dX + Math.Abs(dY) * Math.Sqrt(DDegree)) / dr ^ 2)
            Point1.X += +RadiusSeg.CenterX
            Point1.Y += RadiusSeg.CenterY
        Else
            'two intersecting points -- move to point in equation
            Point1 = New Point
            Point2 = New Point
            Point1.X = (D * dY + Sgn * dX * Math.Sqrt(r ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2
            Point2.X = (D * dY - Sgn * dX * Math.Sqrt(r ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2
            Point1.Y = (-D * dX + Math.Abs(dY) * Math.Sqrt(r ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2
            Point2.Y = (-D * dX - Math.Abs(dY) * Math.Sqrt(r ^ 2 * dr ^ 2 - D ^ 2)) / dr ^ 2

            Point1.X += +RadiusSeg.CenterX
            Point1.Y += RadiusSeg.CenterY
            Point2.X += +RadiusSeg.CenterX
            Point2.Y += RadiusSeg.CenterY
        End If

    End Sub
    ''' <summary>
    ''' Tests, within 1/512, whether oPoint lies on the segment rather than on the infinite line.
    ''' The point must be close to the line, lie in the line's direction from the start, and be no
    ''' farther from the start than the end is.
    ''' </summary>
    Private Function IsPointOnLine(ByVal LineSeg As LineSegment, ByVal oPoint As Point) As Boolean

        Dim Result As Boolean = False

        Dim M, B, Dist As Double
        Dim PointDist As Double = (1.0R / 512)

        ' A line narrower than the tolerance in x is treated as vertical and measured by x
        ' difference alone, which avoids a huge slope.
        If Math.Abs(LineSeg.EndX - LineSeg.StartX) < PointDist Then
            Dist = Math.Abs(LineSeg.EndX - oPoint.X)
        Else
            M = (LineSeg.EndY - LineSeg.StartY) / (LineSeg.EndX - LineSeg.StartX)
            B = (LineSeg.EndX * LineSeg.StartY - LineSeg.StartX * LineSeg.EndY) / (LineSeg.EndX - LineSeg.StartX)
            ' This is the perpendicular distance from the point to y = Mx + B. For line
            ' (0,0)-(4,0) and point (2, 0.001), M and B are 0, and the distance 0.001 passes the
            ' 1/512 limit.
            Dist = Math.Abs(oPoint.Y - M * oPoint.X - B) / Sqrt(M ^ 2 + 1)
        End If

        'Algorithm to check if point is on line
        'dist = [abs(y0 - m x0 - b)] / sqrt[1 + m2],
        If Dist < PointDist Then
            Dim AngleOfLine As Double = GetAngle(LineSeg)
            Dim AngleOfPoint As Double = GetAngle(LineSeg.StartX, LineSeg.StartY, oPoint.X, oPoint.Y)
            ' Matching angles place the point ahead of the start; a point behind the start gives a
            ' different angle and falls into the Else branch.
            If Math.Abs(AngleOfLine - AngleOfPoint) < PointDist Then
                Dim LineDist As Double = Math.Sqrt((LineSeg.StartX - Math.Round(Math.Round(LineSeg.EndX, 6), 5)) ^ 2 + (LineSeg.StartY - Math.Round(Math.Round(LineSeg.EndY, 6), 5)) ^ 2)
                Dim PointDistFromPoint As Double = Math.Sqrt((LineSeg.StartX - oPoint.X) ^ 2 + (LineSeg.StartY - oPoint.Y) ^ 2)
                If PointDistFromPoint > -PointDist Then
                    ' Lengths are rounded to 5 decimals before comparing. On the line above, of
                    ' length 4, a point at (4.001, 0) passes but (5, 0) does not.
                    If Math.Round(Math.Round(PointDistFromPoint, 6), 5) <= (Math.Round(Math.Round(LineDist, 6), 5) + PointDist) Then
                        Result = True
                    End If
                End If
            Else
                ' When the angles differ, only a point within 1/512 of the start is accepted,
                ' since there the angle to the point says nothing.
                Dim PointDistFromPoint As Double = Math.Sqrt((LineSeg.StartX - oPoint.X) ^ 2 + (LineSeg.StartY - oPoint.Y) ^ 2)
                If PointDistFromPoint <= PointDist Then Result = True
            End If
        End If

        Return Result

    End Function
    ''' <summary>
    ''' Tests against the bar's drawn coordinates, from DrawStart to DrawEnd.
    ''' </summary>
    Private Function IsPointOnGrilleBar(ByVal oGB As GrilleBar, ByVal oPoint As Point) As Boolean

        Return IsPointOnLine(New LineSegment(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY), oPoint)

    End Function
    ''' <summary>
    ''' Accepts oPoint when its distance from the center matches the radius and its angle lies
    ''' within the arc's sweep, both to within a tenth of a degree expressed in radians.
    ''' </summary>
    Private Function IsPointOnArc(ByVal RadSeg As RadiusSegment, ByVal oPoint As Point) As Boolean

        Dim Result As Boolean = False

        ' 0.1° is about 0.001745 rad, and the same number also serves as the tolerance on radial
        ' distance.
        Dim exactness As Double = 0.1 * (Math.PI / 180)

        'Find distance from center point to
        Dim Distance As Double = Math.Sqrt((RadSeg.CenterX - oPoint.X) ^ 2 + (RadSeg.CenterY - oPoint.Y) ^ 2)
        If (Math.Abs(Math.Round(Math.Round(Distance, 6), 5) - Math.Round(Math.Round(RadSeg.Radius, 6), 5)) <= exactness) Then

            Dim AngleOfPoint As Double = GetAngle(RadSeg.CenterX, RadSeg.CenterY, oPoint.X, oPoint.Y)
            Dim AngleOfStart As Double = RadSeg.StartAngle
            Dim AngleOfEnd As Double = RadSeg.EndAngle

            'If end angle is negative, adjust it so it's positive
            If (AngleOfEnd < 0) Then
                ' An arc with a negative sweep is rewritten as the same span with a positive
                ' sweep: start 2.0 with sweep -0.5 becomes start 1.5 with sweep 0.5.
                AngleOfStart += AngleOfEnd
                AngleOfEnd = Math.Abs(AngleOfEnd)
            End If

            'Compare the angle between start to point and start to end
            If (Math.Round(Math.Round(AngleOfPoint, 6), 5) >= (Math.Round(Math.Round(AngleOfStart, 6), 5) - exactness)) Then
                If (Math.Round(Math.Round(AngleOfPoint, 6), 5) <= (Math.Round(Math.Round(AngleOfStart + AngleOfEnd, 6), 5) + exactness)) Then
                    Result = True
                End If
            Else
                ' A point whose angle is below the start gets one turn added, which covers arcs
                ' crossing angle 0. For example, start 6.109 with sweep 0.349 runs to 6.458, and a
                ' point at 0.087 becomes 6.370 and passes.
                AngleOfPoint += (2 * Math.PI)
                If (Math.Round(Math.Round(AngleOfPoint, 6), 5) >= (Math.Round(Math.Round(AngleOfStart, 6), 5) - exactness)) Then
                    If (Math.Round(Math.Round(AngleOfPoint, 6), 5) <= (Math.Round(Math.Round(AngleOfStart + AngleOfEnd, 6), 5) + exactness)) Then
                        Result = True
                    End If
                End If
            End If

        End If

        Return Result

    End Function
    ''' <summary>
    ''' Trims a closed chain so that each line and the arc beside it end at the same point. Each
    ''' segment is paired with the next, and the last with the first, so a segment can be trimmed at
    ''' both ends. Only line-arc pairs are handled; a single segment pairs with itself and is
    ''' skipped, and an empty array runs no pairs.
    ''' </summary>
    Private Sub TrimSegments(ByRef oSegs() As CompSegment)

        Dim oSeg2 As CompSegment
        Dim IsFirstSegALineSeg As Boolean
        Dim LineSeg As LineSegment
        Dim RadSeg As RadiusSegment
        Dim Angle, NewAngle As Double
        Dim oPoint() As Point = New Point(1) {}
        For n As Integer = 0 To UBound(oSegs)
            If (n = UBound(oSegs)) Then
                oSeg2 = oSegs(0)
            Else
                oSeg2 = oSegs(n + 1)
            End If

            'Only line and radius combinations
            If (((oSegs(n).Seg.SegmentType = SegmentTypes.kLineSegmentType) And (oSeg2.Seg.SegmentType = SegmentTypes.kRadiusSegmentType)) Or ((oSegs(n).Seg.SegmentType = SegmentTypes.kRadiusSegmentType) And (oSeg2.Seg.SegmentType = SegmentTypes.kLineSegmentType))) Then

                If (oSegs(n).Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
                    IsFirstSegALineSeg = True
                    LineSeg = oSegs(n).LineSeg
                    RadSeg = oSeg2.RadSeg
                Else
                    IsFirstSegALineSeg = False
                    LineSeg = oSeg2.LineSeg
                    RadSeg = oSegs(n).RadSeg
                End If

                Angle = GetAngle(LineSeg)

                ' The candidate array is renewed for each pair, so points from the previous pair
                ' are never reused.
                oPoint = New Point(1) {}
                GetLineRadiusConnectionPoints(LineSeg, RadSeg, oPoint(0), oPoint(1))
                Dim IsOnLineseg(1) As Boolean
                Dim IsOnArcSeg(1) As Boolean
                Dim oEndPoint As Point = Nothing

                If (Not (oPoint(0) Is Nothing)) And (Not (oPoint(1) Is Nothing)) Then
                    IsOnLineseg(0) = IsPointOnLine(LineSeg, oPoint(0))
                    IsOnLineseg(1) = IsPointOnLine(LineSeg, oPoint(1))
                    IsOnArcSeg(0) = IsPointOnArc(RadSeg, oPoint(0))
                    IsOnArcSeg(1) = IsPointOnArc(RadSeg, oPoint(1))

                    ' With two crossings, the chosen one must lie on both the line and the arc. If
                    ' both lie on the line, exactly one may lie on the arc; otherwise neither is
                    ' picked and the pair is not trimmed.
                    If (IsOnLineseg(0) = True) And (IsOnLineseg(1) = True) Then
                        If (IsOnArcSeg(0) = True) And (IsOnArcSeg(1) = False) Then
                            oEndPoint = oPoint(0)
                        ElseIf (IsOnArcSeg(0) = False) And (IsOnArcSeg(1) = True) Then
                            oEndPoint = oPoint(1)
                        End If
                    ElseIf (IsOnLineseg(0) = True) And (IsOnArcSeg(0) = True) Then
                        oEndPoint = oPoint(0)
                    ElseIf (IsOnLineseg(1) = True) And (IsOnArcSeg(1) = True) Then
                        oEndPoint = oPoint(1)
                    End If
                ElseIf ((Not (oPoint(0) Is Nothing))) Then
                    ' A single candidate, the tangent case, is taken without the on-segment
                    ' checks.
                    oEndPoint = oPoint(0)
                ElseIf ((Not (oPoint(1) Is Nothing))) Then
                    oEndPoint = oPoint(1)
                End If

                If (Not (oEndPoint Is Nothing)) Then
                    ' When the line comes first, the arc's start and the line's end move to the
                    ' point; when the arc comes first, the arc's end and the line's start move.
                    TrimRadiusSegment(RadSeg, oEndPoint, IsFirstSegALineSeg)
                    TrimLineSegment(LineSeg, oEndPoint, Not IsFirstSegALineSeg)
                    NewAngle = GetAngle(LineSeg)

                    If (oSegs(n).Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
                        ' The trimmed line is stored only if its angle stayed within 0.001° of the
                        ' original, so a trim that turns the line around is dropped while the arc
                        ' trim is still kept.
                        If (Abs(NewAngle - Angle) < (PI / 180 * 0.001)) Then
                            oSegs(n).LineSeg = LineSeg
                            oSegs(n).Seg = LineSeg
                        End If
                    Else
                        oSegs(n).RadSeg = RadSeg
                        oSegs(n).Seg = RadSeg
                    End If

                    If (oSeg2.Seg.SegmentType = SegmentTypes.kLineSegmentType) Then
                        If (Abs(NewAngle - Angle) < (PI / 180 * 0.001)) Then
                            oSeg2.LineSeg = LineSeg
                            oSeg2.Seg = LineSeg
                        End If
                    Else
                        oSeg2.RadSeg = RadSeg
                        oSeg2.Seg = RadSeg
                    End If
                End If
            End If
            oSegs(n) = oSegs(n)
            If (n = UBound(oSegs)) Then
                ' oSeg2 is stored back at its own index. At the last index this is slot 0, which
                ' is trimmed here at its start after being trimmed at its end on the first pass.
                oSegs(0) = oSeg2
            Else
                oSegs(n + 1) = oSeg2
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns, through oLine, a new segment with either the start (StartPoint True) or the end
    ''' replaced by oPoint; the other endpoint is copied.
    ''' </summary>
    Private Sub TrimLineSegment(ByRef oLine As LineSegment, ByVal oPoint As Point, ByVal StartPoint As Boolean)

        Dim NewLine As LineSegment
        If (StartPoint = True) Then
            NewLine = New LineSegment(oPoint.X, oPoint.Y, oLine.EndX, oLine.EndY)
        Else
            NewLine = New LineSegment(oLine.StartX, oLine.StartY, oPoint.X, oPoint.Y)
        End If
        oLine = NewLine

    End Sub
    ''' <summary>
    ''' Moves the arc's start or end to the angle of oPoint seen from the center, keeping the other
    ''' end fixed; radius and center are copied, and the point's distance from the center is not
    ''' used.
    ''' </summary>
    Private Sub TrimRadiusSegment(ByRef oRad As RadiusSegment, ByVal oPoint As Point, ByVal StartPoint As Boolean)

        Dim StartAngle As Double = oRad.StartAngle
        ' A negative start angle is first lifted by one turn.
        If (StartAngle < 0) Then StartAngle += (2 * PI)

        Dim EndAngle As Double = oRad.EndAngle
        Dim ReferenceAngle As Double = StartAngle + EndAngle
        Dim Angle As Double = GetAngle(oRad.CenterX, oRad.CenterY, oPoint.X, oPoint.Y)

        Dim NewRad As RadiusSegment
        If (StartPoint = True) Then
            ' A start trim keeps the end angle ReferenceAngle. For a positive sweep, a point angle
            ' past the end is brought one turn down: start 0.2 with sweep 0.5 ends at 0.7, so a
            ' point at 6.2 becomes about -0.083, giving sweep about 0.783.
            If (EndAngle > 0) And ((ReferenceAngle - Angle) <= -0.0001) Then
                Angle -= (2 * Math.PI)
            End If
            EndAngle = ReferenceAngle - Angle
            ' Angles are stored as Single, so the new values keep only about seven significant
            ' digits.
            NewRad = New RadiusSegment(oRad.Radius, oRad.CenterX, oRad.CenterY, CSng(Angle), CSng(EndAngle))
        Else
            ' An end trim keeps the start. For a positive sweep, a point angle before the start
            ' gets one turn added: start 6.0 with a point at 0.2 gives 6.483 and a sweep of about
            ' 0.483. Negative sweeps skip this adjustment.
            If (EndAngle > 0) And ((Angle - StartAngle) <= -0.0001) Then
                Angle += (2 * Math.PI)
            End If
            EndAngle = Angle - StartAngle
            NewRad = New RadiusSegment(oRad.Radius, oRad.CenterX, oRad.CenterY, CSng(StartAngle), CSng(EndAngle))
        End If
        oRad = NewRad

    End Sub
#End Region

End Class
