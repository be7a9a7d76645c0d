' Lays out the horizontal and vertical grille bars for one piece of arched (Gothic-family) glass
' and adds them to the shared bar lists held in an ApplyLayoutPropertiesGothic instance.
' ApplyHorizontalBars can place a springline bar, or a phantom one that is kept but not added to
' the lists. It then spaces or copies the other horizontal bar positions, optionally snaps them to
' a tolerance, and builds the bars. ApplyVerticalBars reads the springline bar, its saved original
' and TempSide left in the same properties object, so the horizontal pass has to run first for
' vertical bars to stop at the springline. Bar positions are kept relative to window.StartX/StartY
' and are converted back to absolute coordinates when each GrilleBar is built.
Imports WeltaRia

Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

#Region " Sub: Apply"

    ''' <summary>
    ''' applylayoutProperties is passed ByRef and is the only output: sprlinebar, OrigSprLineBar,
    ''' TempSide, TempEndY, BarYLoc, oGBList and HorizontalBarList are all written here for later
    ''' use, including by ApplyVerticalBars.
    ''' </summary>
    Private Sub ApplyHorizontalBars(ByVal oglass As Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesGothic)
        Dim maxSpecifyYLoc As Single
        Dim gbElem As GrilleBar = Nothing
        Dim NumHorzBars As Integer = 0
        Dim i As Integer = 0
        Dim actualBarWidth As Single = 0
        Dim HorizontalBars As GrilleBarList = Nothing
        Dim TotalBarLength As Single = 0
        Dim tolerance As Single
        Dim delta As Single
        Dim xLocationDiffs() As Single
        Dim joinery As JoineryInfoGothic = Nothing
        Dim LowerRectPatternQuestion As Question = Nothing
        ' The joinery settings supply the springline offset, division type, rounding tolerance and
        ' VertToSpringline flag that drive every branch below.
        joinery = GetJoineryTypeForPatternGothic(oglass)
        LowerRectPatternQuestion = oglass.Questions.Item("Lower Rectangle Pattern")
        ' A visible "Lower Rectangle Pattern" answer containing "Phantom" turns on the phantom
        ' springline bar: it is computed and remembered, but never added to the bar lists, so
        ' vertical bars can still end against it.
        If Not IsNothing(LowerRectPatternQuestion) AndAlso LowerRectPatternQuestion.Visible Then
            If InStr(LowerRectPatternQuestion.CurrentStringValue, "Phantom") > 0 Then
                applylayoutProperties.PhantomSprlineBar = True
            End If
        End If
        ' Nothing is laid out when NumHigh is zero or less.
        If applylayoutProperties.NumHigh > 0 Then
            Select Case applylayoutProperties.GlassShape
                Case WindowTypes.DORectangleProfile
                Case WindowTypes.DOEqualRadiusGothicProfile
                Case WindowTypes.DOUnequalRadiusGothicProfile
                ' For these shapes the springline bar sits at the current TempSide and spans
                ' DOStartX to DOEndX, so a positive width always triggers the springline bar block
                ' below.
                Case WindowTypes.DOEqualRadiusV_CutProfile, _
                    WindowTypes.DOUnequalRadiusV_CutProfile, WindowTypes.DOCircleSingleLiteProfile
                    ' do the midrail
                    applylayoutProperties.BarStartX = applylayoutProperties.DOStartX
                    applylayoutProperties.BarStartY = applylayoutProperties.TempSide
                    applylayoutProperties.BarEndX = applylayoutProperties.DOEndX
                    applylayoutProperties.BarEndY = applylayoutProperties.TempSide
                    'do the initial horizontal bars (also the dipper if applicable)
                    actualBarWidth = (applylayoutProperties.BarEndX - applylayoutProperties.BarStartX)
                ' Arch and double-lite shapes get a springline bar only when the lower rectangle
                ' pattern is "Yes" (compared case-insensitively) or phantom; otherwise Exit Select
                ' leaves actualBarWidth at 0 and no springline bar is built.
                Case WindowTypes.DOGothicArchProfile, WindowTypes.DOMotorArchProfile, _
                WindowTypes.DOCircleDoubleLiteProfile

                    ' for all Cases we want the lower rectangle pattern
                    If Not (UCase(oglass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue) = UCase("Yes") _
                        Or applylayoutProperties.PhantomSprlineBar) Then
                        Exit Select
                    Else
                        ' do the midrail
                        NumHorzBars = CInt(oglass.Questions.Item("Number High").CurrentFloatValue)
                    End If
                    'do the initial horizontal bars (also the dipper if applicable)
                    applylayoutProperties.TempSide = GetSprBarYLoc(oglass, window, joinery, NumHorzBars)

                    ' TempSide now comes from GetSprBarYLoc, so the bar is placed at the computed
                    ' springline height rather than any earlier TempSide.
                    applylayoutProperties.BarStartX = applylayoutProperties.DOStartX
                    applylayoutProperties.BarStartY = applylayoutProperties.TempSide
                    applylayoutProperties.BarEndX = applylayoutProperties.DOEndX
                    applylayoutProperties.BarEndY = applylayoutProperties.TempSide
                    ' With horizontal bars brought through, the width stays 0, so no springline
                    ' bar is built here; the lowest brought-through bar takes its role near the
                    ' end of this method.
                    If Not applylayoutProperties.BHorzThrough Then
                        actualBarWidth = applylayoutProperties.BarEndX - applylayoutProperties.BarStartX
                    End If
                Case WindowTypes.DOSemiCircleProfile

            End Select

            ' Shapes not handled above (rectangle, the radius Gothics, semicircle and any other
            ' value) leave actualBarWidth at 0 and skip the springline bar.
            If actualBarWidth > 0 Then
                ' The bar itself is always moved by SpringlineBarOffset, while TempSide, which
                ' later becomes the end of the vertical bars, only moves when vertical bars do not
                ' run to the springline and the bar is not a phantom.
                applylayoutProperties.BarStartY += joinery.SpringlineBarOffset
                If joinery.VertToSpringline Or applylayoutProperties.PhantomSprlineBar Then
                    'Do not shift the height when creating dummy spr lines (for vertical bar drawing)
                Else
                    applylayoutProperties.TempSide += joinery.SpringlineBarOffset
                End If

                ' When specified Y locations exist, the largest positive one replaces both the
                ' offset bar position and TempSide. maxSpecifyYLoc starts at 0, so an array of
                ' only zero or negative values leaves the computed position unchanged.
                If Not (applylayoutProperties.SpecifyYLocs Is Nothing) AndAlso UBound(applylayoutProperties.SpecifyYLocs) >= 0 Then
                    For i = 0 To UBound(applylayoutProperties.SpecifyYLocs)
                        If applylayoutProperties.SpecifyYLocs(i) > maxSpecifyYLoc Then
                            maxSpecifyYLoc = applylayoutProperties.SpecifyYLocs(i)
                        End If
                    Next
                    If maxSpecifyYLoc > 0 Then
                        applylayoutProperties.BarStartY = maxSpecifyYLoc
                        applylayoutProperties.TempSide = applylayoutProperties.BarStartY
                    End If
                End If


                ' The springline bar is built from the glass's horizontal centre with angle 0; its
                ' Y is made absolute by adding window.StartY.
                applylayoutProperties.sprlinebar = GetLineGrilleBar(oglass.StartX + oglass.Width / 2, _
                CSng(applylayoutProperties.BarStartY + window.StartY), 0, applylayoutProperties.BarThickness, _
                oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, _
                joinery)
                ' Reset so the springline width is not reused as a bar length later in this
                ' method.
                actualBarWidth = 0

                ' A phantom bar stays only in sprlinebar and OrigSprLineBar, so it is never drawn
                ' or counted as a horizontal bar.
                If Not applylayoutProperties.PhantomSprlineBar Then
                    applylayoutProperties.oGBList.Add(applylayoutProperties.sprlinebar)
                    applylayoutProperties.HorizontalBarList.Add(applylayoutProperties.sprlinebar)
                End If
                ' OrigSprLineBar is the reference ApplyVerticalBars uses to rebuild the springline
                ' bar for each vertical bar, so it must hold the bar as first placed.
                If joinery.VertToSpringline Or applylayoutProperties.PhantomSprlineBar Then
                    'Save the original
                    applylayoutProperties.OrigSprLineBar = applylayoutProperties.sprlinebar
                End If
            End If

            ' NumHigh is the number of panes stacked vertically; the spacing code below places
            ' NumHigh - 1 bars between them.
            NumHorzBars = applylayoutProperties.NumHigh

            ' Array assignment shares the same array, so writes to BarYLoc below also change
            ' SpecifyYLocs.
            If Not (applylayoutProperties.SpecifyYLocs Is Nothing) Then
                applylayoutProperties.BarYLoc = applylayoutProperties.SpecifyYLocs
            End If

            ' A single pane with no brought-through bars needs no extra horizontal bars, so only
            ' the springline bar (if any) exists.
            If applylayoutProperties.NumHigh > 1 Or applylayoutProperties.BHorzThrough Then
                NumHorzBars = applylayoutProperties.NumHigh

                ' TempEndY is the bottom limit for spacing. With Open division it stops at the
                ' springline bar's near edge (half a thickness before its centre); with other
                ' division types it stops at the centre; with no springline bar it is the bottom
                ' of the DO area.
                If Not IsNothing(applylayoutProperties.sprlinebar) Then
                    If joinery.DivisionType = DivisionType.Open Then
                        applylayoutProperties.TempEndY = applylayoutProperties.sprlinebar.DrawStartY - applylayoutProperties.BarThickness / 2
                    Else
                        applylayoutProperties.TempEndY = applylayoutProperties.sprlinebar.DrawStartY
                    End If
                Else
                    applylayoutProperties.TempEndY = oglass.DOStartY + oglass.DOHeight
                End If

                ' Each index of BarYLoc is passed to ResetArray before it is written, starting
                ' here with index 0.
                ResetArray(applylayoutProperties.BarYLoc, 0)

                If Not applylayoutProperties.BHorzThrough Then
                    ' Specified locations are used as given only when the division type contains
                    ' "Specify"; otherwise they are replaced by the computed spacing.
                    If InStr(oglass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") > 0 And Not applylayoutProperties.SpecifyYLocs Is Nothing Then
                        applylayoutProperties.BarYLoc = applylayoutProperties.SpecifyYLocs
                    ElseIf NumHorzBars > 1 Then
                        ' Open division spaces clear gaps equally after subtracting the bar
                        ' thicknesses. Example: TempStartY 0, TempEndY 100, 3 panes, thickness 1
                        ' gives gap (100 - 2) / 3 = 32.667, so the bar centres are 33.167 and
                        ' 66.833, leaving 32.667 between each pair of edges and the ends.
                        If joinery.DivisionType = DivisionType.Open Then
                            'Open layouts
                            TotalBarLength = (applylayoutProperties.TempEndY - applylayoutProperties.TempStartY - _
                            (NumHorzBars - 1) * applylayoutProperties.BarThickness) / NumHorzBars
                            applylayoutProperties.BarYLoc(0) = CSng(applylayoutProperties.TempStartY + _
                            TotalBarLength + applylayoutProperties.BarThickness / 2)
                            ' Stored relative to window.StartY; window.StartY is added back when
                            ' the GrilleBar is built.
                            applylayoutProperties.BarYLoc(0) -= window.StartY

                            ' Each further centre is one gap plus one thickness below the previous
                            ' one; the loop stops at NumHorzBars - 2, giving NumHorzBars - 1 bars
                            ' in total.
                            For i = 1 To NumHorzBars - 2
                                ResetArray(applylayoutProperties.BarYLoc, i)
                                applylayoutProperties.BarYLoc(i) = CSng(applylayoutProperties.BarYLoc(i - 1) + _
                                TotalBarLength + applylayoutProperties.BarThickness)

                            Next
                        ElseIf joinery.DivisionType = DivisionType.Point Then
                            'Unequal intervals
                            TotalBarLength = (applylayoutProperties.TempEndY - applylayoutProperties.TempStartY) / NumHorzBars
                            ' Point division spaces bar centres at equal steps and ignores
                            ' thickness. Example: span 0 to 90 with 3 panes gives a step of 30 and
                            ' centres at 30 and 60.
                            applylayoutProperties.BarYLoc(0) = CSng(applylayoutProperties.TempStartY + TotalBarLength)
                            applylayoutProperties.BarYLoc(0) -= window.StartY

                            For i = 1 To NumHorzBars - 2
                                ResetArray(applylayoutProperties.BarYLoc, i)
                                applylayoutProperties.BarYLoc(i) = CSng(applylayoutProperties.BarYLoc(i - 1) + _
                                TotalBarLength)

                            Next

                        End If
                    End If

                Else
                    'Bring Horizontal bars through
                    'For Circle and Single Lite Profile
                    HorizontalBars = GetPreviousHorizontalGrilleBars(oglass)
                    i = 0
                    ' Positions are copied from bars already on the previous glass. The index
                    ' follows the source list, so a spandrel entry leaves its slot unwritten here,
                    ' and zero or negative slots are skipped when drawing below.
                    For i = 0 To HorizontalBars.Count - 1
                        gbElem = HorizontalBars.Item(i)
                        If gbElem.GrilleBarType <> GrilleBarTypes.Spandrel Then
                            ResetArray(applylayoutProperties.BarYLoc, i)
                            applylayoutProperties.BarYLoc(i) = gbElem.DrawStartY - window.StartY
                        End If
                    Next
                End If

                ' Rounding runs only when there are locations, the joinery asks for it and the
                ' tolerance is non-zero, which also keeps the division by tolerance below safe.
                If UBound(applylayoutProperties.BarYLoc) >= 0 AndAlso joinery.RoundBarYLocationsfromGlass _
                    AndAlso joinery.RoundBarLocationsTolerance <> 0 Then
                    'If the bar locations from are to be rounded to nearest tolerance
                    'Get the distances from the bar location to grille pattern location
                    'if a Sprline bar is present set the distance to sprline bar location
                    tolerance = joinery.RoundBarLocationsTolerance
                    ' The diffs array holds segment lengths: from the glass top to the first bar,
                    ' between bars, then from the last bar to the bottom. With a springline bar it
                    ' is grown by one to split that last segment at the springline.
                    ReDim xLocationDiffs(UBound(applylayoutProperties.BarYLoc) + 1)
                    For i = 0 To UBound(applylayoutProperties.BarYLoc)
                        If i = 0 Then
                            xLocationDiffs(i) = applylayoutProperties.BarYLoc(i) - oglass.StartY
                        Else
                            xLocationDiffs(i) = applylayoutProperties.BarYLoc(i) - applylayoutProperties.BarYLoc(i - 1)
                        End If
                        If i = UBound(applylayoutProperties.BarYLoc) Then
                            If Not (applylayoutProperties.sprlinebar Is Nothing) Then
                                ReDim Preserve xLocationDiffs(UBound(xLocationDiffs) + 1)
                                xLocationDiffs(i + 1) = applylayoutProperties.sprlinebar.DrawStartY - applylayoutProperties.BarYLoc(i)
                                xLocationDiffs(i + 2) = oglass.StartY + oglass.Height - applylayoutProperties.sprlinebar.DrawStartY
                            Else
                                xLocationDiffs(i + 1) = oglass.StartY + oglass.Height - applylayoutProperties.BarYLoc(i)
                            End If
                        End If
                    Next

                    delta = 0
                    ' Only inner segments are snapped to multiples of tolerance, with CLng
                    ' rounding to the nearest whole number of steps, and the removed remainders
                    ' are summed in delta. Example: tolerance 0.5 and a gap of 10.6 gives 21 steps
                    ' = 10.5, adding 0.1 to delta. With a single bar and no springline bar, this
                    ' loop does not run.
                    For i = 1 To UBound(xLocationDiffs) - 1
                        'Use Integer Divison to find the quotient and the amount left over
                        'Input into DeltaLeftOver and assign the quotient to the location
                        delta += xLocationDiffs(i) - CLng(xLocationDiffs(i) / tolerance) * tolerance
                        xLocationDiffs(i) = CLng(xLocationDiffs(i) / tolerance) * tolerance
                    Next

                    ' The whole stack is rebuilt from diffs(0) onward, so adding all of delta to
                    ' the first segment shifts every bar by the total remainder. The last bar's
                    ' gap to the springline bar then also becomes the rounded value.
                    If Not applylayoutProperties.sprlinebar Is Nothing Then
                        'Do Not take all delta amount to have the bar located at other side
                        xLocationDiffs(0) += delta
                    Else
                        ' Without a springline bar, the stack moves by only half of delta,
                        ' splitting the leftover between the top and bottom margins; the last diff
                        ' is not read again when rebuilding.
                        xLocationDiffs(0) += delta / 2
                        xLocationDiffs(UBound(xLocationDiffs)) += delta / 2
                    End If

                    ' Positions are rebuilt cumulatively from oglass.StartY, so rounded gaps
                    ' between neighbouring bars are kept exactly.
                    For i = 0 To UBound(applylayoutProperties.BarYLoc)
                        If i = 0 Then
                            applylayoutProperties.BarYLoc(i) = oglass.StartY + xLocationDiffs(i)
                        Else
                            applylayoutProperties.BarYLoc(i) = applylayoutProperties.BarYLoc(i - 1) + xLocationDiffs(i)
                        End If
                    Next
                End If

                If UBound(applylayoutProperties.BarYLoc) >= 0 Then
                    ' Bars are built only for a "Yes" answer (matched case-sensitively here) or a
                    ' phantom springline bar; otherwise the positions are computed but not built.
                    If oglass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = _
                    "Yes" Or applylayoutProperties.PhantomSprlineBar Then

                        For i = 0 To UBound(applylayoutProperties.BarYLoc)
                            'The actual length of the bar is set to 0 because
                            'the length of the added GrilleBar is provided in the Else part of If
                            actualBarWidth = 0   'Do not add the length since it is in GBList
                            ' Zero or negative positions, including unwritten slots, produce no
                            ' bar.
                            If applylayoutProperties.BarYLoc(i) > 0 Then


                                ' With specified locations, the last one is built only when there
                                ' is no springline bar, because the largest specified value was
                                ' already used for the springline bar above.
                                If i = UBound(applylayoutProperties.BarYLoc) And _
                                InStr(oglass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") > 0 And Not _
                                  applylayoutProperties.SpecifyYLocs Is Nothing _
                                        And Not applylayoutProperties.BHorzThrough Then
                                    'sprline bar not drawn
                                    If applylayoutProperties.sprlinebar Is Nothing Then
                                        applylayoutProperties.BarStartX = applylayoutProperties.DOStartX
                                        applylayoutProperties.BarEndX = applylayoutProperties.DOEndX
                                        actualBarWidth = applylayoutProperties.BarEndX - _
                                         applylayoutProperties.BarStartX
                                    End If

                                Else

                                    ' Every other bar spans the full DO width.
                                    applylayoutProperties.BarStartX = applylayoutProperties.DOStartX
                                    applylayoutProperties.BarEndX = applylayoutProperties.DOEndX
                                    actualBarWidth = applylayoutProperties.BarEndX - _
                                     applylayoutProperties.BarStartX

                                End If


                                If actualBarWidth > 0 Then
                                    ' The new bar is read back as the last oGBList item, so the
                                    ' same object goes into both lists.
                                    applylayoutProperties.oGBList.Add(GetLineGrilleBar(oglass.StartX + oglass.Width / 2, _
                                    CSng(applylayoutProperties.BarYLoc(i) + window.StartY), 0, applylayoutProperties.BarThickness, _
                                    oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, _
                                    joinery))
                                    'Add the inserted crossbar to the list of horizontal bars
                                    'Horizontal bar list is not sorted, hence last is correct for this instance
                                    applylayoutProperties.HorizontalBarList.Add(applylayoutProperties.oGBList.Item(applylayoutProperties.oGBList.Count - 1))
                                    actualBarWidth = 0
                                End If
                            End If
                        Next
                        'If the glass shape is am Arched Lite then draw a GB at the top where the horizontal 
                        'Bar(s) were laid out
                        Select Case applylayoutProperties.GlassShape
                            ' For arch shapes with bars brought through, the bar with the largest
                            ' DrawStartY becomes sprlinebar and sets TempSide (relative to
                            ' window.StartY), so ApplyVerticalBars ends vertical bars there.
                            Case WindowTypes.DOGothicArchProfile, WindowTypes.DOMotorArchProfile, WindowTypes.DOCircleDoubleLiteProfile
                                If applylayoutProperties.BHorzThrough Then
                                    'Find the last horizontal bar added 
                                    Dim lastHorzGB As GrilleBar = Nothing
                                    For Each gbElem In applylayoutProperties.HorizontalBarList
                                        If lastHorzGB Is Nothing OrElse gbElem.DrawStartY > lastHorzGB.DrawStartY Then
                                            lastHorzGB = gbElem
                                        End If
                                    Next
                                    If Not IsNothing(lastHorzGB) Then
                                        applylayoutProperties.sprlinebar = lastHorzGB
                                        applylayoutProperties.TempSide = applylayoutProperties.sprlinebar.DrawStartY
                                        applylayoutProperties.TempSide -= window.StartY
                                    End If
                                End If
                            Case Else

                        End Select

                    End If

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Lays out NumWide - 1 vertical bars and builds them from DOStartY down to the springline bar
    ''' or TempSide left by ApplyHorizontalBars, adding each one to VerticalBarList and oGBList.
    ''' </summary>
    Private Sub ApplyVerticalBars(ByVal oGlass As Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesGothic)
        Dim actualBarwidth As Single = 0
        Dim noVtsbars As Integer
        Dim i As Integer = 0
        Dim GbElem As GrilleBar = Nothing
        Dim TotalBarLength As Single = 0
        Dim TempVertLine As Boolean = False
        Dim donevtsbars As Boolean = False
        Dim hrzGBList As GrilleBarList = Nothing
        Dim joinery As JoineryInfoGothic = Nothing
        joinery = GetJoineryTypeForPatternGothic(oGlass)
        ' A single column needs no vertical bars.
        If applylayoutProperties.NumWide > 1 Then
            noVtsbars = applylayoutProperties.NumWide

            If applylayoutProperties.BVertThrough = False Then
                ' Specified X locations take priority only when bars are not brought through, and
                ' they are used unchanged.
                If Not (applylayoutProperties.SpecifyXLocs Is Nothing) AndAlso _
                UBound(applylayoutProperties.SpecifyXLocs) >= 0 Then
                    applylayoutProperties.BarXLoc = applylayoutProperties.SpecifyXLocs
                ElseIf (applylayoutProperties.GlassShape = WindowTypes.DOSemiCircleSingleLiteProfile And _
                        window.Width < window.Height) Or _
                        (Not applylayoutProperties.GlassShape = WindowTypes.DOSemiCircleSingleLiteProfile) Then
                    ' Same clear-gap spacing as the horizontal Open case, across DivWidth from
                    ' DivStartX. Example: DivWidth 60, 3 columns, thickness 1.5 gives gap 19, so
                    ' the centres are DivStartX + 19.75 and DivStartX + 40.25.
                    ResetArray(applylayoutProperties.BarXLoc, 0)
                    If noVtsbars > 1 Then
                        TotalBarLength = (applylayoutProperties.DivWidth - _
                        (noVtsbars - 1) * applylayoutProperties.DivBarThickness) / noVtsbars
                        applylayoutProperties.BarXLoc(0) = applylayoutProperties.DivStartX + _
                        TotalBarLength + applylayoutProperties.DivBarThickness / 2

                        For i = 1 To noVtsbars - 2
                            ResetArray(applylayoutProperties.BarXLoc, i)
                            applylayoutProperties.BarXLoc(i) = applylayoutProperties.BarXLoc(i - 1) + _
                            TotalBarLength + applylayoutProperties.DivBarThickness
                        Next
                    End If
                Else
                    ' For a semicircle single lite that is not narrower than it is tall, the
                    ' spacing span is TempStartY to TempEndY rather than DivWidth.
                    ResetArray(applylayoutProperties.BarXLoc, 0)
                    If noVtsbars > 1 Then
                        TotalBarLength = (applylayoutProperties.TempEndY - applylayoutProperties.TempStartY - _
                        (noVtsbars - 1) * applylayoutProperties.DivBarThickness) / noVtsbars

                        applylayoutProperties.BarXLoc(0) = applylayoutProperties.TempStartY + _
                        TotalBarLength + applylayoutProperties.DivBarThickness / 2

                        For i = 1 To noVtsbars - 2
                            ResetArray(applylayoutProperties.BarXLoc, i)
                            applylayoutProperties.BarXLoc(i) = applylayoutProperties.BarXLoc(i - 1) + _
                            TotalBarLength + applylayoutProperties.DivBarThickness
                        Next
                    End If
                End If
            Else
                'Bring Vertical Bars Through option discards all other possibilities
                'Hence specify X locations or aligned with previous points don't get used.
                If applylayoutProperties.GlassShape = WindowTypes.DOUnequalRadiusGothicProfile _
                And applylayoutProperties.BHorzThrough Then
                    ' For this shape, when horizontal bars are also brought through, X slots are
                    ' filled from the DrawStartY of previous points or horizontal bars, relative
                    ' to window.StartY.
                    If oGlass.Questions.Item("Bring Vertical Bars Through").CurrentStringValue = _
                    "Custom Aligned" Then
                        hrzGBList = GetPreviousPoints(oGlass)
                    Else
                        hrzGBList = GetPreviousHorizontalGrilleBars(oGlass)
                    End If
                    ResetArray(applylayoutProperties.BarXLoc, 0)
                    i = 0
                    'Vertical Bars are drawn soffit to springline


                    For Each GbElem In hrzGBList
                        ResetArray(applylayoutProperties.BarXLoc, i)
                        applylayoutProperties.BarXLoc(i) = GbElem.DrawStartY - window.StartY
                        i += 1

                    Next
                Else
                    ' Otherwise positions are copied from previous points ("Custom Aligned") or
                    ' previous vertical bars, relative to window.StartX.
                    If oGlass.Questions.Item("Bring Vertical Bars Through").CurrentStringValue = _
                    "Custom Aligned" Then
                        hrzGBList = GetPreviousPoints(oGlass)
                    Else
                        hrzGBList = GetPreviousVerticalGrilleBars(oGlass)
                    End If
                    ResetArray(applylayoutProperties.BarXLoc, 0)
                    i = 0

                    For Each GbElem In hrzGBList
                        ResetArray(applylayoutProperties.BarXLoc, i)
                        applylayoutProperties.BarXLoc(i) = GbElem.DrawStartX - window.StartX
                        i += 1

                    Next
                End If
            End If

            ' Locations are only processed when the array has entries; an empty array produces no
            ' vertical bars.
            If UBound(applylayoutProperties.BarXLoc) >= 0 Then
                'Round bar locations to tolerance if bar locations were not specified
                'The function checks for this
                'Then sort the locations
                'and draw the bars
                If joinery.RoundBarXLocationsfromGlass And applylayoutProperties.SpecifyXLocs Is Nothing Then
                    'to round the bar locations if the Round option is checked
                    'Get the distances from the bar location to grille pattern location
                    Dim tolerance As Single
                    ' Same snapping as the horizontal case without a springline bar: inner gaps
                    ' are rounded and the stack is shifted by half of the leftover. It is skipped
                    ' whenever specified X locations exist.
                    tolerance = joinery.RoundBarLocationsTolerance
                    If tolerance <> 0 Then
                        Dim xLocationDiffs() As Single
                        ReDim xLocationDiffs(UBound(applylayoutProperties.BarXLoc) + 1)

                        For i = 0 To UBound(applylayoutProperties.BarXLoc)

                            If i = 0 Then
                                xLocationDiffs(i) = applylayoutProperties.BarXLoc(i) - oGlass.StartX
                            Else
                                xLocationDiffs(i) = applylayoutProperties.BarXLoc(i) - _
                                applylayoutProperties.BarXLoc(i - 1)
                            End If
                            If i = UBound(applylayoutProperties.BarXLoc) Then
                                xLocationDiffs(i + 1) = oGlass.StartX + oGlass.Width - _
                                 applylayoutProperties.BarXLoc(i)
                            End If
                        Next
                        Dim delta As Single = 0
                        For i = 1 To UBound(xLocationDiffs) - 1
                            'Use Integer Divison to find the quotient and the amount left over
                            'Input into DeltaLeftOver and assign the quotient to the location
                            delta += xLocationDiffs(i) - CLng(xLocationDiffs(i) / tolerance) * tolerance
                            xLocationDiffs(i) = CLng(xLocationDiffs(i) / tolerance) * tolerance
                        Next
                        'Now partition the remaining "Delta" leftover amount to either side of 
                        'vertical bar
                        xLocationDiffs(0) += delta / 2
                        xLocationDiffs(UBound(xLocationDiffs)) += delta / 2

                        For i = 0 To UBound(applylayoutProperties.BarXLoc)
                            If i = 0 Then
                                applylayoutProperties.BarXLoc(i) = oGlass.StartX + xLocationDiffs(i)
                            Else
                                applylayoutProperties.BarXLoc(i) = applylayoutProperties.BarXLoc(i - 1) + xLocationDiffs(i)
                            End If

                        Next
                    End If
                End If
                'Errors due to the round function can change the order of the vertical bar locations
                'Hence sort the array 
                'Used instead of ICOMparer
                Array.Sort(applylayoutProperties.BarXLoc)
                For i = 0 To UBound(applylayoutProperties.BarXLoc)
                    ' Zero or negative positions produce no bar.
                    If applylayoutProperties.BarXLoc(i) > 0 Then
                        ' Do the vertical bars
                        ' first set any needed horizontal offsets (like for a spandrel)
                        'redraw the sprline bar and then draw the vertical bar
                        If Not applylayoutProperties.sprlinebar Is Nothing And Not applylayoutProperties.OrigSprLineBar Is Nothing Then
                            GbElem = Nothing
                            If applylayoutProperties.PhantomSprlineBar Then
                                GbElem = GetLineGrilleBar(oGlass.StartX + oGlass.Width / 2, _
                                      CSng(applylayoutProperties.OrigSprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2), 0, _
                                      applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, _
                                      applylayoutProperties.oSpacerGlass, joinery)
                            Else
                                GbElem = GetLineGrilleBar(oGlass.StartX + oGlass.Width / 2, _
                                      CSng(applylayoutProperties.OrigSprLineBar.DrawStartY - joinery.SpringlineBarOffset + _
                                      applylayoutProperties.BarThickness / 2), 0, applylayoutProperties.BarThickness, _
                                      oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, _
                                      joinery)
                            End If
                            If Not GbElem Is Nothing Then
                                applylayoutProperties.sprlinebar = GbElem
                            End If

                        End If
                        TempVertLine = False
                        donevtsbars = True
                        actualBarwidth = 0
                        ' Only the shapes given lengths below produce bars; every other shape
                        ' leaves actualBarwidth at 0 and builds nothing.
                        Select Case applylayoutProperties.GlassShape
                            Case WindowTypes.DORectangleProfile

                                applylayoutProperties.BarStartY = applylayoutProperties.DOStartY
                                applylayoutProperties.BarEndY = applylayoutProperties.DOEndY
                                actualBarwidth = applylayoutProperties.BarEndY - applylayoutProperties.BarStartY
                                TempVertLine = True
                            Case WindowTypes.DOEqualRadiusGothicProfile
                            Case WindowTypes.DOUnequalRadiusGothicProfile
                            Case WindowTypes.DOEqualRadiusV_CutProfile, _
                                 WindowTypes.DOUnequalRadiusV_CutProfile, _
                                WindowTypes.DOGothicArchProfile, WindowTypes.DOMotorArchProfile, _
                                WindowTypes.DOCircleDoubleLiteProfile, WindowTypes.DOCircleSingleLiteProfile

                                ' These shapes start at DOStartY. With a "Yes" lower rectangle
                                ' pattern, the end is TempSide, or the springline bar's centre
                                ' plus half a thickness when one exists; otherwise BarEndY is left
                                ' as it was.
                                applylayoutProperties.BarStartY = applylayoutProperties.DOStartY

                                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    applylayoutProperties.BarEndY = applylayoutProperties.TempSide
                                    If Not IsNothing(applylayoutProperties.sprlinebar) Then
                                        applylayoutProperties.BarEndY = _
                                        applylayoutProperties.sprlinebar.DrawStartY + applylayoutProperties.BarThickness / 2
                                    End If
                                End If
                                actualBarwidth = applylayoutProperties.BarEndY - applylayoutProperties.BarStartY
                            Case WindowTypes.DOSemiCircleProfile


                            Case WindowTypes.DOSemiCircleSixSectionProfile
                            Case WindowTypes.DOHorseshoe2ArcProfile
                            Case WindowTypes.DOHorseshoe3ArcProfile
                            Case WindowTypes.DOSemiOvalSingleLiteProfile
                            Case WindowTypes.DOSemiEarlyGothicProfile
                            Case WindowTypes.DOSemiEllipseProfile
                            Case WindowTypes.DOSemiCircleSingleLiteProfile

                        End Select

                        If actualBarwidth > 0 Then
                            ' this code is needed for the dipper
                            If applylayoutProperties.sprlinebar Is Nothing Then
                                ' The angle passed is pi/2 radians, giving a vertical bar. When a
                                ' springline bar exists, the overload that also takes it is used.
                                GbElem = GetLineGrilleBar(CSng(applylayoutProperties.BarXLoc(i) + window.StartX), _
                                 CSng(applylayoutProperties.BarStartY + window.StartY), 1.5707963267949, _
                                 applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, _
                                 applylayoutProperties.oSpacerGlass, joinery)
                            Else
                                GbElem = GetLineGrilleBar(CSng(applylayoutProperties.BarXLoc(i) + window.StartX), _
                                 CSng(applylayoutProperties.BarStartY + window.StartY), 1.5707963267949, _
                                 applylayoutProperties.BarThickness, True, _
                                 applylayoutProperties.sprlinebar, oGlass, _
                                 applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joinery)
                            End If

                            ' The draw coordinates are set explicitly after construction, so start
                            ' and end X match and the type is Normal, whatever GetLineGrilleBar
                            ' returned.
                            GbElem.DrawStartX = CSng(applylayoutProperties.BarXLoc(i) + window.StartX)
                            GbElem.DrawStartY = CSng(applylayoutProperties.BarStartY + window.StartY)
                            GbElem.DrawEndX = GbElem.DrawStartX
                            GbElem.GrilleBarType = GrilleBarTypes.Normal
                            ' With a springline bar, the vertical bar stops half a thickness
                            ' before its centre and is marked as not touching at its end.
                            If applylayoutProperties.sprlinebar Is Nothing Then
                                GbElem.DrawEndY = CSng(applylayoutProperties.BarEndY)
                            Else
                                GbElem.DrawEndY = applylayoutProperties.sprlinebar.DrawStartY - applylayoutProperties.BarThickness / 2
                                GbElem.EndTouch = False
                            End If
                            applylayoutProperties.VerticalBarList.Add(GbElem)
                            applylayoutProperties.oGBList.Add(GbElem)

                            actualBarwidth = 0
                        End If
                        actualBarwidth = 0
                    End If
                Next
            End If
        End If
    End Sub


#End Region

End Class
