' Draws the surround band of the GP25 grille pattern, a ring between two outlines derived from a
' segment list. Both outlines come from CalcCompLengths: one uses the negated surround offsets,
' the other uses width minus offset, so on each side the two passes differ by exactly the surround
' width. GetCompSegments first tags every segment with an Orientation (left side, head, right side
' or sill) taken from the window shape, so each side gets its own offset. The Sub form adds one
' filled DrawRegion per edge to a layer and writes the offset outline back into the glass's
' daylight-opening values. The Function forms return the band as precedence GrilleBars and can
' also hand back one outline through ISSurround. GetAngle, GetOAValues and AreSinglesEqual are
' geometry helpers used by that work.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ZALDETIA.Controls.RenderControl

Partial Public Class GP25
    Inherits clsGrillePattern
#Region "Variables and properties"

#End Region

#Region "Public Functions"

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Adds one filled region per edge of the surround to oLayer. Each region is bounded by the
    ''' matching edges of the offset outline (DrawCompSegs) and the width outline (OffsetCS). When
    ''' oGlass is given, its daylight-opening bounds and DOSegments are also filled from the offset
    ''' outline. oSegs is ByRef and can be replaced by the offset outline, so the caller's array may
    ''' change after the call.
    ''' </summary>
    Private Sub DrawSurround(ByRef oSegs() As CompSegment, ByRef oLayer As Primes.LayerContainer, ByRef oFill As Primes.PrimeFill, ByVal SurroundSillOffsetfromDLO As Single, ByVal SurroundSideOffsetfromDLO As Single, ByVal SurroundHeadOffsetfromDLO As Single, ByVal SurroundSillWidth As Single, ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, Optional ByVal oGlass As Glass = Nothing)

        Dim TempCS As CompSegment()
        Dim Index As Integer
        Dim skinPrime As ZALDETIA.Controls.RenderControl.Primes.DrawRegion
        Dim DrawCompSegs() As CompSegment
        Dim OffsetCS() As CompSegment
        Dim EndAngle As Double
        Dim SweepAngle As Double
        Dim StartAngle As Double

        ' Offsets are negated for this first pass. For example, a head offset of 0.5 becomes HeadO
        ' = -0.5, and both side fields get the same side value.
        Dim CS As New CompSettings
        CS.HeadO = -SurroundHeadOffsetfromDLO
        CS.LeftSideO = -SurroundSideOffsetfromDLO
        CS.RightSideO = -SurroundSideOffsetfromDLO
        CS.SillO = -SurroundSillOffsetfromDLO

        ' TempCS can hold a different number of entries than oSegs. The branch further down uses
        ' that count to choose which outline the second pass starts from.
        TempCS = CalcCompLengths(oSegs, CS)

        ' Builds DrawCompSegs field by field from TempCS, giving every entry its own StartPoint
        ' and EndPoint. RadSeg and LineSeg are assigned from TempCS rather than constructed again.
        For Index = 0 To UBound(TempCS)
            ReDim Preserve DrawCompSegs(Index)
            DrawCompSegs(Index).EndPoint = New Point
            DrawCompSegs(Index).StartPoint = New Point

            DrawCompSegs(Index).JoineryEndAngle = TempCS(Index).JoineryEndAngle
            DrawCompSegs(Index).EndPoint.X = TempCS(Index).EndPoint.X
            DrawCompSegs(Index).EndPoint.Y = TempCS(Index).EndPoint.Y
            DrawCompSegs(Index).ISRadius = TempCS(Index).ISRadius
            DrawCompSegs(Index).Orientation = TempCS(Index).Orientation
            DrawCompSegs(Index).OSRadius = TempCS(Index).OSRadius
            DrawCompSegs(Index).JoineryStartAngle = TempCS(Index).JoineryStartAngle
            DrawCompSegs(Index).StartPoint.X = TempCS(Index).StartPoint.X
            DrawCompSegs(Index).StartPoint.Y = TempCS(Index).StartPoint.Y
            DrawCompSegs(Index).RadiusEndAngle = TempCS(Index).RadiusEndAngle
            DrawCompSegs(Index).RadiusStartAngle = TempCS(Index).RadiusStartAngle
            DrawCompSegs(Index).RadiusSweepAngle = TempCS(Index).RadiusSweepAngle
            DrawCompSegs(Index).LineSeg = TempCS(Index).LineSeg
            DrawCompSegs(Index).RadSeg = TempCS(Index).RadSeg

        Next

        ' The overall bounds (OAStartX/Y, OAWidth/Height) are taken only from element 0 of TempCS.
        ' They are kept only on element 0 of DrawCompSegs, which is where the glass update below
        ' reads them.
        DrawCompSegs(0).OAWidth = TempCS(0).OAWidth
        DrawCompSegs(0).OAHeight = TempCS(0).OAHeight
        DrawCompSegs(0).OAStartX = TempCS(0).OAStartX
        DrawCompSegs(0).OAStartY = TempCS(0).OAStartY

        ' Both branches set the same width-minus-offset values. With offset 0.5 and width 1, for
        ' example, each field becomes 0.5, exactly one width away from the first pass. They differ
        ' only in the Else branch, which swaps oSegs for the first-pass result when the segment
        ' count changed.
        If UBound(oSegs) = UBound(TempCS) Then
            CS.HeadO = SurroundHeadWidth - SurroundHeadOffsetfromDLO
            CS.LeftSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CS.RightSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CS.SillO = SurroundSillWidth - SurroundSillOffsetfromDLO

        Else
            CS.HeadO = SurroundHeadWidth - SurroundHeadOffsetfromDLO
            CS.LeftSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CS.RightSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CS.SillO = SurroundSillWidth - SurroundSillOffsetfromDLO
            ' oSegs is ByRef, so from here on the caller also holds the first-pass outline. The
            ' second CalcCompLengths call then works from TempCS rather than from the original
            ' segments.
            oSegs = TempCS

        End If

        OffsetCS = CalcCompLengths(oSegs, CS)

        ' The glass daylight-opening box is taken from the first-pass bounds, so the glass always
        ' describes the offset outline rather than the width outline.
        If Not oGlass Is Nothing Then
            oGlass.DOStartX = DrawCompSegs(0).OAStartX
            oGlass.DOStartY = DrawCompSegs(0).OAStartY
            oGlass.DOWidth = DrawCompSegs(0).OAWidth
            oGlass.DOHeight = DrawCompSegs(0).OAHeight
        End If

        ' There is one region per first-pass segment. Index is used in both arrays, so the edges
        ' of the two outlines are paired purely by position.
        For Index = 0 To UBound(DrawCompSegs)
            ' Regions are built only while OffsetCS has at least as many entries as DrawCompSegs.
            ' Without this check, indexing OffsetCS by a DrawCompSegs index could run past its
            ' end.
            If (Not DrawCompSegs Is Nothing) And (Not OffsetCS Is Nothing) AndAlso ((OffsetCS.Length > UBound(DrawCompSegs)) And (UBound(DrawCompSegs) < DrawCompSegs.Length)) Then
                skinPrime = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion(oFill)
                ' OSRadius greater than zero marks an arc edge. Before drawing, each RadSeg.Radius
                ' is set to its OSRadius so that the arc data and the radius agree.
                If DrawCompSegs(Index).OSRadius > 0 Then
                    OffsetCS(Index).RadSeg.Radius = OffsetCS(Index).OSRadius
                    DrawCompSegs(Index).RadSeg.Radius = DrawCompSegs(Index).OSRadius

                    EndAngle = OffsetCS(Index).RadiusEndAngle
                    StartAngle = OffsetCS(Index).RadiusStartAngle
                    SweepAngle = OffsetCS(Index).RadiusSweepAngle
                    ' The closed outline is traced as follows: the width-outline arc forward from
                    ' its start angle, a line across to the offset outline's end point, the
                    ' offset-outline arc backward, and a line back to the starting point.
                    skinPrime.AddArc(OffsetCS(Index).RadSeg.CenterX, OffsetCS(Index).RadSeg.CenterY, OffsetCS(Index).OSRadius, StartAngle, SweepAngle)

                    skinPrime.AddLine(OffsetCS(Index).EndPoint.X, OffsetCS(Index).EndPoint.Y, DrawCompSegs(Index).EndPoint.X, DrawCompSegs(Index).EndPoint.Y)

                    EndAngle = DrawCompSegs(Index).RadiusEndAngle
                    StartAngle = DrawCompSegs(Index).RadiusStartAngle
                    SweepAngle = DrawCompSegs(Index).RadiusSweepAngle
                    ' Starting at the end angle with a negated sweep runs this arc in reverse, so
                    ' the four pieces join head to tail into one closed loop.
                    skinPrime.AddArc(DrawCompSegs(Index).RadSeg.CenterX, DrawCompSegs(Index).RadSeg.CenterY, DrawCompSegs(Index).OSRadius, EndAngle, -SweepAngle)

                    skinPrime.AddLine(DrawCompSegs(Index).StartPoint.X, DrawCompSegs(Index).StartPoint.Y, OffsetCS(Index).StartPoint.X, OffsetCS(Index).StartPoint.Y)

                    If Not oGlass Is Nothing Then
                        ' StartAngle and SweepAngle still hold the DrawCompSegs values assigned
                        ' just above. The glass therefore receives the offset-outline arc.
                        oGlass.DOSegments.AddRadiusSegment(DrawCompSegs(Index).RadSeg.Radius, DrawCompSegs(Index).RadSeg.CenterX, DrawCompSegs(Index).RadSeg.CenterY, StartAngle, SweepAngle)
                    End If
                Else
                    ' A straight edge becomes a quadrilateral. It runs along the width-outline
                    ' edge, crosses to the offset-outline end, runs back along the offset-outline
                    ' edge, and closes at the width-outline start.
                    If Not OffsetCS Is Nothing Then
                        skinPrime.AddLine(OffsetCS(Index).StartPoint.X, OffsetCS(Index).StartPoint.Y, OffsetCS(Index).EndPoint.X, OffsetCS(Index).EndPoint.Y)
                        skinPrime.AddLine(OffsetCS(Index).EndPoint.X, OffsetCS(Index).EndPoint.Y, DrawCompSegs(Index).EndPoint.X, DrawCompSegs(Index).EndPoint.Y)
                        skinPrime.AddLine(DrawCompSegs(Index).EndPoint.X, DrawCompSegs(Index).EndPoint.Y, DrawCompSegs(Index).StartPoint.X, DrawCompSegs(Index).StartPoint.Y)
                        skinPrime.AddLine(DrawCompSegs(Index).StartPoint.X, DrawCompSegs(Index).StartPoint.Y, OffsetCS(Index).StartPoint.X, OffsetCS(Index).StartPoint.Y)
                    End If

                    ' Only the offset-outline edge is recorded in the glass, matching the
                    ' daylight-opening box set above.
                    If Not oGlass Is Nothing Then
                        oGlass.DOSegments.AddLineSegment(DrawCompSegs(Index).StartPoint.X, DrawCompSegs(Index).StartPoint.Y, DrawCompSegs(Index).EndPoint.X, DrawCompSegs(Index).EndPoint.Y)
                    End If
                End If

                ' Each edge becomes its own DrawRegion sharing the same oFill, rather than the
                ' whole band being one region.
                oLayer.AddPrime(skinPrime)

            End If
        Next Index

    End Sub


    ''' <summary>
    ''' Picks which outline of the glass the surround is measured from and passes everything else
    ''' through unchanged. Daylight_Opening uses DOSegments; any other start point uses
    ''' GlassSegments. ISSurround is ByRef all the way down, so the caller receives the outline
    ''' built by the overload below.
    ''' </summary>
    Private Function DrawSurround(ByVal oGlass As Glass, ByVal SurroundSillOffset As Single, ByVal SurroundSideOffset As Single, ByVal SurroundHeadOffset As Single, ByVal SurroundSillWidth As Single, ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, Optional ByRef ISSurround As SegmentList = Nothing, Optional ByVal StartPoint As DivisionStartPointEnum = DivisionStartPointEnum.Daylight_Opening) As GrilleBarList

        If StartPoint = DivisionStartPointEnum.Daylight_Opening Then
            Return (DrawSurround(oGlass.DOSegments, oGlass.GlassShape, SurroundSillOffset, SurroundSideOffset, SurroundHeadOffset, SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, ISSurround))
        Else
            Return (DrawSurround(oGlass.GlassSegments, oGlass.GlassShape, SurroundSillOffset, SurroundSideOffset, SurroundHeadOffset, SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, ISSurround))
        End If
    End Function

    ''' <summary>
    ''' Returns the surround as a list of precedence GrilleBars, one per offset-outline segment that
    ''' finds a partner on the width outline. Partners are found by geometry rather than by
    ''' position, so the two outlines need not line up index by index. When ISSurround is passed in
    ''' as any non-Nothing list, it is replaced with a new list holding one of the two outlines.
    ''' </summary>
    Private Function DrawSurround(ByVal oSegList As SegmentList, ByVal Shape As WindowTypes, ByVal SurroundSillOffset As Single, ByVal SurroundSideOffset As Single, ByVal SurroundHeadOffset As Single, ByVal SurroundSillWidth As Single, ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, Optional ByRef ISSurround As SegmentList = Nothing) As GrilleBarList

        Dim MidSeg As Integer
        Dim oCSList As New GrilleBarList
        Dim DrawCompSegsOTemp() As CompSegment
        Dim OffsetCompSegmentsTemp() As CompSegment
        Dim Index As Integer
        Dim Angle As Double
        Dim Angle2 As Double
        Dim DrawCompSegs As CompSegment()
        Dim OffsetCS As CompSettings
        Dim OffsetCompSegments() As CompSegment
        Dim EndAngle As Double
        Dim SweepAngle As Double
        Dim StartAngle As Double
        Dim midIndex As Integer
        Dim oGB As GrilleBar
        Dim oISSurround As SegmentList
        Dim EvalSegments() As CompSegment


        ReDim DrawCompSegs(oSegList.Count - 1)

        ' Segments are tagged for an inside-facing view. This choice decides the Orientation of
        ' three-segment shapes in GetCompSegments, and therefore which offset applies to each
        ' edge.
        DrawCompSegs = GetCompSegments(oSegList, Shape, FacingTypes.INSIDE_FACING)

        ' When no comp segments come back, nothing else runs and the empty oCSList is returned.
        If Not DrawCompSegs Is Nothing Then

            ' This is the first pass, with negated offsets, and it produces the offset outline.
            ' This overload sets a single SideO for both sides.
            OffsetCS.HeadO = -SurroundHeadOffset
            OffsetCS.SideO = -SurroundSideOffset
            OffsetCS.SillO = -SurroundSillOffset

            ' The copy loop below runs only when CalcCompLengths returned an array. Otherwise
            ' OffsetCompSegmentsTemp stays Nothing and no bars are produced.
            DrawCompSegsOTemp = CalcCompLengths(DrawCompSegs, OffsetCS)

            If Not IsNothing(DrawCompSegsOTemp) Then
                For Index = 0 To UBound(DrawCompSegsOTemp)

                    ' Builds OffsetCompSegmentsTemp from the first-pass result, one field at a
                    ' time, with a fresh StartPoint and EndPoint for every entry.
                    ReDim Preserve OffsetCompSegmentsTemp(Index)

                    OffsetCompSegmentsTemp(Index).EndPoint = New Point
                    OffsetCompSegmentsTemp(Index).StartPoint = New Point

                    OffsetCompSegmentsTemp(Index).JoineryEndAngle = DrawCompSegsOTemp(Index).JoineryEndAngle
                    OffsetCompSegmentsTemp(Index).EndPoint.X = DrawCompSegsOTemp(Index).EndPoint.X
                    OffsetCompSegmentsTemp(Index).EndPoint.Y = DrawCompSegsOTemp(Index).EndPoint.Y
                    OffsetCompSegmentsTemp(Index).ISRadius = DrawCompSegsOTemp(Index).ISRadius
                    OffsetCompSegmentsTemp(Index).Orientation = DrawCompSegsOTemp(Index).Orientation
                    OffsetCompSegmentsTemp(Index).OSRadius = DrawCompSegsOTemp(Index).OSRadius
                    OffsetCompSegmentsTemp(Index).JoineryStartAngle = DrawCompSegsOTemp(Index).JoineryStartAngle
                    OffsetCompSegmentsTemp(Index).StartPoint.X = DrawCompSegsOTemp(Index).StartPoint.X
                    OffsetCompSegmentsTemp(Index).StartPoint.Y = DrawCompSegsOTemp(Index).StartPoint.Y
                    OffsetCompSegmentsTemp(Index).RadiusEndAngle = DrawCompSegsOTemp(Index).RadiusEndAngle
                    OffsetCompSegmentsTemp(Index).RadiusStartAngle = DrawCompSegsOTemp(Index).RadiusStartAngle
                    OffsetCompSegmentsTemp(Index).RadiusSweepAngle = DrawCompSegsOTemp(Index).RadiusSweepAngle
                    OffsetCompSegmentsTemp(Index).LineSeg = DrawCompSegsOTemp(Index).LineSeg
                    OffsetCompSegmentsTemp(Index).RadSeg = DrawCompSegsOTemp(Index).RadSeg

                Next
            End If

            ' Starting from a fresh CompSettings means that only the three fields set below are in
            ' effect for the width pass.
            OffsetCS = New CompSettings
            OffsetCS.HeadO = SurroundHeadWidth - SurroundHeadOffset
            OffsetCS.SideO = SurroundSideWidth - SurroundSideOffset
            OffsetCS.SillO = SurroundSillWidth - SurroundSillOffset

            ' The width pass starts again from DrawCompSegs, not from the offset outline. Each
            ' side therefore moves by width minus offset measured from the original segments.
            OffsetCompSegments = CalcCompLengths(DrawCompSegs, OffsetCS)

            ' Every offset-outline segment is paired with at most one width-outline segment. The
            ' first candidate that passes the tolerance test wins.
            If Not IsNothing(OffsetCompSegmentsTemp) Then
                For Index = 0 To UBound(OffsetCompSegmentsTemp)
                    oGB = New GrilleBar
                    ' A midIndex of -1 means no partner was found. The range check further down
                    ' then skips this segment, so it adds no bar.
                    midIndex = -1
                    ' Arcs are paired with arcs whose centres agree within 1/64 in both X and Y.
                    ' For example, centres at (10, 20) and (10.01, 20) match, but (10, 20.02) does
                    ' not.
                    If OffsetCompSegmentsTemp(Index).OSRadius > 0 Then
                        For MidSeg = 0 To UBound(OffsetCompSegments)
                            If (OffsetCompSegments(MidSeg).OSRadius > 0) Then
                                If Abs(OffsetCompSegmentsTemp(Index).RadSeg.CenterX - OffsetCompSegments(MidSeg).RadSeg.CenterX) <= CDbl(1 / 64) Then
                                    If Abs(OffsetCompSegmentsTemp(Index).RadSeg.CenterY - OffsetCompSegments(MidSeg).RadSeg.CenterY) <= CDbl(1 / 64) Then
                                        midIndex = MidSeg
                                        Exit For

                                    End If
                                End If

                            End If
                        Next
                    Else
                        ' Lines are paired with lines whose direction from GetAngle differs by at
                        ' most 5/32 radian, which is about 9 degrees. Direction includes the sense
                        ' of travel: an edge from (0,0) to (1,0) gives 0, while one from (1,0) to
                        ' (0,0) gives π, so the edges must run the same way to match.
                        If Not OffsetCompSegmentsTemp(Index).LineSeg Is Nothing Then
                            Angle = GetAngle(OffsetCompSegmentsTemp(Index).LineSeg)

                            For MidSeg = 0 To UBound(OffsetCompSegments)
                                If Not (OffsetCompSegments(MidSeg).OSRadius > 0) Then
                                    If Not OffsetCompSegments(MidSeg).LineSeg Is Nothing Then
                                        Angle2 = GetAngle(OffsetCompSegments(MidSeg).LineSeg)

                                        If Abs(Angle - Angle2) <= CDbl(5 / 32) Then
                                            midIndex = MidSeg
                                            Exit For

                                        End If
                                    End If
                                End If
                            Next
                        End If


                    End If

                    ' At this point a partner exists. The arc branch needs RadSeg on both sides,
                    ' and the line branch needs LineSeg on both sides. Any other mix leaves the
                    ' bar with no segments.
                    If (midIndex >= 0) And (midIndex <= UBound(OffsetCompSegments)) Then
                        If ((Not OffsetCompSegmentsTemp(Index).RadSeg Is Nothing) And (Not OffsetCompSegments(midIndex).RadSeg Is Nothing)) Then
                            ' When the two radii are equal to within 0.0001, the band has no
                            ' width, and no segments are added for this arc.
                            If Not (Abs(OffsetCompSegments(midIndex).OSRadius - OffsetCompSegmentsTemp(Index).OSRadius) < 0.0001) Then

                                ' Each RadSeg.Radius is brought in line with its OSRadius before
                                ' the radius is read into the bar and into the segments below.
                                OffsetCompSegments(midIndex).RadSeg.Radius = OffsetCompSegments(midIndex).OSRadius
                                OffsetCompSegmentsTemp(Index).RadSeg.Radius = OffsetCompSegmentsTemp(Index).OSRadius

                                EndAngle = OffsetCompSegments(midIndex).RadiusEndAngle
                                StartAngle = OffsetCompSegments(midIndex).RadiusStartAngle
                                SweepAngle = OffsetCompSegments(midIndex).RadiusSweepAngle

                                oGB.CenterX = OffsetCompSegments(midIndex).RadSeg.CenterX
                                oGB.CenterY = OffsetCompSegments(midIndex).RadSeg.CenterY
                                ' The bar's StartRad takes the width arc's end angle and its
                                ' EndRad takes the start angle. The draw endpoints come from the
                                ' offset-outline segment.
                                oGB.EndRad = StartAngle
                                oGB.Radius = OffsetCompSegments(midIndex).RadSeg.Radius
                                oGB.StartRad = EndAngle
                                oGB.DrawEndX = OffsetCompSegmentsTemp(Index).EndPoint.X
                                oGB.DrawEndY = OffsetCompSegmentsTemp(Index).EndPoint.Y
                                oGB.DrawStartX = OffsetCompSegmentsTemp(Index).StartPoint.X
                                oGB.DrawStartY = OffsetCompSegmentsTemp(Index).StartPoint.Y

                                ' This test detects a full circle: the start angle is within one
                                ' degree of zero and the sweep is within one degree of 2π. Such a
                                ' bar is built as two separate circles (outer OSRadius and
                                ' offset-outline ISRadius). Each circle spans 0 to 2π − π/1800,
                                ' one tenth of a degree short of a full turn.
                                If (Abs(StartAngle) < PI / 180) AndAlso (Abs(SweepAngle - (2 * PI)) < PI / 180) Then
                                    oGB.GrilleBarSegments.Add(New RadiusSegment(OffsetCompSegments(midIndex).OSRadius, OffsetCompSegments(midIndex).RadSeg.CenterX, OffsetCompSegments(midIndex).RadSeg.CenterY, 0, 2 * PI - PI / 1800))
                                    oGB.GrilleBarSegments.Add(New RadiusSegment(OffsetCompSegmentsTemp(Index).ISRadius, OffsetCompSegmentsTemp(Index).RadSeg.CenterX, OffsetCompSegmentsTemp(Index).RadSeg.CenterY, 0, 2 * PI - PI / 1800))

                                End If

                                ' An empty segment list here means the arc was not a full circle.
                                ' In that case the band is built as a single closed outline
                                ' instead.
                                If oGB.GrilleBarSegments.Count = 0 Then
                                    oGB.GrilleBarSegments.Add(New RadiusSegment(OffsetCompSegments(midIndex).OSRadius, OffsetCompSegments(midIndex).RadSeg.CenterX, OffsetCompSegments(midIndex).RadSeg.CenterY, StartAngle, SweepAngle))

                                    oGB.GrilleBarSegments.Add(New LineSegment(OffsetCompSegments(midIndex).EndPoint.X, OffsetCompSegments(midIndex).EndPoint.Y, OffsetCompSegmentsTemp(Index).EndPoint.X, OffsetCompSegmentsTemp(Index).EndPoint.Y))

                                    EndAngle = OffsetCompSegmentsTemp(Index).RadiusEndAngle
                                    StartAngle = OffsetCompSegmentsTemp(Index).RadiusStartAngle
                                    SweepAngle = OffsetCompSegmentsTemp(Index).RadiusSweepAngle

                                    ' The offset-outline arc is run backward, from its end angle
                                    ' with a negated sweep, so it joins the connecting lines head
                                    ' to tail.
                                    oGB.GrilleBarSegments.Add(New RadiusSegment(OffsetCompSegmentsTemp(Index).ISRadius, OffsetCompSegmentsTemp(Index).RadSeg.CenterX, OffsetCompSegmentsTemp(Index).RadSeg.CenterY, EndAngle, -SweepAngle))

                                    oGB.GrilleBarSegments.Add(New LineSegment(OffsetCompSegmentsTemp(Index).StartPoint.X, OffsetCompSegmentsTemp(Index).StartPoint.Y, OffsetCompSegments(midIndex).StartPoint.X, OffsetCompSegments(midIndex).StartPoint.Y))

                                End If
                            End If
                        ElseIf (Not OffsetCompSegmentsTemp(Index).LineSeg Is Nothing) And (Not OffsetCompSegments(midIndex).LineSeg Is Nothing) Then
                            ' A straight bar's draw line is the offset-outline edge. Its four
                            ' segments walk width start → width end → offset end → offset start →
                            ' width start.
                            oGB.DrawStartX = OffsetCompSegmentsTemp(Index).LineSeg.StartX
                            oGB.DrawStartY = OffsetCompSegmentsTemp(Index).LineSeg.StartY
                            oGB.DrawEndX = OffsetCompSegmentsTemp(Index).LineSeg.EndX
                            oGB.DrawEndY = OffsetCompSegmentsTemp(Index).LineSeg.EndY

                            oGB.GrilleBarSegments.Add(New LineSegment(OffsetCompSegments(midIndex).StartPoint.X, OffsetCompSegments(midIndex).StartPoint.Y, OffsetCompSegments(midIndex).EndPoint.X, OffsetCompSegments(midIndex).EndPoint.Y))
                            oGB.GrilleBarSegments.Add(New LineSegment(OffsetCompSegments(midIndex).EndPoint.X, OffsetCompSegments(midIndex).EndPoint.Y, OffsetCompSegmentsTemp(Index).EndPoint.X, OffsetCompSegmentsTemp(Index).EndPoint.Y))
                            oGB.GrilleBarSegments.Add(New LineSegment(OffsetCompSegmentsTemp(Index).EndPoint.X, OffsetCompSegmentsTemp(Index).EndPoint.Y, OffsetCompSegmentsTemp(Index).StartPoint.X, OffsetCompSegmentsTemp(Index).StartPoint.Y))
                            oGB.GrilleBarSegments.Add(New LineSegment(OffsetCompSegmentsTemp(Index).StartPoint.X, OffsetCompSegmentsTemp(Index).StartPoint.Y, OffsetCompSegments(midIndex).StartPoint.X, OffsetCompSegments(midIndex).StartPoint.Y))
                        End If
                        ' The bar type is set whether or not any segments were added. The count
                        ' check below is what keeps empty bars out of the list.
                        oGB.GrilleBarType = GrilleBarTypes.Precedence_Bar

                        ' Bars left empty by equal radii, a full-circle test that found nothing,
                        ' or a mismatched segment kind are dropped here.
                        If oGB.GrilleBarSegments.Count > 0 Then
                            oCSList.Add(oGB)
                        End If

                    End If
                Next
            End If
            ' The outline is returned only when the caller supplied a list. The contents of that
            ' list are discarded and replaced.
            If Not ISSurround Is Nothing Then
                oISSurround = New SegmentList
                ' A negative side width selects the width outline. Otherwise the offset outline is
                ' returned.
                If SurroundSideWidth < 0 Then
                    EvalSegments = OffsetCompSegments
                Else
                    EvalSegments = OffsetCompSegmentsTemp
                End If

                If Not IsNothing(EvalSegments) Then
                    For Index = 0 To UBound(EvalSegments)
                        If EvalSegments(Index).OSRadius > 0 Then
                            ' The arc angles are always read from OffsetCompSegmentsTemp at the
                            ' same index, even when EvalSegments is the width outline. Only the
                            ' radius and centre come from EvalSegments.
                            EndAngle = OffsetCompSegmentsTemp(Index).RadiusEndAngle
                            StartAngle = OffsetCompSegmentsTemp(Index).RadiusStartAngle
                            SweepAngle = OffsetCompSegmentsTemp(Index).RadiusSweepAngle

                            ' The start argument is EndAngle − SweepAngle. For example, an end
                            ' angle of π/2 with a sweep of π/2 gives a start of 0.
                            Dim radSeg As New RadiusSegment(EvalSegments(Index).OSRadius, EvalSegments(Index).RadSeg.CenterX, EvalSegments(Index).RadSeg.CenterY, EndAngle - SweepAngle, SweepAngle)
                            ' A segment whose StartAngle lies within one degree of −2π and whose
                            ' EndAngle lies within one degree of 2π is reset to span 0 to 2π −
                            ' π/1800.
                            If (Abs(-radSeg.StartAngle - (2 * PI)) < PI / 180) AndAlso (Abs(radSeg.EndAngle - (2 * PI)) < PI / 180) Then
                                radSeg.StartAngle = 0
                                radSeg.EndAngle = 2 * PI - PI / 1800
                            End If
                            oISSurround.Add(radSeg)
                        Else
                            oISSurround.Add(New LineSegment(EvalSegments(Index).StartPoint.X, EvalSegments(Index).StartPoint.Y, EvalSegments(Index).EndPoint.X, EvalSegments(Index).EndPoint.Y))
                        End If
                    Next
                End If
                ' ISSurround is ByRef, so the caller now holds this new list in place of the one
                ' it passed.
                ISSurround = oISSurround
            End If
        End If

        Return oCSList

    End Function

    ''' <summary>
    ''' Wraps each ISegment of the list in a CompSegment, in list order, and sets Orientation from
    ''' the window shape and the segment count. Shapes and counts not listed leave Orientation at
    ''' its default value.
    ''' </summary>
    Private Function GetCompSegments(ByVal oSegList As SegmentList, ByVal SegShape As WindowTypes, ByVal ShapeFacing As FacingTypes) As CompSegment()

        Dim CompSegList() As CompSegment
        Dim Index As Integer
        Dim Seg As ISegment

        ' The array size is Count − 1, so a four-segment list gives indices 0 to 3. An empty list
        ' gives an empty array rather than Nothing.
        ReDim CompSegList(oSegList.Count - 1)
        Index = 0

        For Each Seg In oSegList
            CompSegList(Index).Seg = Seg
            Index = Index + 1
        Next

        ' The segment order is assumed to be fixed by shape. For example, a four-segment trapezoid
        ' gets LEFTSIDE, HEAD, RIGHTSIDE, SILL at indices 0 to 3.
        Select Case SegShape

            Case WindowTypes.EQUALEQUAL_TRAPEZOID, WindowTypes.EQUALSIDES_TRIANGLE, WindowTypes.INSIDEHEIGHT_RECTANGLE_90, WindowTypes.NONEQUAL_TRIANGLE, WindowTypes.OUTSIDEHEIGHT_RECTANGLE_90, WindowTypes.RECTANGULAR_RIGHT_TRIANGLE, WindowTypes.RECTANGULAR_TRIANGLE, WindowTypes.TRAPEZOIDABCD_TRAPEZOID
                Select Case UBound(CompSegList)
                    Case 3
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(3).Orientation = CSOrientation.SILL
                    Case 2
                        ' Facing matters only when a shape has three segments. An outside view
                        ' tags the sloped edge as HEAD followed by RIGHTSIDE, while an inside view
                        ' tags it as LEFTSIDE followed by HEAD.
                        If ShapeFacing = FacingTypes.OUTSIDE_FACING Then
                            CompSegList(0).Orientation = CSOrientation.HEAD
                            CompSegList(1).Orientation = CSOrientation.RIGHTSIDE
                            CompSegList(2).Orientation = CSOrientation.SILL
                        Else
                            CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                            CompSegList(1).Orientation = CSOrientation.HEAD
                            CompSegList(2).Orientation = CSOrientation.SILL
                        End If
                    Case 1
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.CD_FUNNEL
                Select Case UBound(CompSegList)
                    Case 4
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(4).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.CE_PENTAGON
                Select Case UBound(CompSegList)
                    Case 5
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.HEAD
                        CompSegList(4).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(5).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.ARCHED_TRAPEZOID
                Select Case UBound(CompSegList)
                    Case 3
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.CG_WELL
                Select Case UBound(CompSegList)
                    Case 5
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.HEAD
                        CompSegList(4).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(5).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.CIRCLE_180
                Select Case UBound(CompSegList)
                    Case 1
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.SILL
                End Select
            ' Shapes in this group take head offsets on every edge, whatever the count.
            Case WindowTypes.SEMICIRCLE_90, WindowTypes.LN_TRAPIZOID, WindowTypes.INVERTED_RECTANGULAR_TRIANGLE, WindowTypes.TRIANGULAR_SLIDE
                For Index = 0 To UBound(CompSegList)
                    CompSegList(Index).Orientation = CSOrientation.HEAD
                Next
            Case WindowTypes.DOUBLE_TRIANGULAR_180
                Select Case UBound(CompSegList)
                    Case 2
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.DTB_TRAPEZOID
                Select Case UBound(CompSegList)
                    Case 4
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(4).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.RECTANGULAR_270
                Select Case UBound(CompSegList)
                    Case 1
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.SILL
                    Case 3
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(3).Orientation = CSOrientation.SILL
                    ' A three-segment RECTANGULAR_270 matches this case but assigns nothing, so
                    ' every Orientation keeps its default value.
                    Case 2
                End Select
            Case WindowTypes.HEXAGON
                Select Case UBound(CompSegList)
                    Case 2
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.LANCET_ARCHED
                Select Case UBound(CompSegList)
                    Case 4
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(4).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.RECTANGULAR_TRIANGLE_180
                Select Case UBound(CompSegList)
                    Case 3
                        If ShapeFacing = FacingTypes.OUTSIDE_FACING Then
                            CompSegList(0).Orientation = CSOrientation.HEAD
                            CompSegList(1).Orientation = CSOrientation.HEAD
                            CompSegList(2).Orientation = CSOrientation.RIGHTSIDE
                        Else
                            CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                            CompSegList(1).Orientation = CSOrientation.HEAD
                            CompSegList(2).Orientation = CSOrientation.HEAD
                        End If
                        CompSegList(3).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.MULLED_RECTANGULAR
                Select Case UBound(CompSegList)
                    Case 4
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(4).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.LN_GOTHIC, WindowTypes.LP_GOTHIC
                Select Case UBound(CompSegList)
                    Case 2
                        If ShapeFacing = FacingTypes.OUTSIDE_FACING Then
                            CompSegList(0).Orientation = CSOrientation.HEAD
                            CompSegList(1).Orientation = CSOrientation.RIGHTSIDE
                        Else
                            CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                            CompSegList(1).Orientation = CSOrientation.HEAD
                        End If
                        CompSegList(2).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.RECTANGLE_TRIANGULAR_HEAD
                Select Case UBound(CompSegList)
                    Case 3
                        CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.RIGHTSIDE
                        CompSegList(3).Orientation = CSOrientation.SILL
                End Select
            Case WindowTypes.TRAPEZOID
                Select Case UBound(CompSegList)
                    Case 2
                        If ShapeFacing = FacingTypes.OUTSIDE_FACING Then
                            CompSegList(0).Orientation = CSOrientation.HEAD
                            CompSegList(1).Orientation = CSOrientation.RIGHTSIDE
                        Else
                            CompSegList(0).Orientation = CSOrientation.LEFTSIDE
                            CompSegList(1).Orientation = CSOrientation.HEAD
                        End If
                        CompSegList(2).Orientation = CSOrientation.SILL
                End Select
            ' With four segments, all edges of this shape are heads, so none of them takes a side
            ' or sill offset.
            Case WindowTypes.ARCHED_OCTAGON
                Select Case UBound(CompSegList)
                    Case 3
                        CompSegList(0).Orientation = CSOrientation.HEAD
                        CompSegList(1).Orientation = CSOrientation.HEAD
                        CompSegList(2).Orientation = CSOrientation.HEAD
                        CompSegList(3).Orientation = CSOrientation.HEAD
                End Select
        End Select

        ' Only Seg and Orientation are set here. Callers rely on CalcCompLengths to fill in the
        ' geometry.
        Return CompSegList

    End Function

    ''' <summary>
    ''' Returns the bounding box of a segment list as start X/Y plus width and height. It uses line
    ''' endpoints directly and, for arcs, the start and end points reported by GetArcWidthHeight.
    ''' </summary>
    Private Sub GetOAValues(ByVal SegList As SegmentList, ByRef sngStartX As Single, ByRef sngStartY As Single, ByRef sngWidth As Single, ByRef sngHeight As Single)
        Dim oSeg As ISegment
        Dim oLine As LineSegment
        Dim oRad As RadiusSegment
        Dim RS As RadiusBox
        Dim REndX As Single
        Dim REndY As Single
        Dim RStartX As Single
        Dim RStartY As Single
        Dim REndOAX As Single = 0
        Dim REndOAY As Single = 0

        ' All four trackers start at zero. A zero-valued tracker is treated as not yet set, which
        ' decides when the seed step below runs.
        sngStartX = 0
        sngStartY = 0

        For Each oSeg In SegList
            If oSeg.SegmentType = SegmentTypes.Line Then
                ' SegmentType decides which concrete type is expected. The assignment from
                ' ISegment relies on Option Strict Off.
                oLine = oSeg
                RStartX = oLine.StartX
                RStartY = oLine.StartY
                REndX = oLine.EndX
                REndY = oLine.EndY
            Else
                oRad = oSeg
                ' Only the endpoints that GetArcWidthHeight returns feed the box. The box is built
                ' from those endpoints rather than from every point on the arc.
                RS = GetArcWidthHeight(oRad.CenterX, oRad.CenterY, oRad.Radius, oRad.StartAngle, oRad.EndAngle)

                RStartX = RS.StartPoint.X
                RStartY = RS.StartPoint.Y
                REndX = RS.EndPoint.X
                REndY = RS.EndPoint.Y
            End If

            ' The seed runs on the first segment, and again on any later segment while all four
            ' trackers are still zero. For example, a first line from (1,2) to (5,2) seeds a start
            ' of (1,2) and a far corner of (5,2).
            If sngStartX = 0 And sngStartY = 0 And REndOAX = 0 And REndOAY = 0 Then
                sngStartX = RStartX
                sngStartY = RStartY
                REndOAX = REndX
                REndOAY = REndY
            End If

            ' Start X/Y track the minimum and REndOAX/Y track the maximum, each over both
            ' endpoints. Continuing the example, a second line from (5,2) to (5,8) lifts REndOAY
            ' to 8.
            If sngStartX > RStartX Then
                sngStartX = RStartX
            End If

            If sngStartX > REndX Then
                sngStartX = REndX
            End If

            If REndOAY < RStartY Then
                REndOAY = RStartY
            End If

            If REndOAY < REndY Then
                REndOAY = REndY
            End If

            If REndOAX < RStartX Then
                REndOAX = RStartX
            End If

            If REndOAX < REndX Then
                REndOAX = REndX
            End If

            If sngStartY > RStartY Then
                sngStartY = RStartY
            End If

            If sngStartY > REndY Then
                sngStartY = REndY
            End If
        Next

        ' In the example this gives a width of 5 − 1 = 4 and a height of 8 − 2 = 6.
        sngWidth = REndOAX - sngStartX
        sngHeight = REndOAY - sngStartY

    End Sub

    ''' <summary>
    ''' Gives the direction of a line from its start point to its end point, in radians.
    ''' </summary>
    Private Function GetAngle(ByVal oLine As LineSegment) As Double
        Return GetAngle(oLine.StartX, oLine.StartY, oLine.EndX, oLine.EndY)
    End Function

    Private Function GetAngle(ByVal oGB As GrilleBar) As Double
        Return GetAngle(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY)
    End Function

    ''' <summary>
    ''' Returns the direction from the start point to the end point in radians, in the range [0,
    ''' 2π). For example, (0,0)→(1,1) gives π/4 and (1,1)→(0,0) gives 5π/4.
    ''' </summary>
    Private Function GetAngle(ByVal TempStartX As Double, ByVal TempStartY As Double, ByVal TempEndX As Double, ByVal TempEndY As Double) As Double

        Dim Angle As Double
        ' X values equal to 8 decimal places count as vertical, which avoids dividing by zero
        ' below. Upward gives π/2, and downward or zero-length gives 3π/2. For example,
        ' (3,1)→(3,0) gives 3π/2.
        If (Math.Round(TempStartX, 8) = Math.Round(TempEndX, 8)) Then
            If TempStartY < TempEndY Then
                Angle = CDbl(1 / 2 * PI)
            Else
                Angle = CDbl(3 / 2 * PI)
            End If
            GoTo SkipAngle
        End If

        ' The base angle is taken from absolute differences, so it lies in [0, π/2]. The branches
        ' below place it in the right quadrant.
        Angle = Math.Atan(System.Math.Abs((TempStartY - TempEndY) / (TempStartX - TempEndX)))

        ' Rightward and up keeps the base angle, rightward and down gives 2π − base, leftward and
        ' up gives π − base, and leftward and down gives π + base. A horizontal line counts as
        ' "down" because StartY < EndY is false.
        If TempStartX < TempEndX Then
            If TempStartY < TempEndY Then
                Angle = Angle
            Else
                Angle = (2 * PI) - Angle
            End If
        Else
            If TempStartY < TempEndY Then
                Angle = PI - Angle
            Else
                Angle = PI + Angle
            End If
        End If

SkipAngle:
        ' Only the value 2π can reach this loop. For example, (0,1)→(2,1) gives 2π − 0 = 2π, which
        ' the loop turns into 0 so the result stays below 2π.
        Do While Angle >= (2 * PI)
            Angle = Angle - (2 * PI)
        Loop

        Return Angle

    End Function

    ''' <summary>
    ''' Widens Single coordinates to Double and uses the Double overload, so both overloads give the
    ''' same angle.
    ''' </summary>
    Private Function GetAngle(ByVal TempStartX As Single, ByVal TempStartY As Single, ByVal TempEndX As Single, ByVal TempEndY As Single) As Double

        Return GetAngle(CDbl(TempStartX), CDbl(TempStartY), CDbl(TempEndX), CDbl(TempEndY))

    End Function

    ''' <summary>
    ''' Compares two Singles with an absolute tolerance, 0.0001 by default.
    ''' </summary>
    Private Function AreSinglesEqual(ByVal sVal1 As Single, ByVal sVal2 As Single, Optional ByVal sTol As Single = 0.0001) As Boolean

        ' The difference must be strictly less than the tolerance. For example, 1.00005 and 1 are
        ' equal, but 1.0002 and 1 are not.
        If Abs(sVal1 - sVal2) < sTol Then
            Return True
        End If

        Return False

    End Function

#End Region

End Class
