Imports System.Drawing
Imports ZALDETIA.Controls.RenderControl.Primes
Imports TormeVex.Geometry

Partial Public Class GetGrilleBarRoutines


#Region " GetLineGrilleBar "

    ''' <summary>
    ''' Get the positions and texture coordinates for each of the grille bad
    ''' positions.  The position and coordinates can be used to draw a grille
    ''' bar to screen, or they can be used to generate a brick pattern.  The
    ''' segments for each position and coordinate is stored in a separate array
    ''' so that they can be connected when rendered to screen, or these
    ''' segments can be used to rotate the grille itself.
    ''' </summary>
    ''' <param name="glass">Glass for which to compute grille bar</param>
    ''' <param name="xPoint">X position of a point on the center line of the
    ''' grille bar</param>
    ''' <param name="yPoint">Y position of a point on the center line of the
    ''' grille bar</param>
    ''' <param name="angle">Angle of the grille bar</param>
    ''' <param name="barThickness">Thickness of the grille bar</param>
    ''' <returns>Data object describing the position and texture coordinate of
    ''' each part of the grille bar</returns>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                            ByVal xPoint As Single, ByVal yPoint As Single, _
                                            ByVal angle As Single, ByVal barThickness As Single) _
                                            As GrilleBar
        'Create a new GrilleBar object
        Dim grilleBar As New GrilleBar

        'Create a new SegmentList object.  This list will contain numbers which
        'will represent the part of the glass region used to create the grille
        'bar.  This SegmentList object is used to draw parts of the grille bar's
        'region to screen.  For example, you may want to draw the grille and
        'not have lines from one grille bar appear on top of another, so you
        'have to draw the grille bar in parts.  This SegmentList object records
        'which segments make up the bar so that it can be drawn in pieces later.
        Dim grilleBarSegments As New SegmentList

        'These variables will contain the four corners of the Grille Bar
        Dim startPoint1 As PointF = PointF.Empty
        ' PointF.Empty marks a corner not yet found. IsEmpty is also True for a real point at
        ' exactly (0,0), so a hit on the origin counts as missing and any later hit replaces it.
        Dim endPoint1 As PointF = PointF.Empty
        Dim startPoint2 As PointF = PointF.Empty
        Dim endPoint2 As PointF = PointF.Empty

        'These varaibles are just some PointF objects used to compute values
        Dim gBarSp1 As PointF = PointF.Empty
        Dim gBarSp2 As PointF = PointF.Empty
        Dim pointAboveStartPoint As PointF = PointF.Empty
        Dim pointBelowStartPoint As PointF = PointF.Empty

        'Get "start point" and "end point" of grille bar both above (ep1, sp1)
        'and below (ep2, sp2) center line of grille bar
        'Get the points above and below the start point
        Dim startPoint As New PointF(xPoint, yPoint)
        ComputePointAboveAndBelow(pointAboveStartPoint, pointBelowStartPoint, startPoint, angle, barThickness / 2)

        'Get "draw line" of center line
        Dim drawLineOfGBar As DrawLine = GetDrawLine(glass, xPoint, yPoint, angle)

        'Get draw line above/below grille bar line
        Dim drawLineOfGBar1 As DrawLine = GetDrawLine(glass, pointAboveStartPoint.X, pointAboveStartPoint.Y, angle)
        Dim drawLineOfGBar2 As DrawLine = GetDrawLine(glass, pointBelowStartPoint.X, pointBelowStartPoint.Y, angle)

        'Set start and end points of grille bar center line
        Dim startPtGrilleBarCntrLine As New PointF(drawLineOfGBar.X1, drawLineOfGBar.Y1)
        Dim endPointGrilleBarCntrLine As New PointF(drawLineOfGBar.X2, drawLineOfGBar.Y2)

        'Set start and end points of top line of grille bar
        Dim startPtTopGBar As New PointF(drawLineOfGBar1.X1, drawLineOfGBar1.Y1)
        Dim endPtTopGBar As New PointF(drawLineOfGBar1.X2, drawLineOfGBar1.Y2)

        'Set start and end points of bottom line of grille bar
        Dim startPtBottomGBar As New PointF(drawLineOfGBar2.X1, drawLineOfGBar2.Y1)
        Dim endPtBottomGBar As New PointF(drawLineOfGBar2.X2, drawLineOfGBar2.Y2)

        'Set flags that indicate whether the state of both corners on the near
        'and far side of the grille bar are known.  Set these flags to false
        'by default
        Dim nearSideKnown As Boolean = False
        Dim farSideKnown As Boolean = False

        'Anomaly proofing
        angle = Math.Round(angle, 3)

        'Compute intersection points
        Dim ptIntersect1 As PointF = PointF.Empty
        Dim ptIntersect2 As PointF = PointF.Empty
        ' This tolerance is handed to every DoTheyIntersect call and scales with the bar. For
        ' example, a 2.0 thick bar gives 0.02.
        Dim barThicknessDeltaToLimit As Single = barThickness / 100
        ' delta is passed to every DoTheyIntersect call, but it is set again from GetAngle before
        ' AddAllSegments reads it. Nothing from the loop carries into the segment collection.
        Dim delta As Single
        Dim intersectSegmentIndex1 As Integer = -1
        ' -1 means no segment has been hit on that corner yet.
        Dim intersectSegmentIndex2 As Integer = -1
        Dim intersectSegmentIndexB1 As Integer = -1
        Dim intersectSegmentIndexB2 As Integer = -1

        'Define the intersection type and the primitive to test
        Dim typeIntersect As IntersectPoint = IntersectPoint.Neither
        Dim i As Integer
        Dim tempPrime As Object = Nothing
        ' An empty DOSegments leaves every corner empty, so both touch flags stay False and no bar
        ' is built.
        For i = 0 To glass.DOSegments.Count - 1
            ' Anything that is not a LineSegment goes to DirectCast as a RadiusSegment, which
            ' throws InvalidCastException for any other type in the list.
            If TypeOf glass.DOSegments.Item(i) Is LineSegment Then
                'Retrieve the line segment at the current index.  It is necessary
                'to cast the object, in the GLDOSegments ArrayList, to type
                'LineSegment because the two types of prims in the ArrayList use
                'different start and end variable names
                Dim segment As LineSegment = DirectCast(glass.DOSegments.Item(i), LineSegment)

                'Define DrawLine object
                tempPrime = New DrawLine(segment.StartX, segment.StartY, segment.EndX, segment.EndY, 0.0F, Color.Black, 0)
            Else
                'Retrieve the radius segment at the current index
                Dim segment As RadiusSegment = DirectCast(glass.DOSegments.Item(i), RadiusSegment)

                'Define DrawArc object
                'We must convert arc data to degrees for the Math calculations
                Dim radius As Single = segment.Radius
                ' EndAngle is a sweep added to StartAngle, not an absolute end. For example, start
                ' 1.0 and sweep 0.5 cover 1.0 to 1.5 radians.
                Dim arcStartAngle As Single = segment.StartAngle
                ' Both ends stay in radians here; DrawArc gets them times 57.2957 (180/PI), so
                ' PI/2 goes in as about 90.
                Dim arcEndAngle As Single = segment.StartAngle + segment.EndAngle

                'Reorder angles if they are not in ascending order for
                'purposes of normalizing
                If segment.EndAngle < 0 Then
                    ' A negative sweep becomes the same range in ascending order. For example,
                    ' start 1.0 and sweep -0.5 become 0.5 to 1.0.
                    arcStartAngle = segment.StartAngle + segment.EndAngle
                    arcEndAngle = segment.StartAngle
                End If

                'Define DrawArc object
                'We must convert arc data to degrees for the Math calculations
                tempPrime = New DrawArc(segment.CenterX, segment.CenterY, radius, arcStartAngle * 57.2957F, arcEndAngle * 57.2957F, 0.0F, Color.White, 0)
            End If

            'Test "top line of grille bar"
            typeIntersect = PrimeHelper.DoTheyIntersect(tempPrime, drawLineOfGBar1, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            ' ptIntersect1 is read only for First or Both, and ptIntersect2 only for Second or
            ' Both.
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                ' Each hit is checked against both ends of the top draw line. The hit nearest its
                ' start becomes the near corner and the hit nearest its end becomes the far
                ' corner, so one segment can give both corners when it is the only one crossed.
                If startPoint1.IsEmpty OrElse Distance(startPtTopGBar, ptIntersect1) < Distance(startPtTopGBar, startPoint1) Then
                    startPoint1 = ptIntersect1
                    ' The index is set in the same branch as the corner, so a non-empty corner
                    ' always has a matching index. AddAllSegments runs only when both corners are
                    ' non-empty, so Item is never called with the -1 default.
                    intersectSegmentIndex1 = i
                End If

                If endPoint1.IsEmpty OrElse Distance(endPtTopGBar, ptIntersect1) < Distance(endPtTopGBar, endPoint1) Then
                    endPoint1 = ptIntersect1
                    intersectSegmentIndex2 = i
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If startPoint1.IsEmpty OrElse Distance(startPtTopGBar, ptIntersect2) < Distance(startPtTopGBar, startPoint1) Then
                    startPoint1 = ptIntersect2
                    intersectSegmentIndex1 = i
                End If

                If endPoint1.IsEmpty OrElse Distance(endPtTopGBar, ptIntersect2) < Distance(endPtTopGBar, endPoint1) Then
                    endPoint1 = ptIntersect2
                    intersectSegmentIndex2 = i
                End If
            End If

            'Test "bottom line of grille bar"
            typeIntersect = PrimeHelper.DoTheyIntersect(tempPrime, drawLineOfGBar2, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                If startPoint2.IsEmpty OrElse Distance(startPtBottomGBar, ptIntersect1) < Distance(startPtBottomGBar, startPoint2) Then
                    startPoint2 = ptIntersect1
                    intersectSegmentIndexB1 = i
                End If

                If endPoint2.IsEmpty OrElse Distance(endPtBottomGBar, ptIntersect1) < Distance(endPtBottomGBar, endPoint2) Then
                    endPoint2 = ptIntersect1
                    intersectSegmentIndexB2 = i
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If startPoint2.IsEmpty OrElse Distance(startPtBottomGBar, ptIntersect2) < Distance(startPtBottomGBar, startPoint2) Then
                    startPoint2 = ptIntersect2
                    intersectSegmentIndexB1 = i
                End If

                If endPoint2.IsEmpty OrElse Distance(endPtBottomGBar, ptIntersect2) < Distance(endPtBottomGBar, endPoint2) Then
                    endPoint2 = ptIntersect2
                    intersectSegmentIndexB2 = i
                End If
            End If

            'Test "grille bar center line"
            typeIntersect = PrimeHelper.DoTheyIntersect(tempPrime, drawLineOfGBar, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            ' Center line hits are picked the same way but record no segment index. They feed only
            ' the draw line and the angle given to AddAllSegments.
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                If gBarSp1.IsEmpty OrElse Distance(startPtGrilleBarCntrLine, ptIntersect1) < Distance(startPtGrilleBarCntrLine, gBarSp1) Then
                    gBarSp1 = ptIntersect1
                End If

                If gBarSp2.IsEmpty OrElse Distance(endPointGrilleBarCntrLine, ptIntersect1) < Distance(endPointGrilleBarCntrLine, gBarSp2) Then
                    gBarSp2 = ptIntersect1
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If gBarSp1.IsEmpty OrElse Distance(startPtGrilleBarCntrLine, ptIntersect2) < Distance(startPtGrilleBarCntrLine, gBarSp1) Then
                    gBarSp1 = ptIntersect2
                End If

                If gBarSp2.IsEmpty OrElse Distance(endPointGrilleBarCntrLine, ptIntersect2) < Distance(endPointGrilleBarCntrLine, gBarSp2) Then
                    gBarSp2 = ptIntersect2
                End If
            End If
        Next

        'Find near side intersection and determine segments.
        If Not nearSideKnown Then
            ' The near side counts only when both edge lines hit. One edge hitting alone leaves
            ' StartTouch False and no bar is built.
            If Not startPoint1.IsEmpty AndAlso Not startPoint2.IsEmpty Then
                ' delta becomes the direction from the center line's near hit to its far hit, as
                ' handed to AddAllSegments.
                nearSideKnown = True

                'Compute the far angle of the grille bar for our purposes.
                delta = GetAngle(gBarSp1.X, gBarSp1.Y, gBarSp2.X, gBarSp2.Y)

                'Add all the segments from the intersection
                '  point 1 on the approprite point to the utmost end of
                '  that segment.
                AddAllSegments(glass.DOSegments, grilleBarSegments, glass.DOSegments.Count - 1, delta, glass.DOSegments.Item(intersectSegmentIndex1), intersectSegmentIndex1, startPoint1, glass.DOSegments.Item(intersectSegmentIndexB1), intersectSegmentIndexB1, startPoint2)
            End If
        End If

        'Find far side intersection and determine segments.
        If Not farSideKnown Then
            ' The far corners come from the same hits, chosen by distance to the draw line ends.
            ' Both AddAllSegments calls add to the same grilleBarSegments, near side first.
            If Not endPoint1.IsEmpty AndAlso Not endPoint2.IsEmpty Then
                farSideKnown = True

                'Compute the far angle of the grille bar for our purposes.
                delta = GetAngle(gBarSp1.X, gBarSp1.Y, gBarSp2.X, gBarSp2.Y)

                'Add all the segments from the intersection
                '  point 1 on the appropriate point to the utmost end of
                '  that segment.
                AddAllSegments(glass.DOSegments, grilleBarSegments, glass.DOSegments.Count - 1, delta, glass.DOSegments.Item(intersectSegmentIndex2), intersectSegmentIndex2, endPoint1, glass.DOSegments.Item(intersectSegmentIndexB2), intersectSegmentIndexB2, endPoint2)
            End If
        End If

        'Set the start and end touch flags in the grille bar data object
        grilleBar.StartTouch = nearSideKnown
        grilleBar.EndTouch = farSideKnown

        'Draw the grille bar
        If nearSideKnown Then
            ' Positions and texture coordinates are built only when both sides touch. Otherwise
            ' the result carries only the touch flags.
            If farSideKnown Then
                '(Draw the grille bar)
                '
                'Now that we know all the touches that are available, build the actual
                'grille bar and place it into the grille bar data object.

                'Now draw the line from start toward end because one of the ends has 
                '  been found utilizing the actual leaded line itself.
                If Math.Abs(angle - Math.Atan2(gBarSp2.Y - gBarSp1.Y, gBarSp2.X - gBarSp1.X)) < Math.Abs(angle - Math.Atan2(gBarSp1.Y - gBarSp2.Y, gBarSp1.X - gBarSp2.X)) Then
                    ' Of the two orders of the center hits, the one whose Atan2 direction is
                    ' closer to angle is used, so the drawing runs along angle. For example, with
                    ' angle 0, gBarSp1 (0,0) and gBarSp2 (10,0), Atan2 gives 0 against PI, so
                    ' gBarSp1 is the start.
                    grilleBar.DrawStartX = gBarSp1.X
                    grilleBar.DrawStartY = gBarSp1.Y
                    grilleBar.DrawEndX = gBarSp2.X
                    grilleBar.DrawEndY = gBarSp2.Y
                Else
                    grilleBar.DrawStartX = gBarSp2.X
                    grilleBar.DrawStartY = gBarSp2.Y
                    grilleBar.DrawEndX = gBarSp1.X
                    grilleBar.DrawEndY = gBarSp1.Y
                End If

                'Set the grille pattern type to be used in the brick pattern
                If angle = 0 OrElse angle = CSng(Math.Round(Math.PI, 3)) Then
                    ' angle is the rounded value here, so it is compared with PI rounded the
                    ' same way.
                    grilleBar.GrilleBarType = GrilleBarTypes.Horizontal
                ElseIf Math.Round(Math.Abs(angle Mod (Math.PI / 2)), 2) = 0 Then
                    ' This is reached when the remainder after Mod PI/2, rounded to two decimals,
                    ' is zero, that is, under 0.005 radians above a multiple of PI/2. Math.Abs is
                    ' needed because Mod keeps the sign of a negative angle.
                    grilleBar.GrilleBarType = GrilleBarTypes.Vertical
                Else
                    grilleBar.GrilleBarType = GrilleBarTypes.Angled
                End If

                'Create grille bar positions and texture coordinates and
                'store them in the data object
                ConstructLineGrilleBar(grilleBar, grilleBarSegments, startPoint1, endPoint1, startPoint2, endPoint2, angle)
            End If
        End If

        ' When either side misses, the returned bar has no draw line, type or positions set by
        ' this method.
        Return grilleBar
    End Function

    ''' <summary>
    ''' Builds the bar at barThickness and then adds the segment list of the same bar computed at
    ''' internalBarThickness.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal internalBarThickness As Single) As GrilleBar
        'Create new GrilleBar objects
        Dim grilleBar As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness)
        ' The whole computation runs a second time at the inner thickness. Only its segment list
        ' is kept; its touch flags, draw line and positions are dropped.
        Dim grilleBarInternal = GetLineGrilleBar(glass, xPoint, yPoint, angle, internalBarThickness)

        'Store the segments from the internal grille bar in the first
        grilleBar.GrilleBarSegmentsInternal = grilleBarInternal.GrilleBarSegments

        Return grilleBar
    End Function
    ''' <summary>
    ''' Returns the positions and texture coordinates for each of the
    ''' positions of a line grille bar.  This function differes from the other
    ''' overloaded function in that it finds the grille bar's segments in both
    ''' a glass's DOsegments and the segments of the touched object
    ''' </summary>
    ''' <param name="glass">Glass for which to compute grille bar</param>
    ''' <param name="angle">Angle of the grille bar</param>
    ''' <param name="barThickness">Thickness of the grille bar</param>
    ''' <param name="startTouch">True if the grille bar starts on the glass</param>
    ''' <param name="touchObj">Object touched by the other end of the grille bar</param>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal startTouch As Boolean, ByVal touchObj As Object) _
                                                      As GrilleBar
        'Create a new GrilleBar object
        Dim grilleBar As New GrilleBar

        'Create a new SegmentList object.  This list will contain numbers which
        'will represent the part of the glass region used to create the grille
        'bar.  This SegmentList object is used to draw parts of the grille bar's
        'region to screen.  For example, you may want to draw the grille and
        'not have lines from one grille bar appear on top of another, so you
        'have to draw the grille bar in parts.  This SegmentList object records
        'which segments make up the bar so that it can be drawn in pieces later.
        Dim grilleBarSegments As New SegmentList
        ' Near and far segments are gathered in separate lists and merged only once both sides are
        ' known.
        Dim touchSegmentList As New SegmentList
        Dim possibleSegmentList As New SegmentList

        'These variables will contain the four corners of the Grille Bar
        Dim startPoint1 As PointF = PointF.Empty
        Dim endPoint1 As PointF = PointF.Empty
        Dim startPoint2 As PointF = PointF.Empty
        Dim endPoint2 As PointF = PointF.Empty

        'These varaibles are just some PointF objects used to compute values
        Dim gBarSp1 As PointF = PointF.Empty
        Dim gBarSp2 As PointF = PointF.Empty
        Dim pointAboveStartPoint As PointF = PointF.Empty
        Dim pointBelowStartPoint As PointF = PointF.Empty

        Dim tempObj As Object = glass.DOSegments
        Dim tempTouchObj As Object = touchObj

        ' startTouch chooses where each side is searched. True searches the near side on the glass
        ' outline and the far side on touchObj; False does the reverse.
        If Not startTouch Then
            tempObj = touchObj
            tempTouchObj = glass.DOSegments
        End If

        'Get "start point" and "end point" of grille bar both above (ep1, sp1)
        'and below (ep2, sp2) center line of grille bar
        'Get the points above and below the start point
        Dim startPoint As New PointF(xPoint, yPoint)
        ComputePointAboveAndBelow(pointAboveStartPoint, pointBelowStartPoint, startPoint, angle, barThickness / 2)

        'Get "draw line" of center line
        Dim drawLineOfGBar As DrawLine = GetDrawLine(glass, xPoint, yPoint, angle)

        'Get draw line above/below grille bar line
        Dim drawLineOfGBar1 As DrawLine = GetDrawLine(glass, pointAboveStartPoint.X, pointAboveStartPoint.Y, angle)
        Dim drawLineOfGBar2 As DrawLine = GetDrawLine(glass, pointBelowStartPoint.X, pointBelowStartPoint.Y, angle)

        'Set start point of grille bar center line
        Dim startPtGrilleBarCntrLine As New PointF(drawLineOfGBar.X2, drawLineOfGBar.Y2)
        ' The reference point is the center line's X1/Y1 end when the bar starts on the glass, and
        ' its X2/Y2 end otherwise.
        If startTouch Then
            startPtGrilleBarCntrLine = New PointF(drawLineOfGBar.X1, drawLineOfGBar.Y1)
        End If

        'Set start point of center line used against the first segments
        Dim startPtCntrLine As PointF = startPtGrilleBarCntrLine

        'Set start points of top line of grille bar
        Dim startPtTopGBar As PointF = startPtGrilleBarCntrLine
        ' Top, bottom and touch references all copy this one center line point, so every corner
        ' below is picked by distance from the same spot, not from each edge line's own end.
        Dim startPtTopGBarTouch As PointF = startPtGrilleBarCntrLine

        'Set start points of bottom line of grille bar
        Dim startPtBottomGBar As PointF = startPtGrilleBarCntrLine
        Dim startPtBottomGBarTouch As PointF = startPtGrilleBarCntrLine

        'Get all the segments
        Dim segArray As SegmentList = GetSegments(tempObj)
        Dim tempTouchSegments As SegmentList = GetSegments(tempTouchObj)

        'Set flags that indicate whether the state of both corners on the near
        'and far side of the grille bar are known.  Set these flags to false
        'by default
        Dim nearSideKnown As Boolean = False
        Dim farSideKnown As Boolean = False

        'Anomaly proofing
        angle = Math.Round(angle, 3)

        'Compute intersection points
        Dim ptIntersect1 As PointF = PointF.Empty
        Dim ptIntersect2 As PointF = PointF.Empty
        Dim barThicknessDeltaToLimit As Single = barThickness / 100
        Dim delta As Single
        Dim intersectSegmentIndex1 As Integer = -1
        Dim intersectSegmentIndex2 As Integer = -1
        Dim intersectSegmentIndexB1 As Integer = -1
        Dim intersectSegmentIndexB2 As Integer = -1

        'Define the intersection type and the primitive to test
        Dim typeIntersect As IntersectPoint = IntersectPoint.Neither
        Dim i As Integer
        Dim primeObj As Object = Nothing
        For i = 0 To segArray.Count - 1
            If TypeOf segArray.Item(i) Is LineSegment Then
                'Retrieve the line segment at the current index.  It is necessary
                'to cast the object, in the GLDOSegments ArrayList, to type
                'LineSegment because the two types of prims in the ArrayList use
                'different start and end variable names
                Dim segment As LineSegment = DirectCast(segArray.Item(i), LineSegment)

                'Define DrawLine object
                primeObj = New DrawLine(segment.StartX, segment.StartY, segment.EndX, segment.EndY, 0.0F, Color.Black, 0)
            Else
                'Retrieve the radius segment at the current index
                Dim segment As RadiusSegment = DirectCast(segArray.Item(i), RadiusSegment)

                'Define DrawArc object
                'We must convert arc data to degrees for the Math calculations
                Dim radius As Single = segment.Radius
                Dim arcStartAngle As Single = segment.StartAngle
                Dim arcEndAngle As Single = segment.StartAngle + segment.EndAngle

                'Reorder angles if they are not in ascending order for
                'purposes of normalizing
                If segment.EndAngle < 0 Then
                    arcStartAngle = segment.StartAngle + segment.EndAngle
                    arcEndAngle = segment.StartAngle
                End If

                'Define DrawArc object
                'We must convert arc data to degrees for the Math calculations
                primeObj = New DrawArc(segment.CenterX, segment.CenterY, radius, arcStartAngle * 57.2957F, arcEndAngle * 57.2957F, 0.0F, Color.White, 0)
            End If

            'Test "top line of grille bar"
            typeIntersect = PrimeHelper.DoTheyIntersect(primeObj, drawLineOfGBar1, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                ' Only the hit nearest the reference point is kept, and only as a near corner. No
                ' far corner is taken from segArray.
                If startPoint1.IsEmpty OrElse Distance(startPtTopGBar, ptIntersect1) < Distance(startPtTopGBar, startPoint1) Then
                    startPoint1 = ptIntersect1
                    intersectSegmentIndex1 = i
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If startPoint1.IsEmpty OrElse Distance(startPtTopGBar, ptIntersect2) < Distance(startPtTopGBar, startPoint1) Then
                    startPoint1 = ptIntersect2
                    intersectSegmentIndex1 = i
                End If
            End If

            'Test "bottom line of grille bar"
            typeIntersect = PrimeHelper.DoTheyIntersect(primeObj, drawLineOfGBar2, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                If startPoint2.IsEmpty OrElse Distance(startPtBottomGBar, ptIntersect1) < Distance(startPtBottomGBar, startPoint2) Then
                    startPoint2 = ptIntersect1
                    intersectSegmentIndexB1 = i
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If startPoint2.IsEmpty OrElse Distance(startPtBottomGBar, ptIntersect2) < Distance(startPtBottomGBar, startPoint2) Then
                    startPoint2 = ptIntersect2
                    intersectSegmentIndexB1 = i
                End If
            End If

            'Test "grille bar center line"
            typeIntersect = PrimeHelper.DoTheyIntersect(primeObj, drawLineOfGBar, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                If gBarSp1.IsEmpty OrElse Distance(startPtCntrLine, ptIntersect1) < Distance(startPtCntrLine, gBarSp1) Then
                    gBarSp1 = ptIntersect1
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If gBarSp1.IsEmpty OrElse Distance(startPtCntrLine, ptIntersect2) < Distance(startPtCntrLine, gBarSp1) Then
                    gBarSp1 = ptIntersect2
                End If
            End If
        Next

        For i = 0 To tempTouchSegments.Count - 1
            If TypeOf tempTouchSegments.Item(i) Is LineSegment Then
                'Retrieve the line segment at the current index.  It is necessary
                'to cast the object, in the GLDOSegments ArrayList, to type
                'LineSegment because the two types of prims in the ArrayList use
                'different start and end variable names
                Dim segment As LineSegment = DirectCast(tempTouchSegments.Item(i), LineSegment)

                'Define DrawLine object
                primeObj = New DrawLine(segment.StartX, segment.StartY, segment.EndX, segment.EndY, 0.0F, Color.Black, 0)
            Else
                'Retrieve the radius segment at the current index
                Dim segment As RadiusSegment = DirectCast(tempTouchSegments.Item(i), RadiusSegment)

                'Define DrawArc object
                'We must convert arc data to degrees for the Math calculations
                Dim radius As Single = segment.Radius
                Dim arcStartAngle As Single = segment.StartAngle
                Dim arcEndAngle As Single = segment.StartAngle + segment.EndAngle

                'Reorder angles if they are not in ascending order for
                'purposes of normalizing
                If segment.EndAngle < 0 Then
                    arcStartAngle = segment.StartAngle + segment.EndAngle
                    arcEndAngle = segment.StartAngle
                End If

                'Define DrawArc object
                'We must convert arc data to degrees for the Math calculations
                primeObj = New DrawArc(segment.CenterX, segment.CenterY, radius, arcStartAngle * 57.2957F, arcEndAngle * 57.2957F, 0.0F, Color.White, 0)
            End If

            'Test "top line of grille bar"
            typeIntersect = PrimeHelper.DoTheyIntersect(primeObj, drawLineOfGBar1, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                ' Far corners are the touch-side hits nearest the same reference point, that is,
                ' the first place along the bar where each edge meets the touch object.
                If endPoint1.IsEmpty OrElse Distance(startPtTopGBarTouch, ptIntersect1) < Distance(startPtTopGBarTouch, endPoint1) Then
                    endPoint1 = ptIntersect1
                    ' This index and intersectSegmentIndexB2 point into tempTouchSegments, not
                    ' segArray, and belong with that list only.
                    intersectSegmentIndex2 = i
                End If

            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If endPoint1.IsEmpty OrElse Distance(startPtTopGBarTouch, ptIntersect2) < Distance(startPtTopGBarTouch, endPoint1) Then
                    endPoint1 = ptIntersect2
                    intersectSegmentIndex2 = i
                End If

            End If

            'Test "bottom line of grille bar"
            typeIntersect = PrimeHelper.DoTheyIntersect(primeObj, drawLineOfGBar2, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                If endPoint2.IsEmpty OrElse Distance(startPtBottomGBarTouch, ptIntersect1) < Distance(startPtBottomGBarTouch, endPoint2) Then
                    endPoint2 = ptIntersect1
                    intersectSegmentIndexB2 = i
                End If
            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If endPoint2.IsEmpty OrElse Distance(startPtBottomGBarTouch, ptIntersect2) < Distance(startPtBottomGBarTouch, endPoint2) Then
                    endPoint2 = ptIntersect2
                    intersectSegmentIndexB2 = i
                End If
            End If

            'Test "grille bar center line"
            typeIntersect = PrimeHelper.DoTheyIntersect(primeObj, drawLineOfGBar, ptIntersect1, ptIntersect2, delta, barThicknessDeltaToLimit)
            If typeIntersect = IntersectPoint.First OrElse typeIntersect = IntersectPoint.Both Then
                If gBarSp2.IsEmpty OrElse Distance(startPtGrilleBarCntrLine, ptIntersect1) < Distance(startPtGrilleBarCntrLine, gBarSp2) Then
                    gBarSp2 = ptIntersect1
                End If

            End If

            If typeIntersect = IntersectPoint.Second OrElse typeIntersect = IntersectPoint.Both Then
                If gBarSp2.IsEmpty OrElse Distance(startPtGrilleBarCntrLine, ptIntersect2) < Distance(startPtGrilleBarCntrLine, gBarSp2) Then
                    gBarSp2 = ptIntersect2
                End If

            End If
        Next

        'Find near side intersection and determine segments.
        If Not nearSideKnown Then
            If Not startPoint1.IsEmpty AndAlso Not startPoint2.IsEmpty Then
                ' Near-side segments come from segArray, using indices from the first loop, and go
                ' to possibleSegmentList.
                nearSideKnown = True

                'Compute the far angle of the grille bar for our purposes.
                delta = GetAngle(gBarSp1.X, gBarSp1.Y, gBarSp2.X, gBarSp2.Y)

                'Add all the segments from the intersection
                '  point 1 on the approprite point to the utmost end of
                '  that segment.
                AddAllSegments(segArray, possibleSegmentList, segArray.Count - 1, delta, segArray.Item(intersectSegmentIndex1), intersectSegmentIndex1, startPoint1, segArray.Item(intersectSegmentIndexB1), intersectSegmentIndexB1, startPoint2)
            End If
        End If

        'Find far side intersection and determine segments.
        If Not farSideKnown Then
            If Not endPoint1.IsEmpty AndAlso Not endPoint2.IsEmpty Then
                farSideKnown = True

                'Compute the far angle of the grille bar for our purposes.
                delta = GetAngle(gBarSp1.X, gBarSp1.Y, gBarSp2.X, gBarSp2.Y)

                'Add all the segments from the intersection
                '  point 1 on the appropriate point to the utmost end of
                '  that segment.
                AddAllSegments(tempTouchSegments, touchSegmentList, tempTouchSegments.Count - 1, delta, tempTouchSegments.Item(intersectSegmentIndex2), intersectSegmentIndex2, endPoint1, tempTouchSegments.Item(intersectSegmentIndexB2), intersectSegmentIndexB2, endPoint2)
            End If
        End If

        'Set the start and end touch flags in the grille bar data object
        grilleBar.StartTouch = nearSideKnown
        grilleBar.EndTouch = farSideKnown

        'Draw the grille bar
        If nearSideKnown Then
            If farSideKnown Then
                '(Draw the grille bar)
                '
                'Now that we know all the touches that are available, build the actual
                'grille bar and place it into the grille bar data object.
                grilleBarSegments.AddRange(possibleSegmentList.ToArray)
                grilleBarSegments.AddRange(touchSegmentList.ToArray)

                'Now draw the line from start toward end because one of the ends has 
                '  been found utilizing the actual leaded line itself.
                If Math.Abs(angle - Math.Atan2(gBarSp2.Y - gBarSp1.Y, gBarSp2.X - gBarSp1.X)) < Math.Abs(angle - Math.Atan2(gBarSp1.Y - gBarSp2.Y, gBarSp1.X - gBarSp2.X)) Then
                    grilleBar.DrawStartX = gBarSp1.X
                    grilleBar.DrawStartY = gBarSp1.Y
                    grilleBar.DrawEndX = gBarSp2.X
                    grilleBar.DrawEndY = gBarSp2.Y
                Else
                    grilleBar.DrawStartX = gBarSp2.X
                    grilleBar.DrawStartY = gBarSp2.Y
                    grilleBar.DrawEndX = gBarSp1.X
                    grilleBar.DrawEndY = gBarSp1.Y
                End If

                'Set the grille pattern type to be used in the brick pattern
                If angle = 0 OrElse angle = CSng(Math.Round(Math.PI, 3)) Then
                    grilleBar.GrilleBarType = GrilleBarTypes.Horizontal
                ElseIf Math.Round(Math.Abs(angle Mod (Math.PI / 2)), 2) = 0 Then
                    grilleBar.GrilleBarType = GrilleBarTypes.Vertical
                Else
                    grilleBar.GrilleBarType = GrilleBarTypes.Angled
                End If

                'Create grille bar positions and texture coordinates and
                'store them in the data object
                ConstructLineGrilleBar(grilleBar, grilleBarSegments, startPoint1, endPoint1, startPoint2, endPoint2, angle)

            End If
        End If

        Return grilleBar
    End Function

    ''' <summary>
    ''' Like the other thickness pair, this runs the touch computation twice and keeps only the
    ''' inner run's segment list.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal startTouch As Boolean, ByVal touchObj As Object, _
                                                      ByVal internalBarThickness As Single) As GrilleBar
        'Create new GrilleBar objects
        Dim grilleBar As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, touchObj)
        Dim grilleBarInternal As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, internalBarThickness, startTouch, touchObj)

        'Store the segments from the internal grille bar in the first
        grilleBar.GrilleBarSegmentsInternal = grilleBarInternal.GrilleBarSegments

        Return grilleBar
    End Function

    ''' <summary>
    ''' Returns a grillebar description for a line type grille bar that starts
    ''' and ends with intersections with other grille bars
    ''' </summary>
    ''' <param name="glass">Glass for which to compute grille bar</param>
    ''' <param name="angle">Angle to place grille bar</param>
    ''' <param name="barThickness">Thickness of the grillebar</param>
    ''' <param name="startTouch">Object on which to start grillebar</param>
    ''' <param name="endTouch">Object on which to end grillebar</param>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal startTouch As Object, ByVal endTouch As Object) _
                                                      As GrilleBar
        'Define method variables
        Dim grilleBar As New GrilleBar            'To hold the grillebar information
        Dim segmentList As New SegmentList        'To record all dosegments
        Dim startLeft As Boolean = False          'Flags to indicate what has touched
        Dim endRight As Boolean = False
        Dim oppositeAngle As Single               'Used to determine angle from obj to obj

        'Compute half thickness
        Dim halfThickness As Single = barThickness / 2

        'Define point variables
        Dim centerPt As PointF = PointF.Empty
        Dim centerStartPt As PointF = PointF.Empty
        Dim startPt As New PointF(xPoint, yPoint)
        Dim startPtLeft As PointF = PointF.Empty
        Dim endPtLeft As PointF = PointF.Empty
        Dim leftPt As PointF = PointF.Empty
        Dim startPtRight As PointF = PointF.Empty
        Dim endPtRight As PointF = PointF.Empty
        Dim rightPt As PointF = PointF.Empty

        'Get the left and right points
        ComputePointAboveAndBelow(leftPt, rightPt, startPt, angle, halfThickness)

        'Get the reverse angle
        oppositeAngle = ReverseAngle(angle)

        'Make sure we were passed grillebars
        Dim startGrilleBar As GrilleBar = CType(startTouch, GrilleBar)
        ' CType gives Nothing for a Nothing argument and throws InvalidCastException for any
        ' object that is not a GrilleBar.
        Dim endGrilleBar As GrilleBar = CType(endTouch, GrilleBar)
        ' If either touch is missing, the new GrilleBar is returned with nothing filled in by this
        ' method.
        If startGrilleBar Is Nothing OrElse endGrilleBar Is Nothing Then
            Return grilleBar
        End If

        'Get all the intersection points
        endRight = FindLineIntersections(glass, endGrilleBar.GrilleBarSegments, segmentList, True, angle, centerPt, startPt, endPtLeft, leftPt, endPtRight, rightPt)
        ' This call must come after the end-side call. It starts from centerPt, endPtLeft and
        ' endPtRight as the first call left them, and searches back along oppositeAngle.
        startLeft = FindLineIntersections(glass, startGrilleBar.GrilleBarSegments, segmentList, True, oppositeAngle, centerStartPt, centerPt, startPtLeft, endPtLeft, startPtRight, endPtRight)

        'Set start and end touch in the grillebar
        grilleBar.StartTouch = startLeft
        grilleBar.EndTouch = endRight

        'Draw the grillebar
        If startLeft Then
            If endRight Then
                ' The direction is fixed from the start-side center hit to the end-side one, with
                ' no Atan2 check as in the other overloads.
                grilleBar.DrawStartX = centerStartPt.X
                grilleBar.DrawStartY = centerStartPt.Y
                grilleBar.DrawEndX = centerPt.X
                grilleBar.DrawEndY = centerPt.Y

                'Set the grille pattern to be used in the brick pattern
                If angle = 0 OrElse angle = 3.1415927F Then
                    grilleBar.GrilleBarType = GrilleBarTypes.Horizontal
                ElseIf Math.Round(Math.Abs(angle Mod (Math.PI / 2)), 2) = 0 Then
                    grilleBar.GrilleBarType = GrilleBarTypes.Vertical
                Else
                    grilleBar.GrilleBarType = GrilleBarTypes.Angled
                End If

                'Construct grillebar bitmap and texture coordinates
                ConstructLineGrilleBar(grilleBar, segmentList, startPtLeft, endPtLeft, startPtRight, endPtRight, angle)
            End If
        End If

        Return grilleBar
    End Function

    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal startTouch As Object, ByVal endTouch As Object, _
                                                      ByVal internalBarThickness As Single) As GrilleBar
        'Create a new GrilleBar object
        Dim grilleBar As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, endTouch)
        Dim grilleBarInternal As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, internalBarThickness, startTouch, endTouch)

        'Store the segments from the internal grille bar in the first
        grilleBar.GrilleBarSegmentsInternal = grilleBarInternal.GrilleBarSegments

        Return grilleBar
    End Function

    ''' <summary>
    ''' Forwards to the startTouch and touchObj overload.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal startTouch As Boolean, ByVal endTouch As Boolean, _
                                                      ByVal touchObj As Object) As GrilleBar
        Return GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, touchObj)
    End Function

    ''' <summary>
    ''' Runs the startTouch and touchObj overload at both thicknesses and keeps only the inner run's
    ''' segment list.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal glass As Glass, _
                                                      ByVal xPoint As Single, ByVal yPoint As Single, _
                                                      ByVal angle As Single, ByVal barThickness As Single, _
                                                      ByVal startTouch As Boolean, ByVal endTouch As Boolean, _
                                                      ByVal touchObj As Object, ByVal internalBarThickness As Single) As GrilleBar
        'Create a new GrilleBar object
        Dim grilleBar As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, touchObj)
        Dim grilleBarInternal As GrilleBar = GetLineGrilleBar(glass, xPoint, yPoint, angle, internalBarThickness, startTouch, touchObj)

        'Store the segments from the internal grille bar in the first
        grilleBar.GrilleBarSegmentsInternal = grilleBarInternal.GrilleBarSegments

        Return grilleBar
    End Function

