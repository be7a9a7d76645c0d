' Adds the gothic (arched) grille bars to one glass, one for each vertical bar position held in
' applylayoutProperties.BarXLoc as an offset from window.StartX. It first rebuilds the springline
' bar, chooses the arch base height LRStartY by glass shape and, for two shapes, appends corner
' positions. It then zeroes positions that sit too close to the glass radius. Next it settles one
' arch radius, ExtraW, either from the joinery data or by sweeping candidate widths until the arcs
' clear the radius segment, and clamps it to a minimum. Last it asks GetGrilleBarRoutines for a
' bar at each remaining position, retrying other directions when a call throws, appends the
' results to GothicBarList and oGBList, and records every problem with AddPatternLimitation
' instead of throwing.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports System.Drawing
Imports WeltaRia.Grille.Common.AppLockedEnums
Imports WeltaRia.Grille.Common.CompleteBarInfo
Imports WeltaRia.Grille.Common.BarDirection
Imports WeltaRia.Grille.Common.LimitationConstants
Imports WeltaRia.Grille.PatternSupport.BasePatternLibrary
Imports WeltaRia.Grille.PatternSupport.RadiusRoutines
Imports WeltaRia.Grille.PatternSupport
Imports WeltaRia.Grille.Common.GrillePatternHelperFunctions



Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary


    ''' <summary>
    ''' Reads and writes applylayoutProperties in place: sprlinebar is replaced, BarXLoc gains
    ''' corner entries and has rejected entries set to 0, and the drawn bars are appended to its
    ''' lists. BarXLoc, the Div start, width and height values, NumWide and the bar thicknesses are
    ''' read as already set; an entry of 0 in BarXLoc is treated by every loop below as no bar.
    ''' </summary>
    Private Sub ApplyGothicBars(ByVal oGlass As Glass, _
            ByRef applylayoutProperties As ApplyLayoutPropertiesGothic)

        Dim GBCount As Integer = 0
        ' Base Y of every arch and the start Y given for each gothic bar; it stays 0 when no shape
        ' branch below assigns it.
        Dim LRStartY As Single
        Dim oRS As RadiusSegment = Nothing
        Dim JoineryInfo As JoineryInfoGothic = Nothing
        Dim step1 As Single
        Dim fStepDistance As Single

        ' Height from LRStartY up to where a bar's vertical line meets the glass radius, compared
        ' with MinDistanceToRadius.
        Dim DistancetoRadius As Single
        Dim disttodiv As Single
        Dim validpoints As Boolean = False
        Dim temploc As Double
        ' Counts completed sweeps over the step range; the search gives up after the eleventh
        ' failing sweep.
        Dim n2 As Integer = 0
        Dim tempstart As Single
        Dim mindistance As Single

        Dim ConditionalGothicBarLoc As Single
        Dim itemp As Integer
        Dim gotbar As GrilleBar

        ' JoineryInfo supplies the offsets, step settings and corner and crossing flags used
        ' below; its MinDistanceToRadius is filled in here when it is 0.
        JoineryInfo = GetJoineryTypeForPatternGothic(oGlass)
        Dim marginwork As Double
        Dim Ptemp As Single
        Dim Rtemp As Single
        Dim xcptemp As PointF

        Dim tempgbl As New GrilleBarList
        Dim pmm_x As Double() = Nothing
        Dim pmm_y As Double() = Nothing
        Dim numbar As Integer = 2
        ' Ends as the single arch radius used for every bar drawn; for Irregular2 glass it is
        ' never set and stays 0.
        Dim ExtraW As Single
        marginwork = applylayoutProperties.DOEndX - applylayoutProperties.DOStartX
        Dim marginlocation As Double = (marginwork / (numbar + 1))
        'check for a base line bar if both bar and sprinblinebar is nothing then there is no visible sprinblinebar, run the divs as an entire length nothing special all glass but surround
        If Not applylayoutProperties.sprlinebar Is Nothing And Not applylayoutProperties.OrigSprLineBar Is Nothing Then
            ' A phantom springline bar is rebuilt at the original DrawStartY less half a bar
            ' thickness; a visible one is moved by SpringlineBarOffset as well. Both are rebuilt
            ' centred on the glass width with BarThickness, and the code below reads the rebuilt
            ' bar, not OrigSprLineBar.
            If applylayoutProperties.PhantomSprlineBar = True Then
                applylayoutProperties.sprlinebar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, CSng(oGlass.StartX + (oGlass.Width / 2)), CSng(applylayoutProperties.OrigSprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2)), 0, applylayoutProperties.BarThickness)

            Else
                applylayoutProperties.sprlinebar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, CSng(oGlass.StartX + (oGlass.Width / 2)), CSng(applylayoutProperties.OrigSprLineBar.DrawStartY - JoineryInfo.SpringlineBarOffset - (applylayoutProperties.BarThickness / 2)), 0, applylayoutProperties.BarThickness)
            End If
        End If
        ReDim pmm_x(numbar)
        ReDim pmm_y(numbar)


        ' Chooses LRStartY, the height where the arches start, by shape; shapes listed with empty
        ' cases leave it at 0.
        Select Case applylayoutProperties.GlassShape
            Case WindowTypes.Irregular4, WindowTypes.IrregularDH, WindowTypes.Irregular2Target
                LRStartY = applylayoutProperties.TempStartY

            Case WindowTypes.Irregular3, WindowTypes.IrregularDouble
                ' When the "Lower Rectangle Pattern" question is absent, LRStartY is left at 0 for
                ' these shapes.
                If Not (IsNothing(oGlass.Questions("Lower Rectangle Pattern"))) Then
                    If Not (IsNothing(applylayoutProperties.sprlinebar)) Then
                        LRStartY = applylayoutProperties.sprlinebar.DrawStartY + JoineryInfo.GothicYOffset
                    Else
                        LRStartY = oGlass.StartY + JoineryInfo.LightSpeedHeightOffset
                    End If
                End If


            Case WindowTypes.IrregularG, WindowTypes.IrregularC
                If Not (IsNothing(oGlass.Questions("Lower Rectangle Pattern"))) Then

                    If Not (IsNothing(applylayoutProperties.sprlinebar)) Then
                        LRStartY = ((applylayoutProperties.sprlinebar.DrawStartY) + (applylayoutProperties.BarThickness / 2))
                    Else
                        LRStartY = applylayoutProperties.TempStartY
                    End If
                End If
                ' With corner gothics on, two extra positions are appended, each
                ' CornerGothicOffset inside the division's left or right edge, and the array is
                ' sorted so they normally become the first and last entries, which the drawing
                ' loop treats as corners. Example: DivStartX less window.StartX of 10, DivWidth 40
                ' and offset 3 give 13 and 47.
                If JoineryInfo.CornerGothicValid = True Then
                    ReDim Preserve applylayoutProperties.BarXLoc(UBound(applylayoutProperties.BarXLoc) + 2)
                    applylayoutProperties.BarXLoc(UBound(applylayoutProperties.BarXLoc) - 1) _
                    = (applylayoutProperties.DivStartX - window.StartX) + (JoineryInfo.CornerGothicOffset)
                    applylayoutProperties.BarXLoc(UBound(applylayoutProperties.BarXLoc)) _
                    = (applylayoutProperties.DivStartX - window.StartX + (applylayoutProperties.DivWidth)) - (JoineryInfo.CornerGothicOffset)
                    Array.Sort(applylayoutProperties.BarXLoc)
                End If

            Case WindowTypes.Irregular2
            Case WindowTypes.Trapezoid
            Case WindowTypes.Octagon
            Case WindowTypes.Cathedral
            Case WindowTypes.Round
            Case WindowTypes.IrregularD1
            Case WindowTypes.IrregularD2
            Case WindowTypes.IrregularE
            Case WindowTypes.IrregularF
            Case WindowTypes.Irregular2L
            Case WindowTypes.IrregularA

        End Select
        ' A zero minimum in the joinery data falls back to the application-wide
        ' Grilleapp.MinDistance.
        If JoineryInfo.MinDistanceToRadius = 0 Then
            JoineryInfo.MinDistanceToRadius = Grilleapp.MinDistance
        End If

        'get the radius segment for this glass
        Dim oSeg As ISegment
        ' With several radius segments, oRS ends as the last one in DOSegments order; with none,
        ' the distance check below is skipped.
        For Each oSeg In oGlass.DOSegments
            If oSeg.SegmentType = SegmentTypes.Radius Then
                oRS = CType(oSeg, RadiusSegment)
            End If
        Next

        If Not (IsNothing(oRS)) Then
            For GBCount = 0 To UBound(applylayoutProperties.BarXLoc)
                ' Casts a vertical line (angle PI/2) from each bar's X at DivStartY and intersects
                ' it with the radius circle; element 1 of the result is used as the Y where the
                ' bar meets the arc.
                Dim liness() As Double = DrawSurroundRoutines.GetLineRadiusConnection(applylayoutProperties.BarXLoc(GBCount) + window.StartX, applylayoutProperties.DivStartY, _
                            PI / 2, _
                                           oRS.CenterX, oRS.CenterY, oRS.Radius)
                If liness.Length >= 2 Then
                    temploc = liness(1)
                End If

                ' Only a positive intersection Y updates the distance; otherwise temploc and
                ' DistancetoRadius keep their values from the previous bar, which are 0 for the
                ' first bar.
                If temploc > 0 Then
                    DistancetoRadius = CType(temploc - LRStartY, Single)
                End If
                ' A bar whose meeting point lies less than MinDistanceToRadius above LRStartY is
                ' dropped by setting its position to 0, and a limitation is recorded for each
                ' dropped bar. Example: intersection at Y 30, LRStartY 28 and minimum 3 give a
                ' distance of 2, so the bar is dropped.
                If DistancetoRadius < (JoineryInfo.MinDistanceToRadius) Then
                    applylayoutProperties.BarXLoc(GBCount) = 0
                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Minimum Distance To Radius")
                End If
            Next
        End If

        'apps gothic bar
        '**************************************************************
        If applylayoutProperties.GlassShape <> WindowTypes.Irregular2 Then

            ' A positive GothicRadius in the joinery data fixes the arch radius; otherwise the
            ' search below derives it from the glass geometry.
            If JoineryInfo.GothicRadius <= 0 Then


                Dim oSegstart As ISegment
                Dim oSegend As ISegment
                'get the first radius
                Dim Rfirst As RadiusSegment = Nothing
                Dim Rsecond As RadiusSegment = Nothing
                ' Rfirst is the first radius segment and Rsecond the last, found by scanning
                ' DOSegments from each end. With one radius segment both refer to it; with none
                ' both stay Nothing, which sends each test below to the no-radius branch.
                For GBCount = 0 To oGlass.DOSegments.Count - 1
                    oSegstart = oGlass.DOSegments(GBCount)
                    If oSegstart.SegmentType = SegmentTypes.Radius Then
                        Rfirst = CType(oSegstart, RadiusSegment)
                        Exit For
                    End If
                Next
                'get the last radius
                For GBCount = oGlass.DOSegments.Count - 1 To 0 Step -1
                    oSegend = oGlass.DOSegments(GBCount)
                    If oSegend.SegmentType = SegmentTypes.Radius Then
                        Rsecond = CType(oSegend, RadiusSegment)
                        Exit For
                    End If
                Next


                ' tempreverse True, the default unless GothicNoCross is set, makes the tests use
                ' Rsecond and is passed to GetGothicPoints; a failed test switches it to False,
                ' which uses Rfirst.
                Dim tempreverse As Boolean = True
                If JoineryInfo.GothicNoCross = True Then
                    tempreverse = False
                End If


                Dim xxx As Single

                ' The default step distance is the clear width of one division cell: the division
                ' width less the bars between cells, shared by NumWide cells. Example: DivWidth
                ' 30, DivBarThickness 1 and NumWide 3 give (30 - 2) / 3 = 9.33. A NumWide of 0
                ' gives a floating-point infinity or NaN rather than an exception.
                xxx = ((applylayoutProperties.DivWidth) - (applylayoutProperties.DivBarThickness * (applylayoutProperties.NumWide - 1))) / applylayoutProperties.NumWide

                'If joineryinfosteps are zero then defeaults
                Dim fstepstart As Single = 1
                Dim fstepend As Single = 0.5
                Dim fstepincrement As Single = -0.1
                fStepDistance = xxx
                ' Each joinery step setting overrides its default only when positive, so a zero or
                ' negative value keeps the default, and a joinery increment can only arrive
                ' positive.
                If JoineryInfo.GothicStepDistance > 0 Then
                    fStepDistance = JoineryInfo.GothicStepDistance
                End If

                If JoineryInfo.GothicStartstep > 0 Then
                    fstepstart = JoineryInfo.GothicStartstep
                End If
                If JoineryInfo.GothicEndStep > 0 Then
                    fstepend = JoineryInfo.GothicEndStep
                End If
                If JoineryInfo.GothicStepIncrement > 0 Then
                    fstepincrement = JoineryInfo.GothicStepIncrement
                End If
                ' The increment's sign is then forced to run from fstepstart toward fstepend.
                ' Example: start 1, end 0.5 and joinery increment 0.2 become -0.2, trying 1, 0.8
                ' and 0.6; start 0.5 and end 1 keep +0.2. Equal start and end leave the sign
                ' alone, and the loop below runs once.
                If fstepstart > fstepend Then
                    If fstepincrement > 0 Then
                        fstepincrement = -fstepincrement
                    End If
                ElseIf fstepend > fstepstart Then

                    If fstepincrement < 0 Then
                        fstepincrement = -fstepincrement
                    End If
                End If

                'All loops to find gothic are not ok

