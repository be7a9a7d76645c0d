Imports System.Drawing
Imports WeltaRia.CommonLibrary
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.ClassLibrary
Imports WeltaRia.Interface
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.Enumerations

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing
#Region "Drawing Methods"

    ''' <summary>
    ''' Gathers the casing segments of the windows, applies their offsets and horns
    ''' and adds the casing label.
    ''' </summary>
    ''' <param name="windows">Array list of windows which need to be drawn.</param>
    ''' <param name="SourceCommon">The common which is used to get the UDF for the window.</param>
    ''' <remarks></remarks>
    Private Sub DrawCasingForWindows(ByVal windows As WindowList, ByVal SourceCommon As AVSACommon)

        Dim VisibleCasingSegments As New List(Of CompSegmentWithOffset)
        Dim CurrentCompSegmentWithOffset As CompSegmentWithOffset = Nothing
        Dim DepthOffsetRequired As Boolean = False
        Dim HornOffsetRequired As Boolean = False
        Dim llMinXMinY As New PointF()
        Dim llMaxXMaxY As New PointF()
        ' The bounds start inverted so that the first endpoint sets them. If no segment has a
        ' Seg, they reach ValidateSegments unchanged.
        llMinXMinY.X = Single.MaxValue
        llMinXMinY.Y = Single.MaxValue
        llMaxXMaxY.X = Single.MinValue
        llMaxXMaxY.Y = Single.MinValue
        Dim lfMaxDepthOffset As Single = Single.MinValue

        'Gather all the visible segments into an array list to be sorted
        For Each oWindow As AWindow In windows

            ' A window for which GetWindowCompSegs returns Nothing adds no casing.
            Dim alCasingSegments As Object() = GetWindowCompSegs(oWindow)
            'If we have casing for this object
            If Not alCasingSegments Is Nothing Then
                'Sort the segments in clock-wise fashion so that we can move easily 
                'create a new collection with the depth offset stored as well
                Dim alFullySortedSegments As ArrayList = SortSegmentClockWise(alCasingSegments, SegMentType.CompSegment)
                Dim alTempSortedSegments As New List(Of CompSegmentWithOffset)
                Dim Offset As Single = 0.0F


                'Loop through all the segments and calculate the offset
                For Idx As Integer = 0 To alFullySortedSegments.Count - 1

                    ' A segment whose computed offset is negative is dropped from the casing
                    ' entirely. The sign change for compound trapezoids comes after this
                    ' check, so it is the only way a negative offset is stored.
                    Offset = GetCasingOffset(oWindow, alFullySortedSegments, alFullySortedSegments(Idx))
                    If Offset >= 0 Then

                        'Create a new collection for the segment and offset
                        CurrentCompSegmentWithOffset = New CompSegmentWithOffset(oWindow, alFullySortedSegments(Idx), Offset)

                        'Compound trapezoid windows take a negative offset
                        Select Case oWindow.Shape

                            Case WindowTypes.Trapezoid
                                If oWindow.Facing = FacingTypes.Compound Then
                                    CurrentCompSegmentWithOffset.OffSet = Offset * -1
                                    CurrentCompSegmentWithOffset.HasNegativeOffset = True
                                End If

                        End Select
                        ' This copy is taken after the compound trapezoid sign change and
                        ' before any offset is applied. Later steps read OriginalSegments(0)
                        ' as the pre-offset reference for direction checks, quadrant checks
                        ' and insert-key matching, so it must stay the first entry.
                        CurrentCompSegmentWithOffset.OriginalSegments.Add(CurrentCompSegmentWithOffset.Copy())
                        alTempSortedSegments.Add(CurrentCompSegmentWithOffset)


                    End If
                Next


                'Remove the segments that lie on a mull
                If Not oWindow.LeftMull Is Nothing Then
                    ' Segments on a mulled side are removed before the bounds are measured
                    ' below, so the bounds cover only the casing that is kept.
                    RemoveMullSegment(alTempSortedSegments, oWindow.LeftMull, MullLocation.Left)
                End If
                If Not oWindow.TopMull Is Nothing Then
                    RemoveMullSegment(alTempSortedSegments, oWindow.TopMull, MullLocation.Top)

                End If
                If Not oWindow.RightMull Is Nothing Then
                    RemoveMullSegment(alTempSortedSegments, oWindow.RightMull, MullLocation.Right)

                End If
                If Not oWindow.BottomMull Is Nothing Then
                    RemoveMullSegment(alTempSortedSegments, oWindow.BottomMull, MullLocation.Bottom)

                End If

                Dim llStartPoint As New PointF()
                For Each Segment As CompSegmentWithOffset In alTempSortedSegments


                    'Checking whether an offset is applied to the window casing
                    'and calculating the max depth offset used to validate the segments
                    If Segment.OffSet > 0 OrElse CurrentCompSegmentWithOffset.HasNegativeOffset Then
                        ' lfMaxDepthOffset and DepthOffsetRequired accumulate across all
                        ' windows, not per window. If no segment qualifies, lfMaxDepthOffset
                        ' is still Single.MinValue when it is passed to ValidateSegments.
                        lfMaxDepthOffset = Math.Max(lfMaxDepthOffset, Segment.OffSet)
                        DepthOffsetRequired = True

                    End If
                    If Not Segment.OffsetSegment.Seg Is Nothing Then


                        'Calculating the overall bounds of the window outline 
                        'which needs to be used while drawing
                        llStartPoint = Segment.OffsetSegment.Seg.GetStartPoint()
                        ' Only the start and end points are measured, so an arc that bulges
                        ' beyond its endpoints is not covered by these bounds.
                        llMinXMinY.X = Math.Min(llMinXMinY.X, llStartPoint.X)
                        llMinXMinY.Y = Math.Min(llMinXMinY.Y, llStartPoint.Y)
                        llMaxXMaxY.X = Math.Max(llMaxXMaxY.X, llStartPoint.X)
                        llMaxXMaxY.Y = Math.Max(llMaxXMaxY.Y, llStartPoint.Y)

                        llStartPoint = Segment.OffsetSegment.Seg.GetEndPoint()
                        llMinXMinY.X = Math.Min(llMinXMinY.X, llStartPoint.X)
                        llMinXMinY.Y = Math.Min(llMinXMinY.Y, llStartPoint.Y)
                        llMaxXMaxY.X = Math.Max(llMaxXMaxY.X, llStartPoint.X)
                        llMaxXMaxY.Y = Math.Max(llMaxXMaxY.Y, llStartPoint.Y)

                    End If
                Next

                ' Segments are added only after mull removal, so removed segments never reach
                ' the combined sort.
                VisibleCasingSegments.AddRange(alTempSortedSegments)
            End If
        Next

        Dim FinalOffsetSegment As List(Of CompSegmentWithOffset) = Nothing
        Dim SortedSegmentWithoutOffset As List(Of CompSegmentWithOffset) = Nothing
        'Again sort the segments so that we can validate the offset directions
        SortedSegmentWithoutOffset = SortSegmentClockWise(VisibleCasingSegments, False)

        ' When sorting yields Nothing, FinalOffsetSegment stays Nothing and every later step,
        ' including the label, is skipped.
        If Not SortedSegmentWithoutOffset Is Nothing Then
            'Apply the offset to the segments
            FinalOffsetSegment = ApplyOffset(SortedSegmentWithoutOffset, True)

            'Validate the applied offset based on direction
            'Ex: If the casing is at top then should be in the downward direction
            If ValidateSegmentDirectionsMatch(FinalOffsetSegment, SortedSegmentWithoutOffset) Then

                'The mismatching segments had their offset reset to zero,
                'so the offset is applied again
                FinalOffsetSegment = ApplyOffset(SortedSegmentWithoutOffset, True)
            End If
        End If




        If Not FinalOffsetSegment Is Nothing Then
            'Check for extended shapes based on depth and fill if the extended shape
            'is missing after applying offset
            FinalOffsetSegment = ValidateExtendedShapes(FinalOffsetSegment, SortedSegmentWithoutOffset)
        End If


        If Not FinalOffsetSegment Is Nothing Then
            'Validates the segments and the offset applied and readjust the 
            'value of the offset if it is greater .
            FinalOffsetSegment = ValidateSegments(FinalOffsetSegment, llMinXMinY, llMaxXMaxY, lfMaxDepthOffset)

        End If

        If Not FinalOffsetSegment Is Nothing Then
            'Adds the horns to the horizontal segments if there are any
            Dim alSegsWithHorns As New List(Of CompSegmentWithOffset)

            alSegsWithHorns = AddHorns(FinalOffsetSegment, windows, SourceCommon)

            ' AddHorns returns every input segment plus any horn lines, so a longer list is
            ' the only sign that a horn was added. Otherwise the list without horns is kept.
            If alSegsWithHorns.Count > FinalOffsetSegment.Count Then
                HornOffsetRequired = True
                FinalOffsetSegment = alSegsWithHorns
            End If

        End If

        If Not FinalOffsetSegment Is Nothing Then
            'Updating the final offset segment with the offset
            UpdateSegmentsFromCompSegments(FinalOffsetSegment)
        End If

        ' A label is added only when some segment carried an offset or a horn was added; a
        ' casing with neither is drawn without a label.
        If Not FinalOffsetSegment Is Nothing AndAlso FinalOffsetSegment.Count > 0 Then
            'If depth or horn is present 
            If DepthOffsetRequired OrElse HornOffsetRequired Then
                'Add the label if required
                AddCasingLabel(SourceCommon, FinalOffsetSegment)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns 0 unless the windowset's "TipToTip Measurement Type" dimension has a
    ''' "Brickmould" answer displayed as "Unit Dimension" or containing "Brickmould". In that
    ''' case the offset is the side of the tip-to-tip settings that matches the segment's
    ''' orientation, and any other orientation gets 0.
    ''' </summary>
    Private Function GetCasingOffset(ByVal oWindow As AWindow, ByVal alSortedSegments As ArrayList, ByVal CurrentSegment As CompSegment) As Single
        Dim lfOffset As Single = 0.0F

        'get Casing offset.
        If Not oWindow.ParentWindowset.Dimensions("TipToTip Measurement Type") Is Nothing AndAlso Not oWindow.ParentWindowset.Dimensions("TipToTip Measurement Type").Answers("Brickmould") Is Nothing Then
            Dim sMeasureVal As String = oWindow.ParentWindowset.Dimensions("TipToTip Measurement Type").Answers("Brickmould").DisplayName
            If (sMeasureVal = "Unit Dimension") Or sMeasureVal.Contains("Brickmould") Then
                ' These settings are fetched again for every segment of the window.
                Dim udOffset As OffsetSettings = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {oWindow.ParentWindowset, TipToTipTypes.Brickmould, oWindow})
                Select Case CurrentSegment.Orientation
                    Case Orientation.Left
                        lfOffset = udOffset.LeftSideOffset
                    Case Orientation.Top
                        lfOffset = udOffset.TopOffset
                    Case Orientation.Right
                        lfOffset = udOffset.RightSideOffset
                    Case Orientation.Bottom
                        lfOffset = udOffset.BottomOffset
                End Select
            End If
        End If


        Return lfOffset
    End Function

    ''' <summary>
    ''' Only line segments have their start and end written back from the offset points. Radius
    ''' segments keep their original angles and are left unchanged here.
    ''' </summary>
    Private Sub UpdateSegmentsFromCompSegments(ByRef alFinalSegments As List(Of CompSegmentWithOffset))


        For Each Segment As CompSegmentWithOffset In alFinalSegments

            'Update the original segments from the new segments


            Select Case Segment.OffsetSegment.Seg.SegmentType
                Case SegmentTypes.Line
                    Segment.OffsetSegment.LineSeg.EndX = Segment.OffsetSegment.EndPoint.X
                    Segment.OffsetSegment.LineSeg.EndY = Segment.OffsetSegment.EndPoint.Y
                    Segment.OffsetSegment.LineSeg.StartX = Segment.OffsetSegment.StartPoint.X
                    Segment.OffsetSegment.LineSeg.StartY = Segment.OffsetSegment.StartPoint.Y


                Case SegmentTypes.Radius
                    ' Updating the radius segment is tricky. Since the drawing segments would 
                    ' now have been shortened when applying offsets, we would have to calculate
                    ' the angles we would need to set in order to match the radius

            End Select

        Next
    End Sub

    ''' <summary>
    ''' Each offset line is compared with its pre-offset copy. When the direction differs by
    ''' more than 0.0001, the unoffset segment whose four endpoint coordinates all lie within
    ''' 0.0000125 of that copy has its offset set to zero. Returns True if any offset was
    ''' zeroed. Radius segments are not checked.
    ''' </summary>
    Private Function ValidateSegmentDirectionsMatch(ByVal alFinalSegments As List(Of CompSegmentWithOffset), ByVal alSortedSegmentsWithOffset As List(Of CompSegmentWithOffset)) As Boolean

        Dim HasOffsetOnRightSide As Boolean = False

        For Each Segment As CompSegmentWithOffset In alFinalSegments
            Dim SegVector As New VectorComponent
            Dim VectorNotInOffSet As New VectorComponent

            Select Case Segment.OffsetSegment.Seg.SegmentType

                Case SegmentTypes.Line
                    SegVector.GenerateFromStartPointEndPoint(New PointD(Segment.OffsetSegment.StartPoint.X, Segment.OffsetSegment.StartPoint.Y), New PointD(Segment.OffsetSegment.EndPoint.X, Segment.OffsetSegment.EndPoint.Y))
                    'Comparing the direction of the segment before and after offset application
                    If Segment.OriginalSegments.Count > 0 Then
                        VectorNotInOffSet.GenerateFromStartPointEndPoint(New PointD(Segment.OriginalSegments(0).OffsetSegment.StartPoint.X, Segment.OriginalSegments(0).OffsetSegment.StartPoint.Y), New PointD(Segment.OriginalSegments(0).OffsetSegment.EndPoint.X, Segment.OriginalSegments(0).OffsetSegment.EndPoint.Y))
                        If Math.Abs(SegVector.Direction - VectorNotInOffSet.Direction) > 0.0001 Then
                            ' Only the first matching segment has its offset zeroed.
                            For Each SegmentWithoutOffset As CompSegmentWithOffset In alSortedSegmentsWithOffset
                                'Identifying the original segment to set the offset to zero
                                'coz if direction is not maintained after applying the 
                                'offset(going the other side of the opening), 
                                'then just setting offset to zero will the segments be drawn 
                                If Math.Abs(SegmentWithoutOffset.OffsetSegment.Seg.GetStartPoint.X - Segment.OriginalSegments(0).OffsetSegment.Seg.GetStartPoint.X) < 0.0000125 Then
                                    If Math.Abs(SegmentWithoutOffset.OffsetSegment.Seg.GetStartPoint.Y - Segment.OriginalSegments(0).OffsetSegment.Seg.GetStartPoint.Y) < 0.0000125 Then
                                        If Math.Abs(SegmentWithoutOffset.OffsetSegment.Seg.GetEndPoint.X - Segment.OriginalSegments(0).OffsetSegment.Seg.GetEndPoint.X) < 0.0000125 Then
                                            If Math.Abs(SegmentWithoutOffset.OffsetSegment.Seg.GetEndPoint.Y - Segment.OriginalSegments(0).OffsetSegment.Seg.GetEndPoint.Y) < 0.0000125 Then
                                                SegmentWithoutOffset.OffSet = 0.0F
                                                HasOffsetOnRightSide = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                Case SegmentTypes.Radius

            End Select

        Next

        Return HasOffsetOnRightSide

    End Function

    ''' <summary>
    ''' A radius segment has a gap when either offset endpoint lies in a quadrant that none of
    ''' its pre-offset endpoints occupied. Filler lines reaching to the neighbouring segment are
    ''' then queued and inserted beside it.
    ''' </summary>
    Private Function ValidateExtendedShapes(ByVal alOffsetSegments As List(Of CompSegmentWithOffset), ByVal alOriginalSegments As List(Of CompSegmentWithOffset))

        'During extended shapes (eg Half Round or Half-Ark) offset is not working well, 
        ' Gaps appear and the shape is broken.  This method checks for gaps, then checks if an
        '  extended window (Half Round of Half Ark) is involved, and if so, adds the 
        'segments needed to close the gaps next to the offset radius segment.


        Dim SegementToAvoid As Integer

        'For these overlapping segments involved in offset, save 
        'segments into the NewOverlapSegments array to hold the segements to be added
        '  to the collection of segments
        Dim NewOverlapSegments As New List(Of CompSegmentWithOffset)

        Dim DisjointedSegments As List(Of Integer)
        Dim SegementsAfterOffSet As List(Of Integer)

        Dim alFinalSegments As New List(Of CompSegmentWithOffset)

        SegementsAfterOffSet = Nothing

        DisjointedSegments = Nothing

        Dim OffsetSegmentWithBreadCrumb As Boolean = False

        ' SegementToAvoid is never assigned, so every segment is examined, starting from index
        ' 0.
        For i As Integer = SegementToAvoid To alOffsetSegments.Count - 1

            OffsetSegmentWithBreadCrumb = False
            Select Case alOffsetSegments(i).OffsetSegment.Seg.SegmentType

                Case SegmentTypes.Radius


                    SegementsAfterOffSet = GetRadiusPointQuadrants(alOffsetSegments(i).OriginalSegments)
                    DisjointedSegments = GetRadiusPointQuadrants(alOffsetSegments(i).OffsetSegment)

                    For Each NewQuadrant As Integer In DisjointedSegments
                        'Do we have a gap in the offsetted radius segment?
                        If Not SegementsAfterOffSet.Contains(NewQuadrant) Then
                            OffsetSegmentWithBreadCrumb = True
                            Exit For
                        End If
                    Next

                    If OffsetSegmentWithBreadCrumb Then

                        Dim BaseShape As List(Of CompSegmentWithOffset) = Nothing

                        'Originally BaseShape is the offseted shape
                        BaseShape = ApplyOffset(alOriginalSegments, False)

                        Dim NextBaseSeg As CompSegmentWithOffset = Nothing

                        ' Neighbours wrap around: the segment after the last is the first, and
                        ' the one before the first is the last.
                        If i = BaseShape.Count - 1 Then
                            NextBaseSeg = BaseShape(0)
                        Else
                            NextBaseSeg = BaseShape(i + 1)
                        End If
                        Dim PreviousBaseSeg As CompSegmentWithOffset = Nothing


                        If i = 0 Then
                            PreviousBaseSeg = BaseShape(BaseShape.Count - 1)
                        Else
                            PreviousBaseSeg = BaseShape(i - 1)
                        End If
                        Dim InsertNewSegLoc As eInsertLocation
                        InsertNewSegLoc = eInsertLocation.NA

                        ' DisjointedSegments always holds two quadrants, start then end, so j
                        ' is 0 for the start point and 1 for the end point.
                        ' SegementsAfterOffSet(j) is read at the same index, so each offset
                        ' endpoint is paired with the matching endpoint of the first original
                        ' segment.
                        For j As Integer = 0 To DisjointedSegments.Count - 1
                            Dim CurrentSourceSegmentQuadrant As Integer = DisjointedSegments(j)

                            ' Only endpoints that began in QUADRANT_I or QUADRANT_II receive
                            ' fillers. Endpoints that began in QUADRANT_III or QUADRANT_IV are
                            ' left as they are.
                            Select Case SegementsAfterOffSet(j)
                                Case WindowDrawing.QUADRANT_III
                                    'Ignore it, we are going from Q3 to Q4, or Q3 to Q2
                                    'Do nothing at all
                                    Continue For
                                Case WindowDrawing.QUADRANT_IV
                                    Continue For

                                Case WindowDrawing.QUADRANT_I

                                    Select Case CurrentSourceSegmentQuadrant
                                        Case WindowDrawing.QUADRANT_I
                                            'No need to add anything, all within the 1st quadrant
                                            'for this segment
                                            Continue For
                                        Case WindowDrawing.QUADRANT_II
                                            'We have a gap
                                            Dim NewStartSegPointTop, NewStartSegPointBottom As PointF
                                            'Get the start point of the next segment
                                            Select Case j
                                                Case 0
                                                    NewStartSegPointBottom = PreviousBaseSeg.OffsetSegment.Seg.GetEndPoint()
                                                    NewStartSegPointTop = BaseShape(i).OffsetSegment.Seg.GetStartPoint()
                                                    InsertNewSegLoc = eInsertLocation.BeforeElement
                                                Case 1
                                                    NewStartSegPointBottom = NextBaseSeg.OffsetSegment.Seg.GetStartPoint()
                                                    NewStartSegPointTop = BaseShape(i).OffsetSegment.Seg.GetEndPoint()
                                                    InsertNewSegLoc = eInsertLocation.AfterElement
                                            End Select

                                            ' Horizontal filler at the arc endpoint's height,
                                            ' running from the neighbour's X to the arc
                                            ' endpoint.
                                            Dim LeftSegment As New LineSegment(NewStartSegPointBottom.X, NewStartSegPointTop.Y, NewStartSegPointTop.X, NewStartSegPointTop.Y)
                                            ' Fillers of length 0.0000125 or less are not added,
                                            ' so endpoints that already meet get no extra
                                            ' segment.
                                            If (LeftSegment.Length > 0.0000125) Then
                                                ' Fillers carry a zero offset and are excluded from
                                                ' offset matching. A start-point gap is inserted
                                                ' before the radius segment and an end-point gap
                                                ' after it.
                                                Dim NewCompSegment As New CompSegmentWithOffset(BaseShape(i).SourceWindow, Nothing, 0.0F)
                                                NewCompSegment.ExcludeFromMatchingOffset = True
                                                UpdateCompSegmentProperties(NewCompSegment, LeftSegment)
                                                NewCompSegment.InsertKey = alOriginalSegments(i).OffsetSegment
                                                NewCompSegment.InsertLocation = InsertNewSegLoc
                                                NewOverlapSegments.Add(NewCompSegment)
                                            End If

                                            Continue For
                                        Case WindowDrawing.QUADRANT_IV
                                            'We have a gap
                                            Dim NewStartSegPointTop, NewStartSegPointBottom As PointF
                                            'Get the start point of the next segment
                                            Select Case j
                                                Case 0
                                                    NewStartSegPointBottom = PreviousBaseSeg.OffsetSegment.Seg.GetEndPoint()
                                                    NewStartSegPointTop = BaseShape(i).OffsetSegment.Seg.GetStartPoint()
                                                    InsertNewSegLoc = eInsertLocation.BeforeElement
                                                Case 1
                                                    NewStartSegPointBottom = NextBaseSeg.OffsetSegment.Seg.GetStartPoint()
                                                    NewStartSegPointTop = BaseShape(i).OffsetSegment.Seg.GetEndPoint()
                                                    InsertNewSegLoc = eInsertLocation.AfterElement
                                            End Select

                                            ' Vertical filler at the arc endpoint's X, dropping
                                            ' from its height to the neighbour's height.
                                            Dim RightBottomSegment As New LineSegment(NewStartSegPointTop.X, NewStartSegPointTop.Y, NewStartSegPointTop.X, NewStartSegPointBottom.Y)
                                            If (RightBottomSegment.Length > 0.0000125) Then
                                                Dim NewCompSegment As New CompSegmentWithOffset(BaseShape(i).SourceWindow, Nothing, 0.0F)
                                                NewCompSegment.ExcludeFromMatchingOffset = True
                                                UpdateCompSegmentProperties(NewCompSegment, RightBottomSegment)
                                                NewCompSegment.InsertKey = alOriginalSegments(i).OffsetSegment
                                                NewCompSegment.InsertLocation = InsertNewSegLoc
                                                NewOverlapSegments.Add(NewCompSegment)
                                            End If
                                        Case Else
                                            Continue For
                                    End Select

                                Case WindowDrawing.QUADRANT_II
                                    Select Case CurrentSourceSegmentQuadrant

                                        Case WindowDrawing.QUADRANT_II
                                            'No need to add anything, all within the same quadrant
                                            'for this segment
                                            Continue For
                                        Case WindowDrawing.QUADRANT_III
                                            Dim NewStartSegPointTopLeft, NewStartSegPointTopRight As PointF
                                            'Get the start point of the next segment
                                            Select Case j
                                                Case 0
                                                    NewStartSegPointTopLeft = PreviousBaseSeg.OffsetSegment.Seg.GetEndPoint()
                                                    NewStartSegPointTopRight = BaseShape(i).OffsetSegment.Seg.GetStartPoint()
                                                    InsertNewSegLoc = eInsertLocation.BeforeElement
                                                Case 1
                                                    NewStartSegPointTopLeft = NextBaseSeg.OffsetSegment.Seg.GetStartPoint()
                                                    NewStartSegPointTopRight = BaseShape(i).OffsetSegment.Seg.GetEndPoint()
                                                    InsertNewSegLoc = eInsertLocation.AfterElement
                                            End Select
                                            ' Vertical filler at the arc endpoint's X, running
                                            ' from the neighbour's height to the arc endpoint.
                                            Dim CntrLeftSegmentVertical As New LineSegment(NewStartSegPointTopRight.X, NewStartSegPointTopLeft.Y, NewStartSegPointTopRight.X, NewStartSegPointTopRight.Y)
                                            If (CntrLeftSegmentVertical.Length > 0.0000125) Then
                                                Dim NewCompSegment As New CompSegmentWithOffset(BaseShape(i).SourceWindow, Nothing, 0.0F)
                                                NewCompSegment.ExcludeFromMatchingOffset = True
                                                UpdateCompSegmentProperties(NewCompSegment, CntrLeftSegmentVertical)
                                                NewCompSegment.InsertKey = alOriginalSegments(i).OffsetSegment
                                                NewCompSegment.InsertLocation = InsertNewSegLoc
                                                NewOverlapSegments.Add(NewCompSegment)
                                            End If

                                            Continue For
                                        Case WindowDrawing.QUADRANT_I
                                            Dim NewStartSegPointTopLeft, NewStartSegPointTopRight As PointF
                                            'Get the start point of the next segment
                                            Select Case j
                                                Case 0
                                                    NewStartSegPointTopLeft = PreviousBaseSeg.OffsetSegment.Seg.GetEndPoint()
                                                    NewStartSegPointTopRight = BaseShape(i).OffsetSegment.Seg.GetStartPoint()
                                                    InsertNewSegLoc = eInsertLocation.BeforeElement
                                                Case 1
                                                    NewStartSegPointTopLeft = NextBaseSeg.OffsetSegment.Seg.GetStartPoint()
                                                    NewStartSegPointTopRight = BaseShape(i).OffsetSegment.Seg.GetEndPoint()
                                                    InsertNewSegLoc = eInsertLocation.AfterElement
                                            End Select
                                            ' Horizontal filler at the arc endpoint's height,
                                            ' running from the arc endpoint to the neighbour's
                                            ' X.
                                            Dim CntrRightSegmentHorizontal As New LineSegment(NewStartSegPointTopRight.X, NewStartSegPointTopRight.Y, NewStartSegPointTopLeft.X, NewStartSegPointTopRight.Y)
                                            If (CntrRightSegmentHorizontal.Length > 0.0000125) Then
                                                Dim NewCompSegment As New CompSegmentWithOffset(BaseShape(i).SourceWindow, Nothing, 0.0F)
                                                NewCompSegment.ExcludeFromMatchingOffset = True
                                                UpdateCompSegmentProperties(NewCompSegment, CntrRightSegmentHorizontal)
                                                NewCompSegment.InsertKey = alOriginalSegments(i).OffsetSegment
                                                NewCompSegment.InsertLocation = InsertNewSegLoc
                                                NewOverlapSegments.Add(NewCompSegment)
                                            End If

                                        Case WindowDrawing.QUADRANT_IV
                                            Continue For
                                    End Select
                            End Select

                        Next

                    End If

            End Select
        Next
        ' alFinalSegments is the same list instance as alOffsetSegments, so InsertNewSegments
        ' below adds the filler segments to the caller's list as well as to the returned one.
        alFinalSegments = alOffsetSegments
        'Add new overlapped segments to the actual segments if we have them
        If Not NewOverlapSegments Is Nothing AndAlso NewOverlapSegments.Count > 0 Then

            'Do not combine them, because the array for banding will be used
            'in the non-offseted window section of this drawing and they need
            'to be added one by one

            'Add the new overlapping segments with their insert key
            InsertNewSegments(alFinalSegments, NewOverlapSegments)

            'Calc new segment lengths (renumbering)
            alFinalSegments = CalcCompLengths(alFinalSegments)
        End If


        Return alFinalSegments

    End Function

    Private Sub InsertNewSegments(ByRef alSegments As List(Of CompSegmentWithOffset), ByVal NewSegments As List(Of CompSegmentWithOffset))

        For Each NewSegment As CompSegmentWithOffset In NewSegments
            InsertNewSegment(alSegments, NewSegment)
        Next

    End Sub

    Private Sub InsertNewSegment(ByRef alSegments As List(Of CompSegmentWithOffset), ByVal NewSegment As CompSegmentWithOffset)
        'Add NewSegment to the array based on Insertion characteristics

        Dim ExistingCompSegment As CompSegmentWithOffset = Nothing

        ExistingCompSegment = FindMatchingCompSegment(alSegments, NewSegment.InsertKey)

        'Do we have a match?
        If Not ExistingCompSegment Is Nothing Then

            'Loop through all the segments to find the key
            For i As Integer = 0 To alSegments.Count - 1
                ' A segment matches either directly or through its OriginalSegments, so a
                ' filler still lands beside a segment whose reference copy equals the key. If
                ' no segment matches, NewSegment is not inserted.
                If ExistingCompSegment Is alSegments(i) OrElse alSegments(i).OriginalSegments.Contains(ExistingCompSegment) Then
                    'Do we need to add new segment after this segment
                    Select Case NewSegment.InsertLocation

                        Case eInsertLocation.AfterElement
                            ' Exit For ends the loop right after the insert, so the shifted
                            ' indexes are never visited.
                            alSegments.Insert(i + 1, NewSegment)
                            Exit For
                        Case eInsertLocation.BeforeElement
                            alSegments.Insert(i, NewSegment)
                            Exit For

                    End Select
                End If
            Next
        End If
    End Sub

    Private Function GetRadiusPointQuadrants(ByVal radSeg As List(Of CompSegmentWithOffset)) As List(Of Integer)

        Dim alQuadrant As New List(Of Integer)

        ' Each segment adds two entries, start then end, so the result holds twice as many
        ' quadrants as there are segments.
        For Each OffsetSegment As CompSegmentWithOffset In radSeg
            alQuadrant.AddRange(GetRadiusPointQuadrants(OffsetSegment.OffsetSegment))

        Next

        Return alQuadrant

    End Function

    Private Function GetRadiusPointQuadrants(ByVal radSeg As CompSegment) As List(Of Integer)


        Dim alQuadrant As New List(Of Integer)

        alQuadrant.Add(GetQuadrantForPoint(radSeg.StartPoint, radSeg.RadSeg))
        alQuadrant.Add(GetQuadrantForPoint(radSeg.EndPoint, radSeg.RadSeg))

        Return alQuadrant

    End Function

    Private Function GetQuadrantForPoint(ByVal oPoint As Point, ByVal radSeg As RadiusSegment) As Integer
        Dim x As Single = 0.0F
        Dim y As Single = 0.0F
        Dim iQuadrant As Integer = -1
        ' x and y are centre minus point, so a point to the right of the centre gives a
        ' negative x. With the centre at (10,10): (15,12) gives x=-5, y=-2, which is
        ' QUADRANT_I; (5,12) gives QUADRANT_II; (5,8) gives QUADRANT_III; (15,8) gives
        ' QUADRANT_IV.
        x = radSeg.CenterX - oPoint.X
        y = radSeg.CenterY - oPoint.Y

        ' A point level with the centre on one axis has no sign on that axis, so the arc's
        ' middle point decides the side. Negating it keeps the centre-minus-point convention,
        ' since a point at centre + (dx, dy) gives x = -dx. -1 is returned only when this
        ' fallback is also exactly zero.
        If Math.Abs(x) < 0.0001 Then

            Dim ptMiddleRadianPoint As Point = CalculateMiddleRadianPoint(radSeg)
            x = -ptMiddleRadianPoint.X

        End If

        If Math.Abs(y) < 0.0001 Then

            Dim ptMiddleRadianPoint As Point = CalculateMiddleRadianPoint(radSeg)
            y = -ptMiddleRadianPoint.Y

        End If

        If x < 0 Then
            If y < 0 Then
                iQuadrant = WindowDrawing.QUADRANT_I

            Else
                iQuadrant = WindowDrawing.QUADRANT_IV
            End If
        ElseIf (x > 0) Then
            If y < 0 Then
                iQuadrant = WindowDrawing.QUADRANT_II
            Else
                iQuadrant = WindowDrawing.QUADRANT_III
            End If

        End If
        Return iQuadrant

    End Function

    ''' <summary>
    ''' The function calculates the middle radian point if the radius is 180 or less
    ''' </summary>
    ''' <param name="radSeg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalculateMiddleRadianPoint(ByVal radSeg As RadiusSegment) As Point

        Dim MiddleAngle As Single = 0.0F

        ' With StartAngle 0 and EndAngle π this gives MiddleAngle π/2 and a result of (0,
        ' Radius). Math.Sin and Math.Cos work in radians.
        MiddleAngle = (radSeg.EndAngle + radSeg.StartAngle - radSeg.StartAngle) / 2 + radSeg.StartAngle
        Dim YChange As Single = 0.0F
        Dim XChange As Single = 0.0F

        YChange = Math.Sin(MiddleAngle) * radSeg.Radius 'vertical distance from starting point
        XChange = Math.Cos(MiddleAngle) * radSeg.Radius 'horizontal distance from starting point

        ' The result is an offset from the arc centre, not an absolute point, and Point rounds
        ' both components to whole units.
        Return New Point(XChange, YChange)

    End Function


    Private Function AddHorns(ByVal alCompSegmentsWithOffset As List(Of CompSegmentWithOffset), ByVal alWindows As WindowList, ByVal SourceCommon As AVSACommon) As List(Of CompSegmentWithOffset)
        Dim alCompSegmentsWithOffsetWithHorns As New List(Of CompSegmentWithOffset)

        ' The result starts with every input segment and horn lines go only into this copy, so
        ' indexes into alCompSegmentsWithOffset stay valid throughout the loop.
        alCompSegmentsWithOffsetWithHorns.AddRange(alCompSegmentsWithOffset)
        If alCompSegmentsWithOffsetWithHorns.Count > 0 Then
            Dim SeparateSegment As CompSegmentWithOffset = Nothing


            'Looping thru to add horns if there is any
            For i As Integer = 0 To alCompSegmentsWithOffset.Count - 1
                SeparateSegment = alCompSegmentsWithOffset(i)
                If IsHorizontalLine(SeparateSegment.OffsetSegment) Then
                    GetHornOffset(alWindows, SourceCommon, SeparateSegment, alCompSegmentsWithOffset)
                    ' Horn lines are drawn only when GetHornOffset leaves a non-zero left or
                    ' right horn offset on the segment.
                    If SeparateSegment.LeftHornOffset <> 0 OrElse SeparateSegment.RightHornOffset <> 0 Then
                        'Adding horn lines if there is any
                        DrawHorn(i, alCompSegmentsWithOffset, alCompSegmentsWithOffsetWithHorns)
                    End If

                End If
            Next
        End If
        Return alCompSegmentsWithOffsetWithHorns
    End Function


#End Region
End Class