#End Region  'GetLineGrilleBar

#Region " DrawLineGrilleRadiusIntersection "

    ''' <summary>
    ''' Adds NUMPOINTS interior points of radiusSegment to grilleBar, walking from the end of the
    ''' sweep back toward StartAngle; the arc's own end points are not added. For example,
    ''' StartAngle 0 and EndAngle PI give delta -PI/4 and points at 3PI/4, PI/2 and PI/4. Angles are
    ''' taken as radians, as Math.Cos and Math.Sin expect.
    ''' </summary>
    Private Shared Sub DrawLineGrilleRadiusIntersection(ByVal grilleBar As GrilleBar, ByVal radiusSegment As RadiusSegment, ByVal grilleBarAngle As Double, ByVal grilleBarMidpoint As System.Windows.Point)
        'Establish a variable to indicate the number of points to be calculated
        'for each arc.  This number should vary based on the arc's radius to
        'help smooth out large arcs
        Const NUMPOINTS As Integer = 3

        'Declare varibles used to access points on the arcs.  Delta designates
        'A constant addend for each of the lines to smooth out each arc being
        'drawn.
        Dim delta As Double = -radiusSegment.EndAngle / (NUMPOINTS + 1)

        'Start at the beginning angle of the arc
        Dim angleB As Double = radiusSegment.StartAngle + radiusSegment.EndAngle + delta

        'Declare variables to collect the current point being calculated
        'so tha it may easily be added to the drawPoints variable, which
        'contains all the points being used to draw the arc.
        Dim thePoint As System.Windows.Point

        'Calculate the points to be used to draw the first arc
        'Increment starting at the start angle by the calculated delta
        Dim i As Integer
        ' Each step adds one entry to Positions and one to RelativeTextureCoordinates, which keeps
        ' the two lists index-aligned. The texture coordinate is the position turned by
        ' -(grilleBarAngle + PI/2) about grilleBarMidpoint, so it follows the bar's angle rather
        ' than the screen axes.
        For i = 0 To NUMPOINTS - 1
            'Calculate the current point being added
            thePoint = New System.Windows.Point(radiusSegment.CenterX + radiusSegment.Radius * Math.Cos(angleB), radiusSegment.CenterY + radiusSegment.Radius * Math.Sin(angleB))

            'Add the calculated point to the array of points used to draw
            'the arc
            grilleBar.Positions.Add(thePoint)

            'Add the texture coordinate for the current position
            grilleBar.RelativeTextureCoordinates.Add(RotatePointAroundPivot(-grilleBarAngle - Math.PI / 2, thePoint, grilleBarMidpoint))

            'Increase variable from near radius to far raduis
            angleB += delta
        Next
    End Sub

#End Region  'DrawLineGrilleRadiusIntersection

End Class
