' Filters CNC geometry and grille bars down to the glass area, then sorts the CNC segments by how
' they sit against the grille bars, and shrinks the DLO outline by the smallest gap to those
' segments. ConvertLayerToSegments fills the shared AllCNCSegments list from a drawing layer.
' SplitCNCSegments copies the in-bounds ones into CNCSegments, and GetGlassGrilleBars copies the
' in-bounds bars into GrilleBars. GetEndCaps reads both of those lists and rebuilds CNCSegments
' and CNCEndCapSegments, so it needs them filled first. ResetDLOSegmentsBasedOnEndCaps then reads
' CNCEndCapSegments to offset AllDLOSegments.
Imports System.Drawing
Imports System.Math
Imports System.Collections.Generic
Imports ZALDETIA.Services
Imports ZALDETIA.Controls.RenderControl
Imports TraceLib
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

    Partial Public Class GlassGrilleCNC

        ''' <summary>
        ''' Appends to CNCSegments each segment from AllCNCSegments that fits the bounding box of
        ''' the glass, or of the window when there is no glass; every rejected segment is logged by
        ''' length.
        ''' </summary>
        Private Sub SplitCNCSegments()
            Dim nStartX As Single
            Dim nEndX As Single
            Dim nStartY As Single
            Dim nEndY As Single
            Dim x1 As Single
            Dim x2 As Single
            Dim y1 As Single
            Dim y2 As Single

            ' Glass bounds are read after window bounds, so they take priority; with neither
            ' present all four bounds stay zero.
            If Not (IsNothing(m_oWindow)) Then
                nStartX = m_oWindow.StartX
                nEndX = m_oWindow.StartX + m_oWindow.Width
                nStartY = m_oWindow.StartY
                nEndY = m_oWindow.StartY + m_oWindow.Height
            End If

            If Not (IsNothing(oGlass)) Then
                nStartX = oGlass.StartX
                nEndX = oGlass.StartX + oGlass.Width
                nStartY = oGlass.StartY
                nEndY = oGlass.StartY + oGlass.Height
            End If

            If Not (IsNothing(AllCNCSegments)) Then
                Dim oLine As LineSegment = Nothing
                Dim oArc As RadiusSegment = Nothing
                Dim oStartPoint As PointF
                Dim oEndPoint As PointF
                Dim bAdded As Boolean

                For Each oChunkSeg As ISegment In AllCNCSegments
                    ' Reset for each segment so no values carry over from the previous one; a
                    ' segment that is neither a line nor an arc leaves oLine and oArc as Nothing,
                    ' is never added and is logged.
                    x1 = 0
                    y1 = 0
                    x2 = 0
                    y2 = 0
                    oLine = Nothing
                    oArc = Nothing

                    Select Case oChunkSeg.SegmentType

                        Case SegmentTypes.eLine
                            oLine = oChunkSeg
                            x1 = oLine.StartX
                            y1 = oLine.StartY
                            x2 = oLine.EndX
                            y2 = oLine.EndY

                        Case SegmentTypes.eRadius
                            oArc = oChunkSeg
                            oStartPoint = oArc.GetStartPoint()
                            oEndPoint = oArc.GetEndPoint()

                            If Not (IsNothing(oStartPoint)) AndAlso Not (IsNothing(oEndPoint)) Then
                                x1 = oStartPoint.X
                                y1 = oStartPoint.Y

                                x2 = oEndPoint.X
                                y2 = oEndPoint.Y
                            End If

                    End Select
                    bAdded = False
                    ' A segment passes when its start is at or past the lower corner and its end
                    ' is at or before the upper corner; the end is not tested against the lower
                    ' bounds, and the start is not tested against the upper ones.
                    If (x1 >= nStartX And x2 <= nEndX) AndAlso _
                        (y1 >= nStartY And y2 <= nEndY) Then


                        If Not (IsNothing(oLine)) Then
                            ' Lines no longer than m_LineTol are dropped and logged, while arcs
                            ' are kept whatever their length.
                            If (oLine.Length > m_LineTol) Then
                                CNCSegments.Add(oLine)
                                bAdded = True
                            End If
                        End If

                        If Not (IsNothing(oArc)) Then
                            CNCSegments.Add(oArc)
                            bAdded = True
                        End If

                    End If
                    If Not (bAdded) Then
                        WriteServerLog("SplitCNCSeg not added=" & oChunkSeg.Length, False)
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Converts each DrawLine and DrawArc primitive of the layer into a segment and appends it
        ''' to AllCNCSegments without clearing it first, so repeated calls accumulate; the shared
        ''' list itself is returned.
        ''' </summary>
        Private Function ConvertLayerToSegments(ByVal oLayer As Primes.LayerContainer) As SegmentList
            Dim oLine As LineSegment
            Dim oArc As RadiusSegment

            For j = 0 To oLayer.oPrimes.Count - 1
                ' Matching is by exact runtime type name, so primitives of any other type,
                ' including subclasses with different names, are skipped.
                If oLayer.oPrimes(j).GetType().Name = "DrawLine" Then
                    oLine = New LineSegment(CType(oLayer.oPrimes(j), Primes.DrawLine))
                    AllCNCSegments.Add(oLine)

                ElseIf oLayer.oPrimes(j).GetType().Name = "DrawArc" Then
                    oArc = New RadiusSegment(CType(oLayer.oPrimes(j), Primes.DrawArc))
                    AllCNCSegments.Add(oArc)

                End If
            Next

            Return AllCNCSegments

        End Function

        ''' <summary>
        ''' Appends to GrilleBars each bar of the window's grille pattern whose drawn start and end
        ''' fall inside the glass bounds, or inside the window bounds when there is no glass.
        ''' </summary>
        Private Sub GetGlassGrilleBars()
            Dim oGrilleBars As GrilleBarList

            If Not (IsNothing(m_oWindow)) AndAlso Not (IsNothing(m_oWindow.Grillepattern)) Then
                oGrilleBars = m_oWindow.Grillepattern.GrilleBars
            End If

            Dim nStartX As Single
            Dim nEndX As Single
            Dim nStartY As Single
            Dim nEndY As Single
            If Not (IsNothing(m_oWindow)) Then
                nStartX = m_oWindow.StartX
                nEndX = m_oWindow.StartX + m_oWindow.Width
                nStartY = m_oWindow.StartY
                nEndY = m_oWindow.StartY + m_oWindow.Height
            End If

            If Not (IsNothing(oGlass)) Then
                nStartX = oGlass.StartX
                nEndX = oGlass.StartX + oGlass.Width
                nStartY = oGlass.StartY
                nEndY = oGlass.StartY + oGlass.Height
            End If

            Dim x1 As Single
            Dim x2 As Single
            Dim y1 As Single
            Dim y2 As Single
            Dim oGrilleBar As GrilleBar

            ' The bounds are computed first, but nothing is added when the window or its pattern
            ' supplies no bars.
            If IsNothing(oGrilleBars) Then Return

            For Each oGrilleBar In oGrilleBars
                x1 = oGrilleBar.DrawStartX
                y1 = oGrilleBar.DrawStartY
                x2 = oGrilleBar.DrawEndX
                y2 = oGrilleBar.DrawEndY

                ' Uses the same direction-dependent test as SplitCNCSegments: the start is checked
                ' against the lower bounds and the end against the upper ones.
                If (x1 >= nStartX And x2 <= nEndX) Then
                    If (y1 >= nStartY And y2 <= nEndY) Then
                        GrilleBars.Add(oGrilleBar)
                    End If
                End If
            Next


        End Sub
        ''' <summary>
        ''' Runs GetEndCaps, which rebuilds CNCSegments and CNCEndCapSegments from the current
        ''' grille bars.
        ''' </summary>
        Private Sub RemoveEndCaps()
            GetEndCaps()
        End Sub
        ''' <summary>
        ''' Finds the smallest distance between any DLO segment and a parallel end-cap segment, then
        ''' offsets the whole DLO outline inward by it and replaces AllDLOSegments with the result.
        ''' </summary>
        Private Sub ResetDLOSegmentsBasedOnEndCaps()
            ' 9999 marks "no parallel pair found"; despite its name, dMax ends up holding the
            ' minimum distance.
            Dim dMax As Single = 9999
            Dim dCalcDist As Single
            For Each oSeg As ISegment In AllDLOSegments
                For Each oEndcap As ISegment In CNCEndCapSegments
                    If (AreSegementsParallel(oSeg, oEndcap)) Then
                        If (oSeg.SegmentType = SegmentTypes.eRadius) Then
                            Dim oRadSeg As RadiusSegment = oSeg
                            Dim oRadEndcap As RadiusSegment = oEndcap

                            ' For concentric arcs the distance is the signed radius difference, so
                            ' an end cap with a larger radius yields a negative value, which Min
                            ' then keeps.
                            dCalcDist = oRadSeg.Radius - oRadEndcap.Radius

                        Else
                            Dim oLineSeg As LineSegment = oSeg
                            Dim oLineEndcap As LineSegment = oEndcap

                            ' Measures from the end cap's start point to the infinite line through
                            ' the DLO segment.
                            dCalcDist = Calculate_Perpendicular_Distance(oLineSeg.StartX, oLineSeg.StartY, oLineSeg.EndX, oLineSeg.EndY, oLineEndcap.StartX, oLineEndcap.StartY)
                        End If

                        ' For example, gaps of 0.75 and 0.5 leave dMax at 0.5, giving offsets of
                        ' 0.5 on every side and compensation values of -0.5.
                        dMax = Min(dCalcDist, dMax)

                    End If
                Next


            Next
            Dim oReturnSegs As SegmentList


            ' Nothing changes when no parallel pair was found or the smallest gap is zero.
            If ((dMax <> 9999) And (dMax <> 0)) Then
                Dim oOffset As New OffsetSettings
                oOffset.BottomOffset = dMax
                oOffset.LeftSideOffset = dMax
                oOffset.RightSideOffset = dMax
                oOffset.TopOffset = dMax
                Dim oCompSettings As CompSettings
                oCompSettings.HeadO = -dMax
                oCompSettings.LeftSideO = -dMax
                oCompSettings.RightSideO = -dMax
                oCompSettings.SillO = -dMax

                ' The upper bound is Count - 1, so the array holds one CompSegment per DLO
                ' segment; an empty list gives an empty array.
                Dim oCompSegs(CType(AllDLOSegments.Count - 1, Integer)) As CompSegment


                For i = 0 To UBound(oCompSegs)
                    oCompSegs(i).Seg = AllDLOSegments(i)

                Next

                ' The compensated geometry is used only when CalcCompLengths returns a different
                ' number of entries; an equal count falls through to the shape-offset path below.
                oCompSegs = CalcComLengthHelpers.CalcCompLengths(oCompSegs, oCompSettings)
                If (oCompSegs.Length <> AllDLOSegments.Count) Then
                    oReturnSegs = New SegmentList

                    For Each oCompSeg As CompSegment In oCompSegs
                        If Not (IsNothing(oCompSeg.Seg)) Then
                            Select Case oCompSeg.Seg.SegmentType
                                Case SegmentTypes.eLine
                                    Dim oLine As New LineSegment(oCompSeg.StartPoint.X, oCompSeg.StartPoint.Y, oCompSeg.EndPoint.X, oCompSeg.EndPoint.Y)
                                    oReturnSegs.Add(oLine)
                                Case SegmentTypes.eRadius
                                    Dim oArc As New RadiusSegment(oCompSeg.OSRadius, oCompSeg.RadSeg.CenterX, oCompSeg.RadSeg.CenterY, oCompSeg.RadiusStartAngle, oCompSeg.RadiusSweepAngle)
                                    oReturnSegs.Add(oArc)
                            End Select
                        End If


                    Next
                Else


                    Dim oReturnShape As New GeneralShapeParametric


                    For Each oSeg As ISegment In AllDLOSegments
                        Select Case oSeg.SegmentType
                            Case SegmentTypes.eLine
                                Dim oLine As LineSegment = oSeg
                                oReturnShape.Components.Add(New LineComponent(oLine))
                            Case Else
                                Dim oArc As RadiusSegment = oSeg
                                oReturnShape.Components.Add(New RadiusComponent(oArc, True))
                        End Select

                    Next

                    ' Components are ordered clockwise and given locations, and the shape
                    ' properties are recalculated, before any offset is applied.
                    oReturnShape.SortComponentsClockwise()

                    DrawingHelpers.AssignGenericComponentLocations(oReturnShape.Components.ToArray())

                    oReturnShape.RecalcuatePropertiesFromComponents()


                    ' A shape made of a single arc is shrunk by reducing its radius directly: for
                    ' example, radius 20 with an offset of 0.5 becomes 19.5.
                    If (oReturnShape.Components.Count = 1) AndAlso (oReturnShape.Components(0).ComponentType = ComponentTypes.eRadiusComponent) Then
                        Dim oTemp As RadiusSegment = oReturnShape.Components(0).GenerateSegment()
                        oTemp.Radius -= oOffset.TopOffset
                        oReturnShape = New GeneralShapeParametric
                        oReturnShape.Components.Add(New RadiusComponent(oTemp, True))
                        oReturnShape.SortComponentsClockwise()

                    Else
                        oReturnShape = oReturnShape.GenerateOffsetShape(oOffset)

                    End If


                    If Not (IsNothing(oReturnShape.Components)) AndAlso (oReturnShape.Components.Count > 0) Then
                        oReturnSegs = New SegmentList()
                        For i As Integer = 0 To oReturnShape.Components.Count - 1
                            Dim oSeg As ISegment = oReturnShape.Components(i).GenerateSegment()
                            If oSeg.SegmentType = SegmentTypes.eRadius Then
                                Dim oRadius As RadiusSegment = oSeg
                                ' Arcs with a negative sweep are rewritten with a positive one.
                                ' For example, start 90 and sweep -45 become start 45 and sweep
                                ' 45, which covers the same span.
                                If (oRadius.EndAngle < 0) Then
                                    oSeg = New RadiusSegment(oRadius.Radius, oRadius.CenterX, oRadius.CenterY, oRadius.StartAngle + oRadius.EndAngle, -oRadius.EndAngle)
                                End If
                            End If
                            oReturnSegs.Add(oSeg)
                        Next

                    End If
                End If
            End If
            ' AllDLOSegments is replaced only by a non-empty result; otherwise it keeps its old
            ' segments.
            If Not (IsNothing(oReturnSegs)) AndAlso (oReturnSegs.Count > 0) Then
                AllDLOSegments = oReturnSegs
            End If
        End Sub

        ''' <summary>
        ''' Two arcs count as parallel when their centres agree within 0.0001; two lines count as
        ''' parallel when their angles agree within 0.0001 radians, directly, after subtracting 2π,
        ''' or after adding or subtracting π. Mixed line and arc pairs are never parallel.
        ''' </summary>
        Private Function AreSegementsParallel(ByVal oSeg1 As ISegment, ByVal oSeg2 As ISegment) As Boolean
            Dim areParallel As Boolean = False
            Dim dFudge As Single = 0.0001
            If (oSeg1.SegmentType = SegmentTypes.eRadius And oSeg2.SegmentType = SegmentTypes.eRadius) Then
                Dim oRadSeg1 As RadiusSegment = oSeg1
                Dim oRadSeg2 As RadiusSegment = oSeg2

                If ((Abs(oRadSeg1.CenterX - oRadSeg2.CenterX) < dFudge) And (Abs(oRadSeg1.CenterY - oRadSeg2.CenterY) < dFudge)) Then

                    areParallel = True
                End If
            ElseIf (oSeg1.SegmentType = SegmentTypes.eLine And oSeg2.SegmentType = SegmentTypes.eLine) Then
                Dim dSegAngle1 As Double
                Dim dSegAngle2 As Double
                dSegAngle1 = GetAngle(CType(oSeg1, LineSegment))
                dSegAngle2 = GetAngle(CType(oSeg2, LineSegment))
                If ((dSegAngle2 + dFudge > dSegAngle1) And (dSegAngle2 - dFudge < dSegAngle1)) Or _
                    ((dSegAngle2 - (2 * PI) + dFudge > dSegAngle1) And (dSegAngle2 - (2 * PI) - dFudge < dSegAngle1)) Then
                    areParallel = True
                ElseIf ((dSegAngle2 + Pi + dFudge > dSegAngle1) And (dSegAngle2 + Pi - dFudge < dSegAngle1)) Then

                    areParallel = True
                ElseIf ((dSegAngle2 - Pi + dFudge > dSegAngle1) And (dSegAngle2 - Pi - dFudge < dSegAngle1)) Then

                    areParallel = True
                End If

            End If

            Return areParallel

        End Function
        ''' <summary>
        ''' Returns the distance from (sX, sY) to the infinite line through the two points. For
        ''' example, the line (0,0)-(2,2) gives m = 1 and b = 0, so the point (0,1) lies |1 - 0 - 0|
        ''' / √2 ≈ 0.707 away.
        ''' </summary>
        Private Function Calculate_Perpendicular_Distance(ByVal dLineStartX As Double, ByVal dLineStartY As Double, ByVal dLineEndX As Double, ByVal dLineEndY As Double, _
                                              ByVal sX As Double, ByVal sY As Double) As Double

            Dim dPerpDistance As Double
            Dim dM As Double
            Dim dB As Double


            ' A near-vertical line has no usable slope, so the horizontal gap is used instead.
            If (Abs(dLineStartX - dLineEndX) < 0.00001) Then
                dPerpDistance = Abs(sX - dLineStartX)
            Else
                Calculate_m_b(dLineStartX, dLineStartY, dLineEndX, dLineEndY, dM, dB)


                dPerpDistance = (Abs(sY - (dM * sX) - dB)) / (System.Math.Sqrt((dM ^ 2) + 1))

            End If

            Return dPerpDistance

        End Function
        ''' <summary>
        ''' Gives the slope and intercept of the line through two points; the parameters are Single,
        ''' so Double arguments are narrowed on the way in.
        ''' </summary>
        Private Sub Calculate_m_b(ByVal sStartx As Single, _
                                  ByVal sStarty As Single, _
                                  ByVal sEndX As Single, _
                                  ByVal sEndY As Single, _
                                  ByRef dM As Double, _
                                  ByRef dB As Double)

            ' Any exception is swallowed, leaving dM and dB with whatever values they already had.
            Try

                dM = (sStarty - sEndY) / (sStartx - sEndX)
                dB = sStarty - (dM * sStartx)

            Catch ex As Exception

            End Try


        End Sub
        ''' <summary>
        ''' Classifies CNCSegments against the grille bars. Segments lying along a bar's sides
        ''' become the new CNCSegments, and segments that contain a bar's other segments go to
        ''' CNCEndCapSegments.
        ''' </summary>
        Private Sub GetEndCaps()


            Dim segEndCaps As New SegmentList
            Dim segNonCaps As New SegmentList
            Dim segFinNonCaps As New SegmentList
            Dim m_List As New SegmentList()
            For Each oGB As GrilleBar In GrilleBars
                ' Divided-lite-panel bars take no part in either classification.
                If oGB.GrilleBarType <> GrilleBarTypes.eDividedLitePanel Then
                    Dim pllSegs As SegmentList = New SegmentList
                    Dim nonPllSegs As SegmentList = New SegmentList
                    ' bOrient is False, so the returned segments are the bar's own objects, and
                    ' the Contains test below can separate them from the rest.
                    pllSegs.AddRange(GetParallelLines(oGB, False))

                    For Each oSeg As ISegment In oGB.GrilleBarSegments
                        If Not pllSegs.Contains(oSeg) Then
                            nonPllSegs.Add(oSeg)
                        End If
                    Next

                    m_List.AddRange(pllSegs)
                    segFinNonCaps.AddRange(nonPllSegs)
                End If
            Next

            WriteServerLog("ParLinesCount = " & m_List.Count, False)

            'Get parallel line segments on the CNC/DLO
            For Each oSeg As ISegment In CNCSegments
                ' A CNC line matches when both its endpoints lie on a parallel grille line. A CNC
                ' arc matches when IsArconArc finds it lying on a parallel grille arc.
                Dim bAdded As Boolean = False
                Select Case oSeg.SegmentType
                    Case SegmentTypes.eLine
                        'compare segment to all grille bar segments 
                        For Each oGBSeg As ISegment In m_List
                            Select Case oGBSeg.SegmentType
                                Case SegmentTypes.eLine
                                    Dim oGBSegment As LineSegment = oGBSeg
                                    Dim ptStart As PointF = oSeg.GetStartPoint()
                                    Dim ptEnd As PointF = oSeg.GetEndPoint()
                                    If IsPointOnLine(oGBSegment, ptStart) And IsPointOnLine(oGBSegment, ptEnd) Then
                                        segEndCaps.Add(oSeg)
                                        bAdded = True
                                        Exit For
                                    ElseIf segEndCaps.Contains(oSeg) Then
                                    End If
                            End Select
                        Next
                    Case SegmentTypes.eRadius
                        'compare segment to all grille bar segments 
                        For Each oGBSeg As ISegment In m_List
                            Select Case oGBSeg.SegmentType
                                Case SegmentTypes.eRadius
                                    If IsArconArc(oGBSeg, oSeg) Then
                                        segEndCaps.Add(oSeg)
                                        bAdded = True
                                        Exit For
                                    End If
                            End Select
                        Next
                End Select
                ' Unmatched segments are logged here and are absent from the final CNCSegments.
                If Not bAdded Then
                    WriteServerLog("ThrowOutCNC " & oSeg.Length, False)
                End If
            Next

            ' In this pass the roles are reversed: the grille segment's endpoints must lie on the
            ' CNC line, or the grille arc on the CNC arc. The passes are independent, so one
            ' segment can land in both lists.
            For Each oSeg As ISegment In CNCSegments
                Select Case oSeg.SegmentType
                    Case SegmentTypes.eLine
                        For Each oGBSeg As ISegment In segFinNonCaps
                            If IsPointOnLine(CType(oSeg, LineSegment), oGBSeg.GetStartPoint) And IsPointOnLine(CType(oSeg, LineSegment), oGBSeg.GetEndPoint) Then
                                If Not segNonCaps.Contains(oSeg) Then
                                    segNonCaps.Add(oSeg)
                                End If
                            End If
                        Next
                    Case SegmentTypes.eRadius
                        For Each oGBSeg As ISegment In segFinNonCaps
                            If oGBSeg.SegmentType = SegmentTypes.eRadius Then
                                If IsArconArc(oSeg, oGBSeg) Then
                                    If Not segNonCaps.Contains(oSeg) Then
                                        segNonCaps.Add(oSeg)
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                End Select
            Next

            ' The end-cap list receives the segments matched to non-parallel bar segments, and
            ' CNCSegments keeps only those matched to parallel ones.
            CNCEndCapSegments = segNonCaps
            CNCSegments = segEndCaps

        End Sub

        ''' <summary>
        ''' True when both segments are arcs, they share a centre and a radius within 0.0001, and
        ''' both endpoints of oSeg lie on BigArc.
        ''' </summary>
        Private Function IsArconArc(ByVal BigArc As ISegment, ByVal oSeg As ISegment) As Boolean
            If (BigArc.SegmentType = SegmentTypes.eRadius And oSeg.SegmentType = SegmentTypes.eRadius) Then
                Dim oRadSeg1 As RadiusSegment = BigArc
                Dim oRadSeg2 As RadiusSegment = oSeg

                If ((Abs(oRadSeg1.CenterX - oRadSeg2.CenterX) < 0.0001) And (Abs(oRadSeg1.CenterY - oRadSeg2.CenterY) < 0.0001)) Then
                    If Abs(oRadSeg1.Radius - oRadSeg2.Radius) < 0.0001 Then
                        If (IsPointOnArc(oRadSeg1, oSeg.GetStartPoint) And (IsPointOnArc(oRadSeg1, oSeg.GetEndPoint))) Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the bar segments that run parallel to the bar itself. When bOrient is True,
        ''' reversed lines and negative-sweep arcs come back as new copies turned to match the bar's
        ''' direction; otherwise the originals are returned.
        ''' </summary>
        Private Function GetParallelLines(ByVal oGB As GrilleBar, ByVal bOrient As Boolean) As SegmentList
            Dim oParSegs As New SegmentList

            Dim dSegAngle As Double
            Dim dTestAngle As Double
            Dim oLineSeg As LineSegment
            Dim oOrientedLineSeg As LineSegment
            Dim oArc As RadiusSegment
            ' The tolerance is one degree in radians (about 0.01745), and it is also reused as a
            ' coordinate tolerance for arc centres.
            Dim fudge As Double = Pi / 180
            Dim oOrientedArc As RadiusSegment

            ' For divided-vertical bars no test angle is set and line segments are skipped
            ' entirely; their arcs are still considered.
            If oGB.GrilleBarType <> GrilleBarTypes.eDividedVertical Then
                dTestAngle = GetAngle(oGB)
            End If

            For Each oSeg As ISegment In oGB.GrilleBarSegments
                If (oSeg.SegmentType = SegmentTypes.eLine And _
                    (oGB.GrilleBarType <> GrilleBarTypes.eDividedVertical)) Then
                    oLineSeg = oSeg
                    dSegAngle = GetAngle(oLineSeg)

                    ' For example, with a bar at 0 rad, a segment at 0.01 rad passes, and so does
                    ' one at 2π - 0.01 rad after 2π is subtracted.
                    If ((dSegAngle + fudge > dTestAngle) And (dSegAngle - fudge < dTestAngle)) Or _
                    ((dSegAngle - (2 * PI) + fudge > dTestAngle) And (dSegAngle - (2 * PI) - fudge < dTestAngle)) Then


                        oParSegs.Add(oLineSeg)
                    ElseIf ((dSegAngle + Pi + fudge > dTestAngle) And (dSegAngle + Pi - fudge < dTestAngle)) Then
                        If bOrient Then
                            oOrientedLineSeg = New LineSegment()
                            oOrientedLineSeg.StartX = oLineSeg.EndX
                            oOrientedLineSeg.StartY = oLineSeg.EndY
                            oOrientedLineSeg.EndX = oLineSeg.StartX
                            oOrientedLineSeg.EndY = oLineSeg.StartY
                            oParSegs.Add(oOrientedLineSeg)
                        Else
                            oParSegs.Add(oLineSeg)
                        End If
                    ElseIf ((dSegAngle - Pi + fudge > dTestAngle) And (dSegAngle - Pi - fudge < dTestAngle)) Then
                        If bOrient Then
                            oOrientedLineSeg = New LineSegment()
                            oOrientedLineSeg.StartX = oLineSeg.EndX
                            oOrientedLineSeg.StartY = oLineSeg.EndY
                            oOrientedLineSeg.EndX = oLineSeg.StartX
                            oOrientedLineSeg.EndY = oLineSeg.StartY
                            oParSegs.Add(oOrientedLineSeg)
                        Else
                            oParSegs.Add(oLineSeg)
                        End If
                    End If
                ElseIf (oSeg.SegmentType = SegmentTypes.eRadius And _
                        (oGB.GrilleBarType <> GrilleBarTypes.eDividedHorizontal) And _
                        (oGB.GrilleBarType <> GrilleBarTypes.eDividedCurvedHorizontal) And _
                        (oGB.GrilleBarType <> GrilleBarTypes.eDividedCurvedVertical)) Then
                    oArc = oSeg
                    ' Only the X coordinate of the arc centre is compared with the bar's centre.
                    If ((oArc.CenterX + fudge > oGB.CenterX) And (oArc.CenterX - fudge < oGB.CenterX)) Then
                        If oArc.EndAngle > 0 Then
                            oParSegs.Add(oArc)
                        Else
                            If bOrient Then
                                oOrientedArc = New RadiusSegment()
                                oOrientedArc.CenterX = oArc.CenterX
                                oOrientedArc.CenterY = oArc.CenterY
                                oOrientedArc.EndAngle = Abs(oArc.EndAngle)
                                oOrientedArc.Radius = oArc.Radius
                                oOrientedArc.SegmentType = SegmentTypes.eRadius
                                ' The copy covers the same span with a positive sweep: for
                                ' example, start 90 and sweep -30 become start 60 and sweep 30.
                                oOrientedArc.StartAngle = oArc.StartAngle - oOrientedArc.EndAngle
                                oParSegs.Add(oOrientedArc)

                            Else
                                oParSegs.Add(oArc)
                            End If
                        End If
                    End If
                End If

            Next

            Return oParSegs
        End Function

    End Class
End Class
