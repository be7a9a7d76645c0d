' Turns the outline of a window drawing into ordered line and arc segments and draws casing
' outlines from such segments. GetWindowCompSegs takes the outer primes that GetOuterSegments
' collects from the window's layers and turns them into CompSegment values. It then corrects line
' directions, merges collinear neighbours and computes lengths, returning them as an Object array
' that SortSegmentClockWise can order. For offset segments, SortSegmentsClockwiseWithADP builds a
' GeneralShapeParametric through BuildADPFromCompsegments, sorts its components and maps each one
' back to an input segment with FindMatchingCompSegment. The AddCasingLabel overloads put the
' result on a "Casing Detail" layer of SourceCommon.oPC.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports TormeVex
Imports Render = ZALDETIA.Controls.RenderControl

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing
  ''' <summary>
  ''' Segments arrive as late-bound Objects; geometry is read from Seg for CompSegment and from
  ''' OffsetSegment.Seg for CompSegmentWithOffset. An empty array gives an empty list, and a single
  ''' element is returned on its own without searching.
  ''' </summary>
  Private Function SortSegmentClockWise(ByVal comSegments As Object(), ByVal segmentType As SegMentType) As ArrayList
    Dim arrSortedSegemnts As New ArrayList()
    Dim foundIndex As Integer

        ' Element 0 seeds the search; any segmentType other than the two handled leaves both
        ' points at the origin.
        Dim laserStartPoint = New PointF()
        'find the left most start point of all segments (starting point for sort) 
        If comSegments.Length > 1 Then
            If segmentType = SegMentType.CompSegment Then
                laserStartPoint = comSegments(0).Seg.GetStartPoint()
            ElseIf segmentType = SegMentType.CompSegmentWithOffset Then
                laserStartPoint = comSegments(0).OffsetSegment.Seg.GetStartPoint()
            End If
            Dim laserFirstSegment = comSegments(0)
            Dim minAngle As Single = Single.MaxValue
            foundIndex = 0
            For Each foundSegment In comSegments
                Dim foundStartPoint As PointF
                If segmentType = SegMentType.CompSegment Then
                    foundStartPoint = foundSegment.Seg.GetStartPoint()
                ElseIf segmentType = SegMentType.CompSegmentWithOffset Then
                    foundStartPoint = foundSegment.offsetSegment.Seg.GetStartPoint()
                End If
                ' A candidate wins when its start lies left of the current pick by more than
                ' 0.0000125, or when the X values agree within that tolerance and its start has a
                ' smaller Y. Example: current (2,5), candidate (1,9) wins on X; candidate
                ' (2.000001,3) wins on Y.
                If laserStartPoint.X - foundStartPoint.X > 0.0000125 Then
                    laserStartPoint = foundStartPoint
                    laserFirstSegment = foundSegment
                ElseIf Math.Abs(laserStartPoint.X - foundStartPoint.X) < 0.0000125 AndAlso laserStartPoint.Y > foundStartPoint.Y Then
                    laserStartPoint = foundStartPoint
                    laserFirstSegment = foundSegment
                End If


            Next
            arrSortedSegemnts.Add(laserFirstSegment)
      If segmentType = SegMentType.CompSegment Then
        laserStartPoint = laserFirstSegment.Seg.GetEndPoint()
      ElseIf segmentType = SegMentType.CompSegmentWithOffset Then
        laserStartPoint = laserFirstSegment.offsetSegment.Seg.GetEndPoint()
      End If
      Dim prevSegment = laserFirstSegment
      ' FindNextSegment gets the list holding only the leftmost segment, that segment, all
      ' segments and the type; the list is returned as it stands after this call.
      FindNextSegment(arrSortedSegemnts, laserFirstSegment, comSegments, segmentType)

    ElseIf comSegments.Length = 1 Then
      arrSortedSegemnts.Add(comSegments(0))

    End If
    Return arrSortedSegemnts
  End Function

  ''' <summary>
  ''' Returns offset segments in the component order of a clockwise-sorted GeneralShapeParametric;
  ''' an empty input gives an empty list.
  ''' </summary>
  Private Function SortSegmentsClockwiseWithADP(ByVal alCompSegments As List(Of CompSegmentWithOffset)) As List(Of CompSegmentWithOffset)
    Dim oReturn As New List(Of CompSegmentWithOffset)
    If alCompSegments.Count > 0 Then
      Dim oADP As New GeneralShapeParametric
      If oADP IsNot Nothing Then

        ' The freshly constructed shape is replaced by the one built from the segments, which
        ' BuildADPFromCompsegments has already sorted.
        oADP = Me.BuildADPFromCompsegments(alCompSegments)

        oADP.SortComponentsClockwise()
        Dim oCurSeg As New CompSegment
        oADP.RecalcuatePropertiesFromComponents()
        Dim oCurComp As IComponent = Nothing
        For Each oComp As IComponent In oADP.Components
          oCurSeg = New CompSegment
          oCurComp = oComp
          ' An arc with negative sweep is replaced by the component from GenerateReverseLine, so
          ' the segment used for matching comes from that component.
          If oComp.ComponentType = ComponentTypes.Radius AndAlso CType(oComp, RadiusComponent).SweepAngle < 0 Then
            oCurComp = CType(oComp, RadiusComponent).GenerateReverseLine
          End If
          oCurSeg.Seg = oCurComp.GenerateSegment()
          ' FindMatchingCompSegment reads RadSeg or LineSeg, so the typed field has to be set
          ' before the lookup.
          Select Case oComp.ComponentType
            Case ComponentTypes.Radius
              oCurSeg.RadSeg = CType(oCurSeg.Seg, RadiusSegment)
            Case ComponentTypes.Line
              oCurSeg.LineSeg = CType(oCurSeg.Seg, LineSegment)
          End Select
          ' Components with no input segment within tolerance are dropped, so the result can be
          ' shorter than the input.
          Dim oResult As CompSegmentWithOffset = FindMatchingCompSegment(alCompSegments, oCurSeg)
          If oResult IsNot Nothing Then
            oReturn.Add(oResult)
          End If
        Next
      End If
    End If

    Return oReturn

  End Function

  ''' <summary>
  ''' Segments whose offset type is neither Line nor Arc add no component.
  ''' </summary>
  Private Function BuildADPFromCompsegments(ByVal alCompSegments As List(Of CompSegmentWithOffset)) As GeneralShapeParametric
    Dim oADP As New GeneralShapeParametric
    Dim oComponents As New List(Of IComponent)
    For Each oCompSeg As CompSegmentWithOffset In alCompSegments
      Select Case oCompSeg.OffsetSegment.Seg.SegmentType
        Case SegmentTypes.Line
          oComponents.Add(New LineComponent(CType(oCompSeg.OffsetSegment.Seg, LineSegment)))
        Case SegmentTypes.Arc
          oComponents.Add(New RadiusComponent(CType(oCompSeg.OffsetSegment.Seg, RadiusSegment), True))
      End Select
    Next
    oADP.Components.AddRange(oComponents)
    ' Gap closing runs only after every component is in the list, followed by the clockwise sort
    ' and the property recalculation.
    oADP.CloseGapErrors()
    oADP.SortComponentsClockwise()
    oADP.RecalcuatePropertiesFromComponents()
    Return oADP
  End Function

  ''' <summary>
  ''' Linear search returning the first match; Nothing when no segment or nested original segment
  ''' matches.
  ''' </summary>
  Private Function FindMatchingCompSegment(ByVal OriginalSegments As List(Of CompSegmentWithOffset), ByVal CompSegToFind As CompSegment) As CompSegmentWithOffset
    For Each sCompseg As CompSegmentWithOffset In OriginalSegments
      If sCompseg.OffsetSegment.Seg.SegmentType = CompSegToFind.Seg.SegmentType Then
        Select Case CompSegToFind.Seg.SegmentType
          Case SegmentTypes.Arc
            Dim MatchSeg As RadiusSegment
            MatchSeg = sCompseg.OffsetSegment.RadSeg
            ' Arcs match only when centre, radius, start angle and end angle each differ by less
            ' than 0.0000125.
            If Math.Abs(MatchSeg.CenterX - CompSegToFind.RadSeg.CenterX) < 0.0000125 AndAlso Math.Abs(MatchSeg.CenterY - CompSegToFind.RadSeg.CenterY) < 0.0000125 AndAlso _
                Math.Abs(MatchSeg.Radius - CompSegToFind.RadSeg.Radius) < 0.0000125 AndAlso Math.Abs(MatchSeg.StartAngle - CompSegToFind.RadSeg.StartAngle) < 0.0000125 AndAlso _
                Math.Abs(MatchSeg.EndAngle - CompSegToFind.RadSeg.EndAngle) < 0.0000125 Then
              Return sCompseg
            End If
          Case SegmentTypes.Line
            Dim MatchSeg As LineSegment
            MatchSeg = sCompseg.OffsetSegment.LineSeg
            ' Start is compared with start and end with end, so the same line stored in the
            ' opposite direction does not match here.
            If Math.Abs(MatchSeg.StartX - CompSegToFind.LineSeg.StartX) < 0.0000125 AndAlso Math.Abs(MatchSeg.StartY - CompSegToFind.LineSeg.StartY) < 0.0000125 AndAlso _
                Math.Abs(MatchSeg.EndX - CompSegToFind.LineSeg.EndX) < 0.0000125 AndAlso Math.Abs(MatchSeg.EndY - CompSegToFind.LineSeg.EndY) < 0.0000125 Then
              Return sCompseg
            End If
        End Select
            'check original segment 
            Dim OCompSEg As CompSegmentWithOffset
            ' When the type agrees but the geometry does not, the search descends depth-first into
            ' this segment's OriginalSegments before trying the next sibling.
            OCompSEg = FindMatchingCompSegment(sCompseg.OriginalSegments, CompSegToFind)
            If OCompSEg IsNot Nothing Then
                Return OCompSEg
            End If
        End If
    Next
    Return Nothing
    End Function
    ''' <summary>
    ''' Replaces the offset geometry and keeps the typed field and cached endpoints consistent with
    ''' it.
    ''' </summary>
    Private Sub UpdateCompSegmentProperties(ByRef oCompSegment As CompSegmentWithOffset, ByVal NewSegment As ISegment)
        oCompSegment.OffsetSegment.Seg = NewSegment
        Select Case NewSegment.SegmentType
            Case SegmentTypes.Arc
        oCompSegment.OffsetSegment.RadSeg = CType(NewSegment, RadiusSegment)
      Case SegmentTypes.Line
        oCompSegment.OffsetSegment.LineSeg = CType(NewSegment, LineSegment)
    End Select
    ' StartPoint and EndPoint are copied from the new segment; the list overload of AddCasingLabel
    ' draws lines from these cached points.
    oCompSegment.OffsetSegment.StartPoint = New SeldaVex.Point(oCompSegment.OffsetSegment.Seg.GetStartPoint().X, oCompSegment.OffsetSegment.Seg.GetStartPoint().Y)
    oCompSegment.OffsetSegment.EndPoint = New SeldaVex.Point(oCompSegment.OffsetSegment.Seg.GetEndPoint().X, oCompSegment.OffsetSegment.Seg.GetEndPoint().Y)
  End Sub
  Private Sub AddCasingLabel(ByVal SourceCommon As AVSACommon, ByVal oadp As GeneralShapeParametric)
    Dim oLayer As New Render.Primes.LayerContainer("Casing Detail")
    oadp.DrawingSettings.LayerName = "Casing Detail"
    'remember that draw parametric creates two separate primes for each component (one for the main spacerbar, other for the offset), so only draw the main body
    oadp.DrawParametric = True

    Dim oLayers As New ArrayList
    Dim oReturnLayers As New ArrayList

    ' An empty list goes in, and every layer DrawMeLayers returns is added to SourceCommon.oPC in
    ' the returned order.
    oReturnLayers = oadp.DrawMeLayers(oLayers)

    For Each oLayer In oReturnLayers
      SourceCommon.oPC.AddLayer(oLayer)
    Next

  End Sub

  ''' <summary>
  ''' Drawing routine for the comp segments with offsets
  ''' </summary>
  Private Sub AddCasingLabel(ByVal SourceCommon As AVSACommon, ByVal compSegments As List(Of CompSegmentWithOffset))
    ' Every segment goes onto this single layer, which is added once after the loop, even when the
    ' list is empty.
    Dim oLayer As New Render.Primes.LayerContainer("Casing Detail")
    For Each comSegmentWithOffset As CompSegmentWithOffset In compSegments
      If comSegmentWithOffset.OffsetSegment.Seg.SegmentType = SegmentTypes.Line Then
        ' Lines are drawn from the cached StartPoint and EndPoint, not from lineSeg, so those
        ' points must be current.
        Dim lineSeg As LineSegment = comSegmentWithOffset.OffsetSegment.Seg
        oLayer.AddPrime(New Render.Primes.DrawLine(comSegmentWithOffset.OffsetSegment.StartPoint.X, comSegmentWithOffset.OffsetSegment.StartPoint.Y, _
                                                    comSegmentWithOffset.OffsetSegment.EndPoint.X, comSegmentWithOffset.OffsetSegment.EndPoint.Y, _
                                                    0, CommonConstants.CASING_COLOR))
      Else
        Dim arcSegment As RadiusSegment = comSegmentWithOffset.OffsetSegment.Seg
        Dim startAngle As Single = Render.Primes.PrimeHelper.ConvertRadiansToDegrees(comSegmentWithOffset.OffsetSegment.RadiusStartAngle)
        Dim endAngle As Single = Render.Primes.PrimeHelper.ConvertRadiansToDegrees(comSegmentWithOffset.OffsetSegment.RadiusEndAngle)

        ' When both angles come out at 360 within 0.001, the start becomes 0 and the arc runs from
        ' 0 to 360.
        If Math.Abs(startAngle - 360) < 0.001 AndAlso Math.Abs(endAngle - 360) < 0.001 Then
          startAngle = 0
        End If

        ' Starts at or below -90 are moved up a full turn: -120 becomes 240 and -90 becomes 270,
        ' while -45 stays.
        If startAngle <= -90 Then
          startAngle = 360 + startAngle
        End If

        Dim arcPrime As Render.Primes.DrawArc = New Render.Primes.DrawArc(arcSegment.CenterX, arcSegment.CenterY, arcSegment.Radius, startAngle, endAngle, 0, CommonConstants.CASING_COLOR)
        ' The arc's bounds are computed and stored on the prime before it is added to the layer.
        arcPrime.RectF = arcPrime.GetThisPrimeBounds()
        oLayer.AddPrime(arcPrime)
      End If
    Next
    SourceCommon.oPC.AddLayer(oLayer)

  End Sub

  Private Function GetWindowCompSegs(ByVal oWindow As SeldaVex.Window) As Object()
    Dim bChanged As Boolean
    Dim oSettings As CompSettings
    Dim prevEndX, prevEndY As Single
    Dim curStartX, curStartY As Single
    Dim i As Integer
    Dim j As Integer
    Dim alPrimes As ArrayList
    Dim oLine As Render.Primes.DrawLine
    Dim oArc As Render.Primes.DrawArc
    Dim sRadius As Single
    Dim oRadSeg As RadiusSegment
    Dim oPrevLine As LineSegment
    Dim oPrevArc As RadiusSegment
    Dim oResult As List(Of Object)

    ' Primes are combined and then sorted clockwise, both with a 0.125 tolerance, before
    ' conversion.
    alPrimes = Me.GetOuterSegments(oWindow)
    Render.Primes.PrimeHelper.CombinePrimes(alPrimes, 0.125F)
    Render.Primes.PrimeHelper.SortPrimesClockWise(alPrimes, True, 0.125F)

    Dim aSegs(alPrimes.Count - 1) As CompSegment
    For i = 0 To alPrimes.Count - 1
      Try
        ' A failed cast to DrawLine throws and sends the prime to the arc branch in the Catch.
        oLine = CType(alPrimes(i), Render.Primes.DrawLine)
        aSegs(i).Seg = New LineSegment(oLine.X1, oLine.Y1, oLine.X2, oLine.Y2)
        ' Within 1/64 of vertical, an upward line is Left and a downward one Right; within 1/64 of
        ' horizontal, left-to-right is Top and right-to-left Bottom; slanted lines get Top.
        ' Example: (3,0)-(3.01,10) has dX 0.01 and rising Y, so Left.
        If Math.Abs(oLine.X1 - oLine.X2) <= 0.015625 Then
          If oLine.Y1 < oLine.Y2 Then
            aSegs(i).Orientation = Orientation.Left
          Else
            aSegs(i).Orientation = Orientation.Right
          End If
        ElseIf Math.Abs(oLine.Y1 - oLine.Y2) <= 0.015625 Then
          If oLine.X1 < oLine.X2 Then
            aSegs(i).Orientation = Orientation.Top
          Else
            aSegs(i).Orientation = Orientation.Bottom
          End If
        Else
          aSegs(i).Orientation = Orientation.Top
        End If
      Catch ex As Exception
        Try
          oArc = CType(alPrimes(i), Render.Primes.DrawArc)
          ' Radius is half the width and the start is converted from degrees to radians; a
          ' negative Group reverses the arc. Example: StartAngleRaw 90 and EndAngleR 0.5 give
          ' start about 2.0708 with last argument -0.5.
          sRadius = oArc.Width / 2
          If oArc.Group < 0 Then
            oRadSeg = New RadiusSegment(sRadius, oArc.CenterX, oArc.CenterY, oArc.StartAngleRaw * Math.PI / 180 + oArc.EndAngleR, -oArc.EndAngleR)
          Else
            oRadSeg = New RadiusSegment(sRadius, oArc.CenterX, oArc.CenterY, oArc.StartAngleRaw * Math.PI / 180, oArc.EndAngleR)
          End If
          Try
            ' If the previous segment ends within 0.125 of this arc's end, the arc is reversed the
            ' same way so it runs away from that shared point. At i = 0 the index -1 throws and
            ' the arc is kept as built.
            oPrevLine = CType(aSegs(i - 1).Seg, LineSegment)
            If Geometry.Distance(oPrevLine.GetEndPoint(), oRadSeg.GetEndPoint()) < 0.125 Then
              oRadSeg = New RadiusSegment(sRadius, oArc.CenterX, oArc.CenterY, oRadSeg.StartAngle + oRadSeg.EndAngle, -oRadSeg.EndAngle)
            End If
          Catch ex2 As Exception
            Try
              oPrevArc = CType(aSegs(i - 1).Seg, RadiusSegment)
              If Geometry.Distance(oPrevArc.GetEndPoint(), oRadSeg.GetEndPoint()) < 0.125 Then
                oRadSeg = New RadiusSegment(sRadius, oArc.CenterX, oArc.CenterY, oRadSeg.StartAngle + oRadSeg.EndAngle, -oRadSeg.EndAngle)
              End If
            Catch ex3 As Exception
            End Try
          End Try
          aSegs(i).Seg = oRadSeg
          aSegs(i).Orientation = Orientation.Top
        Catch ex4 As Exception
          ' A prime that is neither line nor arc is left without a segment and removed by the
          ' FindAll below.
          aSegs(i).Seg = Nothing
        End Try
      End Try
    Next
    aSegs = Array.FindAll(aSegs, Function(s As CompSegment) s.Seg IsNot Nothing)

    Dim aLines(1) As LineSegment
    Dim aAngles(1) As Double
    ' bConnected(i) says whether segment i starts within 1/64 of where its predecessor ends, with
    ' the last segment preceding the first. The test runs only when both are lines; arcs give -1
    ' markers and count as connected.
    Dim bConnected(UBound(aSegs)) As Boolean
    For i = 0 To UBound(aSegs)
      If i = 0 Then
        j = UBound(aSegs)
      Else
        j = i - 1
      End If
      If aSegs(j).Seg.SegmentType = SegmentTypes.Line Then
        prevEndX = CType(aSegs(j).Seg, LineSegment).EndX
        prevEndY = CType(aSegs(j).Seg, LineSegment).EndY
      Else
        prevEndX = -1
        prevEndY = -1
      End If
      If aSegs(i).Seg.SegmentType = SegmentTypes.Line Then
        curStartX = CType(aSegs(i).Seg, LineSegment).StartX
        curStartY = CType(aSegs(i).Seg, LineSegment).StartY
      Else
        curStartX = -1
        curStartY = -1
      End If
      bConnected(i) = True
      If prevEndX <> -1 And prevEndY <> -1 And curStartX <> -1 And curStartY <> -1 Then
        If Not (Math.Abs(curStartX - prevEndX) < 0.015625 And Math.Abs(curStartY - prevEndY) < 0.015625) Then
          bConnected(i) = False
        End If
      End If
    Next

    For i = 0 To UBound(bConnected)
      If i = UBound(bConnected) Then
        j = 0
      Else
        j = i + 1
      End If
      ' A line whose start misses its predecessor and whose end misses its successor is flipped.
      ' Example: previous ends (0,0), line (5,0)-(0,0), next starts (5,0), so it becomes
      ' (0,0)-(5,0).
      If Not bConnected(i) And Not bConnected(j) AndAlso aSegs(i).Seg.SegmentType = SegmentTypes.Line Then
        aSegs(i).Seg = New LineSegment(CType(aSegs(i).Seg, LineSegment).EndX, CType(aSegs(i).Seg, LineSegment).EndY, CType(aSegs(i).Seg, LineSegment).StartX, CType(aSegs(i).Seg, LineSegment).StartY)
      End If
    Next

    ' Each pass merges at most one adjacent pair of lines, wrapping last to first, and repeats
    ' until a pass merges nothing.
    Do
      bChanged = False
      For i = 0 To UBound(aSegs)
        If i = UBound(aSegs) Then
          j = 0
        Else
          j = i + 1
        End If
        If aSegs(i).Seg.SegmentType = SegmentTypes.Line And aSegs(j).Seg.SegmentType = SegmentTypes.Line Then
          aLines(0) = CType(aSegs(i).Seg, LineSegment)
          aLines(1) = CType(aSegs(j).Seg, LineSegment)
          aAngles(0) = SharedLibrary.DrawingHelpers.GetAngle(aLines(0))
          aAngles(1) = SharedLibrary.DrawingHelpers.GetAngle(aLines(1))
          ' Directions equal within one degree, or opposite within one degree, count as collinear.
          ' Example: (0,0)-(5,0) and (5,0)-(10,0) merge into (0,0)-(10,0).
          If Math.Abs(aAngles(0) - aAngles(1)) < Math.PI / 180 Or Math.Abs(Math.Abs(aAngles(0) - aAngles(1)) - Math.PI) < Math.PI / 180 Then
            aSegs(i).Seg = New LineSegment(aLines(0).StartX, aLines(0).StartY, aLines(1).EndX, aLines(1).EndY)
            ' The absorbed line becomes an all-zero placeholder, which the rebuild below
            ' recognises and removes.
            aSegs(j).Seg = New LineSegment(0, 0, 0, 0)
            bChanged = True
            Exit For
          End If
        End If
      Next
      If bChanged Then
        ' The new array is one element shorter, matching the single placeholder a pass creates.
        Dim aNewSegs(UBound(aSegs) - 1) As CompSegment
        j = 0
        For i = 0 To UBound(aSegs)
          If aSegs(i).Seg.SegmentType = SegmentTypes.Line Then
            If Not (CType(aSegs(i).Seg, LineSegment).StartX = 0 And CType(aSegs(i).Seg, LineSegment).StartY = 0 And CType(aSegs(i).Seg, LineSegment).EndX = 0 And CType(aSegs(i).Seg, LineSegment).EndY = 0) Then
              aNewSegs(j) = aSegs(i)
              j += 1
            End If
          Else
            aNewSegs(j) = aSegs(i)
            j += 1
          End If
        Next
        aSegs = aNewSegs
      End If
    Loop While bChanged

    Dim aResult As CompSegment() = Nothing
    If UBound(aSegs) >= 0 Then
      ' Lengths are computed only when segments remain; the result is copied into an Object array,
      ' which is empty otherwise.
      aResult = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aSegs, oSettings)
    End If
    oResult = New List(Of Object)
    If aResult IsNot Nothing AndAlso aResult.Length > 0 Then
      For Each oSeg As CompSegment In aResult
        oResult.Add(oSeg)
      Next
    End If
    Return oResult.ToArray()
  End Function

  ''' <summary>
  ''' Collects the window's frame layers into one prime container and returns its outer primes.
  ''' </summary>
  Private Function GetOuterSegments(ByRef sourceWindow As AWindow) As ArrayList
    Dim alContainers As New ArrayList
    Try
      Dim i As Integer
      Dim oPC As New Render.Primes.PrimeContainer
      Dim oLayer As Render.Primes.LayerContainer
      Dim iFrameCount As Integer = 0
      For i = 0 To sourceWindow.oPC.oLayers.Count - 1
        oLayer = CType(sourceWindow.oPC.oLayers(i), Render.Primes.LayerContainer)
        If oLayer.sLayerName.IndexOf("frame", StringComparison.OrdinalIgnoreCase) > -1 Then
          oPC.AddLayer(oLayer)
          iFrameCount += 1
        End If
      Next
      ' With more than one frame layer, the collection is discarded and rebuilt from the layers
      ' whose names contain "outside"; with zero or one, the frame layers are kept.
      If iFrameCount > 1 Then
        oPC = New Render.Primes.PrimeContainer
        For i = 0 To sourceWindow.oPC.oLayers.Count - 1
          oLayer = CType(sourceWindow.oPC.oLayers(i), Render.Primes.LayerContainer)
          If oLayer.sLayerName.IndexOf("outside", StringComparison.OrdinalIgnoreCase) > -1 Then
            oPC.AddLayer(oLayer)
          End If
        Next
      End If
      alContainers.Add(oPC)
    Catch ex As Exception
    End Try
    Return Render.Primes.PrimeHelper.GetOuterPrimes(alContainers, False, False, 0.02F, 0.005F)
  End Function

End Class
