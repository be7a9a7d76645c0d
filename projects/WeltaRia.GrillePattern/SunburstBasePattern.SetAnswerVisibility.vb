' Recomputes which answers are visible in a sunburst glass's grille questions from its shape,
' segments and joinery settings. It works down a fixed chain: lower rectangle, number wide, number
' high, radius bars, hub type, spoke configuration, radius bar type, spoke count, springline,
' horizontal bars and solid hub radius. Each stage reads current answers settled by earlier
' stages, so the order of the blocks is part of the logic; for example the radius bar limit uses
' the Number Wide answer chosen above it, and the hub filters read the radius bar count. Changes
' made by code are recorded with ANSWEREDBY.CODE. A closing pass then gives every visible
' pull-down or alpha question a visible current answer where it has none or its answer was hidden.
Imports WeltaRia

Public MustInherit Partial Class SunburstBasePattern
    Inherits PatternLibrary
    ''' <summary>
    ''' Expects oGlass to carry the questions looked up here by name. Lower Rectangle Pattern,
    ''' Number Wide, Number High and Number Of Radius Bars are used without a Nothing check, while
    ''' most others are tested first. It also reads the class's window for its type, start and
    ''' dimensions.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal oGlass As Glass)

        Dim iMaxRadFirst As Integer = 0
        ' Caps the radius bar count later on, but only when it is 0 or more; a negative value
        ' leaves the count uncapped.
        Dim iMaxRadLast As Integer = 0
        Dim iMaxWide As Integer = 0
        Dim oGlassFacingType As FacingTypes
        Dim oGlassShape As WindowTypes
        ' Set only for the listed pie shapes when Lower Rectangle Pattern is Yes; the springline
        ' answer plays no part in it.
        Dim bHasLadderBar As Boolean = False

        Dim fMaxWide As Single
        Dim fMaxHigh As Single
        ' Minimum spacing handed to the spacing-based GetMaxNum overload for the width, the height
        ' and the lower rectangle room.
        Dim fMinBetweenSpace As Single = Grilleapp.MinDistance
        Dim fAddDistance As Single = 0.0!
        Dim fMaxRad As Single

        ' Smallest Number High kept for Ladder patterns; it stays 0 unless a ladder bar springline
        ' is chosen.
        Dim fLadderMinimumOffset As Single

        ' Declared Single, so the halving formulas below can keep fractions; a negative value
        ' means no limit was found.
        Dim iMaxPossibleRadBars As Single
        Dim iMinPossibleRadBars As Integer

        Dim iCornerCountMin As Integer
        Dim iCornerCountMax As Integer
        Dim iCornerCountCurrent As Integer

        Dim oAnswer As Answer
        Dim oAnswer2 As Answer
        Dim oGlassQuestion As Question
        Dim myJoineryType As JoineryInfoSunburst
        Dim dFloatValue As Single
        Dim bPrairieWithSupport As Boolean

        Dim dLowerRecVerticalOffset As Single
        Dim bLowerRecOnPerim As Boolean

        Dim iMaxNumInHub As Integer

        iMaxNumInHub = 0

        'get max number of wide and high and then what can go in hub, then joinery
        GetCompanyMaximums(oGlass, iMaxRadFirst, iMaxWide, iMaxRadLast)
        ' Of the three maximums passed to GetCompanyMaximums above, only iMaxRadLast is read
        ' later, as the cap on radius bars. The joinery fetched here supplies every spacing,
        ' offset and validity flag used from here on.
        myJoineryType = GetJoineryTypeForPatternSunburst(oGlass)
        ' oGlassShape drives most shape tests below, but several tests read oGlass.GlassShape or
        ' window.WindowType directly instead, so the three need not agree.
        GetGlassShape(oGlass, oGlassShape, oGlassFacingType)

        'force the display of lower rectangle pattern for everything except Prairie that is not allowed.
        oGlass.Questions("Lower Rectangle Pattern").ShowAllAnswers()
        ' Resetting to the full answer list first means visibility from an earlier run does not
        ' carry over. The shape rules below then only hide answers, and the Ladder Bar springline
        ' check alone turns Yes back on.
        FilterUnanswered(oGlass, oGlass.Questions("Lower Rectangle Pattern"))

        'make sure that Yes is a valid option for the shape
        Select Case oGlassShape
            ' These shapes lose Yes outright and get No set by code, so a lower rectangle is
            ' always off for them.
            Case WindowTypes.PieClosedTop90_184, WindowTypes.PieClosedTop135_186, _
                    WindowTypes.CircularRadiusBarQuestion, WindowTypes.CircularEllipticalbarQuestion, _
                    WindowTypes.PieOpenTop90_275, WindowTypes.PieOpenTop135_277, _
                    WindowTypes.CircularEllipticalSplayed, WindowTypes.CircularRadiusBarSplayed, _
                    WindowTypes.CircularArchSplayed
                'these shapes have no upper square to make a lower square so remove the option.
                oGlass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = False
                oGlass.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Lower Rectangle Pattern").Answers("No"), ANSWEREDBY.CODE)
            Case Else
                'This code confirms that yes is a valid option in certain circumstances
                '  with Glass that do not follow the typical square lower pattern
                'Does it have an upper square? 
                If oGlass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible Then
                    'Is the glass a half circle? (these always have a square below)
                    Select Case oGlass.GlassShape
                        ' The shapes with empty cases keep Yes as it stands; only shapes falling
                        ' to Case Else are tested for two usable vertical legs.
                        Case WindowTypes.PieClosedTop180
                        Case WindowTypes.PieOpenTop180
                        Case WindowTypes.PieClosedTop225
                        Case WindowTypes.PieOpenTop225
                        Case WindowTypes.Oval
                        Case WindowTypes.CircularOval
                        Case WindowTypes.CircularArch
                        Case WindowTypes.PieClosedTop270
                        Case WindowTypes.PieOpenTop270
                        Case Else 'these don't always have a lower square below
                            ' Counts line segments whose start and end X agree within 0.00001,
                            ' which are vertical legs despite the Horz in the name. Zero-length
                            ' lines are skipped, so they never count.
                            Dim iGlassSegCountHorz As Integer = 0
                            If CInt(oGlass.DOSegments.Count) >= iGlassSegCountHorz Then
                                For Each oSeg As ISegment In oGlass.DOSegments
                                    If oSeg.SegmentType = SegmentTypes.Line Then
                                        Dim oLine As LineSegment = CType(oSeg, LineSegment)
                                        If Math.Abs(oLine.StartX - oLine.EndX) < 0.00001 Then
                                            If Math.Abs(oLine.StartY - oLine.EndY) < 0.00001! Then
                                                Continue For
                                            End If
                                            iGlassSegCountHorz = iGlassSegCountHorz + 1
                                            ' Length is the distance between the end points, which
                                            ' for a vertical leg is just the Y difference; a leg
                                            ' from Y 2 to Y 14 is 12 long.
                                            Dim fLineLength As Single = CSng(Math.Sqrt(Math.Pow(CSng(oLine.StartX - oLine.EndX), 2) + Math.Pow(CSng(oLine.StartY - oLine.EndY), 2)))
                                            ' One vertical leg shorter than the joinery's minimum
                                            ' leg height hides Yes and jumps past the count test.
                                            ' With a minimum of 4, legs of 12 and 3 hide Yes at
                                            ' the second leg.
                                            If fLineLength < myJoineryType.LowerRectangleMinimumDLOLegHeight Then
                                                oGlass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = False
                                                GoTo NotRemovedYes 'break out of this shape check because we already know we don't have an answer for the square.
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            'check the side that returned nothing.
                            If oGlass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible AndAlso iGlassSegCountHorz = 2 = False AndAlso oGlass.DOSegments.Count >= iGlassSegCountHorz Then
                                ' The condition reads as (count = 2) = False, so Yes survives only
                                ' when exactly two vertical legs were found; a glass with one or
                                ' three such legs loses it.
                                oGlass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = False
                            End If

' Reached either by the jump after a short leg or by falling through the checks; both paths leave
' Yes hidden or as it was.
NotRemovedYes:
                    End Select
                End If
        End Select

        'This code is rather awkwardly placed
        'This code displays the lower rectangle based on the LadderBar which should always display a lower rectangle
        If Not IsNothing(oGlass.Questions("Springline Type")) AndAlso oGlass.Questions("Springline Type").CurrentStringValue = "Ladder Bar" Then
            ' Runs after all the shape checks, so a Ladder Bar springline overrides them: Yes is
            ' shown and No hidden, even for shapes that removed Yes above.
            oGlass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = True
            oGlass.Questions("Lower Rectangle Pattern").Answers("No").Visible = False
        End If 'end ladder bar

        GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlass.Questions("Lower Rectangle Pattern"))


        ' A single visible answer means the choice is forced, so the question is locked; this
        ' method only ever sets Locked to True, never back to False.
        If oGlass.Questions("Lower Rectangle Pattern").VisibleAnswerCount = 1 Then
            oGlassQuestion = oGlass.Questions("Lower Rectangle Pattern")
            oGlassQuestion.Locked = True
        End If
        'check if the wide is larger than the max number of rad bars + DLO's, then hide those answers appropriately
        oGlassQuestion = oGlass.Questions("Number Wide")
        ' Only a visible Number Wide question is filtered, but its current value is still read
        ' further down for the radius bar limit when there is a lower rectangle.
        If oGlassQuestion.Visible = True Then
            Dim fSideCount As Single = 1.0!  'force the second side with a bar to be at least the minimum joint size
            ' fSideCount is the smallest wide count kept: 1 by default, 2 for Ladder on the listed
            ' pie shapes and 3 for Ladder elsewhere, each one less when counts come from the high
            ' side. Ladder on PieOpenTop135_277 with HighSide gives 1, hiding only answers below
            ' 1.
            If myJoineryType.PatternTypeInfo = PatternType.Ladder Then
                Select Case oGlassShape
                    Case WindowTypes.PieClosedTop135_186, WindowTypes.PieClosedTop225_188, WindowTypes.PieClosedTop315_190 _
                            , WindowTypes.PieOpenTop135_277, WindowTypes.PieOpenTop225_279, WindowTypes.PieOpenTop315_281 _
                            , WindowTypes.PieOpenTopHalf_283
                        fSideCount = 2.0!
                    Case Else
                        fSideCount = 3.0!
                End Select
            End If

            If myJoineryType.WideHighReference = BasePatternLibrary.WideHighReference.HighSide Then fSideCount = fSideCount - 1.0!
            ' A positive first-DLO minimum picks the GetMaxNum overload that takes the question
            ' and joinery; otherwise the plain spacing overload is used with the global minimum
            ' distance.
            If myJoineryType.MinDLODistance_First > 0 Then
                fMaxWide = GetMaxNum(oGlass.DOWidth, oGlassQuestion, myJoineryType)
            Else
                fMaxWide = GetMaxNum(oGlass.DOWidth, fMinBetweenSpace)
            End If
            bPrairieWithSupport = False
            If myJoineryType.PatternTypeInfo = PatternType.Prairie Then
                bPrairieWithSupport = True
            End If
            'a ladder bar springline needs a minimum number high
            If Not IsNothing(oGlass.Questions("Springline Type")) AndAlso oGlass.Questions("Springline Type").CurrentStringValue = "Ladder Bar" Then
                ' Becomes 1 for a ladder bar springline, or 2 when Horizontal Bars mentions bottom
                ' in any letter case, because CompareMethod.Text ignores case here.
                fLadderMinimumOffset = 1.0!
                If Not IsNothing(oGlass.Questions("Horizontal Bars")) AndAlso InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "bottom", CompareMethod.Text) > 0 Then
                    fLadderMinimumOffset = 2.0!
                End If
            End If
            'fudge factor for the prairie so the minimum is 3 instead of 1
            If bPrairieWithSupport Then
                ' For Prairie the computed width limit is replaced rather than capped: 3, or 4
                ' with sill support, before the high side adjustment, so even a narrow glass gets
                ' that count.
                fMaxWide = 3.0!
                If myJoineryType.SillSupport Then
                    fMaxWide = 4.0!
                End If
            End If
            ' HighSide takes one off the limit, in step with fSideCount; Prairie with sill support
            ' and HighSide ends at 3.
            If myJoineryType.WideHighReference = BasePatternLibrary.WideHighReference.HighSide Then fMaxWide = fMaxWide - 1.0!
            'now hide the answers that are too large
            If fMaxWide > 0 Then
                For Each oAnswer In oGlassQuestion.Answers
                    ' The answer named Unanswered is never shown or hidden by these loops.
                    If oAnswer.BackendName <> "Unanswered" Then
                        If oAnswer.FloatValue > fMaxWide Then
                            oAnswer.Visible = False
                            If oGlassQuestion.CurrentFloatValue = oAnswer.FloatValue Then
                                ' A current answer that has just been hidden moves to the answer
                                ' keyed by the limit's text; a limit of 3.0 looks up "3".
                                oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oGlassQuestion.Answers(CStr(fMaxWide)), ANSWEREDBY.CODE)
                            End If
                        Else
                            ' Within the limit, answers below fSideCount stay hidden and the rest
                            ' are shown, except that Prairie keeps only the answer equal to the
                            ' limit, which fixes the width.
                            If oAnswer.FloatValue < fSideCount Then
                                oAnswer.Visible = False
                            Else
                                oAnswer.Visible = True
                                If myJoineryType.PatternTypeInfo = PatternType.Prairie AndAlso oAnswer.FloatValue <> fMaxWide Then
                                    oAnswer.Visible = False
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            'this re-pulls the current answer
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
        End If

        'remove answers that hide the blending segments to the hub
        oGlassQuestion = oGlass.Questions("Number High")
        ' Number High is limited by the vertical room for the lower rectangle, not by the full
        ' glass height.
        If oGlassQuestion.Visible = True Then
            'if the numbers on a radius is bigger than the space available, then remove them from the questions
            Select Case oGlassShape
                ' The starting height is the window's HorzLowerRect dimension for most pie and
                ' circular shapes, a value worked out from the glass for diamonds and
                ' PieClosedTop270, and the daylight height for every other shape.
                Case WindowTypes.PieClosedTop225, WindowTypes.PieOpenTop225
                    dLowerRecVerticalOffset = window.Dimensions.FindByType(MeasurementTypes.HorzLowerRect).Value
                Case WindowTypes.PieClosedTop180
                    'Diamond
                    If window.WindowType = WindowTypes.Diamond Then
                        ' For a diamond, the daylight start plus the daylight height left over
                        ' after half the glass width; start 2, height 20 and width 24 give 2 + (20
                        ' - 12) = 10. A negative result leaves the Select early, and the positive
                        ' test below then skips all filtering.
                        dLowerRecVerticalOffset = oGlass.DOStartY + (oGlass.DOHeight - (oGlass.Width / 2))
                        If dLowerRecVerticalOffset < 0.0! Then Exit Select
                    Else
                        dLowerRecVerticalOffset = window.Dimensions.FindByType(MeasurementTypes.HorzLowerRect).Value
                    End If
                Case WindowTypes.PieOpenTopHalf
                    dLowerRecVerticalOffset = window.Dimensions.FindByType(MeasurementTypes.HorzLowerRect).Value
                Case WindowTypes.PieClosedTop270
                    ' Unlike the diamond case, this one uses the glass's full StartY and Height
                    ' and subtracts the window's StartY.
                    dLowerRecVerticalOffset = oGlass.StartY + (oGlass.Height - (oGlass.Width / 2)) - window.StartY
                Case WindowTypes.PieClosedTop135_186
                    dLowerRecVerticalOffset = window.Dimensions.FindByType(MeasurementTypes.HorzLowerRect).Value
                Case WindowTypes.PieClosedTop90_184
                    dLowerRecVerticalOffset = window.Dimensions.FindByType(MeasurementTypes.HorzLowerRect).Value
                Case WindowTypes.CircularOval, WindowTypes.CircularArch
                    dLowerRecVerticalOffset = window.Dimensions.FindByType(MeasurementTypes.HorzLowerRect).Value
                Case Else
                    dLowerRecVerticalOffset = oGlass.DOHeight
            End Select
            If dLowerRecVerticalOffset > 0.0! Then
                ' Takes off how far the glass daylight starts below the window, half a bar
                ' thickness and the joinery height offset. With offset 30, DOStartY 4, window
                ' StartY 1, bar thickness 1 and joinery offset 1.5, this gives 30 - 3 - 0.5 - 1.5
                ' = 25 for GetMaxNum.
                dLowerRecVerticalOffset = dLowerRecVerticalOffset - (oGlass.DOStartY - window.StartY) - (Grilleapp.BarThickness / 2.0!) - myJoineryType.LightSpeedHeightOffset
                ' fMaxWide is reused here as the Number High limit; it is worked out again from
                ' the width before the radius bar step.
                fMaxWide = GetMaxNum(dLowerRecVerticalOffset, fMinBetweenSpace)
                'fudge factor for the prairie so the minimum is 1 or 2 for smaller lower rectangle
                If myJoineryType.PatternTypeInfo = PatternType.Prairie Then
                    ' For Prairie the limit depends only on Horizontal Bars: a value with & gives
                    ' 2, otherwise Top gives 1, Bottom gives 2 and anything else 0. The & test
                    ' runs first, so a value naming both sides gets 2.
                    If IsNothing(oGlass.Questions("Horizontal Bars")) = False Then
                        If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "&") > 0 Then
                            fMaxWide = 2.0!
                        ElseIf InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                            fMaxWide = 1.0!
                        ElseIf InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                            fMaxWide = 2.0!
                        Else
                            fMaxWide = 0
                        End If
                    End If
                End If
                ' A lower rectangle needs at least one bar high, so a limit of 0 is raised to 1
                ' when Lower Rectangle Pattern is Yes.
                If fMaxWide = 0 AndAlso oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    fMaxWide = 1.0!
                End If
                ' Same filter as for Number Wide, except that Ladder hides answers below
                ' fLadderMinimumOffset instead of fSideCount; without a ladder springline that
                ' offset is 0 and hides nothing.
                If fMaxWide > 0 Then
                    For Each oAnswer In oGlassQuestion.Answers
                        If oAnswer.BackendName <> "Unanswered" Then
                            If oAnswer.FloatValue > fMaxWide Then
                                oAnswer.Visible = False
                                If oGlassQuestion.CurrentFloatValue = oAnswer.FloatValue Then
                                    oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oGlassQuestion.Answers(CStr(fMaxWide)), ANSWEREDBY.CODE)
                                End If
                            Else
                                oAnswer.Visible = True
                                Select Case myJoineryType.PatternTypeInfo
                                    Case PatternType.Prairie
                                        If oAnswer.FloatValue <> fMaxWide Then
                                            oAnswer.Visible = False
                                        End If
                                    Case PatternType.Ladder
                                        If oAnswer.FloatValue < fLadderMinimumOffset Then
                                            oAnswer.Visible = False
                                        End If
                                End Select
                            End If
                        End If
                    Next
                End If
            End If
            Call GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
        End If

        'determine number of allowed radius bars
        If myJoineryType.MinDLODistance_First > 0 Then
            ' Recomputed from the width because the Number High block overwrote fMaxWide with a
            ' height-based count.
            fMaxWide = GetMaxNum(oGlass.DOWidth, oGlassQuestion, myJoineryType)
        Else
            fMaxWide = GetMaxNum(oGlass.DOWidth, fMinBetweenSpace)
        End If

        ' The height limit caps the radius bar count for pie shapes that have no lower rectangle.
        fMaxHigh = GetMaxNum(oGlass.DOHeight, fMinBetweenSpace)
        ' A value of -1 means no limit. Every branch replaces it except the lower rectangle branch
        ' for a shape none of its cases lists, and while it stays negative the filter after
        ' DoneAll is skipped.
        iMaxPossibleRadBars = -1

        Select Case oGlassShape

            ' Pie shapes use the half-count rule below; any other shape allows one fewer radius
            ' bar than the width limit.
            Case WindowTypes.PieClosedTop45_174, WindowTypes.PieClosedTop90_184 _
                , WindowTypes.PieClosedTop135_186, WindowTypes.PieClosedTop180 _
                , WindowTypes.PieClosedTop225, WindowTypes.PieClosedTop270 _
                , WindowTypes.PieOpenTop45_273, WindowTypes.PieOpenTop90_275 _
                , WindowTypes.PieOpenTop135_277, WindowTypes.PieOpenTop180 _
                , WindowTypes.PieOpenTop225, WindowTypes.PieOpenTop270

                Select Case oGlassShape
                    ' For these shapes a Yes lower rectangle switches to limits taken from the
                    ' chosen Number Wide answer rather than the raw width.
                    Case WindowTypes.PieClosedTop90_184, WindowTypes.PieClosedTop135_186, _
                             WindowTypes.PieClosedTop225, WindowTypes.PieClosedTop180, _
                             WindowTypes.PieOpenTop90_275, WindowTypes.PieOpenTop135_277, _
                             WindowTypes.PieOpenTop225, WindowTypes.PieOpenTop180

                        'Because the following glass has a square under it

                        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                            bHasLadderBar = True

                        End If
                End Select


                ' This branch starts from every radius bar answer hidden and ends with a jump to
                ' DoneAll, so the height cap and the hub parity rule below never apply to it.
                If bHasLadderBar Then
                    'first hide all answers
                    oGlass.Questions("Number Of Radius Bars").HideAllAnswers()

                    'now show none
                    Select Case myJoineryType.PatternTypeInfo
                        ' Prairie and Ladder do not get the 0 answer back; every other pattern
                        ' offers it.
                        Case PatternType.Prairie, PatternType.Ladder
                        Case Else
                            oGlass.Questions("Number Of Radius Bars").Answers(CStr(0)).Visible = True
                    End Select

                    ' HighSide adds back the one taken off the wide counts, so the formulas below
                    ' work on the full count.
                    fMaxWide = oGlass.Questions("Number Wide").CurrentFloatValue
                    If myJoineryType.WideHighReference = BasePatternLibrary.WideHighReference.HighSide Then fMaxWide = fMaxWide + 1
                    'now show minimum
                    Select Case oGlassShape
                        Case WindowTypes.PieClosedTop135_186, WindowTypes.PieClosedTop225_188, WindowTypes.PieOpenTop135_277, WindowTypes.PieOpenTop225_279
                            ' These shapes allow one fewer radius bar than the count; Number Wide
                            ' 4 gives 3.
                            iMaxPossibleRadBars = fMaxWide - 1
                        Case WindowTypes.PieClosedTop45_174, WindowTypes.PieClosedTop90_184, WindowTypes.PieOpenTop45_273, WindowTypes.PieOpenTop90_275 _
                            , WindowTypes.CircularArch
                            ' Half-count rule: an even count n gives n/2 - 1 and an odd one (n -
                            ' 1)/2, so 6 gives 2 and 7 gives 3. For odd n, n/2 ends in .5 while
                            ' CInt returns a whole number, so the equality holds only for even
                            ' counts.
                            If (fMaxWide / 2) = CInt(fMaxWide / 2) Then
                                iMaxPossibleRadBars = fMaxWide / 2 - 1
                            Else
                                iMaxPossibleRadBars = (fMaxWide - 1) / 2
                            End If
                        Case WindowTypes.PieClosedTop225, WindowTypes.PieClosedTop180 _
                            , WindowTypes.PieClosedTop270, WindowTypes.PieOpenTop225 _
                            , WindowTypes.PieOpenTop270, WindowTypes.CircularOval
                            ' Same half-count rule for these shapes; 8 gives 3 and 9 gives 4.
                            If (fMaxWide / 2) = CInt(fMaxWide / 2) Then
                                iMaxPossibleRadBars = fMaxWide / 2 - 1
                            Else
                                iMaxPossibleRadBars = (fMaxWide - 1) / 2
                            End If
                    End Select
                    '
                    'Diamond Specialty, Perimeter Bar for upper or lower square
                    '
                    If window.WindowType = WindowTypes.Diamond Then
                        ' A diamond whose visible Additional Rectangle Options answer contains
                        ' Perim allows one more radius bar, so 2 becomes 3.
                        If Not IsNothing(oGlass.Questions("Additional Rectangle Options")) Then
                            If oGlass.Questions("Additional Rectangle Options").Visible AndAlso _
                                InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then
                                iMaxPossibleRadBars = iMaxPossibleRadBars + 1

                            End If

                        End If
                    End If

                    ' The company maximum caps the limit only when it is 0 or more; the same cap
                    ' is applied again after DoneAll.
                    If iMaxPossibleRadBars > iMaxRadLast And iMaxRadLast >= 0 Then iMaxPossibleRadBars = iMaxRadLast
                    'set the visibility of the rad bar
                    If Not IsNothing(oGlass.Questions("Number Of Radius Bars").Answers.Item(CStr(iMaxPossibleRadBars))) Then
                        ' Here only the answer equal to the limit is shown, plus 1 below and 0 for
                        ' most patterns; all other answers stay hidden from the HideAllAnswers
                        ' call.
                        oGlass.Questions("Number Of Radius Bars").Answers.Item(CStr(iMaxPossibleRadBars)).Visible = True
                    End If
                    ' The 270, 225_188 and CircularOval shapes skip the extra 1 answer, leaving
                    ' just the limit and possibly 0.
                    Select Case oGlassShape
                        Case WindowTypes.PieClosedTop270, WindowTypes.PieClosedTop225_188 _
                            , WindowTypes.PieOpenTop270, WindowTypes.PieOpenTop225_279 _
                            , WindowTypes.CircularOval
                        Case Else
                            If iMaxPossibleRadBars > 1 Then
                                If Not IsNothing(oGlass.Questions("Number Of Radius Bars").Answers.Item(CStr(1))) Then
                                    oGlass.Questions("Number Of Radius Bars").Answers.Item(CStr(1)).Visible = True
                                End If
                                '
                                'Diamond Specialty, Perimeter Bar for upper or lower square
                                '
                                If window.WindowType = WindowTypes.Diamond Then
                                    ' With the Perim option on a diamond, answer 1 is hidden
                                    ' again, so only the raised limit remains.
                                    If Not IsNothing(oGlass.Questions("Additional Rectangle Options")) Then
                                        If oGlass.Questions("Additional Rectangle Options").Visible AndAlso _
                                            InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then
                                            oGlass.Questions("Number Of Radius Bars").Answers.Item(CStr(1)).Visible = False

                                        End If

                                    End If
                                End If
                            End If
                    End Select
                    GoTo DoneAll
                End If

                ' A company maximum of 0 turns radius bars off; otherwise the half-count rule is
                ' applied and then capped by the height limit.
                If iMaxRadLast = 0 Then
                    iMaxPossibleRadBars = 0
                Else
                    If (fMaxWide / 2) = CInt(fMaxWide / 2) Then
                        iMaxPossibleRadBars = fMaxWide / 2 - 1
                    Else
                        iMaxPossibleRadBars = (fMaxWide - 1) / 2
                    End If

                    ' A width limit of 9 gives 4, and a height limit of 3 brings it down to 3.
                    If iMaxPossibleRadBars > fMaxHigh Then
                        iMaxPossibleRadBars = fMaxHigh
                    End If

                    ' Hub Type fixes the parity. An Open Hub keeps an odd count by dropping an
                    ' even one by 1, and every other hub keeps an even count by dropping an odd
                    ' one. So 4 becomes 3 with an Open Hub and 3 becomes 2 otherwise; 0 with an
                    ' Open Hub becomes -1, which skips the filter after DoneAll.
                    Select Case oGlass.Questions("Hub Type").CurrentStringValue
                        Case "Open Hub"
                            If (iMaxPossibleRadBars / 2) = CInt(iMaxPossibleRadBars / 2) Then iMaxPossibleRadBars = iMaxPossibleRadBars - 1
                        Case Else
                            If (iMaxPossibleRadBars / 2) <> CInt(iMaxPossibleRadBars / 2) Then iMaxPossibleRadBars = iMaxPossibleRadBars - 1
                    End Select
                End If
            Case Else
                ' Non-pie shapes allow one fewer than the width limit, so 5 gives 4.
                iMaxPossibleRadBars = fMaxWide - 1
        End Select



DoneAll:
        ' The lowest answer shown: -1 lets 0 through, while Prairie and Ladder need at least one
        ' radius bar.
        iMinPossibleRadBars = -1
        Select Case myJoineryType.PatternTypeInfo
            Case PatternType.Prairie, PatternType.Ladder
                iMinPossibleRadBars = 1
        End Select

        ' The loop resets every answer except Unanswered from the range alone, hiding each and
        ' then showing those from the minimum up to the limit. It therefore replaces whatever the
        ' lower rectangle branch showed whenever the limit is 0 or more; a limit of 3 with Ladder
        ' shows 1, 2 and 3.
        If iMaxPossibleRadBars >= 0 Then
            If iMaxPossibleRadBars > iMaxRadLast And iMaxRadLast >= 0 Then iMaxPossibleRadBars = iMaxRadLast
            If iMaxPossibleRadBars >= 0 Then
                For Each oAnswer In oGlass.Questions("Number Of Radius Bars").Answers
                    If oAnswer.BackendName <> "Unanswered" Then
                        oAnswer.Visible = False
                        If oAnswer.FloatValue > iMaxPossibleRadBars Then
                            oAnswer.Visible = False
                            If oAnswer.FloatValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                                ' A current answer above the limit moves to the answer keyed by
                                ' the limit's text.
                                oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Of Radius Bars").Answers(CStr(iMaxPossibleRadBars)), ANSWEREDBY.CODE)
                            End If
                        Else
                            If oAnswer.FloatValue >= iMinPossibleRadBars Then oAnswer.Visible = True
                        End If
                    End If
                Next
                GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlass.Questions("Number Of Radius Bars"))
            End If
        End If

        'we have possible rad bars, display hub type answers
        If Not IsNothing(oGlass.Questions("Hub Type")) Then
            ' With no radius bars selected, the Open, Split and Solid Split hubs are hidden. Any
            ' exception from these lookups is swallowed, so the hub steps after it still run.
            If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue = 0 Then
                Try
                    oGlass.Questions("Hub Type").Answers("Open Hub").Visible = False
                    oGlass.Questions("Hub Type").Answers("Split Hub").Visible = False
                    oGlass.Questions("Hub Type").Answers("Solid Split Hub").Visible = False
                Catch ex As Exception
                End Try
            End If
            'now display the solid hub if approriate based on the joinery
            If Not oGlass.Questions("Hub Type").Answers("Solid Hub") Is Nothing Then
                ' Solid Hub follows the joinery flag both ways, so it can be shown again here even
                ' when it was hidden before.
                If myJoineryType.SolidhubSettings.SolidHubValid Then
                    oGlass.Questions("Hub Type").Answers("Solid Hub").Visible = True
                Else
                    oGlass.Questions("Hub Type").Answers("Solid Hub").Visible = False
                End If
            End If
            'now split solid hub
            oAnswer = oGlass.Questions("Hub Type").Answers("Solid Split Hub")
            If Not oAnswer Is Nothing Then
                ' Solid Split Hub needs the joinery flag and both Solid Hub and Split Hub visible,
                ' so it must be decided after the Solid Hub step above.
                oAnswer.Visible = False
                If myJoineryType.SolidhubSettings.SplitSolidHubValid Then

                    If oGlass.Questions("Hub Type").Answers("Solid Hub").Visible AndAlso oGlass.Questions("Hub Type").Answers("Split Hub").Visible Then
                        oAnswer.Visible = True
                    End If
                End If
            End If

            'show the answers based on this
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlass.Questions("Hub Type"))
        End If
        'check spoke configuration and keep spoke configuration over stuff consistent with hub type
        Try
            oGlassQuestion = oGlass.Questions("Spoke Configuration")
            If Not IsNothing(oGlassQuestion) Then
                ' Hidden first; it is shown again at the end of this block only when Grille
                ' Division Type is not None, more than one answer is visible and alternating
                ' spokes are valid.
                oGlassQuestion.Visible = False

                ' Ovals whose joinery uses the spoke configuration question get their own answer
                ' set; every other case goes through the Alternating and Over rules.
                If window.WindowType = WindowTypes.CircularOval And myJoineryType.OvalSpokes = SunburstBasePattern.OvalSpokeOrientation.UseSpokeConfigurationQuestion Then
                    oGlassQuestion.HideAllAnswers()
                    If Not oGlassQuestion.Answers("Start At Major Axis") Is Nothing And Not oGlassQuestion.Answers("Start At Minor Axis") Is Nothing Then
                        ' With 4 or 8 spokes only Normal is offered; any other count offers
                        ' starting at the major or minor axis instead.
                        If oGlass.Questions("Number of Spokes").CurrentFloatValue = 4 Or oGlass.Questions("Number of Spokes").CurrentFloatValue = 8 Then
                            If Not IsNothing(oGlassQuestion.Answers("Normal")) Then
                                oGlassQuestion.Answers("Normal").Visible = True
                            End If
                        Else
                            oGlassQuestion.HideAllAnswers()
                            oGlassQuestion.Answers("Start At Major Axis").Visible = True
                            oGlassQuestion.Answers("Start At Minor Axis").Visible = True
                        End If
                    End If
                Else


                    'first show/hide the alternating answer
                    oAnswer = oGlassQuestion.Answers("Alternating")
                    If Not oAnswer Is Nothing Then
                        oAnswer.Visible = False
                        ' Alternating needs joinery support, an odd spoke count, more than one
                        ' radius bar and an Open, Split or Closed hub.
                        If myJoineryType.AlternatingSpokesValid AndAlso oGlass.Questions("Number of Spokes").CurrentFloatValue Mod 2 = 1 Then
                            If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue > 1 Then
                                Select Case oGlass.Questions("Hub Type").CurrentStringValue
                                    Case "Open Hub", "Split Hub", "Closed Hub"
                                        oAnswer.Visible = True
                                End Select
                            End If
                        End If
                    End If

                    'now delete the "Over" answers that are too large
                    Select Case oGlass.GlassShape
                        Case WindowTypes.PieClosedTopHalf, WindowTypes.PieClosedTop45_174, WindowTypes.PieClosedTop90_184, WindowTypes.PieClosedTop135_186, WindowTypes.PieClosedTop180 _
                        , WindowTypes.PieClosedTop225, WindowTypes.PieClosedTop270, WindowTypes.PieOpenTopHalf, WindowTypes.PieOpenTop45_273 _
                        , WindowTypes.PieOpenTop90_275, WindowTypes.PieOpenTop135_277, WindowTypes.PieOpenTop180, WindowTypes.PieOpenTop225 _
                        , WindowTypes.PieOpenTop270

                            'loop through the combinations
                            For Each oAnswer In oGlassQuestion.Answers
                                ' Over answers join a spoke count and further counts with " Over
                                ' ". UBound of the split is the number of separators and must
                                ' equal the radius bar count. "5 Over 3" splits into two parts
                                ' with UBound 1, so it shows with one radius bar and 4 spokes, or
                                ' 5 spokes for CircularOval and Insullating windows.
                                If InStr(oAnswer.StringValue, " Over ") > 0 Then
                                    Dim sValue() As String = Split(oAnswer.StringValue, " Over ")
                                    oAnswer.Visible = False
                                    If IsNumeric(sValue(0)) AndAlso UBound(sValue) = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                                        Select Case window.WindowType
                                            Case WindowTypes.CircularOval, WindowTypes.Insullating
                                                If CSng(sValue(0)) = oGlass.Questions("Number of Spokes").CurrentFloatValue Then
                                                    oAnswer.Visible = True
                                                End If
                                            Case Else
                                                If CSng(sValue(0)) = (oGlass.Questions("Number of Spokes").CurrentFloatValue + 1) Then
                                                    oAnswer.Visible = True
                                                End If
                                        End Select

                                    End If
                                End If

                            Next

                        Case Else
                            For Each oAnswer In oGlassQuestion.Answers
                                ' Shapes outside the pie list cannot use any Over answer; this
                                ' test has no spaces, so it matches any value containing Over.
                                If InStr(oAnswer.StringValue, "Over") > 0 Then oAnswer.Visible = False
                            Next
                    End Select

                    If Not oGlassQuestion.Answers("Start At Major Axis") Is Nothing Then oGlassQuestion.Answers("Start At Major Axis").Visible = False
                    If Not oGlassQuestion.Answers("Start At Minor Axis") Is Nothing Then oGlassQuestion.Answers("Start At Minor Axis").Visible = False

                End If

                'lastly do any in there answers
                oAnswer = oGlassQuestion.Answers("No Spokes")
                If Not IsNothing(oAnswer) Then
                    ' No Spokes starts hidden and needs the joinery to allow it or to skip drawing
                    ' spokes. It is then shown with no radius bars, or for Scallops with one
                    ' radius bar on a PieClosedTop180 with an even spoke count, or on a
                    ' CircularOval with Normal radius bars and 4 spokes.
                    oAnswer.Visible = False

                    If myJoineryType.NoSpokesValid Or myJoineryType.DoNotDrawSpokes Then
                        If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue <= 0 Then
                            oAnswer.Visible = True
                        ElseIf oGlass.Questions("Number Of Radius Bars").CurrentFloatValue = 1 Then
                            If myJoineryType.PatternTypeInfo = PatternType.Scallops Then
                                If oGlass.GlassShape = WindowTypes.PieClosedTop180 Then
                                    If oGlass.Questions("Number of Spokes").CurrentFloatValue Mod 2 = 0 Then oAnswer.Visible = True
                                ElseIf oGlass.GlassShape = WindowTypes.CircularOval Then
                                    'making the only radial in the corner
                                    If oGlass.Questions("Radius Bar Type").CurrentStringValue = "Normal" And _
                                            oGlass.Questions("Number of Spokes").CurrentFloatValue = 4 Then
                                        oAnswer.Visible = True
                                    End If
                                End If
                            End If

                        End If
                    End If
                    ' When spokes are not drawn and No Spokes is available, code chooses it and
                    ' locks the question, so spokes cannot be picked.
                    If myJoineryType.DoNotDrawSpokes And oAnswer.Visible Then
                        'force the do not draw spokes
                        oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oAnswer, ANSWEREDBY.CODE)
                        oGlassQuestion.Locked = True

                    End If
                End If
                GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
            End If

            'now hide the grille line question 
            iCornerCountCurrent = 0
            ' Counts the visible Spoke Configuration answers. If that question is missing, the
            ' loop fails on Nothing and the Catch below skips the rest of the block.
            For Each oAnswer In oGlassQuestion.Answers
                If oAnswer.Visible Then
                    iCornerCountCurrent = iCornerCountCurrent + 1
                End If
            Next

            ' With Grille Division Type None, the question keeps the visibility set earlier in
            ' this block.
            If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                If iCornerCountCurrent > 1 And myJoineryType.AlternatingSpokesValid Then
                    oGlassQuestion.Visible = True
                    GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
                Else
                    oGlassQuestion.Visible = False
                End If
            End If
        Catch ex As Exception
        End Try

        'hide the elliptical bar if not valid
        oGlassQuestion = oGlass.Questions("Radius Bar Type")
        If Not IsNothing(oGlassQuestion) Then
            oAnswer = oGlassQuestion.Answers("Elliptical")
            If Not IsNothing(oAnswer) Then
                ' Elliptical is hidden unless the joinery allows elliptical bars and the shape is
                ' one of the elliptical or 180 pie types. The empty cases fall through to the line
                ' that shows it, and every other shape jumps past it.
                oAnswer.Visible = False
                If myJoineryType.EllipticalBarValid Then
                    Select Case oGlassShape
                        Case WindowTypes.CircularEllipticalbarQuestion, WindowTypes.CircularEllipticalSplayed, WindowTypes.PieClosedTop180ID184, WindowTypes.PieClosedTop180ID186, WindowTypes.PieClosedTop180ID188
                        Case WindowTypes.PieOpenTop180ID277, WindowTypes.PieOpenTop180ID279, WindowTypes.PieOpenTop180ID281
                        Case Else
                            GoTo DoneEllipitical
                    End Select
                    oAnswer.Visible = True
                End If
            End If

DoneEllipitical:
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
        End If

        'now for prairie Hub bar at least one, so hide 0 hub
        If myJoineryType.PatternTypeInfo = PatternType.Prairie Then
            ' Prairie always has at least one hub bar, so 0 is hidden here, after the limit loop
            ' that may have shown it; the closing pass moves a current 0 to the first visible
            ' answer.
            oGlassQuestion = oGlass.Questions("Number Of Radius Bars")
            If Not IsNothing(oGlassQuestion) Then
                If Not IsNothing(oGlassQuestion.Answers(CStr(0))) Then oGlassQuestion.Answers(CStr(0)).Visible = False
            End If
        End If

        'now fixed question 1 for first answer 0 
        oGlassQuestion = oGlass.Questions("Number of Spokes")
        If Not IsNothing(oGlassQuestion) Then
            If Not IsNothing(oGlassQuestion.Answers(CStr(0))) Then
                ' Zero spokes is hidden for everything except Prairie on a shape other than
                ' CircularOval.
                oGlassQuestion.Answers(CStr(0)).Visible = False
                If myJoineryType.PatternTypeInfo = PatternType.Prairie Then
                    Select Case oGlassShape
                        Case WindowTypes.CircularOval
                        Case Else
                            oGlassQuestion.Answers(CStr(0)).Visible = True
                    End Select

                End If
            End If

            ' 12 and 16 spokes are kept only for CircularOval and Insullating glass.
            Select Case oGlass.GlassShape
                Case WindowTypes.CircularOval, WindowTypes.Insullating
                Case Else
                    'remove crazy values for all gilles except the oval
                    '12
                    oAnswer = oGlassQuestion.Answers(CStr(12))
                    If Not oAnswer Is Nothing Then
                        oAnswer.Visible = False
                    End If
                    '16
                    oAnswer = oGlassQuestion.Answers(CStr(16))
                    If Not oAnswer Is Nothing Then
                        oAnswer.Visible = False
                    End If

            End Select

            'now check if this is the special case for the diamond for a removal of a specific case
            If window.WindowType = WindowTypes.Diamond Then
                If Not IsNothing(oGlass.Questions("Additional Rectangle Options")) Then
                    ' With spokes ending at a perimeter radius bar on a diamond, every even spoke
                    ' count is hidden, 0 included, since 0 Mod 2 is 0.
                    If oGlass.Questions("Additional Rectangle Options").Visible AndAlso _
                        oGlass.Questions("Additional Rectangle Options").CurrentStringValue = "w/ Spokes Ending at a Perimeter Radius Bar" Then
                        'for all of the even numbers of spokes, then delete the answers for those
                        For Each oAnswer2 In oGlassQuestion.Answers
                            If oAnswer2.FloatValue Mod 2 = 0 Then oAnswer2.Visible = False
                        Next
                    End If
                End If


            End If

        End If

        oGlassQuestion = oGlass.Questions("Lower Rectangle Pattern")
        If Not IsNothing(oGlassQuestion) Then
            ' Prairie always has a lower rectangle: the answers are reset and No is hidden, and
            ' the closing pass moves a current No to the first visible answer.
            If myJoineryType.PatternTypeInfo = PatternType.Prairie Then
                oGlassQuestion.ShowAllAnswers()
                FilterUnanswered(oGlass, oGlassQuestion)
                If Not IsNothing(oGlassQuestion.Answers("No")) Then oGlassQuestion.Answers("No").Visible = False
            End If
        End If
        'springline stuff.  hide for all except the same type as ladder
        oGlassQuestion = oGlass.Questions("Springline Type")
        If Not IsNothing(oGlassQuestion) Then
            ' Full Bar is offered for every pattern except Prairie.
            If Not IsNothing(oGlassQuestion.Answers("Full Bar")) Then
                oGlassQuestion.Answers("Full Bar").Visible = True
                If myJoineryType.PatternTypeInfo = PatternType.Prairie Then
                    oGlassQuestion.Answers("Full Bar").Visible = False
                End If
            End If

            GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
        End If

        oGlassQuestion = oGlass.Questions("Springline Type")
        If Not IsNothing(oGlassQuestion) Then
            ' A ladder bar springline allows only an Open Hub, which code then selects.
            If oGlassQuestion.CurrentStringValue = "Ladder Bar" Then
                oGlassQuestion = oGlass.Questions("Hub Type")
                If Not IsNothing(oGlassQuestion) Then
                    oGlassQuestion.HideAllAnswers()
                    If Not IsNothing(oGlassQuestion.Answers("Open Hub")) Then
                        oGlassQuestion.Answers("Open Hub").Visible = True
                        oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oGlassQuestion.Answers("Open Hub"), ANSWEREDBY.CODE)
                    End If
                End If
            End If


        End If
        'hide the odd horizontal answers
        oGlassQuestion = oGlass.Questions("Horizontal Bars")
        If Not IsNothing(oGlassQuestion) Then
            ' Bottom Only is always hidden, and Both is hidden as well on oval shapes.
            oAnswer = oGlassQuestion.Answers("Bottom Only")
            If Not IsNothing(oAnswer) Then
                oAnswer.Visible = False

            End If

            Select Case oGlassShape
                Case WindowTypes.Oval, WindowTypes.CircularOval
                    oAnswer = oGlassQuestion.Answers("Both")
                    If Not IsNothing(oAnswer) Then oAnswer.Visible = False
            End Select


        End If

        oGlassQuestion = oGlass.Questions("Solid Hub Radius")
        Dim iVisibleAnswers As Integer
        ' Counts positive visible radii only when the joinery allows several radii, hiding zero or
        ' negative ones. Without that flag the count stays 0 and the whole question is hidden.
        If IsNothing(oGlassQuestion) = False Then
            If myJoineryType.SolidhubSettings.MultiRadiusValid Then
                For Each oAnswer In oGlassQuestion.Answers
                    If oAnswer.FloatValue <= 0 Then
                        oAnswer.Visible = False
                    ElseIf oAnswer.Visible Then
                        iVisibleAnswers = iVisibleAnswers + 1
                    End If

                Next
            End If
            If iVisibleAnswers > 0 Then
                GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlassQuestion)
            Else
                oGlassQuestion.Visible = False
            End If
        End If

        'remove the Over answers for gilles that break answers
        oGlassQuestion = oGlass.Questions("Spoke Configuration")
        If IsNothing(oGlassQuestion) = False AndAlso oGlassQuestion.Visible Then
            ' Hub Type is narrowed by the chosen spoke configuration, and Normal skips all of it.
            ' The tests run in order, so "Over 1" and "Over 2" are caught before the general Over
            ' case, and any value containing those texts takes the earlier branch.
            If oGlassQuestion.CurrentStringValue = "Normal" Then
                GoTo DoneRadBarOver
            ElseIf InStr(oGlassQuestion.CurrentStringValue, "Over 1") > 0 Then
                oGlassQuestion = oGlass.Questions("Hub Type")
                If IsNothing(oGlassQuestion) = False Then
                    oGlassQuestion.HideAllAnswers()
                    ' An Over 1 configuration allows only an Open Hub and selects it.
                    oGlassQuestion.Answers("Open Hub").Visible = True
                    oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oGlassQuestion.Answers("Open Hub"), ANSWEREDBY.CODE)
                End If
            ElseIf InStr(oGlass.Questions("Spoke Configuration").CurrentStringValue, "Over 2") > 0 Then 'special filter
                oGlassQuestion = oGlass.Questions("Hub Type")
                If IsNothing(oGlassQuestion) = False Then
                    ' Over 2 leaves the split and solid hubs as they were and hides the rest;
                    ' other Over values keep Closed, Solid and Solid Split instead. These branches
                    ' do not revalidate, so the closing pass fixes a hidden current hub.
                    For Each oAnswer In oGlassQuestion.Answers
                        Select Case oAnswer.BackendName
                            Case "Split Hub", "Solid Hub", "Solid Split Hub"
                                '--nop here 
                            Case Else
                                oAnswer.Visible = False
                        End Select
                    Next
                End If
            ElseIf InStr(oGlass.Questions("Spoke Configuration").CurrentStringValue, "Over") > 0 Then 'special filter
                oGlassQuestion = oGlass.Questions("Hub Type")
                If IsNothing(oGlassQuestion) = False Then
                    For Each oAnswer In oGlassQuestion.Answers
                        Select Case oAnswer.BackendName
                            Case "Closed Hub", "Solid Hub", "Solid Split Hub"
                                '--nop here 
                            Case Else
                                oAnswer.Visible = False
                        End Select
                    Next
                End If
            ElseIf oGlass.Questions("Spoke Configuration").CurrentStringValue = "No Spokes" Then 'special filter
                ' No Spokes leaves only Closed Hub as it was and hides the others.
                oGlassQuestion = oGlass.Questions("Hub Type")
                If IsNothing(oGlassQuestion) = False Then
                    For Each oAnswer In oGlassQuestion.Answers
                        Select Case oAnswer.BackendName
                            Case "Closed Hub"
                                '--nop here 
                            Case Else
                                oAnswer.Visible = False
                        End Select
                    Next
                End If

            End If

        End If

DoneRadBarOver:
        myJoineryType = GetJoineryTypeForPatternSunburst(oGlass)

        ' Closing pass over every question: a visible pull-down or alpha question with no current
        ' answer gets its first visible answer, in answer order.
        For Each oGlassQuestion In oGlass.Questions
            If oGlassQuestion.QuestionType = QUESTIONTYPES.PullDown Or oGlassQuestion.QuestionType = QUESTIONTYPES.Alpha Then
                If oGlassQuestion.Visible Then
                    If oGlassQuestion.CurrentAnswer Is Nothing Then

                        If oGlassQuestion.Answers.Count > 0 Then
                            For Each oAnswer In oGlassQuestion.Answers
                                If oAnswer.Visible Then
                                    oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oAnswer, ANSWEREDBY.CODE)
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        'verify that the current answer is still visible
                        For Each oAnswer In oGlassQuestion.Answers
                            ' The current answer is matched by text for alpha questions and by
                            ' number for pull-downs; if it is hidden, the first visible answer
                            ' replaces it. A current value with no matching answer, or a question
                            ' with no visible answer, is left unchanged.
                            If (oGlassQuestion.QuestionType = QUESTIONTYPES.Alpha And oAnswer.StringValue = oGlassQuestion.CurrentStringValue) _
                                Or (oGlassQuestion.QuestionType = QUESTIONTYPES.PullDown And oAnswer.FloatValue = oGlassQuestion.CurrentFloatValue) Then
                                If oAnswer.Visible = False Then
                                    For Each oAnswer2 In oGlassQuestion.Answers
                                        If oAnswer2.Visible Then
                                            oGlassQuestion.SetCurrentAnswerAndAnsweredBy(oAnswer2, ANSWEREDBY.CODE)
                                            Exit For
                                        End If
                                    Next
                                End If
                                Exit For
                            End If
                        Next

                    End If
                End If
            End If

        Next
    End Sub

End Class
