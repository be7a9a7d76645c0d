' Builds arc-shaped grille bars for a glass panel by intersecting circles with the panel's
' boundary segments in glass.DOSegments. The public GetRadiusGrilleBar overloads take a center,
' radius and angle, and forward to a worker keyed by two touch objects. Overloads with an internal
' thickness build the bar twice and keep the second build's segments as GrilleBarSegmentsInternal.
' The point-based worker and GetScallopGrilleBar get two arcs from ComputePointAboveAndBelow and
' find where each meets the boundary near the start and end points. They then gather boundary
' pieces through AddAllScallopSegments and hand everything to ConstructRadiusGrilleBar. When the
' needed touch points are not all found, the returned GrilleBar carries only its Radius type.
Imports System.Drawing
Imports ZALDETIA.BasicDataTypes
Imports ZALDETIA.ComputationTypes
Imports TormeVex
Imports ZALDETIA.Controls.RenderControl.Primes

Partial Public Class GetGrilleBarRoutines


#Region "Grille bar Creation specific functions "

#Region "Radius Grille Bar Creation Subroutine"

#Region "Radius Grille Bar Creation"

    ''' <summary>
    ''' Creates a radius grille bar in the Glass object.
    ''' </summary>
    ''' <param name="glass">The glass object in which we are adding a new radial bar</param><br></br>
    ''' <param name="centerX">X coordinate of the radius center</param>
    ''' <param name="centerY">Y coordinate of the radius center</param>
    ''' <param name="radius">Radius value of the radial bar</param>
    ''' <param name="startAngle">Start angle of the radious - for scallop pattern you can measure from 180 - end angle</param>
    ''' <param name="barThickness">Bar thickness</param>
    ''' <returns>New radial grille bar </returns>
    ''' <remarks></remarks>
    Public Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal barThickness As Single) As GrilleBar
        ' Forwards to the overload taking two touch objects, with NaN in the slot ahead of the bar
        ' thickness and the panel's whole segment list as both touch objects; startAngle goes in
        ' the position the other overloads fill with a middle angle.
        Return GetRadiusGrilleBar(glass, centerX, centerY, radius, startAngle, Single.NaN, barThickness, CType(glass.DOSegments, Object), CType(glass.DOSegments, Object))
    End Function

    ''' <summary>
    ''' Builds the bar twice over the same geometry, once at barThickness and once at
    ''' internalBarThickness; only the segment list of the second build is kept, copied onto the
    ''' first.
    ''' </summary>
    Public Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal barThickness As Single, ByVal internalBarThickness As Single) As GrilleBar
        Dim radiusGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, startAngle, barThickness)
        Dim iGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, startAngle, internalBarThickness)
        ' The internal build is discarded once its segments are taken, so this overload runs the
        ' full intersection search twice.
        radiusGrilleBar.GrilleBarSegmentsInternal = iGrilleBar.GrilleBarSegments
        Return radiusGrilleBar
    End Function

    Public Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object) As GrilleBar
        ' Same forwarding as the six-argument overload, but the caller chooses the two touch
        ' objects; NaN again fills the slot before barThickness.
        Return GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, Single.NaN, barThickness, startTouch, endTouch)
    End Function

    Public Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object, ByVal internalBarThickness As Single) As GrilleBar
        ' Pairs with the overload above the way the internal-thickness overload pairs with the
        ' six-argument one: two builds with identical touch objects, the internal one contributing
        ' only its segment list.
        Dim radiusGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, barThickness, startTouch, endTouch)
        Dim iGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, internalBarThickness, startTouch, endTouch)
        radiusGrilleBar.GrilleBarSegmentsInternal = iGrilleBar.GrilleBarSegments
        Return radiusGrilleBar
    End Function

    ''' <summary>
    ''' Creates a radius grille bar in the Glass object.
    ''' </summary>
    ''' <param name="glass">The glass object in which we are adding a new radial bar</param><br></br>
    ''' <param name="centerX">X coordinate of a glass panel</param>
    ''' <param name="centerY">Y coordinate of a glass panel</param>
    ''' <param name="radius">Radius value for the radial bar</param>
    ''' <param name="middleAngle">Angle of the line that connects the glass center with the middle of the radial bar</param>
    ''' <param name="barThickness">Bar thickness</param>
    ''' <param name="startTouch">If true, start of the radial bar connects with the segment which is at a specific position of the segment list of glass - like in a scallop </param>
    ''' <param name="touchObj">This is the position of the segment where start(or end) of radial bar touches</param>
    ''' <returns>New radial grille bar </returns>
    ''' <remarks></remarks>
    Public Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object) As GrilleBar
        ' Passes NaN as minSweeps to the private Boolean worker, which turns startTouch and
        ' touchObj into a start/end touch-object pair.
        Dim radiusGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, Single.NaN, barThickness, startTouch, touchObj)
        Return radiusGrilleBar
    End Function

    Public Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object, ByVal internalBarThickness As Single) As GrilleBar
        ' Two builds with the same startTouch flag and touchObj; the internal-thickness build's
        ' GrilleBarSegments become GrilleBarSegmentsInternal on the outer build, which is the one
        ' returned.
        Dim radiusGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, barThickness, startTouch, touchObj)
        Dim iGrilleBar As GrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, internalBarThickness, startTouch, touchObj)
        radiusGrilleBar.GrilleBarSegmentsInternal = iGrilleBar.GrilleBarSegments
        Return radiusGrilleBar
    End Function

    ''' <summary>
    ''' Creates a radius grille bar in the Glass object.
    ''' </summary>
    ''' <param name="glass">The glass object in which we are adding a new radial bar</param><br></br>
    ''' <param name="centerX">X coordinate of a glass panel</param>
    ''' <param name="centerY">Y coordinate of a glass panel</param>
    ''' <param name="radius">Radius value for the radial bar</param>
    ''' <param name="middleAngle">Angle of the line that connects the glass center with the middle of the radial bar</param>
    ''' <param name="startTouch">If true, start of the radial bar connects with the segment which is at a specific position of the segment list of glass - like in a scallop </param>
    ''' <param name="touchObj">This is the position of the segment where start(or end) of radial bar touches</param>
    ''' <param name="barThickness">Bar thickness</param>
    ''' <returns>New radial grille bar </returns>
    ''' <remarks></remarks>
    Private Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal minSweeps As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object) As GrilleBar
        ' The Boolean decides which end receives touchObj; the other end receives the whole list
        ' glass.DOSegments. With startTouch True the start gets glass.DOSegments and the end gets
        ' touchObj; False swaps them.
        Dim startTouchObj, endTouchObj As Object
        startTouchObj = glass.DOSegments
        endTouchObj = touchObj
        If startTouch = False Then
            startTouchObj = touchObj
            endTouchObj = glass.DOSegments
        End If
        ' minSweeps passes through unchanged to the two-touch-object overload.
        Dim radiusGrilleBar = GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, minSweeps, barThickness, startTouchObj, endTouchObj)
        Return radiusGrilleBar
    End Function

    ''' <summary>
    ''' Creates a radius grille bar in the Glass object.
    ''' </summary>
    ''' <param name="glass">The glass object in which we are adding a new radial bar</param><br></br>
    ''' <param name="centerX">X coordinate of the radius center</param>
    ''' <param name="centerY">Y coordinate of the radius center</param>
    ''' <param name="radius">Radius value of the radial bar</param>
    ''' <param name="barThickness">Bar thickness</param>
    ''' <param name="startX">X coordinate of the point that the radial bar should start (in scallop pattern should be the end scallop)</param>
    ''' <param name="startY">y coordinate of the point that the radial bar should start (in scallop pattern should be the end scallop)</param>
    ''' <param name="endX">X coordinate of the point that the radial bar should end (in scallop pattern should be the start scallop)</param>
    ''' <param name="endY">Y coordinate of the point that the radial bar should end (in scallop pattern should be the start scallop)</param>
    ''' <returns>New radial grille bar </returns>
    ''' <remarks></remarks>
    Private Shared Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, ByVal endY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal barThickness As Single) As GrilleBar
        ' Works from explicit start and end points. It builds an inner probe circle and an offset
        ' one, and on each keeps the crossing with any boundary segment nearest the start point
        ' and the crossing nearest the end point. Those four points choose the boundary pieces and
        ' the angles of the arcs passed to ConstructRadiusGrilleBar. When both sides touch and the
        ' inner crossings differ in angle, both arcs are built; otherwise only the offset arc is
        ' used.
        Dim firstTouchIndex, secondTouchIndex, firstTouchIndexBarExternalDimension, secondTouchIndexBarExternalDimension As Integer
        Dim segments As SegmentList
        Dim extLineSegment As LineSegment
        Dim extRadiusSegment As RadiusSegment
        Dim segment As Object
        Dim i As Integer
        Dim innerDrawArc As DrawArc
        Dim drawArcPlus As DrawArc
        Dim middleAngle As Single
        Dim barWidth As Single
        Dim firstTouchEndsFromCenterMin As Single
        Dim secondTouchEndsFromCenterMin As Single
        Dim firstTouchEndsFromCenterMinEx As Single
        Dim secondTouchEndsFromCenterMinEx As Single

        Dim firstIntersectionDist As Single
        Dim secondIntersectionDist As Single
        Dim firstIntersectionDist2 As Single
        Dim secondIntersectionDist2 As Single

        Dim numOfIntersectPointsEx As IntersectPoint
        Dim numOfIntersectPoints As IntersectPoint
        Dim absZero As Single

        Dim connected As Boolean
        Dim endConnected As Boolean
        Dim pointAboveCenterSegment As RadiusSegment
        Dim centerArcSegment As RadiusSegment
        Dim pointBelowCenterSegment As RadiusSegment

        Dim newGrilleBar As New GrilleBar
        ' The type is set before any search, so even a bar returned without geometry reports
        ' GrilleBarTypes.Radius.
        newGrilleBar.GrilleBarType = GrilleBarTypes.Radius

        segments = New SegmentList
        ' Half the bar thickness; ComputePointAboveAndBelow receives this rather than the full
        ' thickness.
        barWidth = barThickness / 2
        Dim lineIntersectionPoint1 As PointF = PointF.Empty
        Dim lineIntersectionPoint2 As PointF = PointF.Empty
        Dim firstIntersectionPoint As PointF
        Dim secondIntersectionPoint As PointF
        Dim firstIntersectionPointEx As PointF
        Dim secondIntersectionPointEx As PointF
        Dim p1 As New PointF(centerX, centerY)
        Dim startPoint As PointF
        Dim endPoint As PointF

        startPoint = New PointF(startX, startY)
        endPoint = New PointF(endX, endY)

        pointAboveCenterSegment = Nothing
        firstIntersectionPoint = PointF.Empty
        secondIntersectionPoint = PointF.Empty
        centerArcSegment = Nothing
        firstIntersectionPointEx = PointF.Empty
        secondIntersectionPointEx = PointF.Empty
        pointBelowCenterSegment = Nothing
        ' The angle from the center toward the end point steers ComputePointAboveAndBelow and is
        ' passed to every DoTheyIntersect call in the loop.
        middleAngle = CommonLibrary.Geometry.GetAngle(p1.X, p1.Y, endX, endY)
        ' The call supplies centerArcSegment and pointBelowCenterSegment, which must come back set
        ' because the next two lines read their centers and radii; pointAboveCenterSegment is not
        ' read again in this method.
        ComputePointAboveAndBelow(pointAboveCenterSegment, centerArcSegment, pointBelowCenterSegment, p1.X, p1.Y, radius, middleAngle, barWidth)
        ' Both probes are full circles, from 0 to 359.999 degrees, so a crossing anywhere around
        ' them can be found; the bar's real extent is cut later from the chosen crossings.
        innerDrawArc = New DrawArc(centerArcSegment.CenterX, centerArcSegment.CenterY, centerArcSegment.Radius, 0, 359.999F, 0, Color.Black)
        drawArcPlus = New DrawArc(pointBelowCenterSegment.CenterX, pointBelowCenterSegment.CenterY, pointBelowCenterSegment.Radius, 0, 359.999F, 0, Color.Black)
        ' Tolerance for DoTheyIntersect, scaled with the bar: a thickness of 20 gives 2.
        absZero = barThickness / 10
        ' Nearest-distance trackers start at Single.MaxValue so the first crossing found always
        ' wins; the touch indexes start at -1 for no segment yet, and the Ex copies do the same
        ' for the offset circle.
        firstTouchEndsFromCenterMin = Single.MaxValue
        secondTouchEndsFromCenterMin = firstTouchEndsFromCenterMin

        firstTouchEndsFromCenterMinEx = firstTouchEndsFromCenterMin
        secondTouchEndsFromCenterMinEx = secondTouchEndsFromCenterMin
        firstTouchIndex = -1
        secondTouchIndex = firstTouchIndex

        firstTouchIndexBarExternalDimension = firstTouchIndex
        secondTouchIndexBarExternalDimension = firstTouchIndex

        firstIntersectionDist = 0
        secondIntersectionDist = 0
        firstIntersectionDist2 = 0
        secondIntersectionDist2 = 0

        numOfIntersectPointsEx = IntersectPoint.Neither
        numOfIntersectPoints = IntersectPoint.Neither
        segment = Nothing
        connected = False
        endConnected = False
        ' Each boundary segment becomes a DrawLine or DrawArc so PrimeHelper.DoTheyIntersect can
        ' test it against both probes. Anything that is not a LineSegment is cast to
        ' RadiusSegment, so any other segment type would fail the cast.
        For i = 0 To glass.DOSegments.Count - 1

            If TypeOf glass.DOSegments(i) Is LineSegment Then
                extLineSegment = CType(glass.DOSegments(i), LineSegment)
                segment = New DrawLine(extLineSegment.StartX, extLineSegment.StartY, extLineSegment.EndX, extLineSegment.EndY, 0, Color.Black)
            Else
                extRadiusSegment = CType(glass.DOSegments(i), RadiusSegment)

                Dim radius1 As Single
                Dim startAngle1 As Single
                Dim endAngle1 As Single
                radius1 = extRadiusSegment.Radius
                startAngle1 = extRadiusSegment.StartAngle
                ' EndAngle acts as a sweep added to StartAngle, both in radians.
                endAngle1 = extRadiusSegment.StartAngle + extRadiusSegment.EndAngle

                ' For convex shape arc extRadiusSegment.startangle+extRadiusSegment.endAngle is less than zero
                If (extRadiusSegment.EndAngle < 0) Then
                    ' A negative sweep puts the end before the start; swapping keeps startAngle1
                    ' below endAngle1. StartAngle 1.0 with EndAngle -0.5 gives the range 0.5 to
                    ' 1.0.
                    startAngle1 = extRadiusSegment.StartAngle + extRadiusSegment.EndAngle
                    endAngle1 = extRadiusSegment.StartAngle
                End If
                ' The factor 57.2957 turns the radian angles into degrees, the unit of the probe
                ' circles' 0 to 359.999 range.
                segment = New DrawArc(extRadiusSegment.CenterX, extRadiusSegment.CenterY, radius1, startAngle1 * 57.2957F, endAngle1 * 57.2957F, 0, color:=Color.White, zOrderPosition:=CType(0, Short))
            End If
            ' DoTheyIntersect writes up to two crossings into lineIntersectionPoint1 and
            ' lineIntersectionPoint2 and reports which are valid. The same two variables are
            ' reused for the offset probe below, so they must be consumed before that call.
            numOfIntersectPoints = PrimeHelper.DoTheyIntersect(segment, innerDrawArc, lineIntersectionPoint1, lineIntersectionPoint2, middleAngle, absZero)
            If numOfIntersectPoints = IntersectPoint.First OrElse numOfIntersectPoints = IntersectPoint.Both Then
                ' Distances are rounded to four decimals so that crossings differing only by float
                ' noise compare equal, which the tie-break below depends on. Each crossing
                ' competes in two independent contests, nearest the start point and nearest the
                ' end point, and one crossing can win both.
                firstIntersectionDist = CType(Math.Round(CommonLibrary.Geometry.Distance(startPoint, lineIntersectionPoint1), 4), Single)
                secondIntersectionDist = CType(Math.Round(CommonLibrary.Geometry.Distance(endPoint, lineIntersectionPoint1), 4), Single)
                If firstIntersectionDist < firstTouchEndsFromCenterMin Then
                    firstIntersectionPoint = lineIntersectionPoint1
                    firstTouchIndex = i
                    firstTouchEndsFromCenterMin = firstIntersectionDist
                End If
                If secondIntersectionDist < secondTouchEndsFromCenterMin Then
                    secondIntersectionPoint = lineIntersectionPoint1
                    secondTouchIndex = i
                    secondTouchEndsFromCenterMin = secondIntersectionDist
                End If
            End If
            If numOfIntersectPoints = IntersectPoint.Second OrElse numOfIntersectPoints = IntersectPoint.Both Then
                firstIntersectionDist2 = CType(Math.Round(CommonLibrary.Geometry.Distance(startPoint, lineIntersectionPoint2), 4), Single)
                secondIntersectionDist2 = CType(Math.Round(CommonLibrary.Geometry.Distance(endPoint, lineIntersectionPoint2), 4), Single)
                ' If the segment holding the start-side lead yields a second crossing exactly as
                ' far from the start as its first one, the crossing nearer the end point takes the
                ' lead. The offset probe below has no such tie-break.
                If (firstIntersectionDist2 < firstTouchEndsFromCenterMin) OrElse ((firstTouchIndex = i) AndAlso (firstIntersectionDist = firstIntersectionDist2) AndAlso (secondIntersectionDist2 < secondIntersectionDist)) Then
                    firstIntersectionPoint = lineIntersectionPoint2

                    firstTouchIndex = i
                    firstTouchEndsFromCenterMin = firstIntersectionDist2
                End If
                If secondIntersectionDist2 < secondTouchEndsFromCenterMin Then
                    secondIntersectionPoint = lineIntersectionPoint2
                    secondTouchIndex = i
                    secondTouchEndsFromCenterMin = secondIntersectionDist2
                End If
            End If
            ' The same search runs against the offset circle and fills the Ex trackers
            ' independently. The winners on the two circles may therefore come from different
            ' segments.
            numOfIntersectPointsEx = PrimeHelper.DoTheyIntersect(segment, drawArcPlus, lineIntersectionPoint1, lineIntersectionPoint2, middleAngle, absZero)

            If numOfIntersectPointsEx = IntersectPoint.First OrElse numOfIntersectPointsEx = IntersectPoint.Both Then
                firstIntersectionDist = CType(Math.Round(CommonLibrary.Geometry.Distance(startPoint, lineIntersectionPoint1), 4), Single)
                secondIntersectionDist = CType(Math.Round(CommonLibrary.Geometry.Distance(endPoint, lineIntersectionPoint1), 4), Single)
                If firstIntersectionDist < firstTouchEndsFromCenterMinEx Then
                    firstIntersectionPointEx = lineIntersectionPoint1
                    firstTouchIndexBarExternalDimension = i
                    firstTouchEndsFromCenterMinEx = firstIntersectionDist
                End If
                If secondIntersectionDist < secondTouchEndsFromCenterMinEx Then
                    secondIntersectionPointEx = lineIntersectionPoint1
                    secondTouchIndexBarExternalDimension = i
                    secondTouchEndsFromCenterMinEx = secondIntersectionDist
                End If
            End If

            If numOfIntersectPointsEx = IntersectPoint.Second OrElse numOfIntersectPointsEx = IntersectPoint.Both Then
                firstIntersectionDist2 = CType(Math.Round(CommonLibrary.Geometry.Distance(startPoint, lineIntersectionPoint2), 4), Single)
                secondIntersectionDist2 = CType(Math.Round(CommonLibrary.Geometry.Distance(endPoint, lineIntersectionPoint2), 4), Single)
                If (firstIntersectionDist2 < firstTouchEndsFromCenterMinEx) Then
                    firstIntersectionPointEx = lineIntersectionPoint2
                    firstTouchIndexBarExternalDimension = i
                    firstTouchEndsFromCenterMinEx = firstIntersectionDist2
                End If
                If secondIntersectionDist2 < secondTouchEndsFromCenterMinEx Then
                    secondIntersectionPointEx = lineIntersectionPoint2
                    secondTouchIndexBarExternalDimension = i
                    secondTouchEndsFromCenterMinEx = secondIntersectionDist2
                End If
            End If

        Next i

        ' A side counts as touched only when both circles found a crossing on it. PointF.IsEmpty
        ' serves as not found, so a crossing at exactly (0,0) is treated as absent.
        If Not firstIntersectionPoint.IsEmpty AndAlso Not firstIntersectionPointEx.IsEmpty Then
            connected = True
            middleAngle = CommonLibrary.Geometry.GetAngle(p1.X, p1.Y, endX, endY)

            ' AddAllScallopSegments receives the inner crossing with its segment index and the
            ' offset crossing with its index, and adds boundary pieces to segments; the start side
            ' is added before the end side.
            AddAllScallopSegments(glass, segments, middleAngle, firstTouchIndex, firstIntersectionPoint, firstTouchIndexBarExternalDimension, firstIntersectionPointEx)

        End If

        If Not secondIntersectionPoint.IsEmpty AndAlso Not secondIntersectionPointEx.IsEmpty Then
            endConnected = True
            middleAngle = CommonLibrary.Geometry.GetAngle(p1.X, p1.Y, endX, endY)
            AddAllScallopSegments(glass, segments, middleAngle, secondTouchIndex, secondIntersectionPoint, secondTouchIndexBarExternalDimension, secondIntersectionPointEx)
        End If


        ' Geometry is built only when both sides touched; otherwise the bar keeps its defaults
        ' apart from its type, and any pieces gathered for one side are dropped.
        If connected Then
            If endConnected Then
                newGrilleBar.StartTouch = connected
                newGrilleBar.EndTouch = endConnected

                Dim pi2 As Double
                Dim firstAngle As Double
                Dim secondAngle As Double
                Dim firstAngleEx As Double
                Dim secondAngleEx As Double
                Dim startAngle As Double
                Dim endAngle As Double
                Dim sweepAngle As Double
                Dim flipped As Boolean
                Dim startSegment As RadiusSegment
                Dim endSegment As RadiusSegment

                'This is due to System.Math.Atan2 will return a negative number ranging from -π to π.
                pi2 = 2 * Math.PI
                ' Angles of the four crossings about the center, shifted into the range 0 to 2π;
                ' an Atan2 result of -π/2 becomes 3π/2.
                firstAngle = (Math.Atan2(firstIntersectionPoint.Y - p1.Y, firstIntersectionPoint.X - p1.X) + pi2) Mod pi2
                secondAngle = (Math.Atan2(secondIntersectionPoint.Y - p1.Y, secondIntersectionPoint.X - p1.X) + pi2) Mod pi2
                firstAngleEx = (Math.Atan2(firstIntersectionPointEx.Y - p1.Y, firstIntersectionPointEx.X - p1.X) + pi2) Mod pi2
                secondAngleEx = (Math.Atan2(secondIntersectionPointEx.Y - p1.Y, secondIntersectionPointEx.X - p1.X) + pi2) Mod pi2

                ' Both arcs are built only when this test passes. Part of it requires the two
                ' inner-circle angles to differ by more than 0.001 radians, so crossings at
                ' practically the same angle fall to the offset-only branch.
                If ((firstAngleEx < firstAngle AndAlso firstAngle < secondAngleEx) OrElse (secondAngleEx < firstAngle AndAlso firstAngle < firstAngleEx) OrElse (0 < firstAngle AndAlso firstAngle < secondAngleEx) OrElse (firstAngleEx < firstAngle OrElse firstAngle < pi2)) AndAlso _
                   ((firstAngleEx < secondAngle AndAlso secondAngle < secondAngleEx + 0.17453292519943295) OrElse (secondAngleEx - 0.17453292519943295 < secondAngle AndAlso secondAngle < firstAngleEx) OrElse (0 < secondAngle AndAlso secondAngle < secondAngleEx) OrElse (firstAngleEx < secondAngle OrElse secondAngle < pi2)) AndAlso _
                   Math.Abs(firstAngle - secondAngle) > 0.001F Then
                    ' Boundary pieces are sorted here, before they are passed to
                    ' ConstructRadiusGrilleBar.
                    SortAscending(segments)
                    ' The inner arc starts at the end-side crossing and sweeps positively to the
                    ' start-side crossing. With the end side at π/2 and the start side at 0, (0 −
                    ' π/2 + 2π) Mod 2π = 3π/2. That exceeds π, so the ends swap to start 0 with
                    ' sweep π/2, keeping the shorter way round.
                    startAngle = (Math.Atan2(secondIntersectionPoint.Y - p1.Y, secondIntersectionPoint.X - p1.X) + pi2) Mod pi2
                    endAngle = Math.Atan2(firstIntersectionPoint.Y - p1.Y, firstIntersectionPoint.X - p1.X)
                    sweepAngle = (endAngle - startAngle + pi2) Mod pi2
                    flipped = False
                    If Math.Abs(sweepAngle) > Math.PI Then
                        flipped = True
                        startAngle = (Math.Atan2(firstIntersectionPoint.Y - p1.Y, firstIntersectionPoint.X - p1.X) + pi2) Mod pi2
                        endAngle = Math.Atan2(secondIntersectionPoint.Y - p1.Y, secondIntersectionPoint.X - p1.X)
                        sweepAngle = (endAngle - startAngle + pi2) Mod pi2
                    End If
                    startSegment = New RadiusSegment(centerArcSegment.Radius, centerArcSegment.CenterX, centerArcSegment.CenterY, CType(startAngle, Single), CType(sweepAngle, Single))

                    ' The offset arc sweeps negatively from the start-side to the end-side offset
                    ' crossing and swaps ends whenever the inner arc did, so the two arcs run in
                    ' opposite directions. Continuing the example, with the swap the arc starts at
                    ' π/2 with sweep −((π/2 + 2π − 0) Mod 2π) = −π/2.
                    startAngle = (Math.Atan2(firstIntersectionPointEx.Y - p1.Y, firstIntersectionPointEx.X - p1.X) + pi2) Mod pi2
                    endAngle = Math.Atan2(secondIntersectionPointEx.Y - p1.Y, secondIntersectionPointEx.X - p1.X)
                    sweepAngle = -((startAngle + pi2 - endAngle) Mod pi2)
                    If flipped Then
                        startAngle = (Math.Atan2(secondIntersectionPointEx.Y - p1.Y, secondIntersectionPointEx.X - p1.X) + pi2) Mod pi2
                        endAngle = Math.Atan2(firstIntersectionPointEx.Y - p1.Y, firstIntersectionPointEx.X - p1.X)
                        sweepAngle = -((startAngle + pi2 - endAngle) Mod pi2)
                    End If
                    endSegment = New RadiusSegment(pointBelowCenterSegment.Radius, pointBelowCenterSegment.CenterX, pointBelowCenterSegment.CenterY, CType(startAngle, Single), CType(sweepAngle, Single))
                    'set draw position of grillebar
                    newGrilleBar.DrawStartX = startPoint.X
                    newGrilleBar.DrawStartY = startPoint.Y
                    newGrilleBar.DrawEndX = endPoint.X
                    newGrilleBar.DrawEndY = endPoint.Y
                    ' Center and radius record the caller's arguments as given, not the probe arcs
                    ' derived from them.
                    newGrilleBar.CenterX = centerX
                    newGrilleBar.CenterY = centerY
                    newGrilleBar.Radius = radius

                    ' startSegment lies on the inner probe circle and endSegment on the offset
                    ' one; ConstructRadiusGrilleBar receives them with the sorted boundary pieces
                    ' and the full thickness.
                    ConstructRadiusGrilleBar(newGrilleBar, segments, startSegment, endSegment, barThickness)
                Else
                    ' only the external dimension of the bar is used
                    segments.Clear()
                    ' The segment list is rebuilt from the offset crossings alone; the end-side
                    ' crossing goes in the first point slot of AddAllScallopSegments and the
                    ' start-side crossing in the second.
                    middleAngle = CommonLibrary.Geometry.GetAngle(p1.X, p1.Y, endX, endY)
                    AddAllScallopSegments(glass, segments, middleAngle, secondTouchIndexBarExternalDimension, secondIntersectionPointEx, firstTouchIndexBarExternalDimension, firstIntersectionPointEx)

                    ' Only the offset arc is built: a negative sweep from the start-side crossing,
                    ' with ends swapped when the sweep exceeds π in size. Start side at 0 and end
                    ' side at π/2 give −((0 + 2π − π/2) Mod 2π) = −3π/2, so the arc becomes π/2
                    ' with sweep −π/2. Unlike the two-arc path, segments are not sorted here.
                    startAngle = (Math.Atan2(firstIntersectionPointEx.Y - p1.Y, firstIntersectionPointEx.X - p1.X) + 2 * Math.PI) Mod (2 * Math.PI)
                    endAngle = Math.Atan2(secondIntersectionPointEx.Y - p1.Y, secondIntersectionPointEx.X - p1.X)
                    sweepAngle = -((startAngle + 2 * Math.PI - endAngle) Mod (2 * Math.PI))
                    If Math.Abs(sweepAngle) > Math.PI Then
                        startAngle = (Math.Atan2(secondIntersectionPointEx.Y - p1.Y, secondIntersectionPointEx.X - p1.X) + 2 * Math.PI) Mod (2 * Math.PI)
                        endAngle = Math.Atan2(firstIntersectionPointEx.Y - p1.Y, firstIntersectionPointEx.X - p1.X)
                        sweepAngle = -((startAngle + 2 * Math.PI - endAngle) Mod (2 * Math.PI))
                    End If
                    endSegment = New RadiusSegment(pointBelowCenterSegment.Radius, pointBelowCenterSegment.CenterX, pointBelowCenterSegment.CenterY, CType(startAngle, Single), CType(sweepAngle, Single))
                    'set draw position of grillebar
                    newGrilleBar.DrawStartX = startPoint.X
                    newGrilleBar.DrawStartY = startPoint.Y
                    newGrilleBar.DrawEndX = endPoint.X
                    newGrilleBar.DrawEndY = endPoint.Y
                    newGrilleBar.CenterX = centerX
                    newGrilleBar.CenterY = centerY
                    newGrilleBar.Radius = radius

                    ' Passing Nothing as the start segment leaves only the offset arc for
                    ' ConstructRadiusGrilleBar.
                    ConstructRadiusGrilleBar(newGrilleBar, segments, Nothing, endSegment, barThickness)
                End If
            End If
        End If
        ' With no touch on either side, the bar comes back with only GrilleBarType set.
        Return newGrilleBar
    End Function