that_step_is_not_ok:
                ' Start of one full sweep over the step range. A sweep that finds no valid step
                ' jumps back here, and the crossing flag is reset from GothicNoCross so each sweep
                ' begins with the same choice.
                validpoints = True
                If JoineryInfo.GothicNoCross = True Then
                    tempreverse = False
                Else
                    tempreverse = True
                End If

                ' With the default settings, steps are tried from the widest candidate toward the
                ' narrowest; the first step whose arcs pass every test ends the search and leaves
                ' ExtraW from that step.
                For step1 = fstepstart To fstepend Step (fstepincrement)


                    disttodiv = 0
                    Dim ptstart As New PointF()
                    If JoineryInfo.GothicNoCross = True Then
                        tempreverse = False
                    Else
                        tempreverse = True
                    End If
                    ' The candidate width handed to GetGothicPoints is the step fraction times the
                    ' step distance, for example 0.9 × 9.33 = 8.4.
                    xxx = step1 * (fStepDistance)
                    Dim sthatwork As Boolean = True
                    ' The inner loop runs once, or a second time when a test failed with crossing
                    ' on and switched to the non-crossing form; with crossing already off, a
                    ' failure leaves the loop at once.
                    Do While sthatwork = True
                        sthatwork = False
                        disttodiv = 0
                        ptstart = New PointF
                        ' disttodiv and ptstart are reset before each GetGothicPoints call, so
                        ' every attempt starts from the same inputs.
                        validpoints = True


                        'make gothic bar to divsegment check
                        GetGothicPoints(oGlass, applylayoutProperties.BarXLoc, tempreverse, disttodiv, ptstart, xxx, Rfirst, Rsecond)
                        Dim R As RadiusSegment
                        ' The crossing form is tested against the last radius segment and the
                        ' non-crossing form against the first.
                        If tempreverse = True Then
                            R = Rsecond
                        Else
                            R = Rfirst
                        End If

                        If Not R Is Nothing Then
                            ' Ptemp is the arch base Y, and the arc's centre is placed on this
                            ' line.
                            Ptemp = CType(LRStartY, Single)
                            ' The head point is lifted onto a circle concentric with R, of radius
                            ' R.Radius less HeightO plus GothicHeadOffset, taking the root on the
                            ' CenterY-plus side; the guard keeps that square root real at
                            ' ptstart.X.
                            If ((R.Radius + mindistance - applylayoutProperties.HeightO + (JoineryInfo.GothicHeadOffset)) ^ 2) > ((ptstart.X - R.CenterX) ^ 2) Then

                                ptstart.Y = CType((R.CenterY + Sqrt(((R.Radius + mindistance - applylayoutProperties.HeightO + (JoineryInfo.GothicHeadOffset)) ^ 2) - ((ptstart.X - R.CenterX) ^ 2))), Single)

                            Else
                                ' Without room for the head offset, the reduced radius without
                                ' GothicHeadOffset is used instead.
                                ptstart.Y = CType((R.CenterY + Sqrt(((R.Radius + mindistance - applylayoutProperties.HeightO) ^ 2) - ((ptstart.X - R.CenterX) ^ 2))), Single)

                            End If
                            xcptemp.Y = Ptemp
                            ' Centre of the arc on the base line Y = Ptemp, equidistant from the
                            ' head point (px, py) and the base point a = disttodiv less half the
                            ' stem thickness; the expression reduces to (px² − a² + (py − Ptemp)²)
                            ' / (2(px − a)). Example: Ptemp 0, a 0 and head point (2, 4) give (4 +
                            ' 16) / 4 = 5, a centre 5 from both points. A head point level with
                            ' the base or straight above a divides by zero.
                            xcptemp.X = CType(((((ptstart.X ^ 2) - ((disttodiv - JoineryInfo.GothicStemThickness / 2) ^ 2) + (ptstart.Y ^ 2) - (Ptemp ^ 2)) / _
                            (2 * (ptstart.Y - Ptemp))) - Ptemp) / ((ptstart.X - (disttodiv - JoineryInfo.GothicStemThickness / 2)) / (ptstart.Y - Ptemp)), Single)
                            ' ExtraW, the arch radius, is measured from the centre to disttodiv
                            ' itself, not to the stem edge: with disttodiv 0.5 and stem 1 in the
                            ' example above it is 4.5. Rtemp, computed next, is the distance from
                            ' this centre to the glass radius centre.
                            ExtraW = (CType((Abs(xcptemp.X - disttodiv)), Single))


                            'get arc length = 2*pi*r*theta/360
                            Rtemp = CType(Sqrt(((xcptemp.X - R.CenterX) ^ 2) + ((xcptemp.Y - R.CenterY) ^ 2)), Single)


                            ' If the arc circle, less half a bar, lies wholly inside the glass
                            ' radius circle (centre distance plus arc radius not above
                            ' R.Radius), the arc never reaches the radius edge and the step
                            ' fails. When crossing was being tried, the same step is re-run
                            ' once without crossing. A NaN from the square root fails too.
                            If Not ((Rtemp + ExtraW - Grilleapp.BarThickness / 2) > R.Radius) Then
                                ' Example of the test: R.Radius 20, Rtemp 14, ExtraW 4.5 and bar 1
                                ' give 18, not above 20, so the step fails. A failed crossing
                                ' attempt records the no-cross limitation and asks the inner loop
                                ' to rerun the same step without crossing; "Gothic Radius Invalid"
                                ' is still recorded for the failed attempt.
                                If tempreverse = True Then
                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Gothic Radius No Cross")
                                    tempreverse = False
                                    sthatwork = True
                                End If

                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Gothic Radius Invalid")
                                validpoints = False

                            Else
                                ExtraW = (CType((Abs(xcptemp.X - disttodiv)), Single))

                            End If

                            ' With the first arc accepted, every non-zero bar position is checked
                            ' with the same ExtraW and Ptemp; here the centre comes from the bar's
                            ' own distance without the stem offset.
                            If validpoints = True Then


                                'calculate radi check
                                'marker.x to gothic bar
                                For itemp = 0 To UBound(applylayoutProperties.BarXLoc)
                                    If (applylayoutProperties.BarXLoc(itemp) > 0) Then
                                        disttodiv = CType(applylayoutProperties.BarXLoc(itemp), Single)
                                        ' disttodiv carries this bar's offset from window.StartX
                                        ' into GetGothicPoints, so the test describes that bar's
                                        ' arch.
                                        GetGothicPoints(oGlass, applylayoutProperties.BarXLoc, tempreverse, disttodiv, ptstart, xxx, Rfirst, Rsecond)

                                        'get arc length = 2*pi*r*theta/360
                                        'For none symetrical the x can be less than or greater than the center point
                                        xcptemp.X = CType(((((ptstart.X ^ 2) - ((disttodiv) ^ 2) + (ptstart.Y ^ 2) - (Ptemp ^ 2)) / _
                                         (2 * (ptstart.Y - Ptemp))) - Ptemp) / ((ptstart.X - disttodiv) / (ptstart.Y - Ptemp)), Single)
                                        Rtemp = CType(Sqrt(((xcptemp.X - R.CenterX) ^ 2) + ((xcptemp.Y - R.CenterY) ^ 2)), Single)
                                        'if radi is bad then remove this set of bars
                                        If (Rtemp + ExtraW - Grilleapp.BarThickness / 2) <= R.Radius Then
                                            ' One failing bar rejects the whole step, not just
                                            ' that bar: the limitation is recorded, the remaining
                                            ' bars are not checked, and if crossing was on the
                                            ' step is retried without it.
                                            validpoints = False
                                            'reduce step size and try again
                                            GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Invalid Radius")
                                            If tempreverse = True Then
                                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Gothic Radius No Cross")
                                                tempreverse = False
                                                sthatwork = True
                                            End If
                                            Exit For

                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' With no radius segment, the arc is tested against the division's own
                            ' height instead of a circle.
                            Ptemp = CType(LRStartY, Single)
                            ' The head Y is the far edge of the division, DivStartY plus
                            ' DivHeight, shifted by window.StartY.
                            ptstart.Y = (applylayoutProperties.DivHeight + applylayoutProperties.DivStartY + window.StartY)
                            xcptemp.Y = Ptemp
                            xcptemp.X = CType(((((ptstart.X ^ 2) - ((disttodiv) ^ 2) + (ptstart.Y ^ 2) - (Ptemp ^ 2)) / _
                            (2 * (ptstart.Y - Ptemp))) - Ptemp) / ((ptstart.X - disttodiv) / (ptstart.Y - Ptemp)), Single)
                            ExtraW = (CType((Abs(xcptemp.X - disttodiv)), Single))
                            'check here if the xpoint does not intersect the divsegment before the headpoint then it will not work.
                            Dim testsingle As Single = (ExtraW - (applylayoutProperties.BarThickness / 2))
                            ' The arc radius less half a bar must reach at least the rise from the
                            ' base to the head point. Example: ExtraW 4.5 and bar 1 give 4, so a
                            ' rise of 4 passes and a rise of 4.2 fails, with the same crossing
                            ' retry as above.
                            If testsingle < (ptstart.Y - Ptemp) Then

                                If tempreverse = True Then
                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Gothic Radius No Cross")
                                    tempreverse = False
                                    sthatwork = True
                                End If

                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Gothic Radius Invalid")
                                validpoints = False
                            End If
                        End If
                    Loop

                    ' Stop at the first step that passed; otherwise the next step is tried.
                    If validpoints = True Then
                        Exit For
                    End If
                Next
                ' A sweep that found a valid step reaches here with n2 of 1 and continues past the
                ' retry.
                n2 += 1
                ' On the eleventh failing sweep the search stops, doubles the ExtraW of the last
                ' attempted step and accepts it, so at most eleven sweeps run, each recording its
                ' limitations again.
                If n2 > 10 Then
                    ExtraW *= 2
                    validpoints = True
                End If
                ' Any earlier failing sweep restarts from the label.
                If validpoints = False Then GoTo that_step_is_not_ok
            Else
                ' The fixed radius from the joinery data gets no geometric test, but it is still
                ' clamped below.
                ExtraW = CType(JoineryInfo.GothicRadius, Single)
            End If

            'Check the radius hasnt gone less than the minimum, this occurs for symetrical doors if there is not enough room in the first bar width it might go to far
            tempstart = CType(applylayoutProperties.DivHeight - LRStartY, Single)
            ' The minimum radius is DivHeight less LRStartY plus half a bar. Example: DivHeight
            ' 20, LRStartY 12 and bar 1 give 8.5, so a found ExtraW of 7 becomes 8.5 and the
            ' override is recorded.
            tempstart += applylayoutProperties.BarThickness / 2
            ' A NaN radius takes the minimum as well.
            If Not (ExtraW >= CType(tempstart, Double)) Then
                ExtraW = CType(tempstart, Single)
                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Override gothic radius with minimum")

            End If
        End If

        'set all bars top point to the egde of the gothic head
        Dim xstartgb As Single
        ' Drawing pass: only the two shape groups below create bars, and the remaining shapes
        ' create none.
        Select Case applylayoutProperties.GlassShape

            Case WindowTypes.Irregular4, WindowTypes.IrregularDH, WindowTypes.Irregular2Target

                ' Each non-zero position gets one gothic bar list; positions zeroed by the radius
                ' check are skipped.
                For GBCount = 0 To UBound(applylayoutProperties.BarXLoc)
                    If (applylayoutProperties.BarXLoc(GBCount) > 0) Then
                        ' For these shapes the bar ends GothicYStart from the base, at the X where
                        ' a circle of radius ExtraW about the bar's base point reaches that depth.
                        ' Example: ExtraW 5 and GothicYStart 3 give an end 4 to the right of the
                        ' bar at LRStartY − 3. A GothicYStart larger than ExtraW makes the Sqrt
                        ' NaN.
                        xstartgb = ((window.StartX + applylayoutProperties.BarXLoc(GBCount)) + (Sqrt(ExtraW ^ 2 - JoineryInfo.GothicYStart ^ 2)))
                        ConditionalGothicBarLoc = CType(LRStartY - JoineryInfo.GothicYStart, Single)
                        ' Drawing is tried with no direction first, then vertical, then
                        ' horizontal, each fallback only after the previous call throws. Any
                        ' fallback records the limitation, and if all three throw the bar gets an
                        ' empty list.
                        Try
                            tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                                    LRStartY, CType(xstartgb, Single), ConditionalGothicBarLoc, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.none, WeltaRia.Glass.Gothic.Divided, oGlass, _
                                                                                    applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                        Catch ex As Exception
                            Try
                                tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                                    LRStartY, CType(xstartgb, Single), ConditionalGothicBarLoc, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.vertical, WeltaRia.Glass.Gothic.Divided, oGlass, _
                                                                                    applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                            Catch ex2 As Exception
                                Try
                                    tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                                   LRStartY, CType(xstartgb, Single), ConditionalGothicBarLoc, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.horizontal, WeltaRia.Glass.Gothic.Divided, oGlass, _
                                                                                   applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                Catch ex3 As Exception
                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                    tempgbl = New GrilleBarList
                                End Try

                            End Try

                        End Try
                        ' A returned bar with no segments raised no exception but was not drawn,
                        ' so it is recorded as a limitation and still added.
                        For Each gotbar In tempgbl

                            If gotbar.GrilleBarSegments.Count = 0 Then
                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Bar not drawn")
                            End If

                        Next


                        ' Each returned bar goes into both GothicBarList and the general oGBList.
                        If Not (IsNothing(tempgbl)) Then
                            applylayoutProperties.GothicBarList.AddRange(tempgbl)
                            applylayoutProperties.oGBList.AddRange(tempgbl)
                        End If
                    End If
                Next

            ' These shapes draw each arch from the bar's base point to the point ExtraW to its
            ' right on the same base line, passing the springline's horizontal segment to the
            ' drawing call when one exists.
            Case WindowTypes.Irregular3, WindowTypes.IrregularC, WindowTypes.IrregularG, WindowTypes.IrregularDouble

                Dim tempLine As LineSegment
                Dim tempLinesave As LineSegment = Nothing
                'is there a base line bar?
                Dim gothbar As Glass.Gothic
                Dim startseg As Integer = 1
                ' The start value is -99, so any horizontal segment whose Y is above -99 is taken.
                Dim templineY As Single = -99

                ' For these shapes a missing "Lower Rectangle Pattern" question gives a
                ' divided gothic. "Yes" gives an undivided gothic.
                If Not (IsNothing(oGlass.Questions("Lower Rectangle Pattern"))) AndAlso oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    gothbar = WeltaRia.Glass.Gothic.Undivided
                Else
                    gothbar = WeltaRia.Glass.Gothic.Divided
                End If
                ' This test reads oGlass.GlassShape, not the layout GlassShape that chose this
                ' branch.
                If oGlass.GlassShape = WindowTypes.Irregular2 Then gothbar = WeltaRia.Glass.Gothic.undividedbottom
                If Not (IsNothing(applylayoutProperties.sprlinebar)) Then
                    ' Keeps the horizontal line segment of the springline bar with the largest Y;
                    ' a segment counts as horizontal when its ends differ in Y by less than 0.002.
                    For ctr As Integer = 0 To applylayoutProperties.sprlinebar.GrilleBarSegments.Count - 1

                        If applylayoutProperties.sprlinebar.GrilleBarSegments(ctr).SegmentType = SegmentTypes.Line Then
                            tempLine = CType(applylayoutProperties.sprlinebar.GrilleBarSegments(ctr), LineSegment)
                            If tempLine.SegmentType = SegmentTypes.Line And Abs(tempLine.StartY - tempLine.EndY) < 0.002 Then
                                If tempLine.StartY > templineY Then
                                    templineY = tempLine.StartY
                                    startseg = ctr
                                    tempLinesave = tempLine
                                End If
                            End If
                        End If

                    Next ' line segment count
                End If 'gb not nothing


                For GBCount = 0 To UBound(applylayoutProperties.BarXLoc)
                    If (applylayoutProperties.BarXLoc(GBCount) > 0) Then
                        ' With a horizontal springline segment, the overloads taking tempLinesave
                        ' are used.
                        If (Not IsNothing(tempLinesave)) Then
                            Dim cornersetthere As Boolean
                            'if line seg, hor direction, is < .002 then use divstartY 
                            'cnartergothic bars

                            Select Case applylayoutProperties.GlassShape
                                Case WindowTypes.IrregularG, WindowTypes.IrregularC
                                    ' cornersetthere is set only for IrregularG and IrregularC
                                    ' with corner gothics on, matching the two corner positions
                                    ' appended earlier.
                                    If JoineryInfo.CornerGothicValid = True Then cornersetthere = True
                            End Select

                            ' Only the first and last array entries are treated as corners;
                            ' because zeroed positions are skipped before this test, a dropped
                            ' corner is not drawn at all.
                            If cornersetthere = True And (GBCount = 0 Or GBCount = UBound(applylayoutProperties.BarXLoc)) Then
                                Dim isvalid As Boolean = True
                                If GBCount = 0 Then
                                    ' The corner is validated with its arch end point, ExtraW to
                                    ' the right of the bar, and a flag that is True for the left
                                    ' corner and False for the right.
                                    isvalid = ValidateCornerGothic(CType(window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW, Single), CType(LRStartY, Single), ExtraW, True, oGlass, applylayoutProperties.oSpacerGlass, applylayoutProperties.oSurroundGlass, JoineryInfo)
                                ElseIf GBCount = UBound(applylayoutProperties.BarXLoc) Then
                                    isvalid = ValidateCornerGothic(CType(window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW, Single), CType(LRStartY, Single), ExtraW, False, oGlass, applylayoutProperties.oSpacerGlass, applylayoutProperties.oSurroundGlass, JoineryInfo)
                                End If


                                ' An invalid corner is moved to CornerGothicOffset inside the
                                ' spacer glass's left or right edge, and the new position is
                                ' written back into BarXLoc and drawn without a second validation.
                                ' Without spacer glass the corner keeps its position and no
                                ' limitation is recorded.
                                If (isvalid = False) Then
                                    If (Not IsNothing(applylayoutProperties.oSpacerGlass)) Then
                                        If GBCount = 0 Then
                                            applylayoutProperties.BarXLoc(GBCount) = (applylayoutProperties.oSpacerGlass.DOStartX - window.StartX) + JoineryInfo.CornerGothicOffset
                                        ElseIf GBCount = UBound(applylayoutProperties.BarXLoc) Then
                                            applylayoutProperties.BarXLoc(GBCount) = (applylayoutProperties.oSpacerGlass.DOStartX - window.StartX + applylayoutProperties.oSpacerGlass.DOWidth) - JoineryInfo.CornerGothicOffset
                                        End If
                                        GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Corner gothic invalid")
                                    End If
                                End If

                                ' The left corner is drawn with horizontal direction and the right
                                ' with vertical, each by a single call with no fallback, so an
                                ' exception here propagates out of the method.
                                If GBCount = 0 And JoineryInfo.CornerGothicValid = True Then
                                    'left bull nose
                                    tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.horizontal, _
                                                            gothbar, tempLinesave, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                ElseIf GBCount = UBound(applylayoutProperties.BarXLoc) And JoineryInfo.CornerGothicValid = True Then

                                    tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.vertical, _
                                                 gothbar, tempLinesave, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                End If

                            Else
                                ' Non-corner bars use the same none, vertical, horizontal fallback
                                ' chain as the first shape group.
                                Try
                                    tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                        LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.none, _
                                                                        gothbar, tempLinesave, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                Catch ex As Exception
                                    Try
                                        tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                        LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.vertical, _
                                                                        gothbar, tempLinesave, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                        GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")

                                    Catch ex2 As Exception
                                        Try
                                            tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                        LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.horizontal, _
                                                                        gothbar, tempLinesave, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                            GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")

                                        Catch ex3 As Exception
                                            GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                            tempgbl = New GrilleBarList

                                        End Try
                                    End Try
                                End Try
                            End If

                        Else 'no corners the user can have min goothic radius etc errors


                            ' Without a horizontal springline segment, the overloads without a
                            ' line are used; corners of IrregularG and IrregularC are drawn
                            ' directly and are neither validated nor moved.
                            Select Case oGlass.GlassShape
                                Case WindowTypes.IrregularG, WindowTypes.IrregularC
                                    If GBCount = 0 And JoineryInfo.CornerGothicValid = True Then
                                        'left bull nose
                                        tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                                LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.horizontal, _
                                                                gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                    ElseIf GBCount = UBound(applylayoutProperties.BarXLoc) And JoineryInfo.CornerGothicValid = True Then

                                        tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                    LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.vertical, _
                                                     gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)

                                    Else
                                        Try
                                            tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.none, _
                                                            gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                        Catch ex As Exception
                                            Try
                                                tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.vertical, _
                                                            gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                            Catch ex2 As Exception
                                                Try
                                                    tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.horizontal, _
                                                            gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                                Catch ex3 As Exception
                                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                                    tempgbl = New GrilleBarList
                                                End Try

                                            End Try

                                        End Try
                                    End If
                                ' Irregular3 and IrregularDouble use only the fallback chain, with
                                ' no corner handling.
                                Case Else
                                    Try
                                        tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.none, _
                                                            gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                    Catch ex As Exception
                                        Try
                                            tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.vertical, _
                                                            gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                            GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                        Catch ex2 As Exception
                                            Try
                                                tempgbl = GetGrilleBarRoutines.GetGothicGrilleBar(CType((window.StartX + applylayoutProperties.BarXLoc(GBCount)), Single), _
                                                            LRStartY, CType((window.StartX + applylayoutProperties.BarXLoc(GBCount) + ExtraW), Single), LRStartY, applylayoutProperties.BarThickness, WeltaRia.Glass.Direction.horizontal, _
                                                            gothbar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, JoineryInfo)
                                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                            Catch ex3 As Exception
                                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Could not draw gothic in both directions")
                                                tempgbl = New GrilleBarList
                                            End Try

                                        End Try


                                    End Try
                            End Select
                        End If

                        ' The empty-bar check and list appends work as in the first shape group.
                        For Each gotbar In tempgbl

                            If gotbar.GrilleBarSegments.Count = 0 Then
                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Bar not drawn")
                            End If

                        Next


                        If Not (IsNothing(tempgbl)) Then
                            applylayoutProperties.GothicBarList.AddRange(tempgbl)
                            applylayoutProperties.oGBList.AddRange(tempgbl)
                        End If
                    End If
                Next

            ' These shapes get no gothic bars; Irregular2 also skipped the radius search above.
            Case WindowTypes.Irregular2
            Case WindowTypes.Trapezoid
            Case WindowTypes.Octagon
            Case WindowTypes.Cathedral
            Case WindowTypes.Round
            Case WindowTypes.IrregularD1
            Case WindowTypes.IrregularD2
            Case WindowTypes.IrregularE
            Case WindowTypes.IrregularF
            Case WindowTypes.Irregular2L
            Case WindowTypes.IrregularA
        End Select

    End Sub



End Class
