Imports System.Collections.Generic
Imports System.Windows
Imports TormeVex
Partial Public Class GetGrilleBarRoutines

    ''' <summary>
    ''' Returns a grille bar in the shape of a full circle.
    ''' </summary>
    Public Shared Function GetFullCircleGrilleBar(ByVal centerX As Single, _
                                                  ByVal centerY As Single, _
                                                  ByVal radius As Single, _
                                                  ByVal barThickness As Single) As GrilleBar
        ' 60 steps give 61 inner/outer pairs: 122 positions and 60 quads × 6 = 360 indices. The
        ' last pair lies at a full turn, on the first pair's positions, but its V is the full
        ' circumference. This lets the texture meet at a seam instead of running back to 0 across
        ' the last quad.
        Dim gb As New GrilleBar
        gb.StartTouch = True
        gb.EndTouch = True
        gb.GrilleBarType = GrilleBarTypes.FullCircle

        Dim halfBarThickness As Single = barThickness / 2
        Dim largerRadiusSeg As New RadiusSegment(radius + halfBarThickness, centerX, centerY, 0, 6.283185F)
        Dim smallerRadiusSeg As New RadiusSegment(radius - halfBarThickness, centerX, centerY, 0, 6.283185F)

        Dim numPositions As Integer = NUM_OF_POSITIONS_IN_FULL_CIRCLE_GRILLE
        gb.Positions = New List(Of Windows.Point)(numPositions)
        gb.RelativeTextureCoordinates = New List(Of Windows.Point)(numPositions)
        gb.TriangleIndices = New List(Of Integer)

        ' Step is 2π / 60, about 0.1047 rad (6°).
        Dim angle As Double = 6.283185F / numPositions
        Dim currAngle As Double = 0
        Dim smallerRadius As Double = radius - halfBarThickness
        Dim largerRadius As Double = radius + halfBarThickness

        ' First two points.
        gb.Positions.Add(New Windows.Point(centerX + smallerRadius * Math.Cos(currAngle), centerY + smallerRadius * Math.Sin(currAngle)))
        ' U is 0 on the inner rim and barThickness on the outer rim.
        gb.RelativeTextureCoordinates.Add(New Windows.Point(0, 0))
        gb.Positions.Add(New Windows.Point(centerX + largerRadius * Math.Cos(currAngle), centerY + largerRadius * Math.Sin(currAngle)))
        gb.RelativeTextureCoordinates.Add(New Windows.Point(barThickness, 0))
        currAngle += angle

        ' V along each rim is the turned fraction times that rim's circumference. Example: radius
        ' 10 with thickness 2 gives an inner radius of 9 and a circumference of about 56.55, so i
        ' = 30 gives about 28.27.
        Dim smallerCircumference As Double = 6.283185958862305 * smallerRadius
        Dim largerCircumference As Double = 6.283185958862305 * largerRadius

        For i As Integer = 1 To numPositions
            gb.Positions.Add(New Windows.Point(centerX + smallerRadius * Math.Cos(currAngle), centerY + smallerRadius * Math.Sin(currAngle)))
            gb.RelativeTextureCoordinates.Add(New Windows.Point(0, i / numPositions * smallerCircumference))
            gb.Positions.Add(New Windows.Point(centerX + largerRadius * Math.Cos(currAngle), centerY + largerRadius * Math.Sin(currAngle)))
            gb.RelativeTextureCoordinates.Add(New Windows.Point(barThickness, i / numPositions * largerCircumference))

            If angle > 0 Then
                ' Count-4 and Count-3 are the previous inner and outer points, Count-2 and Count-1
                ' the current ones. The two triangles cover the quad between them.
                gb.TriangleIndices.Add(gb.Positions.Count - 4)
                gb.TriangleIndices.Add(gb.Positions.Count - 3)
                gb.TriangleIndices.Add(gb.Positions.Count - 1)

                gb.TriangleIndices.Add(gb.Positions.Count - 1)
                gb.TriangleIndices.Add(gb.Positions.Count - 2)
                gb.TriangleIndices.Add(gb.Positions.Count - 4)
            Else
                gb.TriangleIndices.Add(gb.Positions.Count - 4)
                gb.TriangleIndices.Add(gb.Positions.Count - 1)
                gb.TriangleIndices.Add(gb.Positions.Count - 3)

                gb.TriangleIndices.Add(gb.Positions.Count - 1)
                gb.TriangleIndices.Add(gb.Positions.Count - 4)
                gb.TriangleIndices.Add(gb.Positions.Count - 2)
            End If

            currAngle += angle
        Next
        gb.GrilleBarSegments.AddRadiusSegment(largerRadiusSeg)
        gb.GrilleBarSegments.AddRadiusSegment(smallerRadiusSeg)
        Return gb
    End Function

    ''' <summary>
    ''' Returns a grille bar in the shape of a full circle with internal noodles.
    ''' </summary>
    Public Shared Function GetFullCircleGrilleBar(ByVal centerX As Single, _
                                                  ByVal centerY As Single, _
                                                  ByVal radius As Single, _
                                                  ByVal barThickness As Single, _
                                                  ByVal internalBarThickness As Single) As GrilleBar
        ' Both circles share center and radius. Only the outline segments of the internally sized
        ' one are kept, as GrilleBarSegmentsInternal; its mesh is dropped, and the returned mesh
        ' uses barThickness.
        Dim gb As GrilleBar = GetFullCircleGrilleBar(centerX, centerY, radius, barThickness)
        Dim internalGb As GrilleBar = GetFullCircleGrilleBar(centerX, centerY, radius, internalBarThickness)
        gb.GrilleBarSegmentsInternal = internalGb.GrilleBarSegments

        Return gb
    End Function

    ''' <summary>
    ''' Orders the bar's outline. It starts with the smaller arc, then keeps attaching the
    ''' intersection whose start or end lies within tolerance of the current end, flipping it when
    ''' matched by its end. It closes with the larger arc when no intersection fits. Matched entries
    ''' are removed from alIntersections.
    ''' </summary>
    Private Shared Sub ConstructRadiusGrilleBar(ByRef oGB As GrilleBar, _
                                                ByVal alIntersections As SegmentList, _
                                                ByVal oLargerRad As RadiusSegment, _
                                                ByVal oSmallerRad As RadiusSegment, _
                                                ByVal fMaxTolerance As Single)
        'This is a general algorithm that will be used to build any grille bar that doesn't fall into the full circle criteria 
        'It understands both point to point intersections and there is no particular assumption made about the points of inspections
        'for this routine, that has not been inspected previously by the CheckGrilleBar method, therefore this routine does not need to parse the segments

        Dim bClosed As Boolean
        Dim fTolerance As Single = Single.MaxValue
        Dim pEndPoint As System.Drawing.PointF
        Dim pStartPoint As System.Drawing.PointF
        Dim nNumOfSegs As Integer

        Dim fDistance As Single
        Dim j As Integer
        Dim oSeg As ISegment

        Dim oLS As LineSegment
        Dim oRS As RadiusSegment

        'Since we don't know how many noodles will be intersect our radius circle we will guess the maximum amount of tolerance(defined in MAXTOLERANCE)
        'This will be achieved by figuring out the smallest line segment from the list of intersections
        'Then compare it with the Maxtolerance and take the smallest of the two
        For j = 0 To alIntersections.Count - 1
            oSeg = CType(alIntersections(j), ISegment)
            fDistance = Geometry.Distance(oSeg.GetStartPoint, oSeg.GetEndPoint)
            ' Tolerance is the shortest non-zero intersection length, because zero-length entries
            ' are skipped. It is then capped at fMaxTolerance and halved. Example: lengths 0, 3
            ' and 5 with fMaxTolerance 4 give 3, then 1.5. An empty list leaves Single.MaxValue,
            ' so the result is fMaxTolerance / 2.
            fTolerance = If(fTolerance < fDistance OrElse fDistance = 0, fTolerance, fDistance)
        Next
        'This is a fudge factor since we wanted to achieve some level of accuracy with interpreting what type of join were dealing with inthis drawing
        'That's MAXTOLERANCE(only points not long segments)
        fTolerance = If(fTolerance > fMaxTolerance, fMaxTolerance, fTolerance)
        'We want each side of an intersection not the breath of the whole intersection included in the tolerance
        fTolerance /= 2

        'Let's build points not worry about duplicates at this stage
        BuildRadiusGrilleBarPoints(oGB, alIntersections, oLargerRad, oSmallerRad, fTolerance)

        'Method does not matter which circle we start with lets start with the smaller
        oSeg = oSmallerRad
        ' Positions were built from the full intersection list above. The chaining below removes
        ' entries from alIntersections, so these two steps cannot swap order.
        oGB.GrilleBarSegments.Add(CType(oSeg, ISegment))
        pStartPoint = oSeg.GetStartPoint
        pEndPoint = oSeg.GetEndPoint
        ' Count is taken before any removal: one pass per intersection plus two for the arcs. Each
        ' pass attaches at most one segment.
        nNumOfSegs = (alIntersections.Count + 2)

        For j = 0 To nNumOfSegs - 1
            bClosed = False
            'has a segment been closed or found
            Dim i As Integer
            For i = 0 To alIntersections.Count - 1
                oSeg = alIntersections(i)
                Select Case oSeg.SegmentType
                    Case SegmentTypes.LineSegment
                        If Geometry.Distance(pEndPoint, oSeg.GetStartPoint) < fTolerance Then
                            oGB.GrilleBarSegments.Add(oSeg)
                            pEndPoint = oSeg.GetEndPoint
                            ' Exit For right after RemoveAt is required. The loop's upper bound
                            ' was fixed at its start, so continuing would skip the entry that
                            ' moved into slot i and index past the shortened list.
                            alIntersections.RemoveAt(i)
                            bClosed = True
                            Exit For
                        ElseIf Geometry.Distance(pEndPoint, oSeg.GetEndPoint) < fTolerance Then
                            oLS = CType(oSeg, LineSegment)
                            ' A reversed line is a new LineSegment with its ends swapped; the
                            ' entry itself is left unchanged.
                            oGB.GrilleBarSegments.Add(New LineSegment(oLS.EndX, oLS.EndY, oLS.StartX, oLS.StartY))
                            pEndPoint = oSeg.GetStartPoint
                            alIntersections.RemoveAt(i)
                            bClosed = True
                            Exit For
                        End If
                    Case SegmentTypes.RadiusSegment
                        If Geometry.Distance(pEndPoint, oSeg.GetStartPoint) < fTolerance Then
                            oGB.GrilleBarSegments.Add(oSeg)
                            pEndPoint = oSeg.GetEndPoint
                            alIntersections.RemoveAt(i)
                            bClosed = True
                            Exit For
                        ElseIf Geometry.Distance(pEndPoint, oSeg.GetEndPoint) < fTolerance Then
                            'Handle Special case RadiusSegment point swap
                            oRS = CType(oSeg, RadiusSegment)
                            ' Reverses the arc in place so it can follow the current end. The
                            ' start moves to the old end angle and the sweep changes sign, so the
                            ' same points are traced. Example: start 0.5 with sweep 1.0 becomes
                            ' start 1.5 with sweep -1.0.
                            oRS.StartAngle = oRS.StartAngle + oRS.EndAngle
                            oRS.EndAngle *= -1
                            oGB.GrilleBarSegments.Add(oRS)
                            pEndPoint = oSeg.GetEndPoint
                            alIntersections.RemoveAt(i)
                            bClosed = True
                            Exit For
                        End If
                End Select
            Next i

            ' The larger arc is added only on a pass where no intersection matched and its start
            ' is near the current end. When oLargerRad is Nothing, the chain ends with the last
            ' matched intersection.
            If Not bClosed AndAlso Not oLargerRad Is Nothing AndAlso Geometry.Distance(oLargerRad.GetStartPoint, pEndPoint) < fTolerance Then
                'Got to the bottom of the list without closing it must be closed with this circle segment then 
                oGB.GrilleBarSegments.AddRadiusSegment(oLargerRad)
                pEndPoint = oLargerRad.GetEndPoint
            End If
        Next j
    End Sub