#End Region

#End Region

#Region "Scallop GrilleBar Creation"

    ''' <summary>
    ''' Creates a scallop grille bar in the Glass object.
    ''' </summary>
    ''' <param name="glass">The glass object in which we are adding a new grille bar</param>
    ''' <param name="startX">X coordinate of grille bar start point</param>
    ''' <param name="startY">Y coordinate of grille bar start point</param>
    ''' <param name="endX">X coordinate of grille bar end point</param>
    ''' <param name="endY">Y coordinate of grille bar end point</param>
    ''' <param name="radius">radius of a scallop </param>
    ''' <param name="barThickness">Bar thickness</param>
    ''' <returns>New scallop grille bar</returns>
    ''' <remarks></remarks>
    Public Shared Function GetScallopGrilleBar(ByVal glass As Glass, _
                                        ByVal startX As Single, _
                                        ByVal startY As Single, _
                                        ByVal endX As Single, _
                                        ByVal endY As Single, _
                                        ByVal radius As Single, _
                                        ByVal barThickness As Single) As GrilleBar

        ' Derives the arc center from the chord between the start and end points and the radius,
        ' then scans glass.DOSegments in order. Each crossing with the center arc and with the
        ' offset arc is classed as start-side or end-side by which endpoint is nearer. Unlike the
        ' radius worker, it keeps the latest crossing rather than the nearest, and it stops
        ' scanning once both sides are locked in.
        Dim firstTouchIndex, secondTouchIndex As Integer ' index of first and second intersection point

        Dim firstTouchIndexBarExternalDimension, secondTouchIndexBarExternalDimension As Integer

        Dim segments As SegmentList

        Dim startPoint As PointF ' start point of scallop

        Dim endPoint As PointF ' end point of scallop
        Dim firstTouched As Boolean
        Dim secondTouched As Boolean

        Dim middleAngle As Single
        Dim barWidth As Single                      ' half of bar thickness
        Dim firstTouchEndsFromCenterMin As Single

        Dim numOfIntersectPointsEx As IntersectPoint

        Dim meetPoint As System.Drawing.PointF
        Dim meetPointEx As System.Drawing.PointF
        Dim circlePoint As System.Drawing.PointF
        Dim startCircleArcTouchPoint As PointF
        Dim endCircleArcTouchPoint As PointF
        Dim startCircleArcTouchPointEx As PointF
        Dim endCircleArcTouchPointEx As PointF
        Dim addedStartTouchPoint, addedStartTouchPointEx, addedEndTouchPoint, addedEndTouchPointEx As PointF

        Dim newGrilleBar As New GrilleBar
        ' Scallop bars are typed Radius as well.
        newGrilleBar.GrilleBarType = GrilleBarTypes.Radius


        segments = New SegmentList

        barWidth = barThickness / 2

        meetPoint = PointF.Empty
        meetPointEx = PointF.Empty
        circlePoint = Nothing

        startPoint = New PointF(startX, startY)
        endPoint = New PointF(endX, endY)
        Dim pointAboveCenterSegment As RadiusSegment = Nothing
        startCircleArcTouchPoint = PointF.Empty
        endCircleArcTouchPoint = PointF.Empty
        Dim centerArcSegment As RadiusSegment = Nothing
        startCircleArcTouchPointEx = PointF.Empty
        endCircleArcTouchPointEx = PointF.Empty
        Dim pointBelowCenterSegment As RadiusSegment = Nothing
        Dim segment2 As RadiusSegment
        Dim segment3 As RadiusSegment
        Dim lengthVector As Double

        ' find midpoint on line between start and end point

        Dim midPtX As Double = (startX + endX) / 2
        Dim midPtY As Double = (startY + endY) / 2
        lengthVector = Math.Sqrt(Math.Pow(startX - endX, 2) + Math.Pow(startY - endY, 2))

        ' The center lies on the chord's perpendicular bisector, sqrt(r² − (L/2)²) from the
        ' midpoint, in the direction (endY − startY, startX − endX) / L. Start (0,0), end (10,0)
        ' and radius 13 give L 10, offset 12, direction (0,−1) and center (5,−12). Math.Abs keeps
        ' the root real when the radius is shorter than half the chord, in which case the circle
        ' no longer passes through both endpoints.
        circlePoint.X = CType(midPtX + Math.Sqrt(Math.Abs(Math.Pow(radius, 2) - Math.Pow((lengthVector / 2), 2))) * (endY - startY) / lengthVector, Single)
        circlePoint.Y = CType(midPtY + Math.Sqrt(Math.Abs(Math.Pow(radius, 2) - Math.Pow((lengthVector / 2), 2))) * (startX - endX) / lengthVector, Single)
        ' The angle from the computed center toward the end point drives
        ' ComputePointAboveAndBelow, as in the radius worker.
        middleAngle = CommonLibrary.Geometry.GetAngle(circlePoint.X, circlePoint.Y, endX, endY)
        ComputePointAboveAndBelow(pointAboveCenterSegment, centerArcSegment, pointBelowCenterSegment, circlePoint.X, circlePoint.Y, radius, middleAngle, barWidth)

        firstTouchEndsFromCenterMin = barThickness / 10
        firstTouchIndex = -1
        secondTouchIndex = firstTouchIndex

        firstTouchIndexBarExternalDimension = firstTouchIndex
        secondTouchIndexBarExternalDimension = firstTouchIndex

        numOfIntersectPointsEx = IntersectPoint.Neither
        firstTouched = False
        secondTouched = False
        Dim isRadiusSeg As Boolean = False
        Dim radiusSeg As RadiusSegment
        Dim lineSeg As LineSegment = Nothing
        radiusSeg = Nothing
        Dim vBarExternalDimension As PointF() = Nothing
        Dim checkBarExternalDimension As Boolean = False
        ' Each boundary segment gets two tests: against the center arc, filling the plain touch
        ' points, and against the offset arc, filling the Ex touch points. A fresh two-slot array
        ' is built before each test so results from the previous segment cannot carry over.
        For i As Integer = 0 To glass.DOSegments.Count - 1

            If TypeOf glass.DOSegments(i) Is LineSegment Then
                lineSeg = CType(glass.DOSegments(i), LineSegment)
                isRadiusSeg = False
            Else
                radiusSeg = CType(glass.DOSegments(i), RadiusSegment)
                isRadiusSeg = True
            End If
            numOfIntersectPointsEx = IntersectPoint.Neither
            meetPoint = Nothing : meetPointEx = Nothing
            vBarExternalDimension = New PointF() {meetPoint, meetPointEx}
            checkBarExternalDimension = False
            If (isRadiusSeg) Then
                ' Radius boundary segments are tested as arcs from StartAngle to StartAngle +
                ' EndAngle against the full probe circle from 0 to 6.283185; line segments use the
                ' line-circle routine. The Boolean result gates reading the array.
                checkBarExternalDimension = CommonLibrary.Geometry.GetRadiusRadiusConnection(vBarExternalDimension, _
                                    radiusSeg.CenterX, radiusSeg.CenterY, radiusSeg.Radius, _
                                      radiusSeg.StartAngle, radiusSeg.EndAngle + radiusSeg.StartAngle, _
                                      centerArcSegment.CenterX, centerArcSegment.CenterY, centerArcSegment.Radius, _
                                             0, 6.283185F)
            Else
                checkBarExternalDimension = CommonLibrary.Geometry.GetLineRadiusConnection(vBarExternalDimension, _
                                                lineSeg.StartX, lineSeg.StartY, lineSeg.EndX, lineSeg.EndY, _
                                                centerArcSegment.CenterX, centerArcSegment.CenterY, centerArcSegment.Radius)
            End If
            If checkBarExternalDimension Then
                meetPoint = vBarExternalDimension(0)
                meetPointEx = vBarExternalDimension(1)
                ' An empty slot means no crossing, so the pair maps to First, Second or Both.
                If Not meetPoint.IsEmpty Then
                    If Not meetPointEx.IsEmpty Then
                        numOfIntersectPointsEx = IntersectPoint.Both
                    Else
                        numOfIntersectPointsEx = IntersectPoint.First
                    End If
                Else
                    If Not meetPointEx.IsEmpty Then
                        numOfIntersectPointsEx = IntersectPoint.Second
                    End If
                End If
            End If

            If numOfIntersectPointsEx = IntersectPoint.First Then
                ' A single crossing goes to whichever endpoint it is nearer and overwrites any
                ' earlier crossing for that side, so later segments replace earlier ones until the
                ' side is locked in below.
                If (CommonLibrary.Geometry.Distance(startPoint, meetPoint) < _
                    CommonLibrary.Geometry.Distance(endPoint, meetPoint)) Then
                    startCircleArcTouchPoint = meetPoint
                    firstTouchIndex = i
                Else
                    endCircleArcTouchPoint = meetPoint
                    secondTouchIndex = i
                End If
            ElseIf numOfIntersectPointsEx = IntersectPoint.Second Then
                If (CommonLibrary.Geometry.Distance(startPoint, meetPointEx) < _
                    CommonLibrary.Geometry.Distance(endPoint, meetPointEx)) Then
                    startCircleArcTouchPoint = meetPointEx
                    firstTouchIndex = i
                Else
                    endCircleArcTouchPoint = meetPointEx
                    secondTouchIndex = i
                End If
            ElseIf numOfIntersectPointsEx = IntersectPoint.Both Then
                ' With two crossings on one segment, meetPoint is placed by comparing its
                ' distances to the two endpoints, and meetPointEx takes the other side; both
                ' indexes then point at this segment.
                If (CommonLibrary.Geometry.Distance(startPoint, meetPoint) < _
                        CommonLibrary.Geometry.Distance(endPoint, meetPoint)) Then
                    startCircleArcTouchPoint = meetPoint
                    endCircleArcTouchPoint = meetPointEx
                Else
                    startCircleArcTouchPoint = meetPointEx
                    endCircleArcTouchPoint = meetPoint
                End If
                firstTouchIndex = i
                secondTouchIndex = i
            End If

            ' The same classification is repeated for the offset circle, filling the Ex touch
            ' points and the BarExternalDimension indexes.
            numOfIntersectPointsEx = IntersectPoint.Neither
            meetPoint = Nothing : meetPointEx = Nothing
            vBarExternalDimension = New PointF() {meetPoint, meetPointEx}
            checkBarExternalDimension = False
            If (isRadiusSeg) Then
                checkBarExternalDimension = CommonLibrary.Geometry.GetRadiusRadiusConnection(vBarExternalDimension, _
                                    radiusSeg.CenterX, radiusSeg.CenterY, radiusSeg.Radius, _
                                      radiusSeg.StartAngle, radiusSeg.EndAngle + radiusSeg.StartAngle, _
                                      pointBelowCenterSegment.CenterX, pointBelowCenterSegment.CenterY, pointBelowCenterSegment.Radius, _
                                             0, 6.283185F)
            Else
                checkBarExternalDimension = CommonLibrary.Geometry.GetLineRadiusConnection(vBarExternalDimension, _
                                                lineSeg.StartX, lineSeg.StartY, lineSeg.EndX, lineSeg.EndY, _
                                                pointBelowCenterSegment.CenterX, pointBelowCenterSegment.CenterY, pointBelowCenterSegment.Radius)
            End If
            If checkBarExternalDimension Then
                meetPoint = vBarExternalDimension(0)
                meetPointEx = vBarExternalDimension(1)
                If Not meetPoint.IsEmpty Then
                    If Not meetPointEx.IsEmpty Then
                        numOfIntersectPointsEx = IntersectPoint.Both
                    Else
                        numOfIntersectPointsEx = IntersectPoint.First
                    End If
                Else
                    If Not meetPointEx.IsEmpty Then
                        numOfIntersectPointsEx = IntersectPoint.Second
                    End If
                End If
            End If

            If numOfIntersectPointsEx = IntersectPoint.First Then
                If (CommonLibrary.Geometry.Distance(startPoint, meetPoint) < _
                    CommonLibrary.Geometry.Distance(endPoint, meetPoint)) Then
                    startCircleArcTouchPointEx = meetPoint
                    firstTouchIndexBarExternalDimension = i
                Else
                    endCircleArcTouchPointEx = meetPoint
                    secondTouchIndexBarExternalDimension = i
                End If
            ElseIf numOfIntersectPointsEx = IntersectPoint.Second Then
                If (CommonLibrary.Geometry.Distance(startPoint, meetPointEx) < _
                    CommonLibrary.Geometry.Distance(endPoint, meetPointEx)) Then
                    startCircleArcTouchPointEx = meetPointEx
                    firstTouchIndexBarExternalDimension = i
                Else
                    endCircleArcTouchPointEx = meetPointEx
                    secondTouchIndexBarExternalDimension = i
                End If
            ElseIf numOfIntersectPointsEx = IntersectPoint.Both Then
                If (CommonLibrary.Geometry.Distance(startPoint, meetPoint) < _
                        CommonLibrary.Geometry.Distance(endPoint, meetPoint)) Then
                    startCircleArcTouchPointEx = meetPoint
                    endCircleArcTouchPointEx = meetPointEx
                Else
                    startCircleArcTouchPointEx = meetPointEx
                    endCircleArcTouchPointEx = meetPoint
                End If
                firstTouchIndexBarExternalDimension = i
                secondTouchIndexBarExternalDimension = i
            End If

            ' A side is locked in the first time both its center-arc and offset-arc crossings
            ' exist, possibly from different segments. Its pieces are then added once, and the
            ' points used are saved because later iterations may overwrite the working touch
            ' points.
            If firstTouched = False Then
                If (Not startCircleArcTouchPoint.IsEmpty AndAlso Not startCircleArcTouchPointEx.IsEmpty) Then
                    firstTouched = True
                    middleAngle = CommonLibrary.Geometry.GetAngle(circlePoint.X, circlePoint.Y, endX, endY)

                    AddAllScallopSegments(glass, segments, middleAngle, firstTouchIndex, startCircleArcTouchPoint, firstTouchIndexBarExternalDimension, startCircleArcTouchPointEx)
                    addedStartTouchPoint = startCircleArcTouchPoint : addedStartTouchPointEx = startCircleArcTouchPointEx
                End If
            End If

            If secondTouched = False Then
                If (Not endCircleArcTouchPoint.IsEmpty AndAlso Not endCircleArcTouchPointEx.IsEmpty) Then
                    secondTouched = True
                    middleAngle = CommonLibrary.Geometry.GetAngle(circlePoint.X, circlePoint.Y, endX, endY)
                    AddAllScallopSegments(glass, segments, middleAngle, secondTouchIndex, endCircleArcTouchPoint, secondTouchIndexBarExternalDimension, endCircleArcTouchPointEx)
                    addedEndTouchPoint = endCircleArcTouchPoint : addedEndTouchPointEx = endCircleArcTouchPointEx
                End If
            End If

            If firstTouched AndAlso secondTouched Then
                ' Restore the points saved at lock-in so the arcs built below end exactly where
                ' the added boundary pieces do, then stop scanning.
                startCircleArcTouchPoint = addedStartTouchPoint : startCircleArcTouchPointEx = addedStartTouchPointEx
                endCircleArcTouchPoint = addedEndTouchPoint : endCircleArcTouchPointEx = addedEndTouchPointEx
                Exit For
            End If
        Next i


        ' If either side never locked in, pieces already collected for the other side are
        ' discarded and the bar returns with only its type set.
        If firstTouched AndAlso secondTouched Then


            newGrilleBar.StartTouch = firstTouched
            newGrilleBar.EndTouch = secondTouched
            ' Pieces are sorted before being handed to ConstructRadiusGrilleBar.
            SortAscending(segments)
            Dim startAngleFacingRadiusSegment As Double
            Dim endAngleFacingRadiusSegment As Double
            Dim sweepForFacingRadiusSegment As Double

            Dim startAngleOppositeFacingRadiusSegment As Double
            Dim endAngleOppositeFacingRadiusSegment As Double
            Dim sweepForOppositeFacingRadiusSegment As Double

            Dim testBool As Boolean

            'This is due to System.Math.Atan2 will return a negative number ranging from -π to π.
            startAngleOppositeFacingRadiusSegment = ((Math.Atan2(endCircleArcTouchPoint.Y - circlePoint.Y, endCircleArcTouchPoint.X - circlePoint.X)) + 2 * Math.PI) Mod (2 * Math.PI)
            endAngleOppositeFacingRadiusSegment = Math.Atan2(startCircleArcTouchPoint.Y - circlePoint.Y, startCircleArcTouchPoint.X - circlePoint.X)
            sweepForOppositeFacingRadiusSegment = (endAngleOppositeFacingRadiusSegment - startAngleOppositeFacingRadiusSegment + 2 * Math.PI) Mod (2 * Math.PI)

            ' The center arc runs from the end-side to the start-side crossing with a positive
            ' sweep; a sweep over π swaps the ends, and testBool records the swap. With the end
            ' side at 3π/2 and the start side at 0, (0 − 3π/2 + 2π) Mod 2π = π/2, so no swap
            ' occurs.
            testBool = False
            If sweepForOppositeFacingRadiusSegment > Math.PI Then
                testBool = True
                startAngleOppositeFacingRadiusSegment = (Math.Atan2(startCircleArcTouchPoint.Y - circlePoint.Y, startCircleArcTouchPoint.X - circlePoint.X) + 2 * Math.PI) Mod (2 * Math.PI)
                endAngleOppositeFacingRadiusSegment = Math.Atan2(endCircleArcTouchPoint.Y - circlePoint.Y, endCircleArcTouchPoint.X - circlePoint.X)
                sweepForOppositeFacingRadiusSegment = (endAngleOppositeFacingRadiusSegment - startAngleOppositeFacingRadiusSegment + 2 * Math.PI) Mod (2 * Math.PI)
            End If
            segment2 = New RadiusSegment(centerArcSegment.Radius, centerArcSegment.CenterX, centerArcSegment.CenterY, CType(startAngleOppositeFacingRadiusSegment, Single), CType(sweepForOppositeFacingRadiusSegment, Single))

            ' The offset arc sweeps negatively from the start-side to the end-side offset
            ' crossing, with ends swapped when testBool is set, so it runs opposite to the center
            ' arc. Continuing the example, start side 0 and an Atan2 of −π/2 for the end side give
            ' −((0 + 2π + π/2) Mod 2π) = −π/2.
            startAngleFacingRadiusSegment = (Math.Atan2(startCircleArcTouchPointEx.Y - circlePoint.Y, startCircleArcTouchPointEx.X - circlePoint.X) + 2 * Math.PI) Mod (2 * Math.PI)
            endAngleFacingRadiusSegment = Math.Atan2(endCircleArcTouchPointEx.Y - circlePoint.Y, endCircleArcTouchPointEx.X - circlePoint.X)
            sweepForFacingRadiusSegment = -((startAngleFacingRadiusSegment + (2 * Math.PI) - endAngleFacingRadiusSegment) Mod (2 * Math.PI))

            If testBool = True Then
                ' added to deal with both points in the grill are connected and last point start point of grill 'Touch''

                startAngleFacingRadiusSegment = (Math.Atan2(endCircleArcTouchPointEx.Y - circlePoint.Y, endCircleArcTouchPointEx.X - circlePoint.X) + 2 * Math.PI) Mod (2 * Math.PI)

                endAngleFacingRadiusSegment = Math.Atan2(startCircleArcTouchPointEx.Y - circlePoint.Y, startCircleArcTouchPointEx.X - circlePoint.X)
                sweepForFacingRadiusSegment = -((startAngleFacingRadiusSegment + (2 * Math.PI) - endAngleFacingRadiusSegment) Mod (2 * Math.PI))
            End If
            segment3 = New RadiusSegment(pointBelowCenterSegment.Radius, pointBelowCenterSegment.CenterX, pointBelowCenterSegment.CenterY, CType(startAngleFacingRadiusSegment, Single), CType(sweepForFacingRadiusSegment, Single))
            'set draw position of grillebar
            newGrilleBar.DrawStartX = startX
            newGrilleBar.DrawStartY = startY
            newGrilleBar.DrawEndX = endX
            newGrilleBar.DrawEndY = endY
            ' The stored center is the computed circle center, while the draw points are the
            ' caller's chord endpoints.
            newGrilleBar.CenterX = circlePoint.X
            newGrilleBar.CenterY = circlePoint.Y
            newGrilleBar.Radius = radius

            ' segment2 lies on the center arc and segment3 on the offset arc; both are passed with
            ' the sorted boundary pieces and the full thickness.
            ConstructRadiusGrilleBar(newGrilleBar, segments, segment2, segment3, barThickness)
        End If
        Return newGrilleBar
    End Function

#End Region

#End Region
End Class
