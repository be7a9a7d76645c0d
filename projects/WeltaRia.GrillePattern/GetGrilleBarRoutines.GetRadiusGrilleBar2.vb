' Builds an arc-shaped radius grille bar between two touch outlines, each a polyline or an arc,
' around a given center. Both functions follow the same path. ComputePointAboveAndBelow supplies
' three circles: the above, touch and lower circles. Each touch segment becomes a DrawLine or
' DrawArc and is intersected with all three circles through PrimeHelper.DoTheyIntersect. The code
' then picks, by angle around the center, the start and end hits whose counterclockwise sweep
' covers middleAngle, is at least minSweeps wide and is the narrowest such sweep. The chosen hits
' trim the touch segments into finalSegmentList, which is sorted and passed with two closing arcs
' to ConstructRadiusGrilleBar: one counterclockwise on the touch circle, one clockwise on the
' lower circle. If either touch is Nothing or no pairing qualifies, the returned bar has only its
' type set.
Imports TormeVex.Geometry
Imports TormeVex
Imports ZALDETIA.Controls.RenderControl.Primes
Imports System.Drawing
Imports System.Math
Imports System.Drawing.PointF

Partial Public Class GetGrilleBarRoutines
#Region "Radius grilleBar routines"

    ''' <summary>
    ''' Returns a RadiusGrilleBar spanning startTouch and endTouch, with angles in radians measured
    ''' around (centerX, centerY). Hits are stored on the SegPair fields of each segment, and each
    ''' outline contributes exactly one segment and one hit slot, so its touch, lower and above hits
    ''' always come from the same segment.
    ''' </summary>
    Private Function GetRadiusGrilleBar2(ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal minSweeps As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object) As GrilleBar
        Dim grilleBar1 As GrilleBar = New GrilleBar

        grilleBar1.GrilleBarType = GrilleBarTypes.RadiusGrilleBar

        ' Holds the trimmed start and end touch segments; it is local, so whatever is added to it
        ' is lost unless both outlines succeed.
        Dim finalSegmentList As New SegmentList
        Dim foundEnd As Boolean = False
        Dim foundStart As Boolean = False
        Dim delta As Single = barThickness / 2
        Dim startPair As PointF = Empty
        ' Nothing for a Single is 0; GetAngle overwrites it once a hit is chosen, and the same
        ' variable is reused for the end outline's angle.
        Dim startAngle As Single = Nothing
        Dim endPair As PointF = Empty
        Dim center As New PointF(centerX, centerY)
        Dim startBarStart As New PointF(Empty.X, Empty.Y)
        Dim startBarEnd As New PointF(Empty.X, Empty.Y)
        Dim startTouchSegment As RadiusSegment = Nothing
        Dim endBarStart As New PointF(Empty.X, Empty.Y)
        Dim endBarEnd As New PointF(Empty.X, Empty.Y)
        Dim endTouchSegment As RadiusSegment = Nothing
        Dim lowerTouchSegment As RadiusSegment = Nothing
        ' Without both outlines there is nothing to span, so the bar is returned with only its
        ' type set.
        If startTouch Is Nothing OrElse endTouch Is Nothing Then
            Return grilleBar1
        End If
        ' The three RadiusSegment variables are Nothing before this call and are dereferenced
        ' right after it, so the call must fill all three (above, touch and lower circle) or a
        ' NullReferenceException follows; it also receives half the bar thickness.
        ComputePointAboveAndBelow(startTouchSegment, endTouchSegment, lowerTouchSegment, centerX, centerY, radius, middleAngle, delta)

        Dim aboveTouchPair As New SegPair
        aboveTouchPair.segment = startTouchSegment
        Dim mainTouchPair As New SegPair
        mainTouchPair.segment = endTouchSegment
        Dim lowerTouchPair As New SegPair
        lowerTouchPair.segment = lowerTouchSegment

        ' Each circle is drawn from 0 to 359.999 degrees, so the intersection tests cover
        ' essentially its whole circumference rather than the sweep the RadiusSegment records.
        Dim aboveTouchArc As DrawArc = New DrawArc(startTouchSegment.CenterX, startTouchSegment.CenterY, startTouchSegment.Radius, 0, 359.999, 0, Drawing.Color.Black)
        Dim touchArc As DrawArc = New DrawArc(endTouchSegment.CenterX, endTouchSegment.CenterY, endTouchSegment.Radius, 0, 359.999, 0, Drawing.Color.Black)
        Dim lowerTouchArc As DrawArc = New DrawArc(lowerTouchSegment.CenterX, lowerTouchSegment.CenterY, lowerTouchSegment.Radius, 0, 359.999, 0, Drawing.Color.Black)

        ' touchLines comes from startTouch and touchLines2 from endTouch; the loop below fills hit
        ' points into each SegPair.
        Dim touchLines As ArrayList = GetSegPairs(startTouch)     '<SegPair> corresponding to list of LineSegments depicting the touch polyline
        Dim touchLines2 As ArrayList = GetSegPairs(endTouch)

        ' For a 2-unit bar the tolerance is 0.02, so it scales with bar size.
        Dim threshold As Single = barThickness / 100    'deterimnes the no. of digits to which closeness can be 'certified'
        Dim intersect As IntersectPoint = IntersectPoint.None
        Dim touchDrawing As Object = Nothing
        Dim intersectPt1 As PointF = Empty, intersectPt2 As PointF = Empty
        Dim segPairList As New ArrayList
        segPairList.Add(touchLines)   'first set of touch-segments
        segPairList.Add(touchLines2)   'second set of touch-segments
        ' k = 0 walks the start outline and k = 1 the end outline. For every segment, hits on the
        ' touch, lower and above circles go into the a, b and c point fields, slot 1 or 2
        ' following which intersection point DoTheyIntersect reported.
        For k As Integer = 0 To 1
            Dim trace As ArrayList = segPairList(k)
            For i As Integer = 0 To trace.Count - 1
                Dim touchPair As SegPair = trace(i)
                Dim segment As ISegment = touchPair.segment
                ' Line segments are used as they are; any other segment is cast to RadiusSegment.
                If TypeOf segment Is LineSegment Then
                    Dim line As LineSegment = CType(segment, LineSegment)
                    touchDrawing = New DrawLine(line.StartX, line.StartY, line.EndX, line.EndY)
                Else
                    Dim arcSegment As RadiusSegment = CType(segment, RadiusSegment)
                    Dim radius1 As Single, sangle1 As Single, eangle1 As Single
                    radius1 = CType(segment, RadiusSegment).Radius
                    sangle1 = CType(segment, RadiusSegment).StartAngle
                    ' EndAngle is treated as a signed sweep added to StartAngle, and a negative
                    ' sweep is swapped so the DrawArc runs from the smaller to the larger angle.
                    ' Example: StartAngle 1.0 and EndAngle −0.4 give 0.6 to 1.0 radians.
                    eangle1 = CType(segment, RadiusSegment).StartAngle + CType(segment, RadiusSegment).EndAngle
                    If CType(segment, RadiusSegment).EndAngle < 0 Then
                        sangle1 = CType(segment, RadiusSegment).StartAngle + CType(segment, RadiusSegment).EndAngle
                        eangle1 = CType(segment, RadiusSegment).StartAngle
                    End If
                    ' 57.2957 approximates 180/π and turns radians into the degrees DrawArc takes,
                    ' so 1.0 rad becomes 57.2957 degrees.
                    touchDrawing = New DrawArc(arcSegment.CenterX, arcSegment.CenterY, radius1, sangle1 * 57.2957F, eangle1 * 57.2957F, 0, Color.White)
                End If
                ' When only one point is reported, the other slot is set to Empty so later code
                ' sees a single hit; on None the fields are left as they were.
                intersect = PrimeHelper.DoTheyIntersect(touchDrawing, touchArc, intersectPt1, intersectPt2, startAngle, threshold)
                If intersect = IntersectPoint.IntersectPoint1 Then
                    touchPair.p1a = intersectPt1
                    touchPair.p2a = Empty
                Else
                    If intersect = IntersectPoint.IntersectPoint2 Then
                        touchPair.p1a = Empty
                        touchPair.p2a = intersectPt2
                    Else
                        If intersect = IntersectPoint.Both Then

                            touchPair.p1a = intersectPt1
                            touchPair.p2a = intersectPt2
                        End If
                    End If
                End If
                ' Hits on the lower circle go into p1b/p2b and later become the bar's lower cut
                ' points.
                intersect = PrimeHelper.DoTheyIntersect(touchDrawing, lowerTouchArc, intersectPt1, intersectPt2, startAngle, threshold)
                If intersect = IntersectPoint.IntersectPoint1 Then
                    touchPair.p1b = intersectPt1
                    touchPair.p2b = Empty
                Else
                    If intersect = IntersectPoint.IntersectPoint2 Then
                        touchPair.p1b = Empty
                        touchPair.p2b = intersectPt2
                    Else
                        If intersect = IntersectPoint.Both Then
                            touchPair.p1b = intersectPt1
                            touchPair.p2b = intersectPt2
                        End If
                    End If
                End If
                ' Hits on the above circle go into p1c/p2c; these are the only hits the sweep
                ' search below reads.
                intersect = PrimeHelper.DoTheyIntersect(touchDrawing, aboveTouchArc, intersectPt1, intersectPt2, startAngle, threshold)
                If intersect = IntersectPoint.IntersectPoint1 Then
                    touchPair.p1c = intersectPt1
                    touchPair.p2c = Empty
                Else
                    If intersect = IntersectPoint.IntersectPoint2 Then
                        touchPair.p1c = Empty
                        touchPair.p2c = intersectPt2
                    Else
                        If intersect = IntersectPoint.Both Then
                            touchPair.p1c = intersectPt1
                            touchPair.p2c = intersectPt2
                        End If
                    End If
                End If
            Next i
        Next k
        ' The value -1 means not found. lowerTouchIndex1/2 record which hit slot (1 = p1, 2 = p2)
        ' of the chosen start and end segments won.
        Dim touchIndex1 As Integer = -1
        Dim lowerTouchIndex1 As Integer = -1
        Dim touchIndex2 As Integer = -1
        Dim lowerTouchIndex2 As Integer = -1
        ' Starts at MaxValue so the first qualifying candidate always becomes the best so far.
        Dim minThisSweep As Single = Single.MaxValue
        Dim sweep As Single = 0.0, x1 As Single = 0.0, y1 As Single = 0.0, x2 As Single = 0.0, y2 As Single = 0.0
        ' The default minimum sweep is atan2(2·thickness, radius − thickness), normalized to [0,
        ' 2π). Example: thickness 1 and radius 11 give atan2(2, 10) ≈ 0.1974 rad.
        If Single.IsNaN(minSweeps) Then
            minSweeps = Atan2(2 * barThickness, radius - barThickness)
            minSweeps = (minSweeps + 2 * PI) Mod (2 * PI)
        End If
        ' Rounding both to 4 decimals matches the rounding applied to every hit angle, so angles
        ' that are equal up to float noise compare equal.
        minSweeps = Math.Round(minSweeps, 4)
        middleAngle = Math.Round(middleAngle, 4)
        ' Every start segment is paired with every end segment. Their above-circle hits, as angles
        ' around the center normalized to [0, 2π) and rounded, become x1/y1 for the start and
        ' x2/y2 for the end; a missing hit leaves its angle NaN.
        For i As Integer = 0 To touchLines.Count - 1
            x1 = Single.NaN : y1 = Single.NaN : x2 = Single.NaN : y2 = Single.NaN
            Dim trace1 As SegPair = touchLines(i)
            ' A segment that never met the above circle cannot contribute.
            If trace1.p1c.IsEmpty AndAlso trace1.p2c.IsEmpty Then
                Continue For
            End If
            If Not trace1.p1c.IsEmpty Then
                x1 = Atan2(trace1.p1c.Y - center.Y, trace1.p1c.X - center.X)
                x1 = (x1 + 2 * PI) Mod (2 * PI)
            End If
            ' Math.Round keeps NaN as NaN, so a missing hit stays detectable by the IsNaN checks
            ' below.
            x1 = Math.Round(x1, 4)
            If Not trace1.p2c.IsEmpty Then
                y1 = Atan2(trace1.p2c.Y - center.Y, trace1.p2c.X - center.X)
                y1 = (y1 + 2 * PI) Mod (2 * PI)
            End If
            y1 = Math.Round(y1, 4)
            Dim cursorAngle As Boolean = False
            For j As Integer = 0 To touchLines2.Count - 1
                Dim trace2 As SegPair = touchLines2(j)
                x2 = Single.NaN : y2 = Single.NaN
                If trace2.p1c.IsEmpty AndAlso trace2.p2c.IsEmpty Then
                    Continue For
                End If
                If Not trace2.p1c.IsEmpty Then
                    x2 = Atan2(trace2.p1c.Y - center.Y, trace2.p1c.X - center.X)
                    x2 = (x2 + 2 * PI) Mod (2 * PI)
                End If
                x2 = Math.Round(x2, 4)
                If Not trace2.p2c.IsEmpty Then
                    y2 = Atan2(trace2.p2c.Y - center.Y, trace2.p2c.X - center.X)
                    y2 = (y2 + 2 * PI) Mod (2 * PI)
                End If
                y2 = Math.Round(y2, 4)
                'Find out the minimum sweep angle
                cursorAngle = False
                ' The sweep runs counterclockwise from the start angle to the end angle and wraps
                ' past 2π when the end is numerically smaller. Example: x1 = 5.9 and x2 = 0.3 give
                ' 0.3 + 6.2832 − 5.9 = 0.6832, and a middleAngle of 0.1 counts as inside because
                ' it is ≤ x2.
                If x1 <= x2 Then
                    sweep = x2 - x1
                    ' In the non-wrapping case middleAngle must lie between the two angles; the
                    ' lower bound is tested through CompareFloat1, with minSweeps as its third
                    ' argument.
                    If CompareFloat1(x1, middleAngle, minSweeps) <= 0 AndAlso middleAngle <= x2 Then
                        cursorAngle = True
                    End If
                Else
                    sweep = x2 + 2 * PI - x1
                    If x2 >= middleAngle OrElse middleAngle >= x1 Then
                        cursorAngle = True
                    End If
                End If
                ' A NaN angle makes the first comparison false and lands in the wrap branch, so
                ' this check, not the branch, rejects pairs with a missing hit.
                If Not Single.IsNaN(x1) AndAlso Not Single.IsNaN(x2) Then
                    If cursorAngle Then
                        cursorAngle = False
                        ' A candidate wins only if it spans middleAngle, is at least minSweeps
                        ' wide and is strictly narrower than every earlier one, so ties keep the
                        ' first found.
                        If sweep >= minSweeps AndAlso sweep < minThisSweep Then
                            minThisSweep = sweep
                            touchIndex1 = i
                            touchIndex2 = j
                            lowerTouchIndex1 = 1
                            lowerTouchIndex2 = 1
                        End If
                    End If
                End If
                cursorAngle = False
                ' The same test for start slot 1 against end slot 2; the two blocks after it cover
                ' slot 2 against slots 1 and 2, so all four slot combinations of a segment pair
                ' compete.
                If x1 <= y2 Then
                    sweep = y2 - x1
                    If CompareFloat1(x1, middleAngle, minSweeps) <= 0 AndAlso middleAngle <= y2 Then
                        cursorAngle = True
                    End If
                Else
                    sweep = y2 + 2 * PI - x1
                    If y2 >= middleAngle OrElse middleAngle >= x1 Then
                        cursorAngle = True
                    End If
                End If
                If Not Single.IsNaN(x1) AndAlso Not Single.IsNaN(y2) Then
                    If cursorAngle Then
                        cursorAngle = False
                        If sweep >= minSweeps AndAlso sweep < minThisSweep Then
                            minThisSweep = sweep
                            touchIndex1 = i
                            touchIndex2 = j
                            lowerTouchIndex1 = 1
                            lowerTouchIndex2 = 2
                        End If
                    End If
                End If

                cursorAngle = False
                If y1 <= x2 Then
                    sweep = x2 - y1
                    If CompareFloat1(y1, middleAngle, minSweeps) <= 0 AndAlso middleAngle <= x2 Then
                        cursorAngle = True
                    End If
                Else
                    sweep = x2 + 2 * PI - y1
                    If x2 >= middleAngle OrElse middleAngle >= y1 Then
                        cursorAngle = True
                    End If
                End If
                If Not Single.IsNaN(y1) AndAlso Not Single.IsNaN(x2) Then
                    If cursorAngle Then
                        cursorAngle = False
                        If sweep >= minSweeps AndAlso sweep < minThisSweep Then
                            minThisSweep = sweep
                            touchIndex1 = i
                            touchIndex2 = j
                            lowerTouchIndex1 = 2
                            lowerTouchIndex2 = 1
                        End If
                    End If
                End If
                cursorAngle = False
                If y1 <= y2 Then
                    sweep = y2 - y1
                    If CompareFloat1(y1, middleAngle, minSweeps) <= 0 AndAlso middleAngle <= y2 Then
                        cursorAngle = True
                    End If
                Else
                    sweep = y2 + 2 * PI - y1
                    If y2 >= middleAngle OrElse middleAngle >= y1 Then
                        cursorAngle = True
                    End If
                End If
                If Not Single.IsNaN(y1) AndAlso Not Single.IsNaN(y2) Then
                    If cursorAngle Then
                        cursorAngle = False
                        If sweep >= minSweeps AndAlso sweep < minThisSweep Then
                            minThisSweep = sweep
                            touchIndex1 = i
                            touchIndex2 = j
                            lowerTouchIndex1 = 2
                            lowerTouchIndex2 = 2
                        End If
                    End If
                End If
            Next
        Next
        ' The winning start slot supplies its touch, lower and above hits as startBarStart,
        ' startBarEnd and startPair. AddSegment then adds that segment to finalSegmentList, given
        ' the two cut points and the angle of the above hit.
        If touchIndex1 <> -1 AndAlso lowerTouchIndex1 <> -1 Then
            foundStart = True
            Dim trace As SegPair = touchLines(touchIndex1)
            If lowerTouchIndex1 = 1 Then
                startBarStart = trace.p1a
                startBarEnd = trace.p1b
                startPair = trace.p1c
                startAngle = Geometry.GetAngle(center.X, center.Y, trace.p1c.X, trace.p1c.Y)
            Else
                startBarStart = trace.p2a
                startBarEnd = trace.p2b
                startPair = trace.p2c
                startAngle = Geometry.GetAngle(center.X, center.Y, trace.p2c.X, trace.p2c.Y)
            End If
            AddSegment(finalSegmentList, trace.segment, startBarStart, startBarEnd, startAngle)
        End If
        ' The end outline is handled the same way and fills endBarStart, endBarEnd and endPair.
        If touchIndex2 <> -1 AndAlso lowerTouchIndex2 <> -1 Then
            foundEnd = True
            Dim trace2 As SegPair = touchLines2(touchIndex2)
            If lowerTouchIndex2 = 1 Then
                endBarStart = trace2.p1a
                endBarEnd = trace2.p1b
                endPair = trace2.p1c
                startAngle = Geometry.GetAngle(center.X, center.Y, trace2.p1c.X, trace2.p1c.Y)
            Else
                endBarStart = trace2.p2a
                endBarEnd = trace2.p2b
                endPair = trace2.p2c
                startAngle = Geometry.GetAngle(center.X, center.Y, trace2.p2c.X, trace2.p2c.Y)
            End If
            AddSegment(finalSegmentList, trace2.segment, endBarStart, endBarEnd, startAngle)
        End If
        ' The bar is completed only when both outlines produced a hit; otherwise it keeps only its
        ' type.
        If foundStart Then
            If foundEnd Then
                grilleBar1.StartTouch = foundStart
                grilleBar1.EndTouch = foundEnd
                ' Reorders finalSegmentList, which holds the start segment and then the end
                ' segment, before ConstructRadiusGrilleBar receives it.
                SortAscending(finalSegmentList)
                'start grilleBar.
                Dim endSegment, startSegment As RadiusSegment
                Dim start As Double, newEnd As Double, diff As Double
                ' The touch-circle arc runs counterclockwise from the end outline's touch hit to
                ' the start outline's; diff is that angle in [0, 2π). Example: start 0.2 and
                ' newEnd 0.5 give diff 0.3.
                start = (Atan2(endBarStart.Y - center.Y, endBarStart.X - center.X) + 2 * PI) Mod (2 * PI)
                newEnd = (Atan2(startBarStart.Y - center.Y, startBarStart.X - center.X) + 2 * PI) Mod (2 * PI)
                diff = (newEnd - start + 2 * PI) Mod (2 * PI)
                Dim reversed As Boolean = False
                ' If the arc would exceed half a turn or its start exceeds its end, the endpoints
                ' are swapped and reversed is set so the lower arc is swapped too. Example: start
                ' 0.5 and newEnd 0.2 give diff 5.9832, which becomes start 0.2, newEnd 0.5, diff
                ' 0.3.
                If diff > Math.PI OrElse start > newEnd Then
                    reversed = True
                    start = (Atan2(startBarStart.Y - center.Y, startBarStart.X - center.X) + 2 * PI) Mod (2 * PI)
                    newEnd = (Atan2(endBarStart.Y - center.Y, endBarStart.X - center.X) + 2 * PI) Mod (2 * PI)
                    diff = (newEnd - start + 2 * PI) Mod (2 * PI)
                End If
                ' Built on endTouchSegment's radius and center, with the positive sweep diff
                ' passed in the EndAngle position.
                startSegment = New RadiusSegment(endTouchSegment.Radius, endTouchSegment.CenterX, endTouchSegment.CenterY, start, diff)
                ' The lower arc runs clockwise from the start outline's lower hit to the end
                ' outline's. newEnd stays in Atan2's (−π, π] range, and diff is the negated
                ' clockwise distance, in (−2π, 0]. Example: start 0.5 and newEnd −0.2 give −((0.5
                ' + 6.2832 + 0.2) Mod 2π) = −0.7.
                start = (Atan2(startBarEnd.Y - center.Y, startBarEnd.X - center.X) + 2 * PI) Mod (2 * PI)
                newEnd = Atan2(endBarEnd.Y - center.Y, endBarEnd.X - center.X)
                diff = -((start + 2 * PI - newEnd) Mod (2 * PI))
                If reversed Then
                    start = (Atan2(endBarEnd.Y - center.Y, endBarEnd.X - center.X) + 2 * PI) Mod (2 * PI)
                    newEnd = Atan2(startBarEnd.Y - center.Y, startBarEnd.X - center.X)
                    diff = -((start + 2 * PI - newEnd) Mod (2 * PI))
                End If
                ' The negative sweep marks the clockwise direction, the same convention the
                ' segment loop undoes when it meets a negative EndAngle.
                endSegment = New RadiusSegment(lowerTouchSegment.Radius, lowerTouchSegment.CenterX, lowerTouchSegment.CenterY, start, diff)

                ' The drawn endpoints are the above-circle hits of the two outlines, while center
                ' and radius are the values passed in rather than those of the computed circles.
                grilleBar1.DrawStartX = startPair.X
                grilleBar1.DrawStartY = startPair.Y
                grilleBar1.DrawEndX = endPair.X
                grilleBar1.DrawEndY = endPair.Y
                grilleBar1.CenterX = centerX
                grilleBar1.CenterY = centerY
                grilleBar1.Radius = radius
                ConstructRadiusGrilleBar(grilleBar1, finalSegmentList, startSegment, endSegment, barThickness)
            End If
        End If
        Return grilleBar1
    End Function