#Region "New Algorithm"
    ''' <summary>
    ''' This method builds positions for Radius GrilleBars.
    ''' It assumes that the Grille Bar has already
    ''' been checked and is valid.  
    ''' </summary>
    Public Shared Sub BuildRadiusGrilleBarPoints(ByVal grilleBar As GrilleBar, _
                                                 ByVal intersections As SegmentList, _
                                                 ByVal largerRadius As RadiusSegment, _
                                                 ByVal smallerRadius As RadiusSegment, _
                                                 ByVal tolerance As Single)

        ' Each rim's EndAngle is used as its sweep, split into 30 steps. Before any intersection
        ' is joined this gives 31 pairs: 62 positions and 30 quads × 6 = 180 indices. Positions 0
        ' and 1 are the smaller and larger rim at the first end. Texture U runs from 0 on the
        ' smaller rim to the rim gap on the larger; V is arc length.
        Dim NUM_OF_POSITIONS As Integer = NUM_OF_POSITIONS_IN_RADIUS_GRILLE
        grilleBar.Positions = New List(Of Windows.Point)(NUM_OF_POSITIONS * 2)
        grilleBar.RelativeTextureCoordinates = New List(Of Windows.Point)(NUM_OF_POSITIONS * 2)
        grilleBar.TriangleIndices = New List(Of Integer)

        Dim currLargerAngle As Double = largerRadius.StartAngle
        Dim currSmallAngle As Double = smallerRadius.StartAngle
        Dim segLengthLarger As Double = largerRadius.EndAngle / NUM_OF_POSITIONS
        Dim segLengthSmall As Double = smallerRadius.EndAngle / NUM_OF_POSITIONS

        ' When the two rims sweep in opposite directions, the smaller rim is walked from its far
        ' end with the step negated. Each step then pairs inner and outer points at the same place
        ' along the bar, so the quads do not cross. Example: smaller start 1.2 with sweep -1.2
        ' gives a first angle of 0 and a step of +0.04. Both branches do the same thing.
        If largerRadius.EndAngle < 0 AndAlso smallerRadius.EndAngle > 0 Then
            currSmallAngle += smallerRadius.EndAngle
            segLengthSmall *= -1
        ElseIf largerRadius.EndAngle > 0 AndAlso smallerRadius.EndAngle < 0 Then
            currSmallAngle += smallerRadius.EndAngle
            segLengthSmall *= -1
        End If

        Dim smallPoint As New Windows.Point(smallerRadius.CenterX + smallerRadius.Radius * Math.Cos(currSmallAngle), _
                                    smallerRadius.CenterY + smallerRadius.Radius * Math.Sin(currSmallAngle))
        Dim largePoint As New Windows.Point(largerRadius.CenterX + largerRadius.Radius * Math.Cos(currLargerAngle), _
                                    largerRadius.CenterY + largerRadius.Radius * Math.Sin(currLargerAngle))

        ' The start point of a radius segment may not be the smaller of the 2 radii,
        ' but start and end points are built smaller radius first (to avoid duplicates).
        ' To simplify things later, we will reassign the indices so that the smaller radius
        ' point is always index 0 and larger is 1.
        Dim smallPointIndex As Integer = 0
        Dim largePointIndex As Integer = 1

        grilleBar.Positions.Add(smallPoint)
        grilleBar.RelativeTextureCoordinates.Add(New Windows.Point(0, 0))
        grilleBar.Positions.Add(largePoint)
        grilleBar.RelativeTextureCoordinates.Add(New Windows.Point(largerRadius.Radius - smallerRadius.Radius, 0))

        ' V at step i is i/30 of the rim's arc length r·|sweep|. Example: radius 10 with sweep 1.5
        ' gives 15, so step 10 gets 5.
        Dim defSmallWidth As Double = smallerRadius.Radius * Math.Abs(smallerRadius.EndAngle)
        Dim defLargeWidth As Double = largerRadius.Radius * Math.Abs(largerRadius.EndAngle)

        Dim i As Integer
        For i = 1 To NUM_OF_POSITIONS
            currSmallAngle += segLengthSmall
            currLargerAngle += segLengthLarger

            grilleBar.Positions.Add(New Windows.Point(smallerRadius.CenterX + smallerRadius.Radius * Math.Cos(currSmallAngle), _
                                          smallerRadius.CenterY + smallerRadius.Radius * Math.Sin(currSmallAngle)))
            grilleBar.RelativeTextureCoordinates.Add(New Windows.Point(0, i / NUM_OF_POSITIONS * defSmallWidth))
            grilleBar.Positions.Add(New Windows.Point(largerRadius.CenterX + largerRadius.Radius * Math.Cos(currLargerAngle), _
                                              largerRadius.CenterY + largerRadius.Radius * Math.Sin(currLargerAngle)))
            grilleBar.RelativeTextureCoordinates.Add(New Windows.Point(largerRadius.Radius - smallerRadius.Radius, i / NUM_OF_POSITIONS * defLargeWidth))
            ' Count-4 and Count-3 are the previous smaller and larger points, Count-2 and Count-1
            ' the current ones. Both index orders below cover that same quad, with opposite
            ' winding.
            Dim currPointCount As Integer = grilleBar.Positions.Count
            If segLengthLarger > 0 Then
                grilleBar.TriangleIndices.AddRange(New Integer() {currPointCount - 4, _
                         currPointCount - 3, _
                         currPointCount - 1, _
                         currPointCount - 1, _
                         currPointCount - 2, _
                         currPointCount - 4})
            Else
                grilleBar.TriangleIndices.AddRange(New Integer() {currPointCount - 4, _
                         currPointCount - 1, _
                         currPointCount - 3, _
                         currPointCount - 1, _
                         currPointCount - 4, _
                         currPointCount - 2})
            End If

        Next

        ' smallStart and largeStart index the last pair, at the far end of the arcs. They are
        ' taken before any intersection appends positions, so these indices and 0/1 stay valid
        ' below.
        Dim smallStart As Integer = grilleBar.Positions.Count - 2
        Dim largeStart As Integer = grilleBar.Positions.Count - 1
        Dim smallStartPoint As Windows.Point = grilleBar.Positions(smallStart)
        Dim largeStartPoint As Windows.Point = grilleBar.Positions(largeStart)

        ' Each intersection is classified by which bar-end corner its start lies within tolerance
        ' of, and only then by its end. The first match wins. A segment near no corner adds
        ' nothing.
        For Each seg As ISegment In intersections

            ' Check for duplicates.
            Dim startPoint As System.Drawing.PointF = seg.GetStartPoint()
            Dim endPoint As System.Drawing.PointF = seg.GetEndPoint()

            If Geometry.Distance(startPoint, smallPoint) < tolerance Then
                ' With both ends on the same bar end's corners, a line segment is the end edge
                ' that the strip already covers. Only an arc needs a fan to fill the area between
                ' it and that edge.
                If Geometry.Distance(endPoint, largePoint) < tolerance Then
                    ' End is the same as largePoint. Do nothing for Line Segment, segment is already a part of bar.
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Small Radius, End on Large Radius
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, smallPoint, largePoint, smallPointIndex, largePointIndex, CType(seg, RadiusSegment))
                    End If
                Else
                    ' End is an inset point.
                    Dim endTolPoint As New Windows.Point((largePoint.X + smallPoint.X) / 2, (largePoint.Y + smallPoint.Y) / 2)
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Small Radius, End is somewhere in middle(indeterminate)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, smallPoint, endTolPoint, smallPointIndex, -1, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start on Small Radius, End is somewhere in middle
                        AddRadiusGrilleBarLineIntersection(grilleBar, smallPoint, endTolPoint, smallPointIndex, -1, New Windows.Point(endPoint.X, endPoint.Y))
                    End If
                End If
            ElseIf Geometry.Distance(startPoint, smallStartPoint) < tolerance Then
                If Geometry.Distance(endPoint, largeStartPoint) < tolerance Then
                    ' End is the same as largeStartPoint. Do nothing for Line Segment, segment is already a part of bar.
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Smaller Radius, End on Large Radius
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, smallStartPoint, largeStartPoint, smallStart, largeStart, CType(seg, RadiusSegment))
                    End If
                Else
                    ' End is an inset point.
                    Dim endTolPoint As New Windows.Point((largeStartPoint.X + smallStartPoint.X) / 2, (largeStartPoint.Y + smallStartPoint.Y) / 2)
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Small Radius, End is somewhere in middle(indeterminate)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, smallStartPoint, endTolPoint, smallStart, -1, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start on Small Radius, End is somewhere in middle
                        AddRadiusGrilleBarLineIntersection(grilleBar, smallStartPoint, endTolPoint, smallStart, -1, New Windows.Point(endPoint.X, endPoint.Y))
                    End If
                End If
            ElseIf Geometry.Distance(startPoint, largePoint) < tolerance Then
                If Geometry.Distance(endPoint, smallPoint) < tolerance Then
                    ' End is previous, do nothing for Line Segment
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Large Radius, End on Small Radius
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, largePoint, smallPoint, largePointIndex, smallPointIndex, CType(seg, RadiusSegment))
                    End If
                Else
                    ' End is an inset point.
                    Dim endTolPoint As New Windows.Point((largePoint.X + smallPoint.X) / 2, (largePoint.Y + smallPoint.Y) / 2)
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Large Radius, End is somewhere in middle(indeterminate)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, largePoint, endTolPoint, largePointIndex, -1, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start on Large Radius, End is somewhere in middle
                        AddRadiusGrilleBarLineIntersection(grilleBar, largePoint, endTolPoint, largePointIndex, -1, New Windows.Point(endPoint.X, endPoint.Y))
                    End If
                End If
            ElseIf Geometry.Distance(startPoint, largeStartPoint) < tolerance Then
                If Geometry.Distance(endPoint, smallStartPoint) < tolerance Then
                    ' End is previous, do nothing for Line Segment
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Large Radius, End on Small Radius
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, largeStartPoint, smallStartPoint, largeStart, smallStart, CType(seg, RadiusSegment))
                    End If
                Else
                    ' End is an inset point.
                    Dim endTolPoint As New Windows.Point((largeStartPoint.X + smallStartPoint.X) / 2, (largeStartPoint.Y + smallStartPoint.Y) / 2)
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start on Large Radius, End is somewhere in middle(indeterminate)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, largeStartPoint, endTolPoint, largeStart, -1, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start on Large Radius, End is somewhere in middle
                        AddRadiusGrilleBarLineIntersection(grilleBar, largeStartPoint, endTolPoint, largeStart, -1, New Windows.Point(endPoint.X, endPoint.Y))
                    End If

                End If
            ElseIf Geometry.Distance(endPoint, smallPoint) < tolerance Then
                If Geometry.Distance(startPoint, largePoint) > tolerance Then
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start in Middle(Indeterminate), End on SmallRadius
                        Dim startTolPoint As New Windows.Point((largePoint.X + smallPoint.X) / 2, (largePoint.Y + smallPoint.Y) / 2)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, startTolPoint, smallPoint, -1, smallPointIndex, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start in Middle , End on Small Radius
                        Dim startTolPoint As New Windows.Point((largePoint.X + smallPoint.X) / 2, (largePoint.Y + smallPoint.Y) / 2)
                        AddRadiusGrilleBarLineIntersection(grilleBar, startTolPoint, smallPoint, -1, smallPointIndex, New Windows.Point(startPoint.X, startPoint.Y))
                    End If
                End If
            ElseIf Geometry.Distance(endPoint, smallStartPoint) < tolerance Then
                If Geometry.Distance(startPoint, largeStartPoint) > tolerance Then
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start in Middle(Indeterminate), End on SmallRadius
                        Dim startTolPoint As New Windows.Point((largeStartPoint.X + smallStartPoint.X) / 2, (largeStartPoint.Y + smallStartPoint.Y) / 2)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, startTolPoint, smallStartPoint, -1, smallStart, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start in Middle , End on Small Radius
                        Dim startTolPoint As New Windows.Point((largeStartPoint.X + smallStartPoint.X) / 2, (largeStartPoint.Y + smallStartPoint.Y) / 2)
                        AddRadiusGrilleBarLineIntersection(grilleBar, startTolPoint, smallStartPoint, -1, smallStart, New Windows.Point(startPoint.X, startPoint.Y))
                    End If
                End If
            ElseIf Geometry.Distance(endPoint, largePoint) < tolerance Then
                If Geometry.Distance(startPoint, smallPoint) > tolerance Then
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start in Middle(Indeterminate), End on Large Radius
                        Dim startTolPoint As New Windows.Point((smallPoint.X + largePoint.X) / 2, (smallPoint.Y + largePoint.Y) / 2)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, startTolPoint, largePoint, -1, largePointIndex, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start in Middle , End on Large Radius
                        Dim startTolPoint As New Windows.Point((smallPoint.X + largePoint.X) / 2, (smallPoint.Y + largePoint.Y) / 2)
                        AddRadiusGrilleBarLineIntersection(grilleBar, startTolPoint, largePoint, -1, largePointIndex, New Windows.Point(startPoint.X, startPoint.Y))
                    End If
                End If
            ElseIf Geometry.Distance(endPoint, largeStartPoint) < tolerance Then
                If Geometry.Distance(startPoint, smallStartPoint) > tolerance Then
                    If seg.SegmentType = SegmentTypes.RadiusSegment Then
                        'Add Start in Middle(Indeterminate), End on Large Radius
                        Dim startTolPoint As New Windows.Point((smallStartPoint.X + largeStartPoint.X) / 2, (smallStartPoint.Y + largeStartPoint.Y) / 2)
                        AddRadiusGrilleBarRadiusIntersection(grilleBar, startTolPoint, largeStartPoint, -1, largeStart, CType(seg, RadiusSegment))
                    ElseIf seg.SegmentType = SegmentTypes.LineSegment Then
                        'Add Start in Middle , End on Large Radius
                        Dim startTolPoint As New Windows.Point((smallStartPoint.X + largeStartPoint.X) / 2, (smallStartPoint.Y + largeStartPoint.Y) / 2)
                        AddRadiusGrilleBarLineIntersection(grilleBar, startTolPoint, largeStartPoint, -1, largeStart, New Windows.Point(startPoint.X, startPoint.Y))
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one triangle joining a line segment's off-corner endpoint to the bar end. newPoint is
    ''' always appended. A connection index of -1 appends that point too; otherwise the existing
    ''' position is reused. All appended points share one texture coordinate.
    ''' </summary>
    Private Shared Sub AddRadiusGrilleBarLineIntersection(ByVal grilleBar As GrilleBar, _
                                                          ByVal connectionPointStart As Windows.Point, _
                                                          ByVal connectionPointEnd As Windows.Point, _
                                                          ByVal connectionPointStartIndex As Integer, _
                                                          ByVal connectionPointEndIndex As Integer, _
                                                          ByVal newPoint As Windows.Point)

        ' *** Determine a grill texture coordinate for the line segment.
        Dim grilleTextureCoordinate As Windows.Point
        If connectionPointStartIndex >= 0 Then
            ' Use the existing coord so that normally we don't have
            ' to calculate what the texture coordinate should be.
            grilleTextureCoordinate = grilleBar.RelativeTextureCoordinates(connectionPointStartIndex)
        ElseIf connectionPointEndIndex >= 0 Then
            ' Try the end port's coord.
            grilleTextureCoordinate = grilleBar.RelativeTextureCoordinates(connectionPointEndIndex)
        Else
            ' We will just use 0,0.
            grilleTextureCoordinate = New Windows.Point(0, 0)
        End If


        ' *** Built triangle.
        Dim tempPoints As New List(Of Windows.Point)(3)
        Dim tempIndices As New List(Of Integer)(3)

        ' Start point, connection.
        tempPoints.Add(connectionPointStart)
        ' Each index is read right after its Add, so it refers to the position just appended.
        If connectionPointStartIndex < 0 Then
            ' Uncommon, mark it.
            grilleBar.Positions.Add(connectionPointStart)
            grilleBar.RelativeTextureCoordinates.Add(grilleTextureCoordinate)
            tempIndices.Add(grilleBar.Positions.Count - 1)
        Else
            ' Common, already added this as part of the grille.
            tempIndices.Add(connectionPointStartIndex)
        End If

        ' New point.
        tempPoints.Add(newPoint)
        grilleBar.Positions.Add(newPoint)
        grilleBar.RelativeTextureCoordinates.Add(grilleTextureCoordinate)
        tempIndices.Add(grilleBar.Positions.Count - 1)

        ' End point, connection.
        tempPoints.Add(connectionPointEnd)
        If connectionPointEndIndex < 0 Then
            ' Uncommon, mark it.
            grilleBar.Positions.Add(connectionPointEnd)
            grilleBar.RelativeTextureCoordinates.Add(grilleTextureCoordinate)
            tempIndices.Add(grilleBar.Positions.Count - 1)
        Else
            ' Common, already added this as part of the grille.
            tempIndices.Add(connectionPointEndIndex)
        End If

        ' tempPoints serve only to decide winding. When they run clockwise, the indices are
        ' reversed so the triangle is counter-clockwise, as in the arc fans.
        If Geometry.PointsAreClockwise(tempPoints) Then
            tempIndices.Reverse()
        End If
        grilleBar.TriangleIndices.AddRange(tempIndices)
    End Sub

    ''' <summary>
    ''' Fills the area between an intersecting arc and the bar's end with a fan of triangles. A
    ''' connection index of -1 means that point is not yet in Positions and gets appended; a
    ''' non-negative index reuses the existing position.
    ''' </summary>
    Private Shared Sub AddRadiusGrilleBarRadiusIntersection(ByVal grilleBar As GrilleBar, _
                                                            ByVal connectionPointStart As Windows.Point, _
                                                            ByVal connectionPointEnd As Windows.Point, _
                                                            ByVal connectionPointStartIndex As Integer, _
                                                            ByVal connectionPointEndIndex As Integer, _
                                                            ByVal intersectSegment As RadiusSegment)

        ' *** Build list of points.
        Dim points As New List(Of Windows.Point)(7)

        ' Start point, connection.
        If connectionPointStartIndex < 0 Then
            ' Not a common connection point.
            points.Add(connectionPointStart)
        End If

        ' Get middle intermediate points.
        Dim newPoints As List(Of Windows.Point) = GetPointsForRadiusGrilleBarRadiusIntersection(intersectSegment, connectionPointStartIndex < 0, connectionPointEndIndex < 0)
        ' At most seven points: start, up to five arc points, and end.
        points.AddRange(newPoints)

        ' End point, connection.
        points.Add(connectionPointEnd)
        If connectionPointStartIndex >= 0 Then
            ' Do it at the end to keep clockwise/counterclockwise calculation working properly.
            points.Add(connectionPointStart)
        End If

        Dim reverseWinding As Boolean = False
        If Geometry.PointsAreClockwise(points) Then
            ' Convert to counter clockwise.
            reverseWinding = True
        End If


        ' *** Built triangle.
        Dim tempIndices As New List(Of Integer)((points.Count - 1) * 3)
        Dim i As Integer, translatedIndex As Integer

        ' First point is always index 0, it is always the connection point.
        For i = 0 To points.Count - 2
            ' Fan around points(0): each triangle uses points 0, i and i+1.
            tempIndices.Add(0)
            tempIndices.Add(i)
            tempIndices.Add(i + 1)
        Next

        ' Translate intermediate point index to the real grille point index.
        For i = 0 To tempIndices.Count - 1
            translatedIndex = tempIndices(i)

            ' Exact equality finds the connection points because they were put into points
            ' unchanged. Any other point maps to Positions.Count plus its place in points, so the
            ' appends below have to follow the same order.
            If connectionPointStartIndex >= 0 AndAlso
               points(translatedIndex) = connectionPointStart Then
                ' Translated index for start point.
                tempIndices(i) = connectionPointStartIndex
            ElseIf connectionPointEndIndex >= 0 AndAlso
                   points(translatedIndex) = connectionPointEnd Then
                ' Translated index for end point.
                tempIndices(i) = connectionPointEndIndex
            Else
                ' Use regular translation.
                tempIndices(i) = translatedIndex + grilleBar.Positions.Count
            End If
        Next

        ' *** Add triangle.
        ' Arbitrary decision to break texture coordinates along intermediate points.
        Dim grilleTextureCoordinate As Windows.Point
        ' Every position this fan appends shares one texture coordinate. It comes from the start
        ' connection if that is already in the bar, else the end connection, else (0,0).
        If connectionPointStartIndex >= 0 Then
            ' Use the existing coord so that normally we don't have
            ' to calculate what the texture coordinate should be.
            grilleTextureCoordinate = grilleBar.RelativeTextureCoordinates(connectionPointStartIndex)
        ElseIf connectionPointEndIndex >= 0 Then
            ' Try the end port's coord.
            grilleTextureCoordinate = grilleBar.RelativeTextureCoordinates(connectionPointEndIndex)
        Else
            ' We will just use 0,0.
            grilleTextureCoordinate = New Windows.Point(0, 0)
        End If

        ' Start point.
        If connectionPointStartIndex < 0 Then
            grilleBar.Positions.Add(connectionPointStart)
            grilleBar.RelativeTextureCoordinates.Add(grilleTextureCoordinate)
        End If
        ' Intermediate point.
        grilleBar.Positions.AddRange(newPoints)
        For i = 0 To newPoints.Count - 1
            grilleBar.RelativeTextureCoordinates.Add(grilleTextureCoordinate)
        Next
        ' End point.
        If connectionPointEndIndex < 0 Then
            grilleBar.Positions.Add(connectionPointEnd)
            grilleBar.RelativeTextureCoordinates.Add(grilleTextureCoordinate)
        End If

        If reverseWinding Then
            tempIndices.Reverse()
        End If
        grilleBar.TriangleIndices.AddRange(tempIndices)
    End Sub

    ''' <summary>
    ''' Returns points along the intersecting arc for the fan. The three quarter points are always
    ''' returned. Each end point is returned only when the caller has no existing position for that
    ''' connection.
    ''' </summary>
    Private Shared Function GetPointsForRadiusGrilleBarRadiusIntersection(ByVal radiusSegment As RadiusSegment, _
                                                                          ByVal includeStart As Boolean, _
                                                                          ByVal includeEnd As Boolean) As List(Of Windows.Point)
        Dim points As New List(Of Windows.Point)
        Dim NUM_OF_INTERMEDIATE_POINTS As Integer = 3
        ' Walks from the arc's end angle back to StartAngle in quarter sweeps. Example: start 0
        ' with sweep 1.0 gives 1.0 (only with includeStart), then 0.75, 0.5 and 0.25, then 0 (only
        ' with includeEnd).
        Dim segLength As Double = -radiusSegment.EndAngle / (NUM_OF_INTERMEDIATE_POINTS + 1)
        Dim currAngle As Double = radiusSegment.StartAngle + radiusSegment.EndAngle

        Dim i As Integer
        If includeStart Then
            points.Add(New Windows.Point(radiusSegment.CenterX + radiusSegment.Radius * Math.Cos(currAngle), _
                                 radiusSegment.CenterY + radiusSegment.Radius * Math.Sin(currAngle)))
        End If
        currAngle += segLength
        For i = 0 To NUM_OF_INTERMEDIATE_POINTS - 1
            points.Add(New Windows.Point(radiusSegment.CenterX + radiusSegment.Radius * Math.Cos(currAngle), _
                                 radiusSegment.CenterY + radiusSegment.Radius * Math.Sin(currAngle)))
            currAngle += segLength
        Next
        If includeEnd Then
            points.Add(New Windows.Point(radiusSegment.CenterX + radiusSegment.Radius * Math.Cos(currAngle), _
                                 radiusSegment.CenterY + radiusSegment.Radius * Math.Sin(currAngle)))
        End If

        Return points
    End Function

    ''' <summary>
    ''' Wraps a segment, each segment of a GrilleBar, or each entry of a SegmentList in its own
    ''' SegPair. Any other type, and Nothing, gives an empty list.
    ''' </summary>
    Private Function GetSegPairs(ByVal touchObj As Object) As ArrayList
        Dim alSegPairList As New ArrayList
        Dim oSegPair As SegPair
        If TypeOf touchObj Is ISegment Then
            oSegPair = New SegPair
            oSegPair.segment = CType(touchObj, ISegment)
            alSegPairList.Add(oSegPair)
        ElseIf TypeOf touchObj Is GrilleBar Then
            For Each seg As ISegment In CType(touchObj, GrilleBar).GrilleBarSegments
                oSegPair = New SegPair
                oSegPair.segment = seg
                alSegPairList.Add(oSegPair)
            Next
        ElseIf TypeOf touchObj Is SegmentList Then
            For Each seg As ISegment In CType(touchObj, SegmentList)
                oSegPair = New SegPair
                oSegPair.segment = seg
                alSegPairList.Add(oSegPair)
            Next
        End If
        Return alSegPairList
    End Function

    Private Shared Function GetSegments(ByVal touchObj As Object) As SegmentList
        Dim seglist As New SegmentList
        If TypeOf touchObj Is ISegment Then
            seglist.Add(touchObj)
        ElseIf TypeOf touchObj Is GrilleBar Then
            For Each seg As ISegment In CType(touchObj, GrilleBar).GrilleBarSegments
                seglist.Add(seg)
            Next
        ElseIf TypeOf touchObj Is SegmentList Then
            ' A SegmentList is returned as is rather than rebuilt. A segment or a GrilleBar is put
            ' into a new list, and any other value, including Nothing, gives an empty one.
            seglist = CType(touchObj, SegmentList)
        End If
        Return seglist
    End Function
#End Region
End Class
