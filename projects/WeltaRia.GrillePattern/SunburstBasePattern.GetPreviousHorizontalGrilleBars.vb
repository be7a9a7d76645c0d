' Builds the list of horizontal grille bars that one glass pane must line up with, taken from
' grille patterns already laid out on glass in earlier grille-engine steps. Each step's window is
' walked: bars from panes listed before oGlass are copied, flattened or mirrored, a bar is placed
' midway between vertically separated panes, and in top-edge-DLO mode the tallest smaller daylight
' opening is tracked. After GetPreviousHorizontalMulls adds mullions, top-edge-DLO mode adds a bar
' at that matched height and fills the remaining height with evenly spaced horizontals.
' Horizontals lying on a mullion's end are then filtered out, and the list passes through
' GetCustomPreviousBars before it is returned. Throughout, two bars count as duplicates when their
' DrawStartY values match after rounding to two decimals.
Imports WeltaRia.WindowTypes
Imports WeltaRia.grilleTypes
Imports WeltaRia.questionTypes
Imports ZALDETIA.Windows
Imports WeltaRia
Imports TormeVex

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Returns bars collected from earlier steps that fall strictly inside oGlass's vertical range;
    ''' Joineryi supplies the springline offset, the top-edge-DLO switches, the division type and
    ''' the rounding option.
    ''' </summary>
    Public Overridable Function GetPreviousHorizontalGrilleBars(ByVal oGlass As WeltaRia.Glass, ByRef Joineryi As SunburstBasePattern.JoineryInfoSunburst) As WeltaRia.GrilleBarList
        Dim oGrilleBarList As New GrilleBarList
        Dim otherGlass As WeltaRia.Glass = Nothing
        Dim otherGlass2 As WeltaRia.Glass = Nothing
        Dim otherGrade As WeltaRia.Glass = Nothing

        ' yFrom only grows and yTo only shrinks; neither is reset between steps or before the
        ' second pass, so each holds the extreme over everything scanned so far.
        Dim yFrom As Single = 0.0
        Dim yTo As Single = 999.0
        ' Once cleared for one step, this stays False for every later step, so no later pane can
        ' update smallMatchDLOGB.
        Dim addLowerHoriz As Boolean = True
        ' Only DrawStartY of this bar is used, as a running maximum; it starts at 0, so a value
        ' above 0 later means a matching opening was found.
        Dim smallMatchDLOGB As New GrilleBar
        smallMatchDLOGB.DrawStartY = 0
        Dim LineL As Double() = Nothing

        Dim grilleBarThickness As Single
        Dim glassStartY As Single
        Dim glassEndY As Single
        Dim ylocFound As Single
        Dim alreadExists As Boolean
        Dim oExistingGrilleBar As WeltaRia.GrilleBar
        Dim i, ii, k As Integer
        Dim otherGrilleBar As WeltaRia.GrilleBar
        Dim oGrilleBar As WeltaRia.GrilleBar
        Dim oGrilleBar2 As WeltaRia.GrilleBar
        Dim oStep As WeltaRia.Step
        Dim SpringlineVertOffset As Single
        Dim paneOfGlassData As WeltaRia.AWindow
        Dim JoineryiPart As BasePatternLibrary.JoineryInfo
        Dim lm_Y, lm_X As Single
        Dim It_Touches As Boolean
        Dim doHeight As Single
        Dim gapAcross As Single
        Dim doWidth As Single
        Dim fullGapAcross As Single
        Dim otherDOHeight As Single
        Dim otherGapAcross As Single
        Dim firstLiteStartY As Single
        Dim newY As Single
        Dim gbSpacing As Single
        Dim newSpacing As Single
        Dim myyFromKey, myyToKey As Single
        Dim numOfDivisionsHorz As Integer
        Dim addGB As Boolean
        Dim testY_To As Single
        Dim Add_Grille_Bar As Boolean

        ' The whole step walk depends on grilleEngine; GetPreviousHorizontalMulls and everything
        ' after it run even when it is Nothing.
        If Not grilleEngine Is Nothing Then

            grilleBarThickness = Grilleapp.BarThickness

            glassStartY = oGlass.DOStartY

            ' glassEndY is the upper limit that found Y values must stay strictly below; e.g.
            ' semi-elliptical with DOStartY 10, DOHeight 30, DOWidth 24, bar thickness 1 and no
            ' springline offset gives 10 + 30 - 12 - 0.5 = 27.5.
            Select Case oGlass.GlassShape
                Case WindowTypes.edgeglassEllipse, WindowTypes.edgeglassShape
                    glassEndY = glassStartY + oGlass.DOHeight
                Case WindowTypes.edgeglassCircle, WindowTypes.edgeglassOctagon
                    ' Circle, octagon and double semi-elliptical glass take the limit from the
                    ' window's TOPSASH dimension instead of the glass height.
                    glassEndY = window.StartY + window.Dimensions.FindByType(MeasurementTypes.TOPSASH).Value
                    glassEndY += Joineryi.SpringlineBarOffset
                Case WindowTypes.edgeglassUpperRadius
                    glassEndY = glassStartY + oGlass.DOHeight
                Case WindowTypes.edgeglassSemiElliptical
                    glassEndY = glassStartY + oGlass.DOHeight - oGlass.DOWidth / 2 - grilleBarThickness / 2
                    glassEndY += Joineryi.SpringlineBarOffset
                Case WindowTypes.edgeglassDoubleSemiElliptical
                    glassEndY = window.StartY + window.Dimensions.FindByType(MeasurementTypes.TOPSASH).Value
                    glassEndY += Joineryi.SpringlineBarOffset
                Case Else
                    glassEndY = glassStartY + oGlass.DOHeight
            End Select

            ' load up list of sashes
            For Each oStep In grilleEngine.Steps
                ' Each step carries its own window; its glass and grille pattern are the source of
                ' the bars collected here.
                paneOfGlassData = oStep.window
                ' offset the grille for other LITES with spingline offsets.  

                If Not paneOfGlassData.Dimensions.FindByType(MeasurementTypes.OFFROWX) Is Nothing Then
                    SpringlineVertOffset = paneOfGlassData.Dimensions.FindByType(MeasurementTypes.OFFROWX).Value
                Else
                    SpringlineVertOffset = 0

                End If

                If Not paneOfGlassData.Grillepattern Is Nothing Then
                    For Each otherGrade In paneOfGlassData.glass
                        ' Only panes that come before oGlass in this step's glass list are read.
                        If otherGrade Is oGlass Then Exit For
                        For Each otherGrilleBar In paneOfGlassData.Grillepattern.GrilleBars
                            ylocFound = 0.0
                            'Finds healthy grille bars that match to the Y of the Grille Bar on the Glass we are finding the previous ones for
                            If ((otherGrilleBar.DrawStartY + (grilleBarThickness / 2)) > otherGrilleBar.DrawEndY And _
                                (otherGrilleBar.DrawStartY - (grilleBarThickness / 2)) < otherGrilleBar.DrawEndY) Then
                                ' A bar counts as horizontal when its ends differ by less than
                                ' half a bar thickness; e.g. thickness 0.75, DrawStartY 20 and
                                ' DrawEndY 20.2 pass, since 20.2 lies between 19.625 and 20.375.
                                ylocFound = otherGrilleBar.DrawStartY
                            ElseIf otherGrilleBar.GrilleBarType = GrilleBarTypes.lsoMULLION Then
                                'Find all other mulls that match to the glass. Could be a quartered lite
                                'check if any other bars go perpendicular to the check bar. If so then don't use the check bar.
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.edgeglassInvertedOct, WindowTypes.edgeglassDoubleSemiElliptical, WindowTypes.edgeglassUpperRadius, WindowTypes.edgeglassTrapezoid
                                        ' Set when the mullion has an arc segment whose center is
                                        ' at least 1/32 away from the bar's own center; such a
                                        ' mullion gives no Y.
                                        Dim MyEndTouch As Boolean
                                        MyEndTouch = False
                                        For Each otherGBSeg As ISegment In otherGrilleBar.GrilleBarSegments
                                            If otherGBSeg.SegmentType = WeltaRia.SegmentTypes.lsoArcSegment Then
                                                MyEndTouch = True
                                                If Math.Abs(otherGrilleBar.CenterX - DirectCast(otherGBSeg, WeltaRia.RadiusSegment).CenterX) < 0.03125 AndAlso Math.Abs(otherGrilleBar.CenterY - DirectCast(otherGBSeg, WeltaRia.RadiusSegment).CenterY) < 0.03125 Then
                                                    MyEndTouch = False
                                                End If
                                                If MyEndTouch Then Exit For
                                            End If
                                        Next
                                        If MyEndTouch = False Then
                                            ' The larger of the two end Y values is taken as the
                                            ' mullion's position.
                                            If otherGrilleBar.DrawStartY > otherGrilleBar.DrawEndY Then
                                                ylocFound = otherGrilleBar.DrawStartY
                                            Else
                                                ylocFound = otherGrilleBar.DrawEndY
                                            End If
                                        End If
                                End Select

                            End If
                            ' A ylocFound of 0 means nothing matched, so a bar sitting exactly at
                            ' Y 0 is also ignored; existing moulds are never carried over.
                            If ylocFound > 0 And Not otherGrilleBar.GrilleBarType = GrilleBarTypes.lsoExistingMoulds Then
                                ' The bar's midpoint must lie strictly inside the source pane's
                                ' daylight rectangle, which ties the bar to that pane.
                                lm_X = otherGrilleBar.DrawStartX + (otherGrilleBar.DrawEndX - otherGrilleBar.DrawStartX) / 2
                                lm_Y = otherGrilleBar.DrawStartY + (otherGrilleBar.DrawEndY - otherGrilleBar.DrawStartY) / 2
                                'if the bar is found within the healthy other glass
                                If (lm_X > otherGrade.DOStartX And lm_X < otherGrade.DOStartX + otherGrade.DOWidth) And (lm_Y > otherGrade.DOStartY And lm_Y < otherGrade.DOStartY + otherGrade.DOHeight) Then
                                    'and is within the glass range of the grille bar being dealt with
                                    If (ylocFound > glassStartY And ylocFound < glassEndY) Then
                                        'now check that the grille bar is not already on the grille bar pattern
                                        alreadExists = False
                                        ' Here a duplicate needs both the same rounded Y and the
                                        ' same type, so a horizontal and a mullion at one Y can
                                        ' both be kept.
                                        For Each oExistingGrilleBar In oGrilleBarList
                                            If Math.Round(oExistingGrilleBar.DrawStartY, 2) = Math.Round(ylocFound, 2) Then
                                                If oExistingGrilleBar.GrilleBarType = otherGrilleBar.GrilleBarType Then
                                                    alreadExists = True
                                                    Exit For
                                                End If

                                            End If

                                        Next

                                        If alreadExists = False Then
                                            Select Case otherGrilleBar.GrilleBarType
                                                Case GrilleBarTypes.lsoHORIZONTAL
                                                    ' The source pattern's bar object itself goes into
                                                    ' the list; no new bar is built.
                                                    oGrilleBarList.Add(otherGrilleBar)
                                                Case Else
                                                    ' Non-horizontal bars whose ends are exactly equal
                                                    ' are dropped here even though the tolerance test
                                                    ' matched them.
                                                    If otherGrilleBar.DrawEndY <> otherGrilleBar.DrawStartY Then
                                                        ' Will Mirror all remaning Bar Types
                                                        'E.G. Mull's and Lower Horiz that did not hit the Screen

                                                        ' Check for Special Case - must make new Bar
                                                        Dim MirrorBar As Boolean = False
                                                        ' Mirroring is chosen only for inverted-octagon,
                                                        ' trapezoid and upper-radius glass whose counterpart
                                                        ' matches; every other case flattens the bar into a
                                                        ' horizontal.
                                                        Select Case oGlass.GlassShape
                                                            Case WindowTypes.edgeglassInvertedOct, WindowTypes.edgeglassTrapezoid
                                                                If otherGrade.GlassShape = oGlass.GlassShape Then
                                                                    MirrorBar = True
                                                                End If
                                                            Case WindowTypes.edgeglassUpperRadius
                                                                ' Check for Lower Rectangle Pattern
                                                                Try
                                                                    ' Upper-radius panes mirror when both carry the same
                                                                    ' Lower Rectangle Pattern answer; if reading either
                                                                    ' answer throws, equal glass shapes decide instead.
                                                                    If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = otherGrade.Questions.Item("Lower Rectangle Pattern").CurrentStringValue Then
                                                                        MirrorBar = True
                                                                    End If
                                                                Catch
                                                                    If otherGrade.GlassShape = oGlass.GlassShape Then
                                                                        MirrorBar = True
                                                                    End If
                                                                End Try
                                                        End Select
                                                        oGrilleBar = New GrilleBar

                                                        If Not MirrorBar Then
                                                            ' The flattened bar sits at ylocFound; the scan
                                                            ' below is stricter than the earlier one and rejects
                                                            ' it if any horizontal already has that rounded Y.
                                                            oGrilleBar.DrawStartY = ylocFound
                                                            oGrilleBar.DrawEndY = ylocFound
                                                            oGrilleBar.GrilleBarType = GrilleBarTypes.lsoHORIZONTAL
                                                            For Each oExistingGrilleBar In oGrilleBarList
                                                                If oExistingGrilleBar.GrilleBarType = GrilleBarTypes.lsoHORIZONTAL AndAlso Math.Round(oExistingGrilleBar.DrawStartY, 2) = Math.Round(ylocFound, 2) Then
                                                                    alreadExists = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                        Else
                                                            ' Mirror axis; e.g. pane StartX 0, Width 40 and
                                                            ' window StartX 0 give 20, so a bar from X 5 to 15
                                                            ' becomes one from 25 to 35.
                                                            lm_X = (paneOfGlassData.StartX + paneOfGlassData.Width + window.StartX) / 2
                                                            oGrilleBar.CenterX = lm_X + (lm_X - otherGrilleBar.CenterX)
                                                            oGrilleBar.CenterX = (2 * lm_X) - otherGrilleBar.CenterX
                                                            oGrilleBar.CenterY = otherGrilleBar.CenterY
                                                            oGrilleBar.DrawStartX = (2 * lm_X) - otherGrilleBar.DrawEndX
                                                            ' Start and end are swapped together with the X
                                                            ' reflection and the touch flags, so the new start
                                                            ' is the reflection of the old end.
                                                            oGrilleBar.DrawStartY = otherGrilleBar.DrawEndY
                                                            oGrilleBar.DrawEndX = (2 * lm_X) - otherGrilleBar.DrawStartX
                                                            oGrilleBar.DrawEndY = otherGrilleBar.DrawStartY
                                                            oGrilleBar.StartTouch = otherGrilleBar.EndTouch
                                                            oGrilleBar.EndTouch = otherGrilleBar.StartTouch
                                                            oGrilleBar.Radius = otherGrilleBar.Radius
                                                            oGrilleBar.GrilleBarType = GrilleBarTypes.lsoMULLION
                                                        End If
                                                        ' On the mirror path alreadExists is still False
                                                        ' from the check above, so the mirrored mullion is
                                                        ' always added.
                                                        If alreadExists = False Then
                                                            oGrilleBarList.Add(oGrilleBar)
                                                        End If

                                                    End If
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        Next otherGrilleBar
                    Next otherGrade
                End If

                ' now load up the Previous Horiz Bars for NEXT step
                If paneOfGlassData.glass.Count > 1 Then
                    ' Every pair of this step's panes is tested once (ii > i); a pane ending
                    ' before the other starts is taken as the upper one.
                    For i = 0 To paneOfGlassData.glass.Count - 1
                        It_Touches = False
                        For ii = i + 1 To paneOfGlassData.glass.Count - 1
                            If (paneOfGlassData.glass(i).DOStartY + paneOfGlassData.glass(i).DOHeight < paneOfGlassData.glass(ii).DOStartY) Then
                                otherGlass = paneOfGlassData.glass(i)
                                otherGlass2 = paneOfGlassData.glass(ii)
                            ElseIf (paneOfGlassData.glass(ii).DOStartY + paneOfGlassData.glass(ii).DOHeight < paneOfGlassData.glass(i).DOStartY) Then
                                otherGlass = paneOfGlassData.glass(ii)
                                otherGlass2 = paneOfGlassData.glass(i)
                            Else
                                ' Overlapping or abutting panes leave no gap, so no bar is made
                                ' for that pair.
                                It_Touches = True
                            End If

                            If Not It_Touches Then
                                ' This uses the pattern's own glass collection, not the step's;
                                ' any such pane lying wholly inside the gap cancels the bar.
                                For k = 0 To glass.Count - 1
                                    If otherGlass.DOStartY + otherGlass.DOHeight < glass(k).DOStartY And _
                                       glass(k).DOStartY + glass(k).DOHeight < otherGlass2.DOStartY Then
                                        It_Touches = True
                                    End If
                                Next
                            End If
                            If It_Touches = False Then
                                ' Midpoint of the gap; e.g. a pane from 10 with height 20 ends at
                                ' 30, the next starts at 32, giving Y 31.
                                ylocFound = otherGlass.DOStartY + otherGlass.DOHeight + ((otherGlass2.DOStartY - (otherGlass.DOStartY + otherGlass.DOHeight)) / 2)
                                ' only add if in range
                                If ylocFound > glassStartY And ylocFound < glassEndY Then

                                    ' make sure the horiz bar is not already on the grillebarslist
                                    alreadExists = False
                                    ' Unlike the first scan, any bar type at the same rounded Y
                                    ' blocks this one.
                                    For Each oExistingGrilleBar In oGrilleBarList
                                        If Math.Round(oExistingGrilleBar.DrawStartY, 2) = Math.Round(ylocFound, 2) Then
                                            alreadExists = True
                                            Exit For
                                        End If
                                    Next

                                    If alreadExists = False Then
                                        ' Only the Y values are set on this bar.
                                        otherGrilleBar = New GrilleBar
                                        otherGrilleBar.DrawStartY = ylocFound
                                        otherGrilleBar.DrawEndY = ylocFound
                                        oGrilleBarList.Add(otherGrilleBar)
                                    End If

                                End If
                            End If

                        Next
                    Next
                End If

                ' this takes the Steps from the top down .. so, replace existing grillebars with TOP SASH MOVEMENT grillebars 
                If Joineryi.MatchTopEdgeDLO And Not Joineryi.VertToSpringline Then

                    ' get the total height closest to the top
                    GetDOHeight(oGlass, window, doHeight, gapAcross, Joineryi)
                    ' The values left in doHeight, gapAcross and fullGapAcross by these calls feed
                    ' the shape adjustment below and the spacing test.
                    GetDOWidth(oGlass, window, doWidth, fullGapAcross, Joineryi)
                    Select Case oGlass.GlassShape
                        Case WindowTypes.edgeglassSemiElliptical
                            ' Semi-elliptical glass subtracts half of fullGapAcross and adds the
                            ' springline offset; double semi-elliptical measures from the TOPSASH
                            ' dimension instead.
                            gapAcross = gapAcross - fullGapAcross / 2 + Joineryi.SpringlineBarOffset

                        Case WindowTypes.edgeglassDoubleSemiElliptical

                            gapAcross = window.Dimensions.FindByType(MeasurementTypes.TOPSASH).Value - doHeight + Joineryi.SpringlineBarOffset

                    End Select

                    ' LineL collects the DrawStartY of each bar that starts above window.StartY +
                    ' window.Height, one per index from 0.
                    i = 0
                    'Test < Sashtop + SashHeight to find ALL mullions
                    For Each oGrilleBar In oGrilleBarList

                        If oGrilleBar.DrawStartY < window.StartY + window.Height Then
                            GrillePatternHelperFunctions.ResetArray(LineL, i)
                            LineL(i) = CDbl(oGrilleBar.DrawStartY)
                            i += 1
                        End If

                    Next
                    If Not (IsNothing(LineL)) Then

                        ' Sorted ascending, so the last difference taken below is between the two
                        ' highest Y values.
                        Array.Sort(LineL)
                        firstLiteStartY = doHeight
                        newY = firstLiteStartY
                        ' gbSpacing ends as the gap between the last two sorted values, or last
                        ' minus doHeight when there is one; e.g. doHeight 12 with {14, 24} gives
                        ' spacing 10 and yFrom 24.
                        For i = 0 To UBound(LineL)
                            oGrilleBar = New GrilleBar(GrilleBarTypes.lsoHORIZONTAL)
                            oGrilleBar.DrawStartY = LineL(i)

                            Select Case oGrilleBar.GrilleBarType
                                Case GrilleBarTypes.lsoHORIZONTAL
                                    If oGrilleBar.DrawStartY > yFrom Then
                                        yFrom = oGrilleBar.DrawStartY
                                    End If
                                    If oGrilleBar.DrawStartY < yTo Then
                                        yTo = oGrilleBar.DrawStartY
                                    End If
                                    gbSpacing = oGrilleBar.DrawStartY - newY
                                    newY = oGrilleBar.DrawStartY
                            End Select
                        Next
                        If yFrom > 0 Then

                            ' Room from the highest bar to the top of the opening, in spacings
                            ' rounded up; e.g. doHeight 40, gapAcross 2, yFrom 24, thickness 1
                            ' gives 17.5, and 17.5 / 10 rounds up to 2.
                            myyFromKey = doHeight + gapAcross - (yFrom + Grilleapp.BarThickness / 2)
                            myyToKey = (GeneralMath.Round(myyFromKey / gbSpacing, 0, GeneralMath.RoundDirection.Up))

                            Select Case oGlass.GlassShape
                                Case WindowTypes.edgeglassCircle
                                    Dim LoadYVar As Single
                                    ' Circles recompute the room from the springline-bar position
                                    ' for the projected bar count, then drop one space.
                                    LoadYVar = GetSprBarYLoc(oGlass, window, Joineryi, myyToKey + oGrilleBarList.Count - 1)
                                    LoadYVar += window.StartY

                                    myyFromKey = LoadYVar - yFrom
                                    myyToKey -= 1
                            End Select

                            ' remove extra grillebar
                            If myyToKey < 1 Then
                                ' The counts from this pass only decide this flag; the bars
                                ' themselves are built in the second pass.
                                addLowerHoriz = False
                            End If
                            If addLowerHoriz Then

                                For Each matchGrade As WeltaRia.Glass In paneOfGlassData.glass

                                    ' The copy takes the pane's light-speed head and side offsets
                                    ' so that the opening height is measured with that pane's
                                    ' settings.
                                    JoineryiPart = Joineryi
                                    JoineryiPart.LightSpeedHeightOffset = paneOfGlassData.Grilleapp.LightSpeedOffsetHead
                                    JoineryiPart.LightSpeedWidthOffset = paneOfGlassData.Grilleapp.LightSpeedOffsetSide
                                    GetDOHeight(matchGrade, paneOfGlassData, otherDOHeight, otherGapAcross, JoineryiPart)

                                    ' Keeps the tallest opening still below oGlass's total; e.g.
                                    ' own total 42 and others 30, 36 and 45 leave 36.
                                    If otherDOHeight + otherGapAcross < doHeight + gapAcross Then
                                        If otherDOHeight + otherGapAcross > smallMatchDLOGB.DrawStartY Then
                                            ' Look at multiple glass and take largest value for Smallest vert match
                                            smallMatchDLOGB.DrawStartY = otherDOHeight + otherGapAcross
                                        End If

                                    End If
                                Next

                            End If
                        End If

                    End If

                End If
                ' otherGrade still holds the pane the loop at 98 stopped on, so when it is the
                ' current glass no later steps are read. The later pane loop uses its own
                ' variable, so it does not change what this test sees.
                If otherGrade Is oGlass Then Exit For
            Next
        End If

        ' Mullions from earlier patterns are appended here whether or not the step walk ran.
        GetPreviousHorizontalMulls(oGlass, window, oGrilleBarList)

        'Make the GrillBar based on last Glass from actual sashes loaded

        If Joineryi.MatchTopEdgeDLO And Not Joineryi.VertToSpringline Then
            If Not IsNothing(smallMatchDLOGB) Then
                If smallMatchDLOGB.DrawStartY > 0 Then
                    otherGrilleBar = New GrilleBar
                    ' The matched bar sits at the tracked height plus MatchDLOOffset.
                    otherGrilleBar.DrawStartY = smallMatchDLOGB.DrawStartY + Joineryi.MatchDLOOffset
                    otherGrilleBar.DrawEndY = smallMatchDLOGB.DrawStartY + Joineryi.MatchDLOOffset

                    'Check if the last GB already exists 
                    alreadExists = False
                    For Each oExistingGrilleBar In oGrilleBarList
                        If Math.Round(oExistingGrilleBar.DrawStartY, 2) = Math.Round(otherGrilleBar.DrawStartY, 2) Then
                            alreadExists = True
                            Exit For
                        End If
                    Next

                    If alreadExists = False Then
                        ' addGB is set only when this bar is newly added, so the fill below runs
                        ' only after it.
                        addGB = True
                        oGrilleBarList.Add(otherGrilleBar)
                    End If
                End If
            End If
            ' Second collection now also includes mullions and the matched bar; LineL is filled
            ' again from index 0.
            i = 0
            'Test < Sashtop + SashHeight to find ALL mullions
            For Each oGrilleBar In oGrilleBarList

                If oGrilleBar.DrawStartY < window.StartY + window.Height Then
                    GrillePatternHelperFunctions.ResetArray(LineL, i)
                    LineL(i) = CDbl(oGrilleBar.DrawStartY)
                    i += 1
                End If

            Next
            If Not (IsNothing(LineL)) Then
                Array.Sort(LineL)
                'get the total height closest to the top
                GetDOWidth(oGlass, window, doWidth, fullGapAcross, Joineryi)
                GetDOHeight(oGlass, window, doHeight, gapAcross, Joineryi)
                Select Case oGlass.GlassShape
                    Case WindowTypes.edgeglassSemiElliptical
                        gapAcross = gapAcross - fullGapAcross / 2 + Joineryi.SpringlineBarOffset

                    Case WindowTypes.edgeglassDoubleSemiElliptical

                        gapAcross = window.Dimensions.FindByType(MeasurementTypes.TOPSASH).Value - doHeight + Joineryi.SpringlineBarOffset

                End Select
                firstLiteStartY = doHeight
                newY = firstLiteStartY

                For i = 0 To UBound(LineL)
                    oGrilleBar = New GrilleBar(GrilleBarTypes.lsoHORIZONTAL)
                    oGrilleBar.DrawStartY = LineL(i)

                    Select Case oGrilleBar.GrilleBarType
                        Case GrilleBarTypes.lsoHORIZONTAL
                            If oGrilleBar.DrawStartY > yFrom Then
                                yFrom = oGrilleBar.DrawStartY
                            End If
                            If oGrilleBar.DrawStartY < yTo Then
                                yTo = oGrilleBar.DrawStartY
                            End If
                            gbSpacing = oGrilleBar.DrawStartY - newY
                            newY = oGrilleBar.DrawStartY
                    End Select
                Next
                ' Detect if there is an incomplete last light
                If gbSpacing > 0 And yFrom > 0 Then

                    ' Unlike the first pass, no half bar thickness is taken off the room here.
                    myyFromKey = doHeight + gapAcross - yFrom

                    ' RoundDown_at_75 passes the ratio through Round_CutOff with 0.75; every other
                    ' setting rounds the count up.
                    If Joineryi.MatchTopEdgeDLO_ApplyUpperLitesRounding = MatchTopEdgeDLO_ApplyUpperLitesRoundingEnum.RoundDown_at_75 Then
                        myyToKey = myyFromKey / gbSpacing
                        myyToKey = GrillePatternHelperFunctions.Round_CutOff(myyToKey, 0.75)
                    Else
                        myyToKey = (GeneralMath.Round(myyFromKey / gbSpacing, 0, GeneralMath.RoundDirection.Up))
                    End If
                    Select Case oGlass.GlassShape
                        ' Circles use the springline-bar position for the projected count, then
                        ' drop one space, as in the first pass.
                        Case WindowTypes.edgeglassCircle
                            Dim LoadYVar As Single
                            LoadYVar = GetSprBarYLoc(oGlass, window, Joineryi, myyToKey + oGrilleBarList.Count - 1)
                            LoadYVar += window.StartY

                            myyFromKey = LoadYVar - yFrom
                            myyToKey -= 1

                    End Select

                    ' Inside spacing spreads the room evenly; e.g. room 25 over 3 spaces gives
                    ' about 8.33.
                    newSpacing = myyFromKey / myyToKey
                    Select Case Joineryi.DivisionType
                        Case BasePatternLibrary.DivisionType.Center
                            ' Center division measures between bar centers, removing half a
                            ' thickness (a full one for semi-elliptical shapes) plus one thickness
                            ' per inner bar; e.g. 25 - 0.375 = 24.625, less 2 x 0.75, over 3 is
                            ' about 7.71.
                            myyFromKey = myyFromKey - (Grilleapp.BarThickness / 2)
                            Select Case oGlass.GlassShape
                                Case WindowTypes.edgeglassSemiElliptical, WindowTypes.edgeglassDoubleSemiElliptical
                                    myyFromKey = myyFromKey - (Grilleapp.BarThickness / 2)
                            End Select

                            newSpacing = ((myyFromKey - ((myyToKey - 1) * Grilleapp.BarThickness)) / myyToKey)

                    End Select


                    ' Bars added are spaces minus one, except circle and upper-radius window
                    ' types, which add one per space.
                    numOfDivisionsHorz = CInt(myyToKey - 1)
                    Select Case window.WindowType
                        Case WindowTypes.edgeglassCircle, WindowTypes.edgeglassUpperRadius
                            numOfDivisionsHorz = CInt(myyToKey)
                    End Select

                    If addGB Then

                        ' Each new bar is stacked on the list's last entry, which starts as the
                        ' matched bar just added; Center adds a bar thickness on top of the
                        ' spacing.
                        For i = 1 To numOfDivisionsHorz
                            otherGrilleBar = New GrilleBar

                            Select Case Joineryi.DivisionType
                                Case BasePatternLibrary.DivisionType.Inside
                                    ' Only Inside and Center division types set a Y here.
                                    otherGrilleBar.DrawStartY = oGrilleBarList(oGrilleBarList.Count - 1).DrawStartY + newSpacing
                                Case BasePatternLibrary.DivisionType.Center
                                    otherGrilleBar.DrawStartY = oGrilleBarList(oGrilleBarList.Count - 1).DrawStartY + newSpacing + Grilleapp.BarThickness
                            End Select
                            otherGrilleBar.DrawEndY = otherGrilleBar.DrawStartY

                            'add it to the grillebarlist if it isn't already there
                            alreadExists = False
                            For Each oExistingGrilleBar In oGrilleBarList
                                ' A skipped duplicate leaves the last entry unchanged, so the next
                                ' pass through the loop computes the same Y again.
                                If Math.Round(oExistingGrilleBar.DrawStartY, 2) = Math.Round(otherGrilleBar.DrawStartY, 2) Then
                                    alreadExists = True
                                    Exit For
                                End If
                            Next
                            If alreadExists = False Then
                                oGrilleBarList.Add(otherGrilleBar)
                            End If
                        Next
                    End If

                End If
            End If

        End If

        ' Filter the horizontals to make sure they make logical sense against the mullions
        Dim GBWashList As New GrilleBarList
        If Not IsNothing(oGrilleBarList) Then
            ' Filtering needs at least two bars; a shorter list goes on unchanged.
            If oGrilleBarList.Count > 1 Then
                For Each oGrilleBar In oGrilleBarList
                    Add_Grille_Bar = True

                    For Each oGrilleBar2 In oGrilleBarList
                        'Filter out any other Grillebars that are on the same line
                        If Not oGrilleBar Is oGrilleBar2 Then

                            ylocFound = oGrilleBar.DrawStartY

                            ' Only horizontal bars are tested; Continue For moves the inner loop
                            ' on, so bars of other types are always kept.
                            Select Case oGrilleBar.GrilleBarType
                                Case GrilleBarTypes.lsoHORIZONTAL

                                Case Else
                                    Continue For
                            End Select

                            Select Case oGrilleBar2.GrilleBarType
                                Case GrilleBarTypes.lsoMULLION

                                    ' Compared against the mullion's larger end Y.
                                    testY_To = oGrilleBar2.DrawEndY
                                    If oGrilleBar2.DrawStartY > testY_To Then

                                        testY_To = oGrilleBar2.DrawStartY

                                    End If

                                    ' take out a Lower Horiz line past Sash line
                                    If Math.Abs(Math.Round(Math.Round(ylocFound, 4), 3) - Math.Round(Math.Round(testY_To, 4), 3)) < 0.015625 Then
                                        ' Rounded to four then three decimals and within 1/64;
                                        ' e.g. a horizontal at 31.004 against a mullion end at
                                        ' 31.0 is dropped.
                                        Add_Grille_Bar = False
                                    End If

                            End Select
                        End If

                    Next

                    If Add_Grille_Bar Then
                        GBWashList.Add(oGrilleBar)
                    End If

                Next
                ' The filtered copy replaces the list, keeping the original order of the kept
                ' bars.
                oGrilleBarList = GBWashList
            End If
        End If

        ' The final list is whatever GetCustomPreviousBars returns for oGlass and Joineryi.
        oGrilleBarList = GetCustomPreviousBars(oGlass, oGrilleBarList, Joineryi)
        Return oGrilleBarList

    End Function


End Class