#End Region

    ' The start touch and end touch object can be polyline or arc object
    Private Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal minSweeps As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object) As GrilleBar
        ' Same inputs as GetRadiusGrilleBar2 plus glass. Every circle hit of every segment is kept
        ' in lists, and the touch, lower and above hits are chosen independently, so each may come
        ' from a different segment of the same outline.
        Dim grilleBar1 As GrilleBar = New GrilleBar

        grilleBar1.GrilleBarType = GrilleBarTypes.RadiusGrilleBar

        Dim finalSegmentList As New SegmentList
        Dim foundEnd As Boolean = False
        Dim foundStart As Boolean = False
        Dim delta As Single = barThickness / 2
        Dim startPair As PointF = Empty
        Dim startAngle As Single = Nothing
        Dim endPair As PointF = Empty
        Dim center As New PointF(centerX, centerY)
        Dim startBarStart As New PointF(Empty.X, Empty.Y)
        Dim startBarEnd As New PointF(Empty.X, Empty.Y)
        Dim startTouchSegment As RadiusSegment = Nothing
        Dim endBarStart As New PointF(Empty.X, Empty.Y)
        Dim endBarEnd As New PointF(Empty.X, Empty.Y)
        Dim endTouchSegment As RadiusSegment = Nothing
        Dim lowerTouchSegment As RadiusSegment = Nothing
        If startTouch Is Nothing OrElse endTouch Is Nothing Then
            Return grilleBar1
        End If
        ' As in GetRadiusGrilleBar2, the three segments must be filled by this call before they
        ' are dereferenced below.
        ComputePointAboveAndBelow(startTouchSegment, endTouchSegment, lowerTouchSegment, centerX, centerY, radius, middleAngle, delta)
        Dim aboveTouchArc As DrawArc = New DrawArc(startTouchSegment.CenterX, startTouchSegment.CenterY, startTouchSegment.Radius, 0, 359.999, 0, Drawing.Color.Black)
        Dim touchArc As DrawArc = New DrawArc(endTouchSegment.CenterX, endTouchSegment.CenterY, endTouchSegment.Radius, 0, 359.999, 0, Drawing.Color.Black)
        Dim lowerTouchArc As DrawArc = New DrawArc(lowerTouchSegment.CenterX, lowerTouchSegment.CenterY, lowerTouchSegment.Radius, 0, 359.999, 0, Drawing.Color.Black)

        ' Here the outlines are plain SegmentLists; hits are kept in separate lists instead of on
        ' SegPair fields.
        Dim touchLines As SegmentList = GetSegments(startTouch)
        Dim touchLines2 As SegmentList = GetSegments(endTouch)

        Dim threshold As Single = barThickness / 100    'deterimnes the no. of digits to which closeness can be 'certified'
        Dim intersect As IntersectPoint = IntersectPoint.None
        Dim touchDrawing As Object = Nothing
        Dim intersectPt1 As PointF = Empty, intersectPt2 As PointF = Empty
        Dim segPairList As New ArrayList
        segPairList.Add(touchLines)   'first set of touch-segments
        segPairList.Add(touchLines2)   'second set of touch-segments
        ' There are six hit lists, one per outline per circle. Each entry is a two-element Object
        ' array holding the intersection point and the index of the segment that produced it;
        ' touchHits, lowerHits and aboveHits group them so index k picks the outline being
        ' scanned.
        Dim startTouchHits As New ArrayList
        Dim endTouchHits As New ArrayList
        Dim startLowerHits As New ArrayList
        Dim endLowerHits As New ArrayList
        Dim startAboveHits As New ArrayList
        Dim endAboveHits As New ArrayList
        Dim touchHits As New ArrayList
        touchHits.Add(startTouchHits)
        touchHits.Add(endTouchHits)
        Dim lowerHits As New ArrayList
        lowerHits.Add(startLowerHits)
        lowerHits.Add(endLowerHits)
        Dim aboveHits As New ArrayList
        aboveHits.Add(startAboveHits)
        aboveHits.Add(endAboveHits)
        For k As Integer = 0 To 1
            Dim trace As SegmentList = segPairList(k)
            Dim touchHitList As ArrayList = touchHits(k)
            Dim lowerHitList As ArrayList = lowerHits(k)
            Dim aboveHitList As ArrayList = aboveHits(k)
            ' The SegmentList is read as an ArrayList for its Count.
            For i As Integer = 0 To CType(trace, ArrayList).Count - 1
                Dim segment As ISegment = trace(i)
                If TypeOf segment Is LineSegment Then
                    Dim line As LineSegment = CType(segment, LineSegment)

                    touchDrawing = New DrawLine(line.StartX, line.StartY, line.EndX, line.EndY)
                Else
                    Dim arcSegment As RadiusSegment = CType(segment, RadiusSegment)
                    Dim radius1 As Single, sangle1 As Single, eangle1 As Single
                    radius1 = CType(segment, RadiusSegment).Radius
                    sangle1 = CType(segment, RadiusSegment).StartAngle
                    eangle1 = CType(segment, RadiusSegment).StartAngle + CType(segment, RadiusSegment).EndAngle
                    ' A negative sweep is swapped exactly as in GetRadiusGrilleBar2 before
                    ' conversion to degrees.
                    If CType(segment, RadiusSegment).EndAngle < 0 Then
                        sangle1 = CType(segment, RadiusSegment).StartAngle + CType(segment, RadiusSegment).EndAngle
                        eangle1 = CType(segment, RadiusSegment).StartAngle
                    End If
                    touchDrawing = New DrawArc(arcSegment.CenterX, arcSegment.CenterY, radius1, sangle1 * 57.2957F, eangle1 * 57.2957F, 0, Color.White)
                End If
                intersect = PrimeHelper.DoTheyIntersect(touchDrawing, touchArc, intersectPt1, intersectPt2, startAngle, threshold)
                ' When DoTheyIntersect reports Both, two entries are appended, so one segment can
                ' contribute two hits to the same list.
                If intersect = IntersectPoint.IntersectPoint1 OrElse intersect = IntersectPoint.Both Then
                    Dim objectArray() As Object = New Object(1) {}
                    objectArray(0) = intersectPt1
                    objectArray(1) = i
                    touchHitList.Add(objectArray)
                End If
                If intersect = IntersectPoint.IntersectPoint2 OrElse intersect = IntersectPoint.Both Then
                    Dim objectArray() As Object = New Object(1) {}
                    objectArray(0) = intersectPt2
                    objectArray(1) = i
                    touchHitList.Add(objectArray)
                End If
                ' Lower-circle and above-circle hits are collected the same way, each tagged with
                ' its segment index i.
                intersect = PrimeHelper.DoTheyIntersect(touchDrawing, lowerTouchArc, intersectPt1, intersectPt2, startAngle, threshold)
                If intersect = IntersectPoint.IntersectPoint1 OrElse intersect = IntersectPoint.Both Then
                    Dim objectArray() As Object = New Object(1) {}
                    objectArray(0) = intersectPt1
                    objectArray(1) = i
                    lowerHitList.Add(objectArray)
                End If
                If intersect = IntersectPoint.IntersectPoint2 OrElse intersect = IntersectPoint.Both Then
                    Dim objectArray() As Object = New Object(1) {}
                    objectArray(0) = intersectPt2
                    objectArray(1) = i
                    lowerHitList.Add(objectArray)
                End If
                intersect = PrimeHelper.DoTheyIntersect(touchDrawing, aboveTouchArc, intersectPt1, intersectPt2, startAngle, threshold)
                If intersect = IntersectPoint.IntersectPoint1 OrElse intersect = IntersectPoint.Both Then
                    Dim objectArray() As Object = New Object(1) {}
                    objectArray(0) = intersectPt1
                    objectArray(1) = i
                    aboveHitList.Add(objectArray)
                End If
                If intersect = IntersectPoint.IntersectPoint2 OrElse intersect = IntersectPoint.Both Then
                    Dim objectArray() As Object = New Object(1) {}
                    objectArray(0) = intersectPt2
                    objectArray(1) = i
                    aboveHitList.Add(objectArray)
                End If
            Next i
        Next k
        ' newList holds the start outline's touch, lower and above hit lists, and newList1 the end
        ' outline's in the same order, so index i pairs like with like: 0 touch, 1 lower, 2 above.
        Dim newList As New ArrayList
        newList.Add(startTouchHits)
        newList.Add(startLowerHits)
        newList.Add(startAboveHits)
        Dim newList1 As New ArrayList
        newList1.Add(endTouchHits)
        newList1.Add(endLowerHits)
        newList1.Add(endAboveHits)

        ' For circle i, indexArray(i) and lowerArray(i) receive the positions of the chosen start
        ' hit and end hit within their lists; -1 means no qualifying pair.
        Dim indexArray(2) As Integer, lowerArray(2) As Integer
        Dim minThisSweep As Single = Single.MaxValue
        Dim sweep As Single = 0.0, y1 As Single = 0.0, x2 As Single = 0.0
        ' Same default minimum sweep as in GetRadiusGrilleBar2, for example ≈ 0.1974 rad for
        ' thickness 1 and radius 11.
        If Single.IsNaN(minSweeps) Then
            minSweeps = Atan2(2 * barThickness, radius - barThickness)
            minSweeps = (minSweeps + 2 * PI) Mod (2 * PI)
        End If
        minSweeps = Math.Round(minSweeps, 4)
        middleAngle = Math.Round(middleAngle, 4)
        ' For each circle separately, every start hit is paired with every end hit. The narrowest
        ' counterclockwise sweep from start angle y1 to end angle x2 that spans middleAngle and is
        ' at least minSweeps wins.
        For i As Integer = 0 To newList.Count - 1
            Dim trace As ArrayList = newList(i)
            Dim trace1 As ArrayList = newList1(i)
            ' Resetting per circle keeps the three choices from competing with one another.
            minThisSweep = Single.MaxValue
            sweep = 0.0
            indexArray(i) = -1
            lowerArray(i) = -1
            For j As Integer = 0 To trace.Count - 1
                y1 = Single.NaN : x2 = Single.NaN
                Dim touchPtArr1 As Object() = trace(j)
                Dim touchPt1 As PointF = CType(touchPtArr1(0), PointF)
                ' Empty points carry no position, so they cannot be measured as angles.
                If touchPt1.IsEmpty Then
                    Continue For
                End If
                y1 = Atan2(touchPt1.Y - center.Y, touchPt1.X - center.X)
                y1 = (y1 + 2 * PI) Mod (2 * PI)
                y1 = Math.Round(y1, 4)
                Dim cursorAngle As Boolean = False
                For m As Integer = 0 To trace1.Count - 1
                    Dim touchPtArr2 As Object() = trace1(m)
                    Dim touchPt2 As PointF = CType(touchPtArr2(0), PointF)
                    If Not touchPt2.IsEmpty Then
                        x2 = Atan2(touchPt2.Y - center.Y, touchPt2.X - center.X)

                        x2 = (x2 + 2 * PI) Mod (2 * PI)
                    End If

                    x2 = Math.Round(x2, 4)
                    'Find out the minimum sweep angle
                    If y1 <= x2 Then
                        ' Same wrap rule as before. Example: y1 = 1.2 and x2 = 1.6 give sweep 0.4,
                        ' which is accepted for a middleAngle of 1.4 if minSweeps ≤ 0.4.
                        sweep = x2 - y1
                        If CompareFloat1(y1, middleAngle, minSweeps) <= 0 AndAlso middleAngle <= x2 Then
                            cursorAngle = True
                        End If
                    Else
                        sweep = x2 + 2 * PI - y1
                        If x2 >= middleAngle OrElse middleAngle >= y1 Then
                            cursorAngle = True
                        End If
                    End If
                    If Not Single.IsNaN(y1) AndAlso Not Single.IsNaN(x2) Then
                        If cursorAngle Then
                            cursorAngle = False
                            If sweep >= minSweeps AndAlso sweep < minThisSweep Then
                                minThisSweep = sweep
                                indexArray(i) = j
                                lowerArray(i) = m
                            End If
                        End If
                    End If

                Next m
            Next j
        Next i

        ' The start side is built only when all three circles gave a start hit: the touch hit
        ' becomes startBarStart, the lower hit endBarStart and the above hit startPair. Here
        ' endBarStart belongs to the start outline, unlike in GetRadiusGrilleBar2.
        If indexArray(2) <> -1 AndAlso indexArray(1) <> -1 AndAlso indexArray(0) <> -1 Then
            foundStart = True
            Dim traceIntersectPair As Object() = CType(startTouchHits(indexArray(0)), Object())
            Dim trace2IntersectPair As Object() = CType(startLowerHits(indexArray(1)), Object())
            Dim trace3IntersectPair As Object() = CType(startAboveHits(indexArray(2)), Object())
            startBarStart = CType(traceIntersectPair(0), PointF)
            endBarStart = CType(trace2IntersectPair(0), PointF)
            startPair = CType(trace3IntersectPair(0), PointF)
            startAngle = Geometry.GetAngle(center.X, center.Y, startPair.X, startPair.Y)

            ' The touch and lower hits may lie on different segments, so AddAllSegments receives
            ' the full outline, its last index, the above-hit angle, and, for each of the two
            ' hits, its segment, index and point.
            AddAllSegments(touchLines, finalSegmentList, CType(touchLines, ArrayList).Count - 1, startAngle, touchLines(CType(traceIntersectPair(1), Integer)), CType(traceIntersectPair(1), Integer), startBarStart, touchLines(CType(trace2IntersectPair(1), Integer)), CType(trace2IntersectPair(1), Integer), endBarStart)
        End If
        ' The end side requires all three end hits: the touch hit becomes startBarEnd, the lower
        ' hit endBarEnd and the above hit endPair.
        If lowerArray(2) <> -1 AndAlso lowerArray(1) <> -1 AndAlso lowerArray(0) <> -1 Then
            foundEnd = True
            Dim traceLowerIntersectPair As Object() = CType(endTouchHits(lowerArray(0)), Object())
            Dim trace2LowerIntersectPair As Object() = CType(endLowerHits(lowerArray(1)), Object())
            Dim trace3LowerIntersectPair As Object() = CType(endAboveHits(lowerArray(2)), Object())
            startBarEnd = CType(traceLowerIntersectPair(0), PointF)
            endBarEnd = CType(trace2LowerIntersectPair(0), PointF)
            endPair = CType(trace3LowerIntersectPair(0), PointF)
            startAngle = Geometry.GetAngle(center.X, center.Y, endPair.X, endPair.Y)

            AddAllSegments(touchLines2, finalSegmentList, CType(touchLines2, ArrayList).Count - 1, startAngle, touchLines2(CType(traceLowerIntersectPair(1), Integer)), CType(traceLowerIntersectPair(1), Integer), startBarEnd, touchLines2(CType(trace2LowerIntersectPair(1), Integer)), CType(trace2LowerIntersectPair(1), Integer), endBarEnd)
        End If
        If foundStart Then
            If foundEnd Then
                grilleBar1.StartTouch = foundStart
                grilleBar1.EndTouch = foundEnd
                SortAscending(finalSegmentList)
                'start grilleBar.
                Dim endSegment, startSegment As RadiusSegment
                Dim startTouchPointX, startTouchPointY, lowerTouchPointX, lowerTouchPointY, aboveTouchPointX, aboveTouchPointY, endTouchPointX, endTouchPointY As Single
                ' Hit points and center are rounded to 4 decimals before the offsets are taken, so
                ' the angles below come from rounded coordinates.
                startTouchPointX = Math.Round(startBarEnd.X, 4) - Math.Round(center.X, 4)
                startTouchPointY = Math.Round(startBarEnd.Y, 4) - Math.Round(center.Y, 4)
                aboveTouchPointX = Math.Round(startBarStart.X, 4) - Math.Round(center.X, 4)
                aboveTouchPointY = Math.Round(startBarStart.Y, 4) - Math.Round(center.Y, 4)

                Dim start As Double, newEnd As Double, diff As Double
                ' The touch-circle arc runs counterclockwise from the end outline's touch hit to
                ' the start outline's and is swapped under the same half-turn and ordering rule as
                ' in GetRadiusGrilleBar2.
                start = (Atan2(startTouchPointY, startTouchPointX) + 2 * PI) Mod (2 * PI)
                newEnd = (Atan2(aboveTouchPointY, aboveTouchPointX) + 2 * PI) Mod (2 * PI)
                diff = (newEnd - start + 2 * PI) Mod (2 * PI)
                Dim reversed As Boolean = False
                If diff > Math.PI OrElse start > newEnd Then
                    reversed = True
                    start = (Atan2(aboveTouchPointY, aboveTouchPointX) + 2 * PI) Mod (2 * PI)
                    newEnd = (Atan2(startTouchPointY, startTouchPointX) + 2 * PI) Mod (2 * PI)
                    diff = (newEnd - start + 2 * PI) Mod (2 * PI)
                End If
                startSegment = New RadiusSegment(endTouchSegment.Radius, endTouchSegment.CenterX, endTouchSegment.CenterY, start, diff)

                ' The lower arc runs clockwise, with a negative diff, from the start outline's
                ' lower hit (endBarStart) to the end outline's (endBarEnd), and is swapped
                ' whenever the touch arc was.
                lowerTouchPointX = Math.Round(endBarEnd.X, 4) - Math.Round(center.X, 4)
                lowerTouchPointY = Math.Round(endBarEnd.Y, 4) - Math.Round(center.Y, 4)
                endTouchPointX = Math.Round(endBarStart.X, 4) - Math.Round(center.X, 4)
                endTouchPointY = Math.Round(endBarStart.Y, 4) - Math.Round(center.Y, 4)
                start = (Atan2(endTouchPointY, endTouchPointX) + 2 * PI) Mod (2 * PI)
                newEnd = Atan2(lowerTouchPointY, lowerTouchPointX)
                diff = -((start + 2 * PI - newEnd) Mod (2 * PI))
                If reversed Then
                    start = (Atan2(lowerTouchPointY, lowerTouchPointX) + 2 * PI) Mod (2 * PI)
                    newEnd = Atan2(endTouchPointY, endTouchPointX)
                    diff = -((start + 2 * PI - newEnd) Mod (2 * PI))
                End If
                endSegment = New RadiusSegment(lowerTouchSegment.Radius, lowerTouchSegment.CenterX, lowerTouchSegment.CenterY, start, diff)

                ' Drawn endpoints are the above-circle hits, and center and radius are the
                ' passed-in values, as in GetRadiusGrilleBar2.
                grilleBar1.DrawStartX = startPair.X
                grilleBar1.DrawStartY = startPair.Y
                grilleBar1.DrawEndX = endPair.X
                grilleBar1.DrawEndY = endPair.Y
                grilleBar1.CenterX = centerX
                grilleBar1.CenterY = centerY
                grilleBar1.Radius = radius
                ' The bar is filled from the sorted trimmed segments, both closing arcs and the
                ' thickness.
                ConstructRadiusGrilleBar(grilleBar1, finalSegmentList, startSegment, endSegment, barThickness)
            End If
        End If
        Return grilleBar1
    End Function

End Class
