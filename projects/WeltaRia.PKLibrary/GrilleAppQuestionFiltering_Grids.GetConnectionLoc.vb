' Computes where grille bars meet and how their ends are cut. GetConnectionLoc classifies the
' first bar, branches on the pair of bar kinds (vertical, horizontal, diagonal, arc or radius
' segment), applies stem and grille thickness offsets, and returns an (x, y) pair, with -999 in
' both slots meaning no usable point. GetCutAngle turns the two parallel edges that
' GetParallelLines reports for a bar into one cut angle for each end. The GetAngle overloads
' reduce lines, bars or raw coordinates to a direction in [0, 2π); GetConnectionLoc uses that
' angle to test radius-segment hits against an arc's angular sweep.
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary
#Region "Grids"


#Region "CUT"

    ''' <summary>
    ''' Returns a two-element array {x, y} for where GrilleBar1 meets GrilleBar2, or {-999, -999}
    ''' when no point qualifies. GrilleT is the grille thickness, used as a tolerance band. StemT
    ''' shifts the point by half a stem, to the near or far face of the other bar. RStemT widens or
    ''' narrows arc radii. Each branch writes AIntPTs only when its own tests pass, so a failed test
    ''' leaves the sentinel in place.
    ''' </summary>
    Private Function GetConnectionLoc(ByVal GrilleBar1 As GrilleBar, ByVal GrilleBar2 As GrilleBar, ByVal GrilleT As Single, Optional ByVal StemT As Single = 0, Optional ByVal RStemT As Single = 0) As Single()
        Dim AIntPTs(1) As Single
        Dim ar As Double

        ' -999 is the "not found" marker that every later branch and the final end check compare
        ' against or leave untouched.
        AIntPTs(0) = -999
        AIntPTs(1) = -999

        ' For these numeric type codes the bars trade places, so the rest of the method always
        ' sees the type-2 bar as GrilleBar1. The final end-distance check then measures against
        ' that swapped bar.
        If GrilleBar2.GrilleBarType = 2 And (GrilleBar1.GrilleBarType = 1 Or GrilleBar1.GrilleBarType = 0) Then
            Dim grbTemp As GrilleBar = GrilleBar1.CloneMe()

            GrilleBar1 = GrilleBar2.CloneMe()
            GrilleBar2 = grbTemp.CloneMe()
        End If

        ' A POLY bar is reclassified by shape. A positive radius makes it ARC; otherwise start and
        ' end are compared at 4 decimals. Equal X gives VERTICAL, equal Y gives HORZ, and anything
        ' else is DIAGONAL.
        Dim BarType1 As GrilleBarTypes
        If GrilleBar1.GrilleBarType = GrilleBarTypes.POLY Then
            If GrilleBar1.Radius > 0 Then
                BarType1 = GrilleBarTypes.ARC
            Else
                If Math.Round(GrilleBar1.DrawStartX, 4) = Math.Round(GrilleBar1.DrawEndX, 4) Then
                    BarType1 = GrilleBarTypes.VERTICAL
                ElseIf Math.Round(GrilleBar1.DrawStartY, 4) = Math.Round(GrilleBar1.DrawEndY, 4) Then
                    BarType1 = GrilleBarTypes.HORZ
                Else
                    BarType1 = GrilleBarTypes.DIAGONAL
                End If
            End If
        Else
            BarType1 = GrilleBar1.GrilleBarType
        End If

        ' A DIAGONAL whose ends share X to 4 decimals is handled as vertical here, because the
        ' slope division in the diagonal branch would fail for it.
        If BarType1 = GrilleBarTypes.VERTICAL Or (Math.Round(GrilleBar1.DrawStartX, 4) = Math.Round(GrilleBar1.DrawEndX, 4) And BarType1 = GrilleBarTypes.DIAGONAL) Then
            'Vertical Lines or True Vert Diagonal

            AIntPTs(0) = GrilleBar1.DrawStartX
            ' The horizontal partner must lie within GrilleT of the vertical bar's X in both
            ' directions before cross or tee is decided.
            If GrilleBar2.GrilleBarType = GrilleBarTypes.HORZ Then
                If GrilleBar1.DrawStartX + GrilleT > GrilleBar2.DrawStartX And GrilleBar1.DrawStartX - GrilleT < GrilleBar2.DrawEndX Then
                    ' A cross needs the vertical bar to pass more than GrilleT/4 beyond the
                    ' horizontal bar's Y on both sides. In that case y sits StemT/2 before the
                    ' bar; for a tee it sits StemT/2 past it. Both tests assume DrawStartY is
                    ' below DrawEndY.
                    If GrilleBar1.DrawStartY < GrilleBar2.DrawStartY - GrilleT / 4 And GrilleBar1.DrawEndY > GrilleBar2.DrawStartY + GrilleT / 4 Then
                        'It's a Cross Bar
                        AIntPTs(1) = GrilleBar2.DrawStartY - StemT / 2
                    ElseIf GrilleBar1.DrawStartY > GrilleBar2.DrawStartY - GrilleT And GrilleBar1.DrawEndY < GrilleBar2.DrawStartY + GrilleT Then
                        'It's a Tee Bar
                        AIntPTs(1) = GrilleBar2.DrawStartY + StemT / 2
                    End If
                End If
            ElseIf GrilleBar2.GrilleBarType <> GrilleBarTypes.DIAGONAL Then
                If GrilleBar2.GrilleBarType = GrilleBarTypes.ARC Then
                    ' The vertical X must fall strictly inside the circle's horizontal extent,
                    ' centre ± radius, or there is no crossing.
                    If GrilleBar1.DrawStartX > GrilleBar2.CenterX - GrilleBar2.Radius And GrilleBar1.DrawStartX < GrilleBar2.CenterX + GrilleBar2.Radius Then
                        'Check if the X value in between the Max and Min X values of the arc,
                        'extend the bar at the intersection point so it's exactly to the arc
                        Dim G2RS As Single
                        ' The stem offset takes its sign from the bar's direction. The NewY
                        ' formula then pulls the radius in and the horizontal distance out by half
                        ' a stem. Only the positive root, below or above CenterY + root, is used.
                        ' Example: radius 10, StemT 0, the bar 6 left of centre gives NewY =
                        ' CenterY + 8. A negative value under the root gives NaN, which fails the
                        ' span test, so the sentinel stays.
                        If GrilleBar1.DrawStartY < GrilleBar1.DrawEndY Then
                            G2RS = StemT
                        Else
                            G2RS = -StemT
                        End If

                        Dim NewY As Double
                        'Sqrt((Radius-SW/2)^2-(absX(Arc)-X)^2)
                        'NewY = SY(GB2) + Y
                        NewY = GrilleBar2.CenterY + Math.Sqrt(Math.Pow(GrilleBar2.Radius - (G2RS / 2), 2) - Math.Pow(Math.Abs(GrilleBar2.CenterX - GrilleBar1.DrawStartX) + G2RS / 2, 2))
                        'We think, we get 2 possible Y values, need the one between
                        'StarY and EndY. we can get that same Y value from the arc.

                        If GrilleBar1.DrawStartY < NewY And GrilleBar1.DrawEndY > NewY Then
                            'or check if the Yvalue is bigger than the StartY and smaller than EndY
                            'Next Check if the X value is in the Arc segment's X range
                            Dim RBX As RadiusBox
                            ' The sweep EndRad - StartRad is passed to GetArcWidthHeight. A zero
                            ' sweep is treated as a full circle, 2π.
                            Dim tmpendRad As Single = GrilleBar2.EndRad - GrilleBar2.StartRad
                            If tmpendRad = 0 Then tmpendRad = 2 * 3.14159265358979
                            RBX = GetArcWidthHeight(GrilleBar2.CenterX, GrilleBar2.CenterY, GrilleBar2.Radius, GrilleBar2.StartRad, tmpendRad)

                            ' The point is accepted only if it lies inside the arc's bounding box
                            ' from GetArcWidthHeight, so hits on the circle outside the drawn
                            ' segment are dropped.
                            If GrilleBar1.DrawStartX >= RBX.StartPoint.X AndAlso GrilleBar1.DrawStartX <= RBX.EndPoint.X AndAlso NewY >= RBX.StartPoint.Y AndAlso NewY <= RBX.EndPoint.Y Then
                                AIntPTs(0) = GrilleBar1.DrawStartX
                                AIntPTs(1) = NewY
                            End If
                        End If
                    End If
                End If
            End If

        ElseIf BarType1 = GrilleBarTypes.HORZ Or (Math.Round(GrilleBar1.DrawStartY, 4) = Math.Round(GrilleBar1.DrawEndY, 4) And BarType1 = GrilleBarTypes.DIAGONAL) Then
            'Horz Line, or true horz Diagonal

            AIntPTs(1) = GrilleBar1.DrawStartY
            ' y is fixed at the horizontal bar's level. Only x is searched for below.
            If Not GrilleBar2 Is Nothing Then
                If GrilleBar2.GrilleBarType = GrilleBarTypes.VERTICAL Then
                    If GrilleBar1.DrawStartY + GrilleT > GrilleBar2.DrawStartY And GrilleBar1.DrawStartY - GrilleT < GrilleBar2.DrawEndY Then
                        ' The horizontal bar must pass GrilleT/2 beyond the vertical's X on both
                        ' sides for a cross, which puts x at StemT/2 before the vertical. A bar
                        ' that merely reaches within GrilleT is a tee, with x at StemT/2 past it.
                        If GrilleBar1.DrawStartX < GrilleBar2.DrawStartX - GrilleT / 2 And GrilleBar1.DrawEndX > GrilleBar2.DrawStartX + GrilleT / 2 Then
                            AIntPTs(0) = GrilleBar2.DrawStartX - StemT / 2
                        ElseIf GrilleBar1.DrawStartX > GrilleBar2.DrawStartX - GrilleT And GrilleBar1.DrawEndX < GrilleBar2.DrawStartX + GrilleT Then
                            AIntPTs(0) = GrilleBar2.DrawStartX + StemT / 2
                        End If
                    End If
                ElseIf GrilleBar2.GrilleBarType <> GrilleBarTypes.DIAGONAL Then
                    ' The accepted Y band runs from the arc's DrawStartY down to the circle's
                    ' lowest point, CenterY + Radius.
                    If GrilleBar2.GrilleBarType = GrilleBarTypes.ARC Then
                        Dim MinY As Single = GrilleBar2.DrawStartY
                        Dim MaxY As Single = GrilleBar2.CenterY + GrilleBar2.Radius
                        If GrilleBar1.DrawStartY > MinY And GrilleBar1.DrawStartY < MaxY Then
                            AIntPTs(1) = GrilleBar1.DrawStartY
                            ' The left-hand root is taken. Example: radius 5 and y 3 below centre
                            ' give x = CenterX - 4.
                            AIntPTs(0) = GrilleBar2.CenterX - Math.Sqrt(Math.Pow(GrilleBar2.Radius, 2) - Math.Pow(AIntPTs(1) - GrilleBar2.CenterY, 2))
                        End If
                    End If
                End If
            End If

        ElseIf BarType1 = GrilleBarTypes.DIAGONAL Then
            ' ar is the bar's angle from horizontal in [0, π/2], with the direction sign
            ' discarded. The arc case below uses it to step along the bar.
            ar = Math.Atan(Math.Abs((GrilleBar1.DrawStartY - GrilleBar1.DrawEndY) / (GrilleBar1.DrawStartX - GrilleBar1.DrawEndX)))

            ' Near-vertical lines, less than 0.05625 apart in X, get the slope marker -99 instead
            ' of a slope. The same 0.05625 also serves as the parallel tolerance between the two
            ' slopes.
            If GrilleBar2.GrilleBarType = GrilleBarTypes.VERTICAL Or GrilleBar2.GrilleBarType = GrilleBarTypes.HORZ Or GrilleBar2.GrilleBarType = GrilleBarTypes.DIAGONAL Then
                Dim DiagSlop1 As Double
                If Math.Abs(GrilleBar1.DrawStartX - GrilleBar1.DrawEndX) < 0.05625 Then
                    DiagSlop1 = -99
                Else
                    DiagSlop1 = (GrilleBar1.DrawStartY - GrilleBar1.DrawEndY) / (GrilleBar1.DrawStartX - GrilleBar1.DrawEndX)
                End If
                Dim DiagSlop2 As Double
                If Math.Abs(GrilleBar2.DrawStartX - GrilleBar2.DrawEndX) < 0.05625 Then
                    DiagSlop2 = -99
                Else
                    DiagSlop2 = (GrilleBar2.DrawStartY - GrilleBar2.DrawEndY) / (GrilleBar2.DrawStartX - GrilleBar2.DrawEndX)
                End If
                If Math.Abs(DiagSlop1 - DiagSlop2) < 0.05625 Then
                    'Parallel no intersection point


                Else


                    ' When one line is near vertical, x is taken from that line and y from the
                    ' other line's y = m·x + b.
                    If DiagSlop1 = -99 Or DiagSlop2 = -99 Then
                        If DiagSlop1 = -99 Then
                            AIntPTs(0) = GrilleBar1.DrawStartX
                            Dim Bint2 As Double = GrilleBar2.DrawStartY - (DiagSlop2 * GrilleBar2.DrawStartX)
                            AIntPTs(1) = Bint2 + DiagSlop2 * AIntPTs(0)
                        ElseIf DiagSlop2 = -99 Then
                            AIntPTs(0) = GrilleBar2.DrawStartX
                            Dim Bint1 As Double = GrilleBar1.DrawStartY - (DiagSlop1 * GrilleBar1.DrawStartX)
                            AIntPTs(1) = Bint1 + DiagSlop1 * AIntPTs(0)
                            If GrilleBar2.DrawEndY < AIntPTs(1) Then
                                AIntPTs(1) = -999
                            End If
                        End If
                    Else
                        ' Two ordinary lines y = m1·x + b1 and y = m2·x + b2 meet where x = (b1 -
                        ' b2)/(m2 - m1). Example: m1 = 1, b1 = 0, m2 = -1, b2 = 10 gives x = 5 and
                        ' y = 5.
                        Dim Bint1 As Double = GrilleBar1.DrawStartY - (DiagSlop1 * GrilleBar1.DrawStartX)
                        Dim Bint2 As Double = GrilleBar2.DrawStartY - (DiagSlop2 * GrilleBar2.DrawStartX)
                        Dim AIntPt As New Point
                        AIntPt.X = (Bint1 - Bint2) / (DiagSlop2 - DiagSlop1)
                        AIntPt.Y = ((Bint1 * DiagSlop2) - (DiagSlop1 * Bint2)) / (DiagSlop2 - DiagSlop1)

                        AIntPTs(0) = AIntPt.X
                        AIntPTs(1) = AIntPt.Y
                    End If


                    ' Only points with both coordinates positive are checked against the extent of
                    ' both bars. Any point that IsPointOnBar rejects for either bar is reset to
                    ' the sentinel.
                    If AIntPTs(0) > 0 And AIntPTs(1) > 0 Then
                        'Find out if the intersection point is inbetween the boundries of the lines
                        'If the intesection point is not on the line, then make the intersection point inivisable to find a real pt.
                        'Return Negative numbers if the pt. is not found on the boundries of the 2 bars
                        Dim RealConnPt As Boolean = True
                        Dim AIntPTDist As Double = CalcLength(GrilleBar1.DrawStartX, GrilleBar1.DrawStartY, AIntPTs(0), AIntPTs(1))
                        If IsPointOnBar(AIntPTs(0), AIntPTs(1), GrilleBar1, -1) = True And IsPointOnBar(AIntPTs(0), AIntPTs(1), GrilleBar2, -1) = True Then
                            'They intesected and are Real
                        Else
                            'Not Real Make Invis
                            AIntPTs(0) = -999
                            AIntPTs(1) = -999
                        End If
                    End If
                End If

            ElseIf GrilleBar2.GrilleBarType = GrilleBarTypes.ARC Then
                ' AD1 and AD2 are the distances from the arc centre to the bar's start and end.
                ' The branch needs the start inside the circle and the end outside, so the bar
                ' crosses the circle exactly once.
                Dim AD1 As Double = Math.Sqrt(Math.Pow((GrilleBar2.CenterX - GrilleBar1.DrawStartX), 2) + Math.Pow((GrilleBar2.CenterY - GrilleBar1.DrawStartY), 2))
                Dim AD2 As Double = Math.Sqrt(Math.Pow((GrilleBar2.CenterX - GrilleBar1.DrawEndX), 2) + Math.Pow((GrilleBar2.CenterY - GrilleBar1.DrawEndY), 2))
                If AD1 < GrilleBar2.Radius And AD2 > GrilleBar2.Radius Then
                    Dim Slop1, Slop2, YImagin As Double

                    ' YImagin is the vertical gap between the arc centre and the point where the
                    ' bar's line crosses the centre's vertical. Multiplying by cos(ar) gives AD1,
                    ' the perpendicular distance from the centre to the line.
                    YImagin = Math.Abs(GrilleBar2.CenterX - GrilleBar1.DrawStartX) * Math.Tan(ar) - (GrilleBar1.DrawStartY - GrilleBar2.CenterY)
                    AD1 = YImagin * Math.Cos(ar)

                    If AD1 > 0 Then
                        ' AD2 is the distance along the bar from that crossing point to the
                        ' circle, shrunk by StemT/2. It is the half-chord sqrt(r² - AD1²) plus or
                        ' minus the offset YImagin·sin(ar) from the perpendicular foot, depending
                        ' on which side the foot lies.
                        AD2 = Math.Sqrt(Math.Pow((GrilleBar2.Radius - (StemT / 2)), 2) - Math.Pow(AD1, 2)) + Math.Sqrt(Math.Pow(YImagin, 2) - Math.Pow(AD1, 2))
                    Else
                        AD2 = Math.Sqrt(Math.Pow((GrilleBar2.Radius - (StemT / 2)), 2) - Math.Pow(AD1, 2)) - Math.Sqrt(Math.Pow(YImagin, 2) - Math.Pow(AD1, 2))
                    End If

                    ' The bar's midpoint decides whether the hit lies left or right of the centre.
                    If GrilleBar1.DrawStartX + (GrilleBar1.DrawEndX - GrilleBar1.DrawStartX) / 2 < GrilleBar2.CenterX Then
                        AIntPTs(0) = GrilleBar2.CenterX - AD2 * Math.Cos(ar)
                    Else
                        AIntPTs(0) = GrilleBar2.CenterX + AD2 * Math.Cos(ar)
                    End If
                    AIntPTs(1) = GrilleBar2.CenterY - YImagin + AD2 * Math.Sin(ar)
                ElseIf AD1 > GrilleBar2.Radius And AD2 > GrilleBar2.Radius Then
                End If
            End If
        ElseIf GrilleBar2.GrilleBarType = GrilleBarTypes.VERTICAL Or Math.Round(GrilleBar2.DrawStartX, 4) = Math.Round(GrilleBar2.DrawEndX, 4) Then
            'The current bar is an Arc and the other bar is a Vertical Bar.

            If GrilleBar2.DrawStartX > GrilleBar1.CenterX - GrilleBar1.Radius And GrilleBar2.DrawStartX < GrilleBar1.CenterX + GrilleBar1.Radius Then
                'Check if the X is in between the width of the Arc, then you caculate the diagonal distace of Y point

                Dim AD1 As Double = GrilleBar1.CenterY + Math.Sqrt(Math.Pow(GrilleBar1.Radius + (RStemT / 2), 2) - Math.Pow(GrilleBar1.CenterX - (GrilleBar2.DrawStartX + (RStemT / 2)), 2))
                If GrilleBar2.DrawStartY > GrilleBar2.DrawEndY Then
                End If
                ' The first bar here is the arc. AD1 is its lower-half Y at the vertical's X, with
                ' both radius and X grown by RStemT/2. The cross test runs first and wins when the
                ' vertical spans AD1 within GrilleT; otherwise the tee test may set the point on
                ' the opposite stem face.
                If GrilleBar2.DrawStartY - GrilleT < AD1 And GrilleBar2.DrawEndY + GrilleT > AD1 Then
                    'It's a Cross Bar
                    AIntPTs(0) = GrilleBar2.DrawStartX + StemT / 2
                    AIntPTs(1) = AD1
                ElseIf GrilleBar2.DrawStartY + GrilleT > AD1 And GrilleBar2.DrawEndY - GrilleT < AD1 Then
                    'It's a Tee Bar
                    AIntPTs(0) = GrilleBar2.DrawStartX - StemT / 2
                    AIntPTs(1) = AD1
                End If
            End If

        ElseIf GrilleBar2.GrilleBarType = GrilleBarTypes.HORZ Or AreSinglesEqual(GrilleBar2.DrawStartY, GrilleBar2.DrawEndY, 0.0001F) Then
            ' As in the horizontal-against-arc case, the Y band runs from the arc's DrawStartY to
            ' CenterY + Radius, and x is the circle's left-hand root at that y.
            Dim MinXpos As Single = GrilleBar1.DrawStartY
            Dim MaxXpos As Single = GrilleBar1.CenterY + GrilleBar1.Radius
            If GrilleBar2.DrawStartY > MinXpos And GrilleBar2.DrawStartY < MaxXpos Then
                AIntPTs(1) = GrilleBar2.DrawStartY
                AIntPTs(0) = GrilleBar1.CenterX - Math.Sqrt(Math.Pow(GrilleBar1.Radius, 2) - Math.Pow(AIntPTs(1) - GrilleBar1.CenterY, 2))
            End If

        ElseIf GrilleBar2.GrilleBarType = GrilleBarTypes.HORZ Or AreSinglesEqual(GrilleBar2.DrawStartY, GrilleBar2.DrawEndY, 0.0001F) Or GrilleBar2.GrilleBarType = GrilleBarTypes.DIAGONAL Then
            ' Horizontal and level bars are taken by the branch above, so only a DIAGONAL second
            ' bar reaches this arc-against-diagonal case. The start may lie up to 3·GrilleT/4
            ' outside the radius, but the end must lie beyond it.
            Dim AD1 As Double = Math.Sqrt(Math.Pow((GrilleBar1.CenterX - GrilleBar2.DrawStartX), 2) + Math.Pow((GrilleBar1.CenterY - GrilleBar2.DrawStartY), 2))
            Dim AD2 As Double = Math.Sqrt(Math.Pow((GrilleBar1.CenterX - GrilleBar2.DrawEndX), 2) + Math.Pow((GrilleBar1.CenterY - GrilleBar2.DrawEndY), 2))
            ar = Math.Atan(Math.Abs((GrilleBar2.DrawStartY - GrilleBar2.DrawEndY) / (GrilleBar2.DrawStartX - GrilleBar2.DrawEndX)))
            If AD1 <= GrilleBar1.Radius + 3 * GrilleT / 4 And AD2 > GrilleBar1.Radius Then
                Dim Slop1 As Double
                Dim Slop2 As Double
                Dim Slop3 As Double
                Dim Slop4 As Double
                Dim YImagin As Double
                ' The bar's start is shifted by half a stem perpendicular to its direction: X by
                ' StemT/2·sin(ar) and Y by StemT/2·cos(ar). The signs come from the bar's
                ' direction, so the hit is found on the stem's face line.
                If GrilleBar2.DrawStartY < GrilleBar2.DrawEndY Then
                    Slop1 = GrilleBar2.DrawStartX + (StemT / 2 * Math.Sin(ar))
                    Slop2 = GrilleBar2.DrawEndX + (StemT / 2 * Math.Sin(ar))
                Else
                    Slop1 = GrilleBar2.DrawStartX - (StemT / 2 * Math.Sin(ar))
                    Slop2 = GrilleBar2.DrawEndX - (StemT / 2 * Math.Sin(ar))
                End If

                If GrilleBar2.DrawStartX > GrilleBar2.DrawEndX Then
                    Slop3 = GrilleBar2.DrawStartY + (StemT / 2 * Math.Cos(ar))
                    Slop4 = GrilleBar2.DrawEndY + (StemT / 2 * Math.Cos(ar))
                Else
                    Slop3 = GrilleBar2.DrawStartY - (StemT / 2 * Math.Cos(ar))
                    Slop4 = GrilleBar2.DrawEndY - (StemT / 2 * Math.Cos(ar))
                End If

                ' This uses the same construction as the diagonal-against-arc case, with absolute
                ' offsets and a radius grown by RStemT/2. YImagin's sign picks how the along-line
                ' distance AD2 is formed.
                YImagin = Math.Abs(GrilleBar1.CenterX - Slop1) * Math.Tan(ar) - Math.Abs(Slop3 - GrilleBar1.CenterY)
                AD1 = Math.Abs(YImagin) * Math.Cos(ar)

                If YImagin > 0 Then
                    AD2 = Math.Sqrt(Math.Pow(GrilleBar1.Radius + (RStemT / 2), 2) - Math.Pow(AD1, 2)) + Math.Sqrt(Math.Pow(YImagin, 2) - Math.Pow(AD1, 2))
                Else
                    AD2 = (Math.Sqrt(Math.Pow(GrilleBar1.Radius + (RStemT / 2), 2) - Math.Pow(AD1, 2))) - (AD1 * Math.Sin(ar)) / Math.Cos(ar)

                End If
                ' X goes left or right of the centre by the side of the bar's start. Y is placed
                ' above or below by whether the start lies past the centre's Y, with a tie broken
                ' by the bar's X direction.
                If GrilleBar2.DrawStartX < GrilleBar1.CenterX Then
                    AIntPTs(0) = GrilleBar1.CenterX - AD2 * Math.Cos(ar)
                Else
                    AIntPTs(0) = GrilleBar1.CenterX + AD2 * Math.Cos(ar)
                End If
                If GrilleBar2.DrawStartY > GrilleBar1.CenterY Or (Math.Round(GrilleBar2.DrawStartY) = Math.Round(GrilleBar1.CenterY) And GrilleBar2.DrawStartX > GrilleBar2.DrawEndX) Then
                    AIntPTs(1) = GrilleBar1.CenterY - YImagin + AD2 * Math.Sin(ar)
                Else
                    AIntPTs(1) = GrilleBar1.CenterY + YImagin - AD2 * Math.Sin(ar)
                End If
            End If


        Else
            'GrilleBar1 is a RADIUS
            Dim ASegment As ISegment
            ' The radius segment chosen is the first one whose centre is within 1/64 of the bar's
            ' centre and whose radius is no more than 1/64 short of the bar's radius.
            Dim GB1RSeg As RadiusSegment

            'gets the Radius segment for Bar1
            For Each ASegment In GrilleBar1.GrilleBarSegments
                If ASegment.SegmentType = SegmentTypes.RADIUS Then
                    GB1RSeg = DirectCast(DirectCast(ASegment, RadiusSegment).CloneMe(), RadiusSegment)
                    If Math.Abs(GB1RSeg.CenterX - GrilleBar1.CenterX) < 0.015625 And Math.Abs(GB1RSeg.CenterY - GrilleBar1.CenterY) < 0.015625 Then
                        If GB1RSeg.Radius + 0.015625 > GrilleBar1.Radius Then
                            Exit For
                        End If
                    End If
                End If
                ' This reset at the end of each pass leaves GB1RSeg as Nothing unless Exit For
                ' fired, so "no matching segment" shows as Nothing after the loop.
                GB1RSeg = Nothing
            Next
            Dim GB2RSeg As RadiusSegment
            'gets the Radius segment from Bar2
            For Each ASegment In GrilleBar2.GrilleBarSegments
                If ASegment.SegmentType = SegmentTypes.RADIUS Then
                    GB2RSeg = DirectCast(DirectCast(ASegment, RadiusSegment).CloneMe(), RadiusSegment)
                    If Math.Abs(GB2RSeg.CenterX - GrilleBar2.CenterX) < 0.015625 And Math.Abs(GB2RSeg.CenterY - GrilleBar2.CenterY) < 0.015625 Then
                        If GB2RSeg.Radius + 0.015625 > GrilleBar2.Radius Then
                            Exit For
                        End If
                    End If
                End If
                GB2RSeg = Nothing
            Next

            ' Both bars need a matching radius segment; otherwise the sentinel survives to the
            ' end.
            If Not GB1RSeg Is Nothing And Not GB2RSeg Is Nothing Then
                Dim RealPts(1) As Single
                Dim APoint1 As Point = Nothing
                Dim APoint2 As Point = Nothing

                'Reduced the Radius of GB2 to match Grid FatT
                'The radiuses are not reduced when calculating intersection points
                'in both the single and double arc intersection calculations,
                'since teardrop points, shape points and arc radius need to be the same
                'as when the user created the arcs in the grid maker as radiuses.
                GB1RSeg.Radius = GB1RSeg.Radius
                '1.  GetCutDistance, 2. RealIntPts; if IntPts is not on the GB2 - RStemT then get TearDrop Points of GB1
                Dim IntLoop As Integer
                ' Two passes test GB2's radius at the two stem faces. Example: radius 10, GrilleT
                ' 1, RStemT 0.25 gives 9.625 on the first pass and 9.375 on the second, since the
                ' second subtracts RStemT from the first.
                For IntLoop = 0 To 1
                    If IntLoop = 0 Then
                        GB2RSeg.Radius = GB2RSeg.Radius - (GrilleT / 2) + (RStemT / 2)
                    Else
                        GB2RSeg.Radius = GB2RSeg.Radius - RStemT
                    End If
                    ' Of the two circle-circle hits, the first lying on GB1's arc is preferred. If
                    ' neither lies on it, the pass has no candidate.
                    GetAllRadiusRadiusConnectionPoints(GB1RSeg, GB2RSeg, APoint1, APoint2)
                    'See if point 1 on arc, if so assign it to the local value of apoint1
                    If Not APoint1 Is Nothing AndAlso IsPointOnArc(GB1RSeg, APoint1) Then
                        'Point was on the arc, do nothing and let program connect to that point
                    ElseIf Not APoint2 Is Nothing AndAlso IsPointOnArc(GB1RSeg, APoint2) Then
                        'Change APOint1 to the secondary point if the second point is valid
                        'by assigning the value of APoint2 to APoint1
                        APoint1 = APoint2
                    Else
                        APoint1 = Nothing
                    End If
                    RealPts(0) = -999
                    RealPts(1) = -999
                    ' A candidate with either coordinate exactly 0 is ignored, as is a missing
                    ' one.
                    If Not APoint1 Is Nothing AndAlso (Not APoint1.X = 0 And Not APoint1.Y = 0) Then
                        Dim APtAngle As Double
                        APtAngle = GetAngle(GB1RSeg.CenterX, GB1RSeg.CenterY, APoint1.X, APoint1.Y)
                        'Check if the POint found touches the Bar1 Arc
                        Dim a As Integer
                        Dim minanlge As Single
                        Dim maxangle As Single
                        Dim TempAngle As Single
                        ' A negative EndAngle is a clockwise sweep, so the range bounds swap to
                        ' keep minanlge at or below maxangle.
                        If GB1RSeg.EndAngle > 0 Then
                            minanlge = GB1RSeg.StartAngle
                            maxangle = GB1RSeg.StartAngle + GB1RSeg.EndAngle
                        Else
                            minanlge = GB1RSeg.StartAngle + GB1RSeg.EndAngle
                            maxangle = GB1RSeg.StartAngle
                        End If
                        'Needs to try 3 times +0, +2pi, -2pi
                        For a = 0 To 2
                            ' GetAngle returns [0, 2π), while the sweep may run past 2π or below
                            ' 0, so the angle is also tried shifted by ±2π. Example: start 5.5
                            ' with sweep 1.2 covers 5.5 to 6.7; a point at 0.2 only matches as 0.2
                            ' + 2π, about 6.48.
                            If a = 0 Then
                                TempAngle = APtAngle
                            End If
                            If a = 1 Then
                                'Add 2pi starts
                                TempAngle = APtAngle + (2 * Math.PI)
                            End If
                            If a = 2 Then
                                'Subtract 2pi
                                TempAngle = APtAngle - (2 * Math.PI)
                            End If
                            If TempAngle >= minanlge And TempAngle <= maxangle Then
                                'You got the winner
                                RealPts(0) = APoint1.X
                                RealPts(1) = APoint1.Y
                            End If

                        Next
                    End If
                    '2. get the botInt Pt. that's closest and return it
                    If AIntPTs(0) = -999 Or AIntPTs(1) = -999 Then
                        ' The first pass fills the result, even when that is the sentinel. A later
                        ' invalid pass is skipped, and a later valid one replaces the result only
                        ' when it lies nearer to GB1's start endpoint at StartAngle.
                        AIntPTs(0) = RealPts(0)
                        AIntPTs(1) = RealPts(1)
                    Else
                        If RealPts(0) = -999 Or RealPts(1) = -999 Then
                            Continue For
                        Else
                            Dim EndPt(1) As Single
                            EndPt(0) = GB1RSeg.CenterX + (GB1RSeg.Radius * Math.Cos(GB1RSeg.StartAngle))
                            EndPt(1) = GB1RSeg.CenterY + (GB1RSeg.Radius * Math.Sin(GB1RSeg.StartAngle))

                            Dim Length1 As Double = CalcLength(AIntPTs(0), AIntPTs(1), EndPt(0), EndPt(1))
                            Dim Length2 As Double = CalcLength(RealPts(0), RealPts(1), EndPt(0), EndPt(1))
                            If Length1 > Length2 Then
                                AIntPTs(0) = RealPts(0)
                                AIntPTs(1) = RealPts(1)
                            End If
                        End If
                    End If

                Next
            End If
        End If

        ' Any hit within GrilleT/4 of either end of GrilleBar1 is discarded. This also applies to
        ' points found by the branches above.
        Dim LineDist(1) As Double
        LineDist(0) = Math.Sqrt(Math.Pow((GrilleBar1.DrawStartX - AIntPTs(0)), 2) + Math.Pow((GrilleBar1.DrawStartY - AIntPTs(1)), 2))
        LineDist(1) = Math.Sqrt(Math.Pow((GrilleBar1.DrawEndX - AIntPTs(0)), 2) + Math.Pow((GrilleBar1.DrawEndY - AIntPTs(1)), 2))
        If LineDist(0) < GrilleT / 4 Or LineDist(1) < GrilleT / 4 Then
            AIntPTs(0) = -999
            AIntPTs(1) = -999
        End If

        Return AIntPTs
    End Function

    ''' <summary>
    ''' Returns the cut angles in radians for the bar's start and end, {start, end}. Angles under
    ''' one degree become 0. Fewer or more than two parallel segments, or one line paired with one
    ''' arc, leave both at 0.
    ''' </summary>
    Public Function GetCutAngle(ByVal oGB As GrilleBar, ByVal BarT As Single) As Single()
        Dim RetAngle(1) As Single

        Dim ParallelBarT As Single
        Dim FoundLine As LineSegment() = {Nothing, Nothing}
        Dim Temp As Double
        Dim Count As Integer
        Dim FoundArc(1) As RadiusSegment
        ' A positive thickness reported by GetParallelLines through ParallelBarT replaces the BarT
        ' argument.
        Dim ParallelLines As SegmentList = GetParallelLines(oGB, ParallelBarT)
        If ParallelBarT > 0 Then
            BarT = ParallelBarT
        End If
        If ParallelLines.Count = 2 Then
            If ParallelLines(0).SegmentType = SegmentTypes.RADIUS And ParallelLines(1).SegmentType = SegmentTypes.RADIUS Then
                FoundArc(0) = DirectCast(ParallelLines(0), RadiusSegment)
                FoundArc(1) = DirectCast(ParallelLines(1), RadiusSegment)
                Dim TempRSEG As RadiusSegment
                ' The larger-radius arc is placed first. The formulas below then treat FoundArc(0)
                ' as the outer edge.
                If FoundArc(0).Radius < FoundArc(1).Radius Then
                    TempRSEG = FoundArc(0)
                    FoundArc(0) = FoundArc(1)
                    FoundArc(1) = TempRSEG
                End If
                Dim angleDif As Double
                angleDif = FoundArc(1).StartAngle - FoundArc(0).StartAngle
                ' The law of cosines gives the distance between the two arcs' start points on a
                ' shared centre. The law of sines then gives the angle at the outer start point,
                ' the skew of the start cut. The same steps at StartAngle + EndAngle give the end
                ' cut.
                Temp = Math.Sqrt(Math.Pow(FoundArc(0).Radius, 2) + Math.Pow(FoundArc(1).Radius, 2) - (2 * FoundArc(0).Radius * FoundArc(1).Radius * Math.Cos(angleDif)))
                RetAngle(0) = Math.Asin(FoundArc(1).Radius * Math.Sin(angleDif) / Temp)
                angleDif = FoundArc(1).StartAngle + FoundArc(1).EndAngle - (FoundArc(0).StartAngle + FoundArc(0).EndAngle)
                Temp = Math.Sqrt(Math.Pow(FoundArc(0).Radius, 2) + Math.Pow(FoundArc(1).Radius, 2) - (2 * FoundArc(0).Radius * FoundArc(1).Radius * Math.Cos(angleDif)))
                RetAngle(1) = Math.Asin(FoundArc(1).Radius * Math.Sin(angleDif) / Temp)

            ElseIf ParallelLines(0).SegmentType = SegmentTypes.LINE And ParallelLines(1).SegmentType = SegmentTypes.LINE Then
                FoundLine(0) = DirectCast(ParallelLines(0), LineSegment)
                FoundLine(1) = DirectCast(ParallelLines(1), LineSegment)
                'Temp, will be used as Diagonal Length
                Temp = Math.Sqrt(Math.Pow((FoundLine(1).StartX - FoundLine(0).StartX), 2) + Math.Pow((FoundLine(1).StartY - FoundLine(0).StartY), 2))
                ' For straight edges, the distance between matching endpoints is compared with the
                ' bar thickness; a square end has them exactly BarT apart. Example: BarT 1 and
                ' endpoints 1.414 apart give acos(0.707), 45°. Distances below BarT give 0, which
                ' keeps Acos from receiving a value above 1.
                If Temp < BarT Then
                    RetAngle(0) = 0
                Else
                    RetAngle(0) = Math.Acos(BarT / Temp)
                End If

                Temp = Math.Sqrt(Math.Pow((FoundLine(1).EndX - FoundLine(0).EndX), 2) + Math.Pow((FoundLine(1).EndY - FoundLine(0).EndY), 2))
                If Temp < BarT Then
                    RetAngle(1) = 0
                Else
                    RetAngle(1) = Math.Acos(BarT / Temp)
                End If
            End If

        End If
        ' Angles under π/180, one degree, are snapped to exactly 0 so that near-square cuts become
        ' square.
        For Count = 0 To 1
            If Math.Abs(RetAngle(Count)) < Math.PI / 180 Then
                RetAngle(Count) = 0
            End If
        Next
        Return RetAngle
    End Function

    ''' <summary>
    ''' Returns the direction of the line from its start to its end, by the coordinate overload.
    ''' </summary>
    Private Function GetAngle(ByVal oLine As LineSegment) As Double
        Dim DRetV As Double
        DRetV = GetAngle(oLine.StartX, oLine.StartY, oLine.EndX, oLine.EndY)
        Return DRetV
    End Function

    ''' <summary>
    ''' Returns the direction of the bar from its draw start to its draw end, by the coordinate
    ''' overload.
    ''' </summary>
    Private Function GetAngle(ByVal oGB As GrilleBar) As Double
        Dim DRetV As Double
        DRetV = GetAngle(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY)
        Return DRetV
    End Function

    ''' <summary>
    ''' Returns the direction from start to end in [0, 2π). Equal X at 8 decimals is treated as
    ''' vertical: π/2 when Y increases, otherwise 3π/2, which includes coincident points.
    ''' </summary>
    Private Function GetAngle(ByVal TempStartX As Single, ByVal TempStartY As Single, ByVal TempEndX As Single, ByVal TempEndY As Single) As Double
        Dim DRetV As Double
        If Math.Round(TempStartX, 8) = Math.Round(TempEndX, 8) Then
            If TempStartY < TempEndY Then
                DRetV = Math.PI / 2
            Else
                DRetV = Math.PI * (3 / 2)
            End If
        Else
            ' The reference angle from Atan of the absolute slope lies in [0, π/2). It is then
            ' mapped to its quadrant by the signs of dx and dy. Example: (0,0) to (-1,-1) gives π
            ' + π/4 = 5π/4.
            DRetV = Math.Atan(Math.Abs((TempStartY - TempEndY) / (TempStartX - TempEndX)))
            If TempStartX < TempEndX Then
                If TempStartY < TempEndY Then
                    DRetV = DRetV
                Else
                    DRetV = (Math.PI * 2) - DRetV
                End If
            Else
                If TempStartY < TempEndY Then
                    DRetV = Math.PI - DRetV
                Else
                    DRetV = Math.PI + DRetV
                End If
            End If
        End If
        ' A level line running toward larger X comes out as 2π - 0 = 2π. This loop wraps it to 0.
        Do While DRetV >= Math.PI * 2
            DRetV -= Math.PI * 2
        Loop

        Return DRetV
    End Function

#End Region 'CUT



#End Region 'Grids

End Class
