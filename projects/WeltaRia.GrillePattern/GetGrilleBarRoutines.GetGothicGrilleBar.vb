' Computes arc-shaped grille bars for a gothic glass and collects the stretch of glass boundary
' lying between two cut points. GetGothicGrilleBar works out the arc radius from a point and a
' center when needed. It finds a flat base segment at DOStartY and builds up to two bars, one per
' side, either by intersecting a trial arc with every DOSegments entry (when the bar reaches past
' the glass edge) or from a start angle. FindLineIntersections casts three parallel lines (above,
' center and below) at one angle against a segment list and hands the hit indices and points to
' AddAllSegments; like AddAllScallopSegments, it appends trimmed pieces to an output list through
' AddSegment. The helpers keep no fields; results pass only through arguments, ByRef outputs and
' the Index values stamped on segments.
Imports System.Drawing
Imports System.Math
Imports TormeVex.WindowsApi
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes
Imports TormeVex.ConstLibrary
Imports ZALDETIA.DataAccessInterface
Imports TormeVex

Partial Public Class GetGrilleBarRoutines

#Region "Gothic window"
  ''' <summary>
  ''' Returns zero, one or two GrilleBar entries in a new list. The right bar is built when dir is
  ''' LeftAndRight or RightToLeft, and the left bar when dir is LeftAndRight or LeftToRight. Each
  ''' side's arc is centered b away from pointX at height centerY, so the point itself lies on that
  ''' arc.
  ''' </summary>
  Public Shared Function GetGothicGrilleBar(ByVal glass As Glass, ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal barThickness As Single, ByVal dir As Glass.Direction, ByVal baseBar As Object) As GrilleBarList
    Dim alResult As New GrilleBarList

    ' Base bar can be zero.  get the point from below one
    If baseBar Is Nothing Then
      ' Without a base bar, the first LineSegment lying flat on the glass's starting Y (both ends
      ' within 0.001) is used; if none is found, the empty list is returned and no bar is built.
      For Each sprBar As ISegment In glass.DOSegments
        If TypeOf sprBar Is LineSegment Then
          Dim sprLine As LineSegment = CType(sprBar, LineSegment)
          If Abs(sprLine.StartY - glass.DOStartY) < 0.001 AndAlso Abs(sprLine.EndY - glass.DOStartY) < 0.001 Then
            baseBar = sprBar
            Exit For
          End If
        End If
      Next
      If baseBar Is Nothing Then
        Return alResult
      End If
    End If

    ' Stays NaN unless a side takes the non-edge branch and computes a start angle.
    Dim angle As Double = Double.NaN

    ' Compute B
    Dim b As Single
    ' b is the horizontal half-width of the circle at height pointY: with radius 10 and centerY −
    ' pointY = 6, b = Sqrt(100 − 36) = 8. A vertical gap larger than radius gives NaN.
    b = Math.Sqrt((radius ^ 2) - (centerY - pointY) ^ 2)

    If dir = Glass.Direction.LeftAndRight OrElse dir = Glass.Direction.RightToLeft Then
      Dim sprGrilleBarRight As GrilleBar = Nothing
      ' This point is in touch with the edge
      If (pointX + barThickness / 2 > glass.DOStartX + glass.DOWidth) Then
        ' Half the bar would pass the right edge at DOStartX + DOWidth, so a trial arc at (pointX
        ' − b, centerY) with radius − barThickness / 2 and angles 0 to 90 is intersected with
        ' every glass segment to find where the bar meets the frame.
        Dim sprArc As New DrawArc(pointX - b, centerY, radius - barThickness / 2, 0, 90, 0, Color.Black, 0)

        Dim sprDispRight As Object = Nothing

        ' Tolerance passed to DoTheyIntersect: one fifth of the bar thickness.
        Dim barOffset As Single = barThickness / 5
        Dim dInterDist1 As Single = 0.0
        Dim dInterDist2 As Single = 0.0
        ' Distance of the best qualifying hit so far; any real distance beats Single.MaxValue.
        Dim dMinDist As Single = Single.MaxValue
        Dim sprIntersectPoint As IntersectPoint = Primes.IntersectPoint.None
        Dim dIntersectAngle As Single

        Dim ptResult As PointF = PointF.Empty
        Dim ptInter1 As PointF
        Dim ptInter2 As PointF
        Dim ptPoint As PointF = PointF.Empty
        ' The reference point is clamped inside the glass: X no further right than the right edge,
        ' Y no lower than DOStartY.
        ptPoint.X = If(pointX < glass.DOStartX + glass.DOWidth,
                       pointX,
                       glass.DOStartX + glass.DOWidth)
        ptPoint.Y = If(pointY > glass.DOStartY,
                       pointY,
                       glass.DOStartY)

        For i As Integer = 0 To glass.DOSegments.Count - 1
          ' DOSegments is expected to hold only LineSegment and RadiusSegment entries, since
          ' anything that is not a line goes through the RadiusSegment CType cast.
          If TypeOf glass.DOSegments(i) Is LineSegment Then
            Dim lineSeg As LineSegment = CType(glass.DOSegments(i), LineSegment)
            sprDispRight = New DrawLine(lineSeg.StartX, lineSeg.StartY, lineSeg.EndX, lineSeg.EndY, 0, Color.Black, 0)
          Else
            Dim sprRadiusGlass As RadiusSegment = CType(glass.DOSegments(i), RadiusSegment)
            Dim dRad As Single = sprRadiusGlass.Radius
            Dim dStartAngle As Single = sprRadiusGlass.StartAngle
            ' EndAngle acts as a signed sweep added to StartAngle; when it is negative the pair is
            ' swapped so the start is the smaller angle, e.g. start 1.0 with sweep −0.5 gives 0.5
            ' to 1.0.
            Dim dEndAngle As Single = sprRadiusGlass.StartAngle + sprRadiusGlass.EndAngle
            If sprRadiusGlass.EndAngle < 0 Then
              dStartAngle = sprRadiusGlass.StartAngle + sprRadiusGlass.EndAngle
              dEndAngle = sprRadiusGlass.StartAngle
            End If
            ' The radian angles are turned into degrees for DrawArc with 57.2957, which is 180/π.
            sprDispRight = New DrawArc(sprRadiusGlass.CenterX, sprRadiusGlass.CenterY, dRad, dStartAngle * 57.2957F, dEndAngle * 57.2957F, 0, Color.White, 0)
          End If
          ' See if the segment and the arc intersect
          sprIntersectPoint = PrimeHelper.DoTheyIntersect(sprDispRight, sprArc, ptInter1, ptInter2, dIntersectAngle, barOffset)
          If sprIntersectPoint = Primes.IntersectPoint.Point1 OrElse sprIntersectPoint = Primes.IntersectPoint.Point1AndPoint2 Then
            dInterDist1 = Geometry.Distance(ptPoint, ptInter1)
            ' A hit counts only if it is nearer than the best so far, more than two bar
            ' thicknesses from the reference point, and strictly left of it after rounding both X
            ' values to 3 decimals.
            If dInterDist1 < dMinDist AndAlso dInterDist1 > 2 * barThickness AndAlso Round(ptInter1.X, 3) < Round(ptPoint.X, 3) Then
              ptResult = ptInter1
              dMinDist = dInterDist1
            End If
          End If
          If sprIntersectPoint = Primes.IntersectPoint.Point2 OrElse sprIntersectPoint = Primes.IntersectPoint.Point1AndPoint2 Then
            dInterDist2 = Geometry.Distance(ptPoint, ptInter2)
            If dInterDist2 < dMinDist AndAlso dInterDist2 > 2 * barThickness AndAlso Round(ptInter2.X, 3) < Round(ptPoint.X, 3) Then
              ptResult = ptInter2
              dMinDist = dInterDist2
            End If
          End If
        Next
        ' IsEmpty means (0, 0), so if no segment qualified, or a point lies exactly at the origin,
        ' no right bar is built.
        If Not ptPoint.IsEmpty AndAlso Not ptResult.IsEmpty Then
          ' The nine-argument GetRadiusGrilleBar overload receives the clamped start X, the
          ' original pointY, the frame hit and the arc center.
          sprGrilleBarRight = GetGrilleBarRoutines.GetRadiusGrilleBar(glass, ptPoint.X, pointY, ptResult.X, ptResult.Y, pointX - b, centerY, radius, barThickness)
        End If
      Else
        ' The start angle is the point's angle seen from the arc center, Atan2(|centerY − pointY|,
        ' b), plus the fixed 0.12217… radians; with a gap of 6 and b of 8 that gives 0.6435 +
        ' 0.1222 ≈ 0.7657.
        angle = 0.12217304763960307 + Atan2(Abs(centerY - pointY), b)
        sprGrilleBarRight = GetRadiusGrilleBar(glass, pointX - b, centerY, radius, CSng(angle), 0, barThickness, False, baseBar)
      End If
      ' A side that yields no bar adds nothing, so the list can be empty even when a base bar
      ' exists.
      If Not sprGrilleBarRight Is Nothing Then
        alResult.Add(sprGrilleBarRight)
      End If
    End If

    If dir = Glass.Direction.LeftAndRight OrElse dir = Glass.Direction.LeftToRight Then
      Dim sprGrilleBarLeft As GrilleBar = Nothing
      ' This point is in touch with the edge
      If (pointX - barThickness / 2 < glass.DOStartX) Then
        ' Mirror of the right side: the arc center sits at pointX + b, the trial arc spans 90 to
        ' 180, and the branch runs when half the bar would pass the left edge DOStartX.
        Dim sprArc As New DrawArc(pointX + b, centerY, radius - barThickness / 2, 90, 180, 0, Color.Black, 0)
        Dim sprDispLeft As Object = Nothing

        Dim barOffset As Single = barThickness / 5
        Dim dInterDist1 As Single = 0.0
        Dim dInterDist2 As Single = 0.0
        Dim dMinDist As Single = Single.MaxValue
        Dim sprIntersectPoint As IntersectPoint = Primes.IntersectPoint.None
        Dim dIntersectAngle As Single

        Dim ptResult As PointF = PointF.Empty
        Dim ptInter1 As PointF
        Dim ptInter2 As PointF
        Dim ptPoint As PointF = PointF.Empty
        ' The reference point is clamped to at least DOStartX and at least DOStartY.
        ptPoint.X = If(pointX > glass.DOStartX,
                       pointX,
                       glass.DOStartX)
        ptPoint.Y = If(pointY > glass.DOStartY,
                       pointY,
                       glass.DOStartY)

        For i As Integer = 0 To glass.DOSegments.Count - 1
          If TypeOf glass.DOSegments(i) Is LineSegment Then
            Dim lineSeg As LineSegment = CType(glass.DOSegments(i), LineSegment)
            sprDispLeft = New DrawLine(lineSeg.StartX, lineSeg.StartY, lineSeg.EndX, lineSeg.EndY, 0, Color.Black, 0)
          Else
            Dim sprRadiusGlass As RadiusSegment = CType(glass.DOSegments(i), RadiusSegment)
            Dim dRad As Single = sprRadiusGlass.Radius
            Dim dStartAngle As Single = sprRadiusGlass.StartAngle
            Dim dEndAngle As Single = sprRadiusGlass.StartAngle + sprRadiusGlass.EndAngle
            If sprRadiusGlass.EndAngle < 0 Then
              dStartAngle = sprRadiusGlass.StartAngle + sprRadiusGlass.EndAngle
              dEndAngle = sprRadiusGlass.StartAngle
            End If
            sprDispLeft = New DrawArc(sprRadiusGlass.CenterX, sprRadiusGlass.CenterY, dRad, dStartAngle * 57.2957F, dEndAngle * 57.2957F, 0, Color.White, 0)
          End If
          ' See if the segment and the arc intersect
          sprIntersectPoint = PrimeHelper.DoTheyIntersect(sprDispLeft, sprArc, ptInter1, ptInter2, dIntersectAngle, barOffset)
          If sprIntersectPoint = Primes.IntersectPoint.Point1 OrElse sprIntersectPoint = Primes.IntersectPoint.Point1AndPoint2 Then
            dInterDist1 = Geometry.Distance(ptPoint, ptInter1)
            ' Same filters as the right side, except that the hit must lie strictly right of the
            ' reference point.
            If dInterDist1 < dMinDist AndAlso dInterDist1 > 2 * barThickness AndAlso Round(ptInter1.X, 3) > Round(ptPoint.X, 3) Then
              ptResult = ptInter1
              dMinDist = dInterDist1
            End If
          End If
          If sprIntersectPoint = Primes.IntersectPoint.Point2 OrElse sprIntersectPoint = Primes.IntersectPoint.Point1AndPoint2 Then
            dInterDist2 = Geometry.Distance(ptPoint, ptInter2)
            If dInterDist2 < dMinDist AndAlso dInterDist2 > 2 * barThickness AndAlso Round(ptInter2.X, 3) > Round(ptPoint.X, 3) Then
              ptResult = ptInter2
              dMinDist = dInterDist2
            End If
          End If
        Next
        If Not ptPoint.IsEmpty AndAlso Not ptResult.IsEmpty Then
          sprGrilleBarLeft = GetGrilleBarRoutines.GetRadiusGrilleBar(glass, ptPoint.X, pointY, ptResult.X, ptResult.Y, pointX + b, centerY, radius, barThickness)
        End If
      Else
        ' 3.01941960595019 equals π − 0.12217304763960307, so this is the right side's angle
        ' mirrored about the vertical (π − angle); the flag passed on is True here, where the
        ' right side passes False.
        angle = 3.01941960595019 - Atan2(Abs(centerY - pointY), b)
        sprGrilleBarLeft = GetRadiusGrilleBar(glass, pointX + b, centerY, radius, CSng(angle), 0, barThickness, True, baseBar)
      End If
      If Not sprGrilleBarLeft Is Nothing Then
        alResult.Add(sprGrilleBarLeft)
      End If
    End If

    Return alResult
  End Function

  ''' <summary>
  ''' Radius is the distance from (pointX, pointY) to (centerX, centerY), e.g. offsets of 6 and 8
  ''' give 10. No base bar is passed, so the core routine searches for one.
  ''' </summary>
  Public Shared Function GetGothicGrilleBar(ByVal glass As Glass, ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic) As GrilleBarList
    ' Compute GOTHIC radius
    Dim radius As Single
    radius = Sqrt((pointX - centerX) ^ 2 + (centerY - pointY) ^ 2)

    Return GetGothicGrilleBar(glass, pointX, pointY, centerX, centerY, radius, barThickness, dDirection, Nothing)
  End Function

  ''' <summary>
  ''' Same radius derivation, but the given line becomes the base bar; passing Nothing falls back to
  ''' the search.
  ''' </summary>
  Public Shared Function GetGothicGrilleBar(ByVal glass As Glass, ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic, ByVal sprLineBar As LineSegment) As GrilleBarList
    ' Compute GOTHIC radius
    Dim radius As Single
    radius = Sqrt((pointX - centerX) ^ 2 + (centerY - pointY) ^ 2)

    ' Call the radial routine passing the line bar (base)
    Return GetGothicGrilleBar(glass, pointX, pointY, centerX, centerY, radius, barThickness, dDirection, sprLineBar)
  End Function

#End Region

#Region "Scallop window"

  ''' <summary>
  ''' Shifts center by offset at right angles to a line running at angle (radians) and writes both
  ''' results through ByRef. Above always gets +|dX| on Y and below gets −|dX|; the X sign flips
  ''' between the quadrant cases so the shift stays perpendicular in each. For angle π/4 and offset
  ''' 2, dX = dY ≈ 1.414, giving above = (cx − 1.414, cy + 1.414) and below = (cx + 1.414, cy −
  ''' 1.414).
  ''' </summary>
  Private Shared Sub ComputePointAboveAndBelow(ByRef above As PointF, ByRef below As PointF, ByVal center As PointF, ByVal angle As Single, ByVal offset As Single)
    Dim dY As Single = offset * Math.Sin(angle)
    Dim dX As Single = offset * Math.Cos(angle)

    If Geometry.Quadrant(angle) = 1 OrElse Geometry.Quadrant(angle) = 3 Then
      above.X = center.X - Math.Abs(dY)
      above.Y = center.Y + Math.Abs(dX)

      below.X = center.X + Math.Abs(dY)
      below.Y = center.Y - Math.Abs(dX)
    Else
      above.X = center.X + Math.Abs(dY)
      above.Y = center.Y + Math.Abs(dX)

      below.X = center.X - Math.Abs(dY)
      below.Y = center.Y - Math.Abs(dX)
    End If

  End Sub

  ''' <summary>
  ''' Builds three concentric full circles (sweep 6.283185, i.e. 2π) at radius, radius + barOffset
  ''' and radius − barOffset. The outer and inner start angles are placed where those circles share
  ''' the Y (or, near the top, the X) of the middle circle's point at startAngle, rounded to 4
  ''' decimals.
  ''' </summary>
  Private Shared Sub ComputePointAboveAndBelow(ByRef center As RadiusSegment, ByRef above As RadiusSegment, ByRef below As RadiusSegment, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal barOffset As Single)
    Dim dAngleAbove As Single = 0
    Dim dAngleBelow As Single = 0
    Dim dY As Single

    Dim dAboveRadius As Single = radius + barOffset
    Dim dBelowRadius As Single = radius - barOffset

    dY = radius * Math.Sin(startAngle)
    Dim dX As Single = radius * Math.Cos(startAngle)

    ' Once dY / (radius − barOffset) passes 0.9, the inner circle's Asin argument is close to or
    ' beyond 1, so Acos on X is used instead.
    If Geometry.CompareFloat(dY / dBelowRadius, 0.9F) > 0 Then
      dAngleAbove = Math.Round(Acos(dX / dAboveRadius), 4)
      dAngleBelow = Math.Round(Acos(dX / dBelowRadius), 4)
    Else
      ' Example: radius 10, offset 1 and startAngle π/6 give dY 5 and dX 8.66; 5/9 ≈ 0.556, so
      ' Asin applies: above = Asin(5/11) ≈ 0.4720 and below = Asin(5/9) ≈ 0.5890.
      dAngleAbove = Math.Round(Math.Asin(dY / dAboveRadius), 4)
      dAngleBelow = Math.Round(Math.Asin(dY / dBelowRadius), 4)
      ' Asin only returns −π/2 to π/2, so for points left of the center (dX < 0) the angle is
      ' reflected to π − Asin.
      If dX < 0 Then
        dAngleAbove = Math.Round(Math.PI - Math.Asin(dY / dAboveRadius), 4)
        dAngleBelow = Math.Round(Math.PI - Math.Asin(dY / dBelowRadius), 4)
      End If
    End If

    center = New RadiusSegment(radius, centerX, centerY, startAngle, 6.283185F)
    above = New RadiusSegment(dAboveRadius, centerX, centerY, dAngleAbove, 6.283185F)
    below = New RadiusSegment(dBelowRadius, centerX, centerY, dAngleBelow, 6.283185F)
  End Sub

  ''' <summary>
  ''' Sorts alSegments in place by Index, ascending, with an O(n²) exchange sort, then runs a second
  ''' pass over segments that share an Index.
  ''' </summary>
  Private Shared Sub SortAscending(ByVal alSegments As SegmentList)
    Dim iCount As Integer
    Dim sprExchange As ISegment = Nothing
    Dim ptPoint1 As PointF
    iCount = alSegments.Count

    For i As Integer = 0 To (iCount) - 1
      For j As Integer = iCount - 1 To i + 1 Step -1
        If alSegments.Item(i).Index > alSegments.Item(j).Index Then
          sprExchange = alSegments.Item(i)
          alSegments.Item(i) = alSegments.Item(j)
          alSegments.Item(j) = sprExchange
        End If
      Next
    Next

    ' Among entries with the same Index, the one whose start lies nearer the start of the entry
    ' before position i (the origin at position 0) is moved forward.
    For i As Integer = 0 To (iCount) - 1
      For j As Integer = iCount - 1 To i + 1 Step -1
        If alSegments.Item(i).Index = alSegments.Item(j).Index _
        Then
          If i = 0 Then
            ptPoint1 = New PointF(0, 0)
          Else
            ptPoint1 = alSegments.Item(i - 1).GetStartPoint
          End If
          If (Geometry.Distance(ptPoint1, alSegments.Item(i).GetStartPoint) > Geometry.Distance(ptPoint1, alSegments.Item(j).GetStartPoint)) _
          Then
            sprExchange = alSegments.Item(i)
            alSegments.Item(i) = alSegments.Item(j)
            alSegments.Item(j) = sprExchange
          End If
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' Intersects three parallel lines at angle, through above, center and below, with each segment
  ''' of alSource. With findMinDistance False, it calls AddAllSegments and stops the first time both
  ''' an above hit and a below hit are known. With True, it scans every segment, keeps the nearest
  ''' hit per line and adds once at the end. Returns True only if AddAllSegments was called; the
  ''' three ByRef points return the hits.
  ''' </summary>
  Private Shared Function FindLineIntersections(ByVal glass As Glass, ByVal alSource As SegmentList, ByVal alIntersections As SegmentList, ByVal findMinDistance As Boolean, ByVal angle As Single, ByRef centerIntersect As PointF, ByVal center As PointF, ByRef aboveIntersect As PointF, ByVal above As PointF, ByRef belowIntersect As PointF, ByVal below As PointF) As Boolean
    Dim eSegmentAbove As LineSegment = Nothing
    Dim eSegmentBelow As LineSegment = Nothing
    Dim rSegmentAbove As RadiusSegment = Nothing
    Dim rSegmentBelow As RadiusSegment = Nothing
    Dim iIter As Integer = 0
    ' The maxIndex used for the wrap-around test in AddAllSegments comes from glass.DOSegments,
    ' not from alSource.
    Dim iEndIter As Integer = glass.DOSegments.Count - 1
    Dim index1 As Integer
    Dim index2 As Integer
    Dim dMinDistanceAbove As Single, dMinDistanceBelow As Single
    Dim dMinDistanceCenter As Single
    Dim bIsEnoughToAdd As Boolean
    Dim sprSegment1 As ISegment, sprSegment2 As ISegment
    Dim sprSegmentAbove As ISegment, sprSegmentBelow As ISegment
    Dim bToIntersectCenter As Boolean
    Dim dMinAbove As PointF = PointF.Empty
    Dim dMinBelow As PointF = PointF.Empty
    Dim dMinCenter As PointF = PointF.Empty
    Dim resCenterIntersect As PointF = PointF.Empty
    ' List positions of the nearest above and below hits; −1 means none yet.
    Dim dMinInterListAbove As Integer = -1, dMinInterListBelow As Integer = -1

    bIsEnoughToAdd = False
    sprSegment1 = Nothing
    sprSegment2 = Nothing
    index1 = -1
    index2 = -1
    dMinDistanceAbove = 1.0E+9F
    dMinDistanceBelow = 1.0E+9F
    dMinDistanceCenter = 1.0E+9F
    sprSegmentAbove = Nothing
    sprSegmentBelow = Nothing
    centerIntersect = PointF.Empty
    belowIntersect = PointF.Empty


    ' iIter counts only non-Nothing entries, because Continue For skips its increment; it becomes
    ' the Index stamped on a hit segment and the position passed on.
    For Each seg As ISegment In alSource
      If seg Is Nothing Then Continue For

      Select Case seg.SegmentType
        Case SegmentTypes.Line
          eSegmentAbove = CType(seg, LineSegment)
          eSegmentBelow = CType(seg, LineSegment)

          If Geometry.GetLineLineConnection(aboveIntersect, above.X, above.Y, angle, eSegmentAbove.StartX, eSegmentAbove.StartY, eSegmentAbove.EndX, eSegmentAbove.EndY) Then
            eSegmentAbove.Index = iIter
            sprSegmentAbove = eSegmentAbove
            index1 = iIter
          End If

          ' The center line is tested against the same segment; its hit only feeds centerIntersect
          ' and is never required before adding.
          bToIntersectCenter = Geometry.GetLineLineConnection(resCenterIntersect, center.X, center.Y, angle, eSegmentAbove.StartX, eSegmentAbove.StartY, eSegmentAbove.EndX, eSegmentAbove.EndY)

          If (bToIntersectCenter) Then
            centerIntersect = resCenterIntersect
            ' A below hit kept from an earlier segment is dropped when it lies more than 3 units
            ' from the new center hit.
            If Not belowIntersect.IsEmpty AndAlso Geometry.Distance(centerIntersect, belowIntersect) > 3 Then
              index2 = -1
            End If
          End If

          If Geometry.GetLineLineConnection(belowIntersect, below.X, below.Y, angle, eSegmentBelow.StartX, eSegmentBelow.StartY, eSegmentBelow.EndX, eSegmentBelow.EndY) Then
            eSegmentBelow.Index = iIter
            sprSegmentBelow = eSegmentAbove
            index2 = iIter
          End If
        Case SegmentTypes.Radius
          rSegmentAbove = CType(seg, RadiusSegment)
          rSegmentBelow = CType(seg, RadiusSegment)

          ' Arcs are tested with GetLineRadiusConnection, using the segment's center, radius,
          ' StartAngle and EndAngle.
          If Geometry.GetLineRadiusConnection(aboveIntersect, above.X, above.Y, angle, False, 0, 0, rSegmentAbove.CenterX, rSegmentAbove.CenterY, rSegmentAbove.Radius, rSegmentAbove.StartAngle, rSegmentAbove.EndAngle) Then
            rSegmentAbove.Index = iIter

            sprSegmentAbove = rSegmentAbove

            index1 = iIter
          End If

          bToIntersectCenter = Geometry.GetLineRadiusConnection(resCenterIntersect, center.X, center.Y, angle, False, 0, 0, rSegmentAbove.CenterX, rSegmentAbove.CenterY, rSegmentAbove.Radius, rSegmentAbove.StartAngle, rSegmentAbove.EndAngle)
          If (bToIntersectCenter) Then
            centerIntersect = resCenterIntersect
          End If

          If Geometry.GetLineRadiusConnection(belowIntersect, below.X, below.Y, angle, False, 0, 0, rSegmentBelow.CenterX, rSegmentBelow.CenterY, rSegmentBelow.Radius, rSegmentBelow.StartAngle, rSegmentBelow.EndAngle) Then
            rSegmentBelow.Index = iIter
            sprSegmentBelow = rSegmentBelow
            index2 = iIter
          End If
      End Select

      ' index1 and index2 are not reset per segment, so a hit from an earlier segment stays live
      ' until it is replaced.
      If index1 <> -1 Then
        If findMinDistance Then
          Dim dist As Single = Geometry.Distance(above, aboveIntersect)
          If Geometry.CompareFloat(dist, dMinDistanceAbove) < 0 Then
            dMinInterListAbove = index1
            dMinAbove = aboveIntersect
            sprSegment1 = sprSegmentAbove
            dMinDistanceAbove = dist
          Else
            ' A farther hit is discarded by restoring the best index, point and segment, so the
            ' live values always match the nearest hit so far.
            index1 = dMinInterListAbove
            aboveIntersect = dMinAbove
            sprSegmentAbove = sprSegment1
          End If
        End If
      End If

      If index2 <> -1 Then
        If findMinDistance Then
          Dim dist As Single = Geometry.Distance(below, belowIntersect)
          If Geometry.CompareFloat(dist, dMinDistanceBelow) < 0 Then
            dMinInterListBelow = index2
            dMinBelow = belowIntersect
            sprSegment2 = sprSegmentBelow
            dMinDistanceBelow = dist
          Else
            index2 = dMinInterListBelow
            belowIntersect = dMinBelow
            sprSegmentBelow = sprSegment2
          End If
        End If
      End If

      If bToIntersectCenter Then
        If findMinDistance Then
          Dim dist As Single = Geometry.Distance(center, centerIntersect)
          If Geometry.CompareFloat(dist, dMinDistanceCenter) < 0 Then
            dMinCenter = centerIntersect
            dMinDistanceCenter = dist
          Else
            centerIntersect = dMinCenter
          End If
        End If
      End If

      ' In first-hit mode, adding happens as soon as both sides have a hit, which may come from
      ' two different segments.
      If index1 <> -1 AndAlso index2 <> -1 Then
        If Not findMinDistance Then
          If Not sprSegmentAbove Is Nothing AndAlso Not sprSegmentBelow Is Nothing Then
            Call AddAllSegments(alSource, alIntersections, iEndIter, angle, _
            sprSegmentAbove, index1, aboveIntersect, _
            sprSegmentBelow, index2, belowIntersect)
            bIsEnoughToAdd = True
            Exit For
          End If
        End If
      End If
      iIter = iIter + 1
    Next

    ' In nearest mode, adding happens only when both the above and below lines hit something; the
    ' ByRef outputs are reset to the chosen nearest points.
    If findMinDistance AndAlso (dMinInterListAbove <> -1 AndAlso dMinInterListBelow <> -1) Then
      If Not sprSegment1 Is Nothing AndAlso Not sprSegment2 Is Nothing Then
        centerIntersect = dMinCenter
        aboveIntersect = dMinAbove
        belowIntersect = dMinBelow
        Call AddAllSegments(alSource, alIntersections, iEndIter, angle, _
        sprSegment1, dMinInterListAbove, dMinAbove, _
        sprSegment2, dMinInterListBelow, dMinBelow)
        bIsEnoughToAdd = True
      End If
    End If

    Return bIsEnoughToAdd
  End Function
#End Region

#Region "Additional methods"

  ''' <summary>
  ''' Appends to alSegments the part of the glass boundary between aboveIntersect on
  ''' DOSegments(aboveIndex) and belowIntersect on DOSegments(belowIndex). A single segment gives
  ''' one trimmed piece. Neighbouring segments, including last and first, give two pieces joined at
  ''' a corner. Otherwise the shorter way round the closed boundary is taken.
  ''' </summary>
  Private Shared Sub AddAllScallopSegments(ByVal glass As Glass, ByVal alSegments As SegmentList, ByVal angle As Single, ByVal aboveIndex As Integer, ByVal aboveIntersect As PointF, ByVal belowIndex As Integer, ByVal belowIntersect As PointF)

    Dim iMaxIndex As Integer = glass.DOSegments.Count - 1
    Dim aboveSegment As ISegment = glass.DOSegments(aboveIndex)
    Dim belowSegment As ISegment = glass.DOSegments(belowIndex)

    If aboveIndex = belowIndex Then
      AddSegment(alSegments, aboveSegment, aboveIntersect, belowIntersect, angle)

    ElseIf Math.Abs(belowIndex - aboveIndex) = 1 OrElse _
    (belowIndex = iMaxIndex AndAlso aboveIndex = 0 OrElse _
    aboveIndex = iMaxIndex AndAlso belowIndex = 0) Then
      ' Box spanned by the two hit points; a segment endpoint inside it is taken as the corner the
      ' two segments share.
      Dim sprRectInterPoint As New RectangleF(If(belowIntersect.X < aboveIntersect.X, belowIntersect.X, aboveIntersect.X), _
      If(belowIntersect.Y < aboveIntersect.Y, belowIntersect.Y, aboveIntersect.Y), Math.Abs(belowIntersect.X - aboveIntersect.X), _
      Math.Abs(belowIntersect.Y - aboveIntersect.Y))

      ' Midpoint of the two hits, used to pick the nearest endpoint when no endpoint lies in the
      ' box.
      Dim ptCenterOfIntersectPoints As New PointF((belowIntersect.X + aboveIntersect.X) / 2, (belowIntersect.Y + aboveIntersect.Y) / 2)
      Dim dNewEndpointDist1 As Single
      Dim dNewEndpointDist2 As Single
      Dim dMinEnpointDist As Single

      Dim sprSegment As ISegment = glass.DOSegments.Item(belowIndex)
      Dim ptNewBelowPoint As PointF = PointF.Empty
      Dim ptRetrunPoint As PointF
      dNewEndpointDist1 = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetStartPoint)
      dNewEndpointDist2 = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetEndPoint)

      dMinEnpointDist = If(dNewEndpointDist1 < dNewEndpointDist2, _
      dNewEndpointDist1, dNewEndpointDist2)
      ptRetrunPoint = If(dNewEndpointDist1 < dNewEndpointDist2, sprSegment.GetStartPoint, sprSegment.GetEndPoint)

      If PrimeHelper.LimitsContains(sprSegment.GetEndPoint, True, sprRectInterPoint) Then
        ptNewBelowPoint = sprSegment.GetEndPoint
      ElseIf PrimeHelper.LimitsContains(sprSegment.GetStartPoint, True, sprRectInterPoint) Then
        ptNewBelowPoint = sprSegment.GetStartPoint
      End If

      ' No endpoint of the below segment lies in the box, so the above segment's endpoints are
      ' tried; failing that, the endpoint of either segment nearest the midpoint is used.
      If ptNewBelowPoint = PointF.Empty Then
        Dim d1 As Single
        Dim d2 As Single
        sprSegment = glass.DOSegments.Item(aboveIndex)
        d1 = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetStartPoint)
        d2 = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetEndPoint)

        If PrimeHelper.LimitsContains(sprSegment.GetEndPoint, True, sprRectInterPoint) Then
          ptNewBelowPoint = sprSegment.GetEndPoint()
        ElseIf PrimeHelper.LimitsContains(sprSegment.GetStartPoint, True, sprRectInterPoint) Then
          ptNewBelowPoint = sprSegment.GetStartPoint()
        Else
          ptNewBelowPoint = ptRetrunPoint
          If d1 < dMinEnpointDist Then
            dMinEnpointDist = d1
            ptNewBelowPoint = sprSegment.GetStartPoint()
          End If
          If d2 < dMinEnpointDist Then
            ptNewBelowPoint = sprSegment.GetEndPoint()
          End If
        End If
      End If

      ' The below piece runs from belowIntersect to the corner, and the above piece runs from the
      ' corner to aboveIntersect.
      AddSegment(alSegments, belowSegment, belowIntersect, ptNewBelowPoint)
      AddSegment(alSegments, aboveSegment, ptNewBelowPoint, aboveIntersect)
    Else
      Dim ifndx As Integer = aboveIndex
      Dim isndx As Integer = belowIndex
      Dim pfndx As PointF = aboveIntersect
      Dim psndx As PointF = belowIntersect

      Dim dListOneLength As Single
      Dim alListOne As ArrayList

      ' Orders the pair so that ifndx is the lower index and pfndx is its hit point.
      If ifndx > isndx Then
        ifndx = belowIndex
        pfndx = belowIntersect
        isndx = aboveIndex
        psndx = aboveIntersect
      End If

      dListOneLength = 0
      alListOne = New ArrayList

      ' Route one runs forward from ifndx to isndx: all segments strictly between them, plus the
      ' straight distance from each hit to the inner endpoint of its segment. With indices 1 and 4
      ' out of 6, it uses segments 2 and 3.
      For i As Integer = ifndx + 1 To isndx - 1
        alListOne.Add(glass.DOSegments.Item(i))
        dListOneLength += glass.DOSegments.Item(i).Length
      Next

      dListOneLength += Geometry.Distance(pfndx, glass.DOSegments.Item(ifndx).GetEndPoint)
      dListOneLength += Geometry.Distance(glass.DOSegments.Item(isndx).GetStartPoint, psndx)

      Dim dListTwoLength As Single = 0
      Dim alListTwo As New ArrayList

      ' Add all segments between i-1 and 0
      For i As Integer = 0 To ifndx - 1
        alListTwo.Add(glass.DOSegments.Item(i))
        dListTwoLength += glass.DOSegments.Item(i).Length
      Next

      ' Route two wraps through the list end: segments 0 to ifndx − 1 and isndx + 1 to the last,
      ' plus each hit's distance to the outer endpoint. With indices 1 and 4 out of 6, that is
      ' segments 0 and 5.
      For i As Integer = isndx + 1 To glass.DOSegments.Count - 1
        alListTwo.Add(glass.DOSegments.Item(i))
        dListTwoLength += glass.DOSegments.Item(i).Length
      Next

      dListTwoLength += Geometry.Distance(glass.DOSegments.Item(ifndx).GetStartPoint, pfndx)
      dListTwoLength += Geometry.Distance(psndx, glass.DOSegments.Item(isndx).GetEndPoint)

      ' Partial lengths are straight-line distances, so on arcs they are chords; the shorter route
      ' wins and a tie takes route two. In-between segments are added whole, between the two
      ' trimmed end pieces.
      If dListOneLength < dListTwoLength Then
        AddSegment(alSegments, glass.DOSegments.Item(ifndx), pfndx, glass.DOSegments.Item(ifndx).GetEndPoint())
        For Each seg In alListOne
          alSegments.Add(seg)
        Next
        AddSegment(alSegments, glass.DOSegments.Item(isndx), glass.DOSegments.Item(isndx).GetStartPoint, psndx)
      Else
        AddSegment(alSegments, glass.DOSegments.Item(ifndx), glass.DOSegments.Item(ifndx).GetStartPoint, pfndx)
        For Each seg In alListTwo
          alSegments.Add(seg)
        Next
        AddSegment(alSegments, glass.DOSegments.Item(isndx), psndx, glass.DOSegments.Item(isndx).GetEndPoint)
      End If
    End If
  End Sub

#Region "AddAllSegments"
  ''' <summary>
  ''' Same job as AddAllScallopSegments, but over alSource and with the segments passed in. Equal
  ''' indices give one piece ordered by angle; neighbouring or first/last indices give two pieces
  ''' meeting at a corner. Otherwise the pieces are walked forward from the below segment.
  ''' </summary>
  Private Shared Sub AddAllSegments(ByVal alSource As SegmentList, ByVal alSegments As SegmentList, ByVal maxIndex As Integer, ByVal angle As Single, ByVal above As ISegment, ByVal aboveIndex As Integer, ByVal aboveIntersect As PointF, _
                                    ByVal below As ISegment, ByVal belowIndex As Integer, ByVal belowIntersect As PointF)
    If aboveIndex = belowIndex Then
      AddSegment(alSegments, above, aboveIntersect, belowIntersect, angle)
    ElseIf Math.Abs(belowIndex - aboveIndex) = 1 OrElse _
           belowIndex = maxIndex AndAlso aboveIndex = 0 OrElse _
           Math.Abs(aboveIndex - belowIndex) = 1 OrElse _
           aboveIndex = maxIndex AndAlso belowIndex = 0 Then
      ' updates indexes and segments (so that we can use simple algorithm)
      If Not (belowIndex = maxIndex AndAlso aboveIndex = 0) Then
        FindMinimumIndex(above, aboveIntersect, aboveIndex, below, belowIntersect, belowIndex)
      End If

      Dim sprRectInterPoint As New RectangleF( _
        If(belowIntersect.X < aboveIntersect.X, belowIntersect.X, aboveIntersect.X), _
        If(belowIntersect.Y < aboveIntersect.Y, belowIntersect.Y, aboveIntersect.Y), _
      Math.Abs(belowIntersect.X - aboveIntersect.X), Math.Abs(belowIntersect.Y - aboveIntersect.Y))
      Dim ptCenterOfIntersectPoints As New PointF((belowIntersect.X + aboveIntersect.X) / 2, (belowIntersect.Y + aboveIntersect.Y) / 2)
      Dim dNewEndpointDist1 As Single
      Dim dNewEndpointDist2 As Single
      Dim dMinEnpointDist As Single

      ' We have only 2 possible options here. Either above and below are neighboring
      ' segments or they appear at the beginning and the end of the glass.
      ' If they are the same segments then we have already assigned above and below.
      ' If they are neighboring we have to find the common point between them
      ' and this will be the new above/below
      ' Otherwise we are looking for the corner of the glass.
      Dim sprSegment As ISegment = alSource.Item(belowIndex)
      ' Empty means no corner has been found yet; a real corner at (0, 0) looks the same and falls
      ' through to the above segment's search.
      Dim ptNewBelowPoint As PointF = PointF.Empty
      Dim ptRetrunPoint As PointF
      dNewEndpointDist1 = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetStartPoint)
      dNewEndpointDist2 = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetEndPoint)

      dMinEnpointDist = If(dNewEndpointDist1 < dNewEndpointDist2, dNewEndpointDist1, dNewEndpointDist2)
      ptRetrunPoint = If(dNewEndpointDist1 < dNewEndpointDist2, sprSegment.GetStartPoint, sprSegment.GetEndPoint)

      If PrimeHelper.LimitsContains(sprSegment.GetEndPoint, True, sprRectInterPoint) Then
        ptNewBelowPoint = sprSegment.GetEndPoint
      ElseIf PrimeHelper.LimitsContains(sprSegment.GetStartPoint, True, sprRectInterPoint) Then
        ptNewBelowPoint = sprSegment.GetStartPoint
      End If

      ' Fallback order matches AddAllScallopSegments: first the above segment's endpoints in the
      ' box, then the endpoint of either segment nearest the hits' midpoint.
      If ptNewBelowPoint = PointF.Empty Then
        sprSegment = alSource.Item(aboveIndex)
        Dim d1 As Single = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetStartPoint)
        Dim d2 As Single = Geometry.Distance(ptCenterOfIntersectPoints, sprSegment.GetEndPoint)
        If PrimeHelper.LimitsContains(sprSegment.GetEndPoint, True, sprRectInterPoint) Then
          ptNewBelowPoint = sprSegment.GetEndPoint()
        ElseIf PrimeHelper.LimitsContains(sprSegment.GetStartPoint, True, sprRectInterPoint) Then
          ptNewBelowPoint = sprSegment.GetStartPoint()
        Else
          ptNewBelowPoint = ptRetrunPoint
          If d1 < dMinEnpointDist Then
            dMinEnpointDist = d1
            ptNewBelowPoint = sprSegment.GetStartPoint()
          End If
          If (d2 < dMinEnpointDist) Then
            ptNewBelowPoint = sprSegment.GetEndPoint()
          End If
        End If
      End If

      ' The order of the two pieces depends on the output: an empty list gets the below piece
      ' first, and a non-empty one gets the above piece first.
      If (alSegments.Count > 0) Then
        AddSegment(alSegments, above, ptNewBelowPoint, aboveIntersect)
        AddSegment(alSegments, below, belowIntersect, ptNewBelowPoint)
      Else
        AddSegment(alSegments, below, belowIntersect, ptNewBelowPoint)
        AddSegment(alSegments, above, ptNewBelowPoint, aboveIntersect)
      End If
    Else
      ' In the far-apart case, iIndex stays 0 when below is maxIndex or above is 0; then only the
      ' below and above pieces are added, joined at one endpoint of the below segment.
      Dim iIndex As Integer = 0
      ' Ok. We are checking here is below index starts after the above
      If (belowIndex <> maxIndex AndAlso aboveIndex <> 0) Then
        FindMinimumIndex(above, aboveIntersect, aboveIndex, below, belowIntersect, belowIndex)
        iIndex = aboveIndex - belowIndex
      End If

      Dim sprSegment As ISegment = alSource.Item(belowIndex)
      Dim ptFirstPoint As PointF
      ' The below piece heads toward the segment's start when angle is beyond π/2, and toward its
      ' end otherwise.
      If angle > Math.PI / 2 Then
        ptFirstPoint = sprSegment.GetStartPoint
      Else
        ptFirstPoint = sprSegment.GetEndPoint
      End If

      AddSegment(alSegments, below, belowIntersect, ptFirstPoint)

      ' Whole segments between below and above are added start to end; e.g. below 2 and above 5
      ' give iIndex 3, which adds segments 3 and 4. Positions outside 1 to Count − 1 are skipped
      ' and leave ptFirstPoint unchanged.
      For i As Integer = 1 To iIndex - 1
        If (((belowIndex + i) > 0) AndAlso ((belowIndex + i) < alSource.Count)) Then
          sprSegment = alSource.Item(belowIndex + i)
          ptFirstPoint = sprSegment.GetEndPoint
          Dim ptSecondPoint As PointF = sprSegment.GetStartPoint

          AddSegment(alSegments, sprSegment, ptSecondPoint, ptFirstPoint)
        End If
      Next

      ' The above piece starts where the last added piece ended.
      AddSegment(alSegments, above, ptFirstPoint, aboveIntersect)
    End If
  End Sub

#End Region

#Region "AddSegment"
  ''' <summary>
  ''' Passes the two points to the four-argument AddSegment, keeping above first for angles
  ''' Geometry.Quadrant puts in quadrant 1 or 4 and swapping the points otherwise.
  ''' </summary>
  Private Shared Sub AddSegment(ByVal alSegments As SegmentList, ByVal segment As ISegment, ByVal above As PointF, ByVal below As PointF, ByVal angle As Single)
    If Geometry.Quadrant(angle) = 1 OrElse Geometry.Quadrant(angle) = 4 Then
      AddSegment(alSegments, segment, above, below)
    Else
      AddSegment(alSegments, segment, below, above)
    End If
  End Sub
#End Region

#End Region

End Class
