' Builds the ladder-style grille bars for one glass piece (DO) and appends them to the shared
' GrilleBars list. The method first fixes up some question answers and reads the joinery settings,
' and it may derive a rabbet glass and interior surround bars from the surround options. It then
' computes the centre coordinates of the horizontal and vertical bars. These come from specify
' answers, from the previous DO's bars, from octagon corner geometry or from equal spacing, and
' may be rounded to a tolerance. Full ladder bars are drawn first, then the shorter rungs that
' stop against those bars, because the rungs need the full bars as their end bounds. Finally it
' writes back the Equal Spacing, lite count and spacing-limit results.
Imports WeltaRia
Imports WeltaRia.RoutineLibrary
Imports WeltaRia.BasePatternLibrary
Imports System.Math

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

#Region "Drawing Grille Bars"

    ''' <summary>
    ''' Apply the ladder pattern to each DO within the glass array
    ''' </summary>
    ''' <param name="oGlass"></param>
    ''' <remarks>
    ''' - Determine the surround style.
    '''   - If there is a surround, then draw the bars to the cut length.
    '''   - If the check rail frame option is selected, then draw the bars to the rabbit length.
    ''' </remarks>
    Private Sub ApplyLadderPattern(ByVal oGlass As WeltaRia.Glass)

        ' Holds the horizontal division count in the first block and is then overwritten with the
        ' vertical count in the second block. Each value only sets how many "Changed" questions
        ' are scanned.
        Dim iHorizontalDivs As Integer
        Dim iNumWide As Integer
        Dim iNumHigh As Integer
        ' Horizontal bar centre Y values in working form. The array is resized and refilled by
        ' whichever placement rule applies below.
        Dim oHBars() As Single = Nothing
        Dim oVbars() As Single
        Dim oHBarsTh() As Single
        Dim oVbarsTh() As Single
        ' Final horizontal centre Y values, after the optional sort. All later drawing reads this
        ' array, and it is left empty when there is only one horizontal space.
        Dim OHBarsArray() As Single = Nothing
        Dim OVBarsArray() As Single = Nothing
        Dim oSpecifyVertArr() As Single = Nothing
        Dim oSpecifyHorzArr() As Single = Nothing
        Dim fullHorzTh() As Single = Nothing
        ' Filled by SetLadderCount with the Head, Sill, LeftSide and RightSide ladder counts.
        ' These counts decide which index ranges of the bar slot arrays get full bars.
        Dim oLadderSegs As LadderSegs = New LadderSegs
        ' Ladder type, surround, check rail and spacing settings for this glass. Several of its
        ' coping offsets and flags are changed in place further down.
        Dim joineryT As JoineryInfoLadder = Nothing

        'ia GP-613
        Dim prevHorzDOCustomized As Boolean
        ' True when the "Bring Vertical Bars Through" answer makes the vertical bars copy the
        ' previous DO's bar positions.
        Dim bringVertThru2 As Boolean
        ' Set when any "Horizontal Changed n" or "Vertical Changed n" answer is TRUE. It then
        ' forces the custom specify layout.
        Dim orientationSw As Boolean
        ' Result of UnitHasSurround. It decides whether surround bars and the rabbet glass are
        ' built, and later whether the interior surround bars are appended.
        Dim hasRoutedDashes As Boolean
        ' Set when octagon corner geometry has already placed the bars, so the equal-spacing rules
        ' are skipped.
        Dim gotoCenterline As Boolean

        ' Glass whose DO bounds come from the surround segments or from the interior cut length.
        ' Every GetLineGrilleBar call receives it, and it stays Nothing when neither case applies.
        Dim rabbetGlasss As WeltaRia.Glass = Nothing 'RabbetGlass for Surround
        ' Cut-length glass for the internal grilles. It is only set when internal bars have a
        ' thickness and are drawn to cut length.
        Dim interiorGlass As WeltaRia.Glass = Nothing
        ' Horizontal bar per slot, sized iNumHigh - 1. A slot stays Nothing until a full bar or a
        ' stored rung fills it, and the later rung passes look for Nothing to find the slots still
        ' to fill.
        Dim oGlassbarLeft() As GrilleBar
        ' Vertical bar per slot, sized iNumWide - 1. It plays the same role as the horizontal slot
        ' array and supplies the bounding bars for the horizontal rungs.
        Dim oGlassBarHeadVTop() As GrilleBar
        Dim leftHBar As GrilleBar
        Dim startBoundBar As GrilleBar = Nothing
        Dim endBoundBar As GrilleBar = Nothing
        Dim oGB As GrilleBar = Nothing

        ' Bars created by this call only. The list is built fresh on each call and then appended
        ' to GrilleBars.
        Dim patternGlassBars As GrilleBarList
        ' Horizontal bars taken from the previous DO when horizontal bars are brought through. The
        ' equal-spacing check at the end also reads it.
        Dim prevGrdBarList As New GrilleBarList
        Dim prevVertGrdBarList As New GrilleBarList
        Dim puq As WeltaRia.Question
        Dim iNumWideCalc As Integer
        ' Number of horizontal spaces (lites) in the height, used as the divisor for equal
        ' spacing. It is one more than the number of bars.
        Dim iHighCalc As Integer

        ' Despite its name, this array holds the sorted DrawStartX positions of the previous DO's
        ' vertical bars.
        Dim thicknessesVertical() As Single
        Dim leftStartXLocation As Single
        ' Y where the horizontal spacing starts. GetDOHeight supplies it, together with the span
        ' in startRailY.
        Dim sillStartYLocation As Single
        ' Y origin passed to GetLineGrilleBar for vertical bars. It depends on the window shape.
        Dim headStartYLocation As Single
        Dim barStartX As Single
        ' Starts True and is only cleared by the bring-through comparisons at the end. It becomes
        ' the "Equal Spacing" answer.
        Dim equalSpaces As Boolean
        Dim ladderLoc As Single
        Dim availableLength As Single
        Dim startRailY As Single
        Dim startRailX As Single
        Dim tempIndex As Integer

        ' Thickness of the previous bar while horizontal centres are stepped.
        ' tempStartingPosition2 holds the thickness of the next bar.
        Dim tempStartingPosition As Single 'ia GP-700
        Dim tempStartingPosition2 As Single
        ' Vertical counterparts of the two thickness holders above, used while vertical centres
        ' are stepped.
        Dim addingThickness As Single
        Dim addingThickness2 As Single
        Dim hGrilleBarSpacingValue As Single  'ia GP-1174
        ' Default bar thickness taken from Grilleapp. It is used for spacing, for half-thickness
        ' end adjustments and for the rounding tolerance.
        Dim divThickness As Single  'ia GP-2000
        Dim gBarAvlTH As Single
        ' Index into the per-bar horizontal thickness array for the first head bar. It is only
        ' needed when that array has a different length from the slot array.
        Dim headSBar As Integer
        Dim tempThickVar As Single
        ' Vertical counterpart of headSBar, used for the right ladder bars.
        Dim rightSBar As Integer
        ' Number of spaces for the lower-sash vertical bars of the New England layout.
        Dim iLadderBottomLeft As Integer

        'ia GP-1916
        Dim firstBarthickness As Single
        ' Thicknesses of the first horizontal bar and the first vertical bar as used in spacing.
        ' The check rail division substitution may replace them.
        Dim firstPrevBarthickness As Single

        ' Joinery settings are read first because the ladder type, references and surround options
        ' drive every later branch.
        joineryT = GetJoineryTypeForPatternLadder(oGlass)
        ' Clears any TDL glass left from an earlier run. It is regenerated from the new bars near
        ' the end when TDL is enabled.
        oGlass.TDLGlass.Clear()
        'ia GP-2346
        patternGlassBars = New GrilleBarList
        ' Every default thickness and half-thickness offset below uses this single value.
        divThickness = Grilleapp.BarThickness

        ' Only Empress changes answers here. The other listed ladder types leave them as they are.
        Select Case joineryT.LadderType
            Case Is = LadderType.Empress
                puq = oGlass.Questions("First Bar Spacing")

                If IsNothing(puq) = False Then
                    ' A first spacing below the minimum is replaced with the configured size, or
                    ' with 4 when that size is not positive. For example, minimum 3, answer 2 and
                    ' size 3.5 give 3.5.
                    If puq.CurrentFloatValue < joineryT.MinPrairieCraftsmanSize Then
                        If joineryT.Prairie_Craftsman_Size > CSng(0) Then
                            puq.SetCurrentFloatValueAndAnsweredBy(joineryT.Prairie_Craftsman_Size, AnsweredBy.USER)
                        Else
                            puq.SetCurrentFloatValueAndAnsweredBy(CSng(4), AnsweredBy.USER)
                        End If
                    End If
                End If

                ' The second spacing is only replaced when it is negative. It becomes half the
                ' configured size, for example 3.5 gives 1.75, or 2 when the size is not positive.
                puq = oGlass.Questions("Second Bar Spacing")
                If IsNothing(puq) = False Then
                    If puq.CurrentFloatValue < CSng(0) Then
                        If joineryT.Prairie_Craftsman_Size > CSng(0) Then
                            puq.SetCurrentFloatValueAndAnsweredBy(joineryT.Prairie_Craftsman_Size / 2, AnsweredBy.USER)
                        Else
                            puq.SetCurrentFloatValueAndAnsweredBy(CSng(2), AnsweredBy.USER)
                        End If
                    End If
                End If
            Case LadderType.Frank, LadderType.Inverted, LadderType.UpperSashPrairie, LadderType.NewEngland
        End Select

        ' Specify options are validated only when some division type is chosen.
        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
            ValidateSpecifyOptions(oGlass)
        End If

        ' With no vertical bars, the horizontal count is 1 plus the head and sill ladder
        ' counts. Otherwise it comes from Number High, plus one when the reference is not
        ' Lite. Any "Horizontal Changed" flag forces the custom specify layout.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or joineryT.IsDivisionTypePrairie Or joineryT.LadderType = LadderType.BottomOnly Then
            If oGlass.Questions("Vertical Bars").CurrentStringValue = "None" Then
                iHorizontalDivs = 1
                If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                    ' For example, "Top & Bottom" with a head count of 2 and a sill count of 1
                    ' gives 1 + 2 + 1 = 4 "Horizontal Changed" questions to scan.
                    iHorizontalDivs += CInt(1 * oGlass.Questions("Ladder Count Head").CurrentFloatValue)
                End If
                If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                    iHorizontalDivs += CInt(1 * oGlass.Questions("Ladder Count Sill").CurrentFloatValue)
                End If
            Else
                If joineryT.NumberHighReference = WideHighReference.Lite Then
                    iHorizontalDivs = CInt(oGlass.Questions("Number High").CurrentFloatValue)
                Else
                    ' With a Division reference, Number High counts bars, so one more question is
                    ' scanned than with a Lite reference.
                    iHorizontalDivs = CInt(oGlass.Questions("Number High").CurrentFloatValue) + 1
                End If
            End If
            ' The first "Horizontal Changed k" answer that is TRUE, compared without regard to
            ' case, sets the switch and ends the scan.
            For k As Integer = 1 To iHorizontalDivs
                If UCase(oGlass.Questions("Horizontal Changed " & k).CurrentStringValue) = "TRUE" Then
                    orientationSw = True
                    Exit For
                End If
            Next
        End If

        ' Mirrors the block above for the vertical direction, reusing iHorizontalDivs as the
        ' vertical count taken from the left and right ladder counts or from Number Wide.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or joineryT.IsDivisionTypePrairie Or joineryT.LadderType = LadderType.BottomOnly Then
            If oGlass.Questions("Horizontal Bars").CurrentStringValue = "None" Then
                iHorizontalDivs = 1
                If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Left") > 0 Then
                    ' For example, "Left & Right" with ladder counts of 1 and 2 gives 1 + 1 + 2 =
                    ' 4 "Vertical Changed" questions.
                    iHorizontalDivs += CInt(1 * oGlass.Questions("Ladder Count Left").CurrentFloatValue)
                End If
                If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Right") > 0 Then
                    iHorizontalDivs += CInt(1 * oGlass.Questions("Ladder Count Right").CurrentFloatValue)
                End If
            Else
                ' A Lite reference uses Number Wide as it is. Any other reference adds one, as in
                ' the horizontal block.
                Select Case joineryT.NumberWideReference
                    Case Is = WideHighReference.Lite
                        iHorizontalDivs = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                    Case Else
                        iHorizontalDivs = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                End Select
            End If
            ' Any TRUE "Vertical Changed j" answer also forces the custom specify layout.
            For j As Integer = 1 To iHorizontalDivs
                If UCase(oGlass.Questions("Vertical Changed " & j).CurrentStringValue) = "TRUE" Then
                    orientationSw = True
                    Exit For
                End If
            Next
        End If

        If orientationSw = True Then
            ' The flag is set on the joinery settings so that the specify coordinates are fetched
            ' on the next step even if the division type is not "Specify".
            joineryT.AlwaysUseCustomSpecify = True
        End If

        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or joineryT.AlwaysUseCustomSpecify Then
            ' The three arrays start as Nothing. Later code uses them only when they are non-empty
            ' and otherwise falls back to computed spacing.
            GetSpecifyCoordinates(oGlass, oSpecifyVertArr, oSpecifyHorzArr, fullHorzTh)
        End If


        ' Interior surround bars. The list is declared outside the block because it is appended to
        ' GrilleBars after the bars are cleaned.
        Dim interiorPattGlassBars As New GrilleBarList
        ' With division type "None" no bars are built, but the TDL, cleanup and answer updates
        ' after this block still run.
        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then

            ' Exterior surround bars, whose segments are later copied into the interior bars'
            ' airspace segments.
            Dim prevGrdListforDOStartCoordinates As GrilleBarList = Nothing
            ' Internal surround bars, whose segments are later copied into the interior bars'
            ' internal segments.
            Dim prevGrdListForDOWidthAndHeight As GrilleBarList = Nothing
            ' Collects the surround segments from every DrawSurround call. Its outer bounds become
            ' the rabbet glass DO.
            Dim patternSegments As New SegmentList

            ' The surround is built only when the unit has one. Otherwise the cut-length glass may
            ' take the place of the rabbet glass.
            hasRoutedDashes = GrillePatternHelperFunctions.UnitHasSurround(joineryT)
            If hasRoutedDashes = True Then
                patternSegments = New SegmentList
                prevGrdListForDOWidthAndHeight = Nothing
                prevGrdListforDOStartCoordinates = Nothing
                ' The exterior coping offsets are moved into the surround offsets and then zeroed
                ' on the grille settings. Later steps that read these settings therefore see zero
                ' coping offsets.
                With joineryT.ExteriorGrilles.SurroundSettings
                    If .HasSurround = True Then
                        .SurroundHeadOffsetfromDLO = joineryT.ExteriorGrilles.CopingOffsetHead
                        .SurroundSideOffsetfromDLO = joineryT.ExteriorGrilles.CopingOffsetSide
                        .SurroundSillOffsetfromDLO = joineryT.ExteriorGrilles.CopingOffsetSill

                        joineryT.ExteriorGrilles.CopingOffsetSill = CSng(0)
                        joineryT.ExteriorGrilles.CopingOffsetSide = CSng(0)
                        joineryT.ExteriorGrilles.CopingOffsetHead = CSng(0)

                        ' GrilleInside keeps the offsets. GrilleCenter adds each surround width,
                        ' so a head offset of 0.5 with a width of 0.75 becomes 1.25.
                        Select Case joineryT.ExteriorGrilles.CopingStartPoint
                            Case Is = DivisionStartPointEnum.GrilleInside
                            Case Is = DivisionStartPointEnum.GrilleCenter
                                .SurroundHeadOffsetfromDLO += .SurroundHeadWidth
                                .SurroundSideOffsetfromDLO += .SurroundSideWidth
                                .SurroundSillOffsetfromDLO += .SurroundSillWidth
                        End Select
                        ' Draws the exterior surround, adding its segments to patternSegments and
                        ' returning its bars.
                        prevGrdListforDOStartCoordinates = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, patternSegments, joineryT.ExteriorGrilles.CopingStartPoint)
                    End If
                End With

                ' Same transfer, zeroing and start-point handling as for the exterior surround,
                ' applied to the internal grilles.
                With joineryT.InternalGrilles.SurroundSettings
                    If .HasSurround = True Then
                        .SurroundHeadOffsetfromDLO = joineryT.InternalGrilles.CopingOffsetHead
                        .SurroundSideOffsetfromDLO = joineryT.InternalGrilles.CopingOffsetSide
                        .SurroundSillOffsetfromDLO = joineryT.InternalGrilles.CopingOffsetSill

                        joineryT.InternalGrilles.CopingOffsetSill = CSng(0)
                        joineryT.InternalGrilles.CopingOffsetSide = CSng(0)
                        joineryT.InternalGrilles.CopingOffsetHead = CSng(0)

                        Select Case joineryT.InternalGrilles.CopingStartPoint
                            Case Is = DivisionStartPointEnum.GrilleInside
                            Case Is = DivisionStartPointEnum.GrilleCenter
                                .SurroundHeadOffsetfromDLO += .SurroundHeadWidth
                                .SurroundSideOffsetfromDLO += .SurroundSideWidth
                                .SurroundSillOffsetfromDLO += .SurroundSillWidth
                        End Select
                        prevGrdListForDOWidthAndHeight = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, patternSegments, joineryT.InternalGrilles.CopingStartPoint)
                    End If
                End With

                ' Interior settings are processed whether or not HasSurround is set. The coping
                ' offsets are added to the stored surround offsets before being zeroed.
                With joineryT.InteriorGrilles.SurroundSettings
                    .SurroundHeadOffsetfromDLO += joineryT.InteriorGrilles.CopingOffsetHead
                    .SurroundSideOffsetfromDLO += joineryT.InteriorGrilles.CopingOffsetSide
                    .SurroundSillOffsetfromDLO += joineryT.InteriorGrilles.CopingOffsetSill

                    joineryT.InteriorGrilles.CopingOffsetSill = CSng(0)
                    joineryT.InteriorGrilles.CopingOffsetSide = CSng(0)
                    joineryT.InteriorGrilles.CopingOffsetHead = CSng(0)

                    Select Case joineryT.InteriorGrilles.CopingStartPoint
                        Case Is = DivisionStartPointEnum.GrilleInside
                        Case Is = DivisionStartPointEnum.GrilleCenter
                            .SurroundHeadOffsetfromDLO += .SurroundHeadWidth
                            .SurroundSideOffsetfromDLO += .SurroundSideWidth
                            .SurroundSillOffsetfromDLO += .SurroundSillWidth
                    End Select
                    'ia GP-633
                    interiorPattGlassBars = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, patternSegments, joineryT.ExteriorGrilles.CopingStartPoint)
                    'ia GP-1111: Still have the cut length but no airspace adjustment
                    If joineryT.InteriorGrilles.DrawGrilleBars And joineryT.InteriorGrilles.DrawToCutLength Then
                        ' When interior bars are drawn to cut length, the interior surround is
                        ' drawn again using the interior start point instead of the exterior one.
                        interiorPattGlassBars = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, patternSegments, joineryT.InteriorGrilles.CopingStartPoint)
                    End If

                    'Purpose: To clear the grillebarsegments if interiorgrille is selected as "No Surround".
                    If .HasSurround = False Then
                        ' With no interior surround the bars are kept but lose their segments. The
                        ' index pairing below therefore still lines up while nothing of them is
                        ' drawn.
                        For Each vbar As GrilleBar In interiorPattGlassBars
                            vbar.GrilleBarSegments.Clear()
                        Next
                    End If

                End With

                'ia GP-400
                'collecting patternGlassBars to be re-built along with surround
                If interiorPattGlassBars IsNot Nothing Then
                    ' Exterior segments are copied into the interior bar with the same index. This
                    ' only happens when both lists have the same count, otherwise nothing is
                    ' copied.
                    If prevGrdListforDOStartCoordinates IsNot Nothing Then
                        If prevGrdListforDOStartCoordinates.Count = interiorPattGlassBars.Count Then
                            For fillgrille As Integer = 0 To prevGrdListforDOStartCoordinates.Count - 1
                                Dim horzGrdbar As GrilleBar = interiorPattGlassBars(fillgrille)
                                Dim prevGrdbar As GrilleBar = prevGrdListforDOStartCoordinates(fillgrille)
                                If horzGrdbar IsNot Nothing And prevGrdbar IsNot Nothing Then
                                    horzGrdbar.GrilleBarSegmentsAirSpace.AddRange(prevGrdbar.GrilleBarSegments)
                                End If
                            Next
                        End If
                    End If
                    ' Same index pairing for the internal surround, filling
                    ' GrilleBarSegmentsInternal.
                    If prevGrdListForDOWidthAndHeight IsNot Nothing Then
                        If prevGrdListForDOWidthAndHeight.Count = interiorPattGlassBars.Count Then
                            For fillgrille As Integer = 0 To prevGrdListForDOWidthAndHeight.Count - 1
                                Dim horzGrdbar As GrilleBar = interiorPattGlassBars(fillgrille)
                                Dim prevGrdbar As GrilleBar = prevGrdListForDOWidthAndHeight(fillgrille)
                                If horzGrdbar IsNot Nothing And prevGrdbar IsNot Nothing Then
                                    horzGrdbar.GrilleBarSegmentsInternal.AddRange(prevGrdbar.GrilleBarSegments)
                                End If
                            Next
                        End If
                    End If
                End If

                ' The rabbet glass is built only when some surround produced segments. Its DO is
                ' the overall box of those segments.
                If patternSegments.Count > 0 Then
                    rabbetGlasss = New WeltaRia.Glass

                    ' Use the outermost segments to find the DOs
                    DrawSurroundRoutines.GetOAValues(patternSegments, rabbetGlasss.DOStartX, rabbetGlasss.DOStartY, rabbetGlasss.DOWidth, rabbetGlasss.DOHeight)
                    ' Everything except the DO is copied from the real glass, so only the drawable
                    ' opening differs.
                    rabbetGlasss.GlassFacing = oGlass.GlassFacing
                    rabbetGlasss.GlassSegments = oGlass.GlassSegments
                    rabbetGlasss.GlassShape = oGlass.GlassShape
                    rabbetGlasss.Height = oGlass.Height
                    rabbetGlasss.StartX = oGlass.StartX
                    rabbetGlasss.StartY = oGlass.StartY
                    rabbetGlasss.Width = oGlass.Width
                    ' The surround segments become the DO outline that bars are clipped against.
                    rabbetGlasss.DOSegments = patternSegments
                End If
            ElseIf joineryT.InteriorGrilles.DrawToCutLength Then

                'ia GP-412
                'limit the DOHeigtht and DOWidth to CutLengthGlass
                GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, joineryT.InteriorGrilles)
                ' Without a surround, the interior cut-length glass bounds the bars instead.
                rabbetGlasss = joineryT.InteriorGrilles.Glass
            End If

            'ia GP-0027 Added cutlengthGlass
            If joineryT.InternalGrilles.BarThickness > CSng(0) And joineryT.InternalGrilles.DrawToCutLength = True Then
                ' The internal cut-length glass is computed only for internal bars that have a
                ' thickness and are drawn to cut length.
                GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, joineryT.InternalGrilles)
                interiorGlass = joineryT.InternalGrilles.Glass
            End If

            'ia GP-1292
            GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, joineryT.ExteriorGrilles)

            'ia GP-2935
            SetLadderCount(oGlass, oLadderSegs)

            'IA GP-1692
            If joineryT.LadderType = LadderType.Empress Then
                ' Empress derives its counts from the ladder sides plus one centre space. For
                ' example, left 1 and right 2 give Number Wide 4. Head 1 and sill 1 give Number
                ' High 3.
                iNumWideCalc = oLadderSegs.LeftSide + oLadderSegs.RightSide + 1
                iHighCalc = oLadderSegs.Head + oLadderSegs.Sill + 1
                ' The answer object is looked up by the count's text, so the computed count must
                ' exist as an answer.
                oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Wide").Answers(CStr(iNumWideCalc)), AnsweredBy.USER) 'ia GP-400
                oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number High").Answers(CStr(iHighCalc)), AnsweredBy.USER) 'ia GP-400
            Else
                ' Other ladder types take the counts straight from the answers.
                iNumWideCalc = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                iHighCalc = CInt(oGlass.Questions("Number High").CurrentFloatValue)
            End If

            ' With a Division reference the answer counts bars, so one is added to get spaces. For
            ' example, Number Wide 2 gives 3 spaces and 2 bars.
            If joineryT.NumberWideReference = WideHighReference.Division Then
                iNumWideCalc += 1
            End If
            If joineryT.NumberHighReference = WideHighReference.Division Then
                iHighCalc += 1
            End If

            ' Fills iNumWide and iNumHigh. The slot arrays hold one fewer bar than these values.
            GetDivisionWideHigh(oGlass, iNumWide, iNumHigh, True, 0)
            prevGrdBarList = New GrilleBarList
            prevVertGrdBarList = New GrilleBarList

            ' Horizontal bars exist only when there are at least two horizontal spaces. Otherwise
            ' the arrays are emptied in the Else branch.
            If iHighCalc > 1 Then 'ia GP-698
                ' Supplies the starting Y (sillStartYLocation) and the span (startRailY) that the
                ' equal-spacing rules divide.
                GetDOHeight(oGlass, window, sillStartYLocation, startRailY, joineryT)

                prevHorzDOCustomized = False
                'bring horz bars thru makes sense on only one Prev DO visible bars
                If oGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And (oGlass.Questions("Bring Horizontal Bars Through").Visible = True Or joineryT.AllDOsSame = True) Then
                    prevHorzDOCustomized = True
                End If

                'start in the windom coordinates
                ReDim oHBars(iNumHigh - 2)
                ' One thickness per bar, defaulting to divThickness. For example, iNumHigh 3 gives
                ' two bars at indices 0 and 1.
                ReDim oHBarsTh(UBound(oHBars))
                For i1 As Integer = 0 To UBound(oHBarsTh)
                    oHBarsTh(i1) = divThickness
                Next

                If joineryT.CraftsmanCheckRail Then
                    ' SelectperBar reads a thickness for each bar. Otherwise the check rail
                    ' thickness goes on the lowest head-ladder bar, at index UBound - (Head - 1);
                    ' 5 bars with Head 2 gives index 3.
                    If joineryT.CheckRailSetup = CheckRailSetups.SelectperBar Then
                        oHBarsTh = getBarthickness(oGlass, "Horizontal", iHighCalc, True)
                    Else
                        ' An out-of-range index, for example when Head exceeds the bar count, is
                        ' swallowed and the default thicknesses stay in place.
                        Try
                            If joineryT.CraftsmanCheckRailThickness > 0 Then
                                If joineryT.LadderType <> LadderType.UpperSashPrairie And joineryT.LadderType <> LadderType.LowerSashPrairie Then
                                    oHBarsTh(UBound(oHBars) - (oLadderSegs.Head - 1)) = joineryT.CraftsmanCheckRailThickness
                                End If
                            End If
                        Catch
                        End Try
                    End If
                End If

                Dim availableHorzBarSpace As Single = 0
                ' Total bar thickness, which is subtracted from the span before the glass spaces
                ' are shared out.
                availableHorzBarSpace = TotalBarWidths(oHBarsTh, True, joineryT)

                If prevHorzDOCustomized = True Then
                    ' Centres come from the previous DO's bars. iHighCalc becomes their count plus
                    ' one, and Frank also drops one slot.
                    prevGrdBarList = GetPreviousHorizontalGrilleBars(oGlass)
                    iHighCalc = prevGrdBarList.Count + 1
                    If joineryT.LadderType = LadderType.Frank Then
                        iNumHigh -= 1
                    End If

                    ' ReDim without Preserve resets every slot to 0. Slots beyond the previous bar
                    ' count stay at 0.
                    ReDim oHBars(iNumHigh - 2)
                    For i As Integer = 0 To UBound(oHBars)
                        If prevGrdBarList.Count > i Then
                            oHBars(i) = prevGrdBarList.Item(i).DrawStartY
                        End If
                    Next

                Else
                    orientationSw = False
                    ' A non-empty specify array is used as it stands, with no spacing computed.
                    If oSpecifyHorzArr IsNot Nothing AndAlso UBound(oSpecifyHorzArr) >= 0 Then
                        oHBars = oSpecifyHorzArr
                    Else

                        gotoCenterline = False 'ia GP-1292
                        'ia GP-0959 add code
                        If window.WindowType = WindowTypes.Octagon AndAlso (iHighCalc = 3 And joineryT.OctagonDivision = OctagonDivisionType.ThreeDivsionToCorners Or iHighCalc > 2 And joineryT.OctagonDivision = OctagonDivisionType.DivisionFromCorners) Then
                            If window.Width > window.Height Then
                                ' For a regular octagon with across-flats size d, a side is
                                ' d·tan(22.5°) and each corner band is (d - side)/2. For d = 24
                                ' that is about 9.94 and 7.03.
                                availableLength = (oGlass.DOHeight * Tan(22.5 * PI / 180))
                                availableLength = (oGlass.DOHeight - availableLength) / 2
                            Else
                                availableLength = (oGlass.DOWidth * Tan(22.5 * PI / 180))
                                availableLength = (oGlass.DOWidth - availableLength) / 2
                            End If
                            ' Centres sit half a thickness inside the corner lines, so the bar
                            ' edges meet the corners.
                            oHBars(0) = oGlass.DOStartY + availableLength + divThickness / 2
                            oHBars(1) = oGlass.DOStartY + oGlass.DOHeight - availableLength - divThickness / 2
                            gotoCenterline = True 'ia GP-0959
                            'ia GP-2103
                            If iHighCalc > 3 And joineryT.OctagonDivision = OctagonDivisionType.DivisionFromCorners Then
                                ' Any further bars share the gap between the two corner bars. With
                                ' 4 spaces, centres 10 and 30 and thickness 1 this gives (20 - 1 -
                                ' 1)/2 = 9, so the third centre is 20. The sort afterwards puts
                                ' the bars in order.
                                availableLength = ((oHBars(1) - oHBars(0)) - divThickness - (divThickness * (iHighCalc - 3))) / (iHighCalc - 2)
                                oHBars(2) = oHBars(0) + availableLength + divThickness
                                For index As Integer = 3 To UBound(oHBars)
                                    oHBars(index) = oHBars(index - 1) + availableLength + divThickness
                                Next
                            End If

                        End If
                        If gotoCenterline = False Then
                            If Not (joineryT.IsDivisionTypeEqualCenterLines) Then 'ia GP-400
                                ' Equal glass spaces: the span minus the bar widths is split over
                                ' the spaces. A span of 32 with widths totalling 2 over 3 spaces
                                ' gives 10 per space.
                                availableLength = (startRailY - availableHorzBarSpace) / iHighCalc
                                firstBarthickness = CSng(0)
                                firstBarthickness = oHBarsTh(0)
                                ' When a bar has exactly the check rail thickness and a different
                                ' division thickness is set, the division value is used for
                                ' spacing only. The bar itself keeps its drawn thickness.
                                If joineryT.CraftsmanCheckRailThickness_ForDivision > 0 Then
                                    If joineryT.CraftsmanCheckRailThickness_ForDivision <> joineryT.CraftsmanCheckRailThickness Then
                                        If joineryT.CraftsmanCheckRailThickness = firstBarthickness Then
                                            firstBarthickness = joineryT.CraftsmanCheckRailThickness_ForDivision
                                        End If
                                    End If
                                End If
                                ' The first centre is one space plus half the first bar's
                                ' thickness above the sill start.
                                oHBars(0) = sillStartYLocation + availableLength + firstBarthickness / 2
                                For index As Integer = 1 To UBound(oHBars)
                                    tempStartingPosition = oHBarsTh(index - 1)  'ia GP-400
                                    If joineryT.CraftsmanCheckRailThickness_ForDivision > 0 Then
                                        If joineryT.CraftsmanCheckRailThickness_ForDivision <> joineryT.CraftsmanCheckRailThickness Then
                                            If joineryT.CraftsmanCheckRailThickness = tempStartingPosition Then
                                                tempStartingPosition = joineryT.CraftsmanCheckRailThickness_ForDivision
                                            End If
                                        End If
                                    End If
                                    'GP-1916: add the correct thickness value for the next bar.
                                    tempStartingPosition2 = oHBarsTh(index)  'ia GP-1916
                                    If joineryT.CraftsmanCheckRailThickness_ForDivision > 0 Then
                                        If joineryT.CraftsmanCheckRailThickness_ForDivision <> joineryT.CraftsmanCheckRailThickness Then
                                            If joineryT.CraftsmanCheckRailThickness = tempStartingPosition2 Then
                                                tempStartingPosition2 = joineryT.CraftsmanCheckRailThickness_ForDivision
                                            End If
                                        End If
                                    End If

                                    ' Each next centre adds one space and half of each neighbour's
                                    ' thickness. From centre 10.375, with a gap of 10 and
                                    ' thicknesses 0.75 and 1.5, this gives 21.5.
                                    oHBars(index) = oHBars(index - 1) + availableLength + tempStartingPosition / 2 + tempStartingPosition2 / 2  'ia GP-400
                                Next
                            Else
                                ' Equal centre lines ignore thickness. A span of 30 over 3 spaces
                                ' places centres at sill + 10 and sill + 20.
                                availableLength = startRailY / iHighCalc
                                oHBars(0) = sillStartYLocation + availableLength
                                For index As Integer = 1 To UBound(oHBars)
                                    oHBars(index) = oHBars(index - 1) + availableLength
                                Next
                            End If
                        End If

                    End If
                End If

                If joineryT.RoundBarYLocationsfromGlass Then
                    Dim gravityTolerance As Single = CSng(joineryT.RoundBarLocationsTolerance)
                    ' Rounding runs only when the tolerance converts to integer 0, as 0.125 or
                    ' 0.25 do, and is not 0 itself, which each gap is divided by. A tolerance
                    ' that rounds to 1 or more leaves every bar position unrounded.
                    If CInt(gravityTolerance) = 0 AndAlso gravityTolerance <> CSng(0) Then
                        ' One entry per space, so one more than there are bars. The first and last
                        ' spaces are measured from the glass StartY and top, not from the DO.
                        Dim aryGravityYBarLength() As Single = New Single(UBound(oHBars) + 1) {}
                        For gca As Integer = 0 To UBound(oHBars)
                            If gca = 0 Then
                                aryGravityYBarLength(gca) = oHBars(gca) - oGlass.StartY
                            Else
                                aryGravityYBarLength(gca) = oHBars(gca) - oHBars(gca - 1)
                            End If

                            If gca = UBound(oHBars) Then
                                aryGravityYBarLength(gca + 1) = oGlass.StartY + oGlass.Height - oHBars(gca)
                            End If
                        Next
                        Dim gdd As Single = CSng(0)
                        For glx As Integer = 1 To UBound(aryGravityYBarLength) - 1
                            ' Each inner space is rounded to a multiple of the tolerance, and the
                            ' removed amount is summed in gdd. For example, 10.06 with 0.125
                            ' becomes CLng(80.48) × 0.125 = 10.0. CLng rounds halves to even.
                            gdd = gdd + (aryGravityYBarLength(glx) - CLng(aryGravityYBarLength(glx) / gravityTolerance) * gravityTolerance)
                            aryGravityYBarLength(glx) = CLng(aryGravityYBarLength(glx) / gravityTolerance) * gravityTolerance
                        Next

                        ' The summed remainder is split evenly onto the two outer spaces, so the
                        ' bars together still span the same height.
                        aryGravityYBarLength(0) += gdd / 2
                        aryGravityYBarLength(UBound(aryGravityYBarLength)) += gdd / 2

                        ' Centres are rebuilt by adding the spaces up from the glass StartY.
                        For gzx As Integer = 0 To UBound(oHBars)
                            If gzx = 0 Then
                                oHBars(gzx) = oGlass.StartY + aryGravityYBarLength(gzx)
                            Else
                                oHBars(gzx) = oHBars(gzx - 1) + aryGravityYBarLength(gzx)
                            End If
                        Next
                    End If
                End If


                ' Origin X for horizontal bars. The listed shapes start from the middle of the
                ' glass, all others from the window's StartX.
                Select Case window.WindowType
                    Case WindowTypes.Bay, WindowTypes.Box, WindowTypes.Bullseye, WindowTypes.Diamond, WindowTypes.Hexagon, WindowTypes.Parallelogram, WindowTypes.Pentagon, WindowTypes.Trapezoid
                        barStartX = oGlass.StartX + (oGlass.Width / 2)
                    Case Else
                        barStartX = window.StartX
                End Select


                ' Centres are sorted so that index order runs upward, except for LowerSashPrairie,
                ' which keeps the order they were computed in.
                If joineryT.LadderType <> LadderType.LowerSashPrairie Then
                    Array.Sort(oHBars)
                End If

                OHBarsArray = oHBars 'ia GP-412
            Else
                ' An empty array (Length 0) makes every later horizontal drawing loop skip. The
                ' thickness array becomes empty to match.
                ReDim OHBarsArray(-1)
                ReDim oHBarsTh(UBound(OHBarsArray))
                For i1 As Integer = 0 To UBound(oHBarsTh)
                    oHBarsTh(i1) = divThickness
                Next

                If joineryT.CraftsmanCheckRail Then
                    If joineryT.CheckRailSetup = CheckRailSetups.SelectperBar Then
                        oHBarsTh = getBarthickness(oGlass, "Horizontal", iNumHigh, True)
                    Else
                        ' Any indexing failure in this check rail assignment is swallowed, leaving
                        ' the thicknesses unchanged.
                        Try
                            If joineryT.CraftsmanCheckRailThickness > 0 Then
                                oHBarsTh(UBound(oHBars) - (oLadderSegs.Head - 1)) = joineryT.CraftsmanCheckRailThickness
                            End If
                        Catch
                        End Try
                    End If
                End If

            End If

            'ia GP-400 - Changed the division to current DO DOWidth
            GetDOWidth(oGlass, window, leftStartXLocation, startRailX, joineryT)

            ' Vertical bars exist only when there are at least two vertical spaces.
            If iNumWideCalc > 1 Then 'ia GP-698

                bringVertThru2 = False
                ' Vertical bars follow the previous DO for "Yes" or "Custom Aligned", but only
                ' while the question is visible.
                If (oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") And oGlass.Questions("Bring Vertical Bars Through").Visible = True Then
                    bringVertThru2 = True
                End If

                ' One slot and one thickness per vertical bar. Vertical bars receive per-bar
                ' thicknesses only with SelectperBar.
                ReDim oVbars(iNumWide - 2)
                ReDim oVbarsTh(UBound(oVbars))

                For i1 As Integer = 0 To UBound(oVbarsTh)
                    oVbarsTh(i1) = divThickness
                Next

                If joineryT.CraftsmanCheckRail Then
                    If joineryT.CheckRailSetup = CheckRailSetups.SelectperBar Then
                        oVbarsTh = getBarthickness(oGlass, "Vertical", iNumWideCalc, True)
                    End If
                End If

                Dim availableFullRailLength As Single = 0
                ' Total vertical bar thickness, which is subtracted from the width before it is
                ' shared out.
                availableFullRailLength = TotalBarWidths(oVbarsTh, True, joineryT)

                If bringVertThru2 = True Then
                    If oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                        ' "Custom Aligned" takes positions from GetPreviousPoints. "Yes" takes the
                        ' previous DO's vertical bars. Either way the space count becomes the bar
                        ' count plus one.
                        prevVertGrdBarList = GetPreviousPoints(oGlass)
                        iNumWideCalc = prevVertGrdBarList.Count + 1
                    Else
                        prevVertGrdBarList = GetPreviousVerticalGrilleBars(oGlass, True)
                        iNumWideCalc = prevVertGrdBarList.Count + 1
                    End If

                    ' The previous bars' X positions are collected and sorted so they can be split
                    ' between the left and right ladders.
                    ReDim thicknessesVertical(prevVertGrdBarList.Count - 1)

                    For i As Integer = 0 To prevVertGrdBarList.Count - 1
                        thicknessesVertical(i) = prevVertGrdBarList.Item(i).DrawStartX
                    Next
                    Array.Sort(thicknessesVertical)


                    'GP-1908: If DO has equal divisions with Extended, when we change the Extendted, Vertical thicknessesVertical array and OVbars array are all equal, so else processing is skipping.
                    'So modified IF condition to check the equal condition as below
                    If UBound(thicknessesVertical) = UBound(oVbars) Then
                        ' When the counts match, the previous positions are used directly.
                        oVbars = thicknessesVertical
                    Else
                        'IA GP-1692 Added condition to the Left and Right Vertical bars
                        tempIndex = 0
                        ' When the ladder sides fill every slot, the lowest LeftSide positions and
                        ' then the highest RightSide positions are taken. For 5 previous bars with
                        ' left 2 and right 1 this gives p0, p1, p4.
                        If oLadderSegs.LeftSide + oLadderSegs.RightSide = UBound(oVbars) + 1 Then
                            For p As Integer = 0 To oLadderSegs.LeftSide - 1
                                oVbars(tempIndex) = thicknessesVertical(p)
                                tempIndex = tempIndex + 1
                            Next

                            For p As Integer = UBound(thicknessesVertical) To UBound(thicknessesVertical) - (oLadderSegs.RightSide - 1) Step -1
                                oVbars(tempIndex) = thicknessesVertical(p)
                                tempIndex = tempIndex + 1
                            Next
                        End If
                    End If


                Else
                    orientationSw = False
                    ' A non-empty specify array for vertical bars is used as it stands.
                    If oSpecifyVertArr IsNot Nothing AndAlso UBound(oSpecifyVertArr) >= 0 Then
                        oVbars = oSpecifyVertArr
                    Else

                        gotoCenterline = False
                        'ia GP-0173 Code below modified to find equalDistance for whole glass
                        If window.WindowType = WindowTypes.Octagon AndAlso (iNumWideCalc = 3 And joineryT.OctagonDivision = OctagonDivisionType.ThreeDivsionToCorners Or iNumWideCalc > 2 And joineryT.OctagonDivision = OctagonDivisionType.DivisionFromCorners) Then
                            If window.Width > window.Height Then
                                availableLength = (oGlass.DOHeight * Tan(22.5 * PI / 180))
                                availableLength = (oGlass.DOHeight - availableLength) / 2
                            Else
                                availableLength = (oGlass.DOWidth * Tan(22.5 * PI / 180))
                                availableLength = (oGlass.DOWidth - availableLength) / 2
                            End If
                            oVbars(0) = oGlass.DOStartX + availableLength + divThickness / 2
                            oVbars(1) = oGlass.DOStartX + oGlass.DOWidth - availableLength - divThickness / 2
                            gotoCenterline = True
                            If iNumWideCalc > 3 And joineryT.OctagonDivision = OctagonDivisionType.DivisionFromCorners Then
                                ' Further bars share the gap between the two corner bars, as in
                                ' the horizontal case. The sort below restores order.
                                availableLength = ((oVbars(1) - oVbars(0)) - divThickness - (divThickness * (iNumWideCalc - 3))) / (iNumWideCalc - 2)
                                oVbars(2) = oVbars(0) + availableLength + divThickness
                                For index As Integer = 3 To UBound(oVbars)
                                    oVbars(index) = oVbars(index - 1) + availableLength + divThickness
                                Next
                            End If

                        End If
                        If gotoCenterline = False Then
                            'ia GP-0173
                            'Added code for Equal divisional space center
                            If Not (joineryT.IsDivisionTypeEqualCenterLines) Then
                                ' Equal glass spaces over the width. With a width of 30, bar
                                ' widths totalling 2 and 4 spaces, each space is 7.
                                availableLength = (startRailX - availableFullRailLength) / iNumWideCalc
                                firstPrevBarthickness = oVbarsTh(0)
                                ' The check rail division thickness replaces the first bar's
                                ' thickness for spacing when it matches the check rail value.
                                If joineryT.CraftsmanCheckRailThickness_ForDivision <> joineryT.CraftsmanCheckRailThickness Then
                                    If joineryT.CraftsmanCheckRailThickness = firstPrevBarthickness Then
                                        firstPrevBarthickness = joineryT.CraftsmanCheckRailThickness_ForDivision
                                    End If
                                End If
                                oVbars(0) = leftStartXLocation + availableLength + firstPrevBarthickness / 2
                                For index As Integer = 1 To UBound(oVbars)
                                    addingThickness = oVbarsTh(index)  'ia GP-0173
                                    'ia GP-412
                                    If joineryT.CraftsmanCheckRailThickness_ForDivision <> joineryT.CraftsmanCheckRailThickness Then
                                        If joineryT.CraftsmanCheckRailThickness = addingThickness Then
                                            addingThickness = joineryT.CraftsmanCheckRailThickness_ForDivision
                                        End If
                                    End If

                                    addingThickness2 = oVbarsTh(index - 1)  'ia GP-400
                                    'ia GP-412
                                    If joineryT.CraftsmanCheckRailThickness_ForDivision <> joineryT.CraftsmanCheckRailThickness Then
                                        If joineryT.CraftsmanCheckRailThickness = addingThickness2 Then
                                            addingThickness2 = joineryT.CraftsmanCheckRailThickness_ForDivision
                                        End If
                                    End If

                                    ' Each centre adds one space and half of each neighbour's
                                    ' thickness, after the same check rail substitution.
                                    oVbars(index) = oVbars(index - 1) + availableLength + addingThickness / 2 + addingThickness2 / 2
                                Next
                            Else

                                ' Equal centre lines ignore thickness. A width of 30 over 3 spaces
                                ' gives centres at left + 10 and left + 20.
                                availableLength = startRailX / iNumWideCalc 'ia GP-286
                                oVbars(0) = leftStartXLocation + availableLength
                                For index As Integer = 1 To UBound(oVbars)
                                    oVbars(index) = oVbars(index - 1) + availableLength
                                Next
                            End If
                        End If

                    End If
                End If

                'ia GP-541
                If joineryT.RoundBarXLocationsfromGlass Then
                    Dim gravityTolerance As Single = CSng(joineryT.RoundBarLocationsTolerance)
                    ' Same rounding scheme as for the horizontal centres, measured from the glass
                    ' StartX and right edge. It runs only for a non-zero tolerance that converts
                    ' to integer 0.
                    If CInt(gravityTolerance) = 0 AndAlso gravityTolerance <> CSng(0) Then
                        Dim aryGravityXBarLength() As Single = New Single(UBound(oVbars) + 1) {}
                        For gca As Integer = 0 To UBound(oVbars)
                            If gca = 0 Then
                                aryGravityXBarLength(gca) = oVbars(gca) - oGlass.StartX
                            Else
                                aryGravityXBarLength(gca) = oVbars(gca) - oVbars(gca - 1)
                            End If

                            If gca = UBound(oVbars) Then
                                aryGravityXBarLength(gca + 1) = oGlass.StartX + oGlass.Width - oVbars(gca)
                            End If
                        Next
                        Dim gdd As Single = CSng(0)
                        ' Inner widths are snapped to the tolerance, and the removed total is
                        ' split between the outer two widths.
                        For glx As Integer = 1 To UBound(aryGravityXBarLength) - 1
                            gdd = gdd + (aryGravityXBarLength(glx) - CLng(aryGravityXBarLength(glx) / gravityTolerance) * gravityTolerance)
                            aryGravityXBarLength(glx) = CLng(aryGravityXBarLength(glx) / gravityTolerance) * gravityTolerance
                        Next
                        aryGravityXBarLength(0) += gdd / 2
                        aryGravityXBarLength(UBound(aryGravityXBarLength)) += gdd / 2

                        For gzx As Integer = 0 To UBound(oVbars)
                            If gzx = 0 Then
                                oVbars(gzx) = oGlass.StartX + aryGravityXBarLength(gzx)
                            Else
                                oVbars(gzx) = oVbars(gzx - 1) + aryGravityXBarLength(gzx)
                            End If
                        Next
                    End If
                End If


                ' Origin Y for vertical bars. Hexagon and Trapezoid use the middle of the DO, and
                ' every other shape uses the window's StartY.
                Select Case window.WindowType
                    Case WindowTypes.Hexagon, WindowTypes.Trapezoid
                        headStartYLocation = oGlass.DOStartY + (oGlass.DOHeight / 2)
                    Case WindowTypes.Parallelogram, WindowTypes.Triangle, WindowTypes.RightTriangle
                        headStartYLocation = window.StartY
                    Case Else
                        headStartYLocation = window.StartY
                End Select

                ' Vertical centres are always sorted, so slot 0 is the leftmost bar.
                Array.Sort(oVbars)

                OVBarsArray = oVbars 'ia GP-412
            Else
                ' An empty array skips every vertical drawing loop.
                ReDim OVBarsArray(-1)
                ReDim oVbarsTh(UBound(OVBarsArray))

                For i1 As Integer = 0 To UBound(oVbarsTh)
                    oVbarsTh(i1) = divThickness
                Next

                If joineryT.CraftsmanCheckRail Then
                    If joineryT.CheckRailSetup = CheckRailSetups.SelectperBar Then
                        oVbarsTh = getBarthickness(oGlass, "Vertical", iNumHigh, True)
                    End If
                End If
            End If 'Vertical Bars Count

            ' Slot arrays for the full bars and stored rungs. An iNumWide or iNumHigh of 1 gives
            ' an empty array.
            ReDim oGlassBarHeadVTop(iNumWide - 2), oGlassbarLeft(iNumHigh - 2)

            'Draw horizontal bars first.
            'Then, check if the HORIZONTAL divisions match with the previous DO
            'Draw vertical bars only.
            '========================================================================================
            'Horizontal bars
            Dim userInput As String
            Dim userInput2 As String
            userInput = oGlass.Questions("Horizontal Bars").CurrentStringValue
            ' Placement answers such as "Left & Right" or "Top & Bottom". They are matched by
            ' substring below.
            userInput2 = oGlass.Questions("Vertical Bars").CurrentStringValue

            Dim usrInp As Integer = 0

            leftHBar = Nothing
            ' Prairie sash types first draw slot 0 as a full horizontal bar, using the check rail
            ' thickness when one is set. The sill ladder then starts at slot 1.
            Select Case joineryT.LadderType
                Case Is = LadderType.UpperSashPrairie, LadderType.LowerSashPrairie
                    If joineryT.CraftsmanCheckRailThickness > 0 Then
                        leftHBar = GetGrilleBarRoutines.GetLineGrilleBar(barStartX, OHBarsArray(usrInp), 0, joineryT.CraftsmanCheckRailThickness, oGlass, rabbetGlasss, interiorGlass, joineryT)
                    Else
                        leftHBar = GetGrilleBarRoutines.GetLineGrilleBar(barStartX, OHBarsArray(usrInp), 0, divThickness, oGlass, rabbetGlasss, interiorGlass, joineryT)
                    End If
                    ' leftHBar is kept because the prairie vertical bars are bounded by it.
                    oGlassbarLeft(usrInp) = leftHBar
                    patternGlassBars.Add(oGlassbarLeft(usrInp))
                    usrInp = 1
            End Select

            Dim tempIndex2 As Integer
            tempIndex2 = usrInp

            'ia GP-0502
            If OHBarsArray IsNot Nothing AndAlso OHBarsArray.Length > 0 Then

                ' Sill-ladder full bars fill Sill slots from the starting index. Sill 2 fills
                ' slots 0 and 1, or slots 1 and 2 for prairie types.
                If InStr(userInput, "Bottom") > CInt(0) Then
                    'ia GP-2727
                    For usrInp = tempIndex2 To oLadderSegs.Sill - 1 + tempIndex2

                        ' Slots beyond the computed centres are skipped rather than drawn.
                        If usrInp >= 0 Then
                            If UBound(OHBarsArray) >= usrInp Then
                                oGlassbarLeft(usrInp) = GetGrilleBarRoutines.GetLineGrilleBar(barStartX, OHBarsArray(usrInp), 0, oHBarsTh(usrInp), oGlass, rabbetGlasss, interiorGlass, joineryT)
                                patternGlassBars.Add(oGlassbarLeft(usrInp))
                            End If
                        End If

                    Next
                End If

                If InStr(userInput, "Top") > CInt(0) Then

                    ' Head-ladder full bars fill the top Head slots. With 5 slots and Head 2 these
                    ' are slots 3 and 4.
                    For usrInp = (UBound(oGlassbarLeft) - (oLadderSegs.Head - 1)) To UBound(oGlassbarLeft)
                        If usrInp >= CInt(0) Then
                            If UBound(OHBarsArray) >= usrInp Then
                                'ia GP-1272 Added condition to check th ladder head divs and calculated the starting position based on that
                                gBarAvlTH = oHBarsTh(usrInp)

                                ' When the thickness array was sized from iHighCalc instead of the
                                ' slots, the head thicknesses start after the sill and middle
                                ' spaces. iHighCalc 6, Sill 1 and Head 2 give index 3.
                                headSBar = oLadderSegs.Sill + (iHighCalc - (oLadderSegs.Sill + oLadderSegs.Head)) - 1

                                If oHBarsTh.Length <> oGlassbarLeft.Length Then

                                    gBarAvlTH = oHBarsTh(headSBar + (usrInp - (UBound(oGlassbarLeft) - (oLadderSegs.Head - 1))))

                                End If

                                ' The bar is stored in its slot so that later rungs can use it as
                                ' a bound.
                                oGlassbarLeft(usrInp) = GetGrilleBarRoutines.GetLineGrilleBar(barStartX, OHBarsArray(usrInp), 0, gBarAvlTH, oGlass, rabbetGlasss, interiorGlass, joineryT)
                                patternGlassBars.Add(oGlassbarLeft(usrInp))
                            End If
                        End If

                    Next
                End If

                ' "Center" fills the first Sill slots from 0, without the prairie offset.
                If InStr(userInput, "Center") > CInt(0) Then
                    For usrInp = 0 To oLadderSegs.Sill - 1
                        If usrInp >= 0 Then
                            If UBound(OHBarsArray) >= usrInp Then
                                oGlassbarLeft(usrInp) = GetGrilleBarRoutines.GetLineGrilleBar(barStartX, OHBarsArray(usrInp), 0, oHBarsTh(usrInp), oGlass, rabbetGlasss, interiorGlass, joineryT)
                                patternGlassBars.Add(oGlassbarLeft(usrInp))
                            End If
                        End If
                    Next
                End If

            End If

            Dim tempInp As Integer
            Dim iscustAlign As Boolean = False
            Dim tempGbar As Object = Nothing

            ' For prairie sashes the full horizontal bar bounds the vertical bars.
            ' LowerSashPrairie also sets the custom-align flag for that overload.
            Select Case joineryT.LadderType
                Case Is = LadderType.UpperSashPrairie
                    tempGbar = leftHBar
                Case Is = LadderType.LowerSashPrairie
                    tempGbar = leftHBar
                    iscustAlign = True
            End Select

            'for vertical bars
            If OVBarsArray IsNot Nothing AndAlso OVBarsArray.Length > 0 Then
                If InStr(userInput2, "Left") > 0 Then

                    ' Left-ladder full vertical bars fill the first LeftSide slots.
                    For tempInp = 0 To oLadderSegs.LeftSide - 1

                        If tempInp >= 0 Then
                            If UBound(OVBarsArray) >= tempInp Then
                                ' When a bounding bar exists, the overload that takes it limits
                                ' the vertical bar.
                                If Not IsNothing(tempGbar) Then
                                    oGlassBarHeadVTop(tempInp) = GetGrilleBarRoutines.GetLineGrilleBar(OVBarsArray(tempInp), headStartYLocation, CSng(PI / 2), oVbarsTh(tempInp), iscustAlign, tempGbar, oGlass, rabbetGlasss, interiorGlass, joineryT)
                                Else
                                    oGlassBarHeadVTop(tempInp) = GetGrilleBarRoutines.GetLineGrilleBar(OVBarsArray(tempInp), headStartYLocation, CSng(PI / 2), oVbarsTh(tempInp), oGlass, rabbetGlasss, interiorGlass, joineryT)
                                End If

                                patternGlassBars.Add(oGlassBarHeadVTop(tempInp))

                            End If

                        End If

                    Next
                End If

                If InStr(userInput2, "Right") > 0 Then

                    ' Right-ladder full bars fill the last RightSide slots.
                    For tempInp = (UBound(oGlassBarHeadVTop) - (oLadderSegs.RightSide - 1)) To UBound(oGlassBarHeadVTop)

                        If tempInp >= 0 Then
                            If UBound(OVBarsArray) >= tempInp Then
                                tempThickVar = oVbarsTh(tempInp)
                                ' Maps a right-ladder slot into a thickness array sized from
                                ' iNumWideCalc. iNumWideCalc 5 with left 1 and right 1 gives index
                                ' 3.
                                rightSBar = oLadderSegs.LeftSide + (iNumWideCalc - (oLadderSegs.LeftSide + oLadderSegs.RightSide)) - 1


                                If oVbarsTh.Length <> oGlassBarHeadVTop.Length Then
                                    tempThickVar = oVbarsTh(rightSBar + (tempInp - (UBound(oGlassBarHeadVTop) - (oLadderSegs.RightSide - 1))))
                                End If


                                If Not IsNothing(tempGbar) Then
                                    oGlassBarHeadVTop(tempInp) = GetGrilleBarRoutines.GetLineGrilleBar(OVBarsArray(tempInp), headStartYLocation, CSng(PI / 2), tempThickVar, iscustAlign, tempGbar, oGlass, rabbetGlasss, interiorGlass, joineryT)
                                Else
                                    oGlassBarHeadVTop(tempInp) = GetGrilleBarRoutines.GetLineGrilleBar(OVBarsArray(tempInp), headStartYLocation, CSng(PI / 2), tempThickVar, oGlass, rabbetGlasss, interiorGlass, joineryT)
                                End If


                                patternGlassBars.Add(oGlassBarHeadVTop(tempInp))

                            End If
                        End If

                    Next

                End If

                If InStr(userInput2, "Center") > 0 Then
                    ' "Center" fills the first LeftSide vertical slots without a bounding bar.
                    For tempInp = 0 To oLadderSegs.LeftSide - 1
                        If tempInp >= 0 Then
                            If UBound(OVBarsArray) >= tempInp Then
                                oGlassBarHeadVTop(tempInp) = GetGrilleBarRoutines.GetLineGrilleBar(OVBarsArray(tempInp), headStartYLocation, CSng(PI / 2), oVbarsTh(tempInp), oGlass, rabbetGlasss, interiorGlass, joineryT)
                                patternGlassBars.Add(oGlassBarHeadVTop(tempInp))
                            End If
                        End If
                    Next
                End If
            End If

            Dim counter As Integer
            Dim stop_index As Integer

            ' Frank uses these indices to decide which horizontal slot stays as it is (counter)
            ' and which becomes a full bar (stop_index). With bring-through, counter is -1 and
            ' never matches.
            If prevHorzDOCustomized Then
                counter = -1
                stop_index = 1
            Else
                counter = 1
                stop_index = 2
            End If

            ' Second pass: every horizontal slot still Nothing gets a rung, or a full bar where
            ' the rules below say so.
            If OHBarsArray IsNot Nothing Then

                For x As Integer = 0 To UBound(OHBarsArray)
                    If UBound(oGlassbarLeft) >= x Then
                        If oGlassbarLeft(x) Is Nothing Then
                            'ladder logic code
                            If iNumWideCalc <= 2 And userInput2 = "Left & Right" Then
                                If InStr(userInput2, "None") <= 0 Then
                                    ladderLoc = OHBarsArray(x)
                                    oGlassbarLeft(x) = GetGrilleBarRoutines.GetLineGrilleBar(barStartX, ladderLoc, 0, oHBarsTh(x), oGlass, rabbetGlasss, interiorGlass, joineryT)
                                    patternGlassBars.Add(oGlassbarLeft(x))
                                End If
                            Else
                                If InStr(userInput2, "Left") > 0 Then

                                    ladderLoc = OHBarsArray(x)

                                    Select Case joineryT.LadderType
                                        Case Is = LadderType.Frank
                                            ' For Frank, the slot equal to counter is left without
                                            ' a rung.
                                            If x = counter Then ' first bar is Full bar
                                            ElseIf oGlass.Questions("Full Horizontal Bar").CurrentStringValue = "Yes" And x = stop_index Then
                                                ' A "Full Horizontal Bar" at stop_index runs edge to
                                                ' edge, with both ends touching the frame.
                                                endBoundBar = oGlassBarHeadVTop(UBound(oGlassBarHeadVTop))
                                                startBoundBar = oGlassBarHeadVTop(0)
                                                patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(barStartX, ladderLoc, 0, oHBarsTh(x), oGlass, rabbetGlasss, interiorGlass, joineryT))
                                                patternGlassBars(patternGlassBars.Count - 1).DrawStartY = ladderLoc
                                                patternGlassBars(patternGlassBars.Count - 1).DrawEndY = ladderLoc
                                                patternGlassBars(patternGlassBars.Count - 1).StartTouch = True
                                                patternGlassBars(patternGlassBars.Count - 1).EndTouch = True
                                                oGlassbarLeft(x) = patternGlassBars(patternGlassBars.Count - 1)
                                            Else
                                                ' Other Frank rungs run between the first and last
                                                ' vertical bars, pulled in half a thickness at each
                                                ' end.
                                                endBoundBar = oGlassBarHeadVTop(UBound(oGlassBarHeadVTop))
                                                startBoundBar = oGlassBarHeadVTop(0)
                                                patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(barStartX, ladderLoc, 0, oHBarsTh(x), startBoundBar, endBoundBar, oGlass, rabbetGlasss, interiorGlass, joineryT))
                                                patternGlassBars(patternGlassBars.Count - 1).DrawStartX = startBoundBar.DrawStartX + (divThickness / 2)
                                                patternGlassBars(patternGlassBars.Count - 1).DrawStartY = ladderLoc
                                                patternGlassBars(patternGlassBars.Count - 1).DrawEndX = endBoundBar.DrawEndX - (divThickness / 2)
                                                patternGlassBars(patternGlassBars.Count - 1).DrawEndY = ladderLoc
                                                patternGlassBars(patternGlassBars.Count - 1).StartTouch = False
                                                patternGlassBars(patternGlassBars.Count - 1).EndTouch = False
                                                oGlassbarLeft(x) = patternGlassBars(patternGlassBars.Count - 1)
                                            End If
                                        Case Is = LadderType.Inverted

                                            ' Inverted rungs use the outer vertical bars as
                                            ' bounds. When those are missing, lines at the sill
                                            ' start and at sill start plus span stand in.
                                            If Not IsNothing(oGlassBarHeadVTop(UBound(oGlassBarHeadVTop))) Then
                                                endBoundBar = oGlassBarHeadVTop(UBound(oGlassBarHeadVTop))
                                            Else
                                                endBoundBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, barStartX, sillStartYLocation + startRailY, 0, divThickness)
                                            End If
                                            If Not IsNothing(oGlassBarHeadVTop(0)) Then
                                                startBoundBar = oGlassBarHeadVTop(0)
                                            Else
                                                startBoundBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, barStartX, sillStartYLocation, 0, divThickness)
                                            End If
                                            ' Inverted rungs use the default thickness, not the
                                            ' per-bar thickness.
                                            patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(barStartX, ladderLoc, 0, divThickness, startBoundBar, endBoundBar, oGlass, rabbetGlasss, interiorGlass, joineryT))
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartX = startBoundBar.DrawStartX + (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartY = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndX = endBoundBar.DrawEndX - (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndY = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).StartTouch = False
                                            patternGlassBars(patternGlassBars.Count - 1).EndTouch = False
                                            oGlassbarLeft(x) = patternGlassBars(patternGlassBars.Count - 1)
                                        Case Else
                                            ' Left rung: it starts at the frame (StartTouch) and
                                            ' ends half a thickness before the innermost
                                            ' left-ladder vertical bar. It is not stored in the
                                            ' slot, which stays Nothing.
                                            patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(barStartX, ladderLoc, 0, oHBarsTh(x), True, oGlassBarHeadVTop(oLadderSegs.LeftSide - 1), oGlass, rabbetGlasss, interiorGlass, joineryT))
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartY = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndX = oGlassBarHeadVTop(oLadderSegs.LeftSide - 1).DrawEndX - (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndY = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).StartTouch = True
                                            patternGlassBars(patternGlassBars.Count - 1).EndTouch = False
                                    End Select

                                End If

                                ' The same slot also gets a right rung, from the innermost
                                ' right-ladder bar to the frame. Frank and Inverted add none here.
                                If InStr(userInput2, "Right") > 0 Then
                                    ladderLoc = OHBarsArray(x)
                                    Select Case joineryT.LadderType
                                        Case Is = LadderType.Frank
                                        Case Is = LadderType.Inverted

                                        Case Else
                                            patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(barStartX, ladderLoc, 0, oHBarsTh(x), False, oGlassBarHeadVTop(UBound(oGlassBarHeadVTop) - (oLadderSegs.RightSide - 1)), oGlass, rabbetGlasss, interiorGlass, joineryT))

                                            ' The rung starts half a thickness right of the
                                            ' bounding bar's start, and only its end touches the
                                            ' frame.
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartX = oGlassBarHeadVTop(UBound(oGlassBarHeadVTop) - (oLadderSegs.RightSide - 1)).DrawStartX + (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartY = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndY = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).StartTouch = False
                                            patternGlassBars(patternGlassBars.Count - 1).EndTouch = True

                                    End Select

                                End If

                            End If

                        End If
                    End If
                Next
            End If

            'Now vertical bars
            counter = 4
            stop_index = 2

            If prevHorzDOCustomized Then
                counter -= 1
                stop_index -= 1
            End If

            ' Second pass: every vertical slot still Nothing gets a rung or a full bar.
            If Not IsNothing(OVBarsArray) Then

                For y As Integer = 0 To UBound(OVBarsArray)
                    If UBound(oGlassBarHeadVTop) >= y Then
                        If IsNothing(oGlassBarHeadVTop(y)) Then


                            ' With at most two horizontal spaces and "Top & Bottom", the slot
                            ' becomes a full vertical bar.
                            If iHighCalc <= 2 And userInput = "Top & Bottom" Then
                                If InStr(userInput, "None") <= 0 Then
                                    ladderLoc = OVBarsArray(y)
                                    oGlassBarHeadVTop(y) = GetGrilleBarRoutines.GetLineGrilleBar(ladderLoc, headStartYLocation, CSng(PI / 2), divThickness, oGlass, rabbetGlasss, interiorGlass, joineryT)
                                    patternGlassBars.Add(oGlassBarHeadVTop(y))

                                End If
                            Else
                                'ia GP-1347

                                If InStr(userInput, "Bottom") > 0 Then
                                    ladderLoc = OVBarsArray(y)
                                    Select Case joineryT.LadderType
                                        Case Is = LadderType.Frank

                                            ' Without a full vertical bar, Frank rungs run between
                                            ' horizontal slots stop_index and counter. If a slot
                                            ' index is out of range, the first or last slot is
                                            ' used instead.
                                            If oGlass.Questions("Full Vertical Bar").CurrentStringValue = "No" Then
                                                Try
                                                    startBoundBar = oGlassbarLeft(stop_index)
                                                Catch
                                                    startBoundBar = oGlassbarLeft(0)
                                                End Try
                                                Try
                                                    endBoundBar = oGlassbarLeft(counter)
                                                Catch
                                                    endBoundBar = oGlassbarLeft(UBound(oGlassbarLeft))
                                                End Try
                                            ElseIf oGlass.Questions("Full Vertical Bar").CurrentStringValue = "Yes" Then
                                                ' A full vertical bar runs between the first and
                                                ' last horizontal bars.
                                                startBoundBar = oGlassbarLeft(0)
                                                endBoundBar = oGlassbarLeft(UBound(oGlassbarLeft))
                                            End If
                                            patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(ladderLoc, headStartYLocation, CSng(PI / 2), divThickness, startBoundBar, endBoundBar, oGlass, rabbetGlasss, interiorGlass, joineryT))
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartX = ladderLoc
                                            ' The rung ends half a thickness inside each bounding
                                            ' bar.
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartY = startBoundBar.DrawStartY + (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndX = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndY = endBoundBar.DrawEndY - (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).StartTouch = False
                                            patternGlassBars(patternGlassBars.Count - 1).EndTouch = False

                                        Case Is = LadderType.Inverted
                                            ' First bar is full bar
                                            startBoundBar = oGlassbarLeft(0)
                                            ' Inverted vertical rungs always run between the first
                                            ' and last horizontal bars.
                                            endBoundBar = oGlassbarLeft(UBound(oGlassbarLeft))
                                            patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(ladderLoc, headStartYLocation, CSng(PI / 2), divThickness, startBoundBar, endBoundBar, oGlass, rabbetGlasss, interiorGlass, joineryT))
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartX = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).DrawStartY = startBoundBar.DrawStartY + (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndX = ladderLoc
                                            patternGlassBars(patternGlassBars.Count - 1).DrawEndY = endBoundBar.DrawEndY - (divThickness / 2)
                                            patternGlassBars(patternGlassBars.Count - 1).StartTouch = False
                                            patternGlassBars(patternGlassBars.Count - 1).EndTouch = False

                                        Case Else
                                            'ladder logic code
                                            If oLadderSegs.Sill - 1 >= 0 AndAlso oGlassbarLeft(oLadderSegs.Sill - 1) IsNot Nothing Then
                                                patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(ladderLoc, headStartYLocation, CSng(PI / 2), oVbarsTh(y), True, oGlassbarLeft(oLadderSegs.Sill - 1), oGlass, rabbetGlasss, interiorGlass, joineryT))
                                                patternGlassBars(patternGlassBars.Count - 1).DrawStartX = ladderLoc
                                                patternGlassBars(patternGlassBars.Count - 1).DrawEndX = ladderLoc
                                                patternGlassBars(patternGlassBars.Count - 1).DrawEndY = oGlassbarLeft(oLadderSegs.Sill - 1).DrawEndY - (oHBarsTh(oLadderSegs.Sill - 1) / 2)
                                                patternGlassBars(patternGlassBars.Count - 1).StartTouch = True
                                                patternGlassBars(patternGlassBars.Count - 1).EndTouch = False
                                            End If
                                    End Select
                                End If

                                If InStr(userInput, "Top") > 0 Then
                                    ladderLoc = OVBarsArray(y)


                                    Select Case joineryT.LadderType
                                        Case Is = LadderType.Frank
                                        Case Is = LadderType.Inverted
                                        Case Else
                                            ' When set, this flag makes the head rung a full
                                            ' vertical bar instead.
                                            Dim prevHorzDOCustomized2 As Boolean = False

                                            'IA GP-1692
                                            If joineryT.LadderType = LadderType.NewEngland AndAlso glass.Count = 2 AndAlso (glass(0).DOStartY > glass(1).DOStartY + glass(1).DOHeight Or glass(1).DOStartY > glass(0).DOStartY + glass(0).DOHeight) Then
                                                prevHorzDOCustomized2 = True
                                            End If

                                            Try
                                                If prevHorzDOCustomized2 <> True Then
                                                    ' The head rung starts half a thickness above the
                                                    ' innermost head-ladder bar and reaches the frame
                                                    ' (EndTouch).
                                                    patternGlassBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(ladderLoc, headStartYLocation, CSng(PI / 2), oVbarsTh(y), False, oGlassbarLeft(UBound(oGlassbarLeft) - (oLadderSegs.Head - 1)), oGlass, rabbetGlasss, interiorGlass, joineryT))
                                                    patternGlassBars(patternGlassBars.Count - 1).DrawStartX = ladderLoc
                                                    patternGlassBars(patternGlassBars.Count - 1).DrawStartY = oGlassbarLeft(UBound(oGlassbarLeft) - (oLadderSegs.Head - 1)).DrawStartY + ((oHBarsTh(UBound(oHBarsTh) - (oLadderSegs.Head - 1))) / 2)
                                                    patternGlassBars(patternGlassBars.Count - 1).DrawEndX = ladderLoc
                                                    patternGlassBars(patternGlassBars.Count - 1).StartTouch = False
                                                    patternGlassBars(patternGlassBars.Count - 1).EndTouch = True
                                                    ' The rung is stored in its slot so that the New
                                                    ' England lower-sash pass can find it by position.
                                                    oGlassBarHeadVTop(y) = patternGlassBars(patternGlassBars.Count - 1)

                                                Else
                                                    oGlassBarHeadVTop(y) = GetGrilleBarRoutines.GetLineGrilleBar(ladderLoc, headStartYLocation, CSng(PI / 2), oVbarsTh(y), oGlass, rabbetGlasss, interiorGlass, joineryT)
                                                    patternGlassBars.Add(oGlassBarHeadVTop(y))
                                                End If
                                            Catch
                                            End Try


                                    End Select

                                End If
                            End If
                        End If
                    End If
                Next

                'IA GP-1347
                If joineryT.LadderType = LadderType.NewEngland AndAlso UBound(oGlassbarLeft) >= 0 AndAlso oGlass.Questions("Lower Number Wide") IsNot Nothing AndAlso (oGlass.Questions("Lower Number Wide").Visible Or joineryT.AllDOsSame) Then
                    Dim vertDrawDirections() As Single = Nothing
                    Dim semiPatternBars As New GrilleBarList
                    Dim fillGap As Boolean

                    prevVertGrdBarList = Nothing
                    If bringVertThru2 Then
                        ' With bring-through, the positions come from the previous DO's vertical
                        ' bars, and the space count becomes their count plus one.
                        prevVertGrdBarList = GetPreviousVerticalGrilleBars(oGlass, False)
                    End If
                    iLadderBottomLeft = CInt(oGlass.Questions("Lower Number Wide").CurrentFloatValue)
                    If bringVertThru2 AndAlso prevVertGrdBarList IsNot Nothing AndAlso prevVertGrdBarList.Count > 0 Then
                        prevVertGrdBarList = GetPreviousVerticalGrilleBars(oGlass, False)
                        iLadderBottomLeft = prevVertGrdBarList.Count + 1

                        ReDim vertDrawDirections(prevVertGrdBarList.Count - 1)

                        For v As Integer = 0 To prevVertGrdBarList.Count - 1
                            vertDrawDirections(v) = prevVertGrdBarList.Item(v).DrawStartX
                        Next

                        Array.Sort(vertDrawDirections)

                    ElseIf fullHorzTh IsNot Nothing AndAlso UBound(fullHorzTh) = iLadderBottomLeft - 2 Then 'ia GP-1700
                        vertDrawDirections = fullHorzTh
                    Else
                        ' A Division reference counts bars, so one is added to get spaces.
                        If joineryT.NumberWideReference = WideHighReference.Division Then
                            iLadderBottomLeft += 1
                        End If
                        If iLadderBottomLeft > 1 Then
                            ReDim vertDrawDirections(iLadderBottomLeft - 2)

                            ' Equal glass spaces. A width of 30 with 3 spaces and thickness 1
                            ' gives 28/3 ≈ 9.33, with centres at left + 9.83 and left + 20.17.
                            availableLength = (startRailX - divThickness * (iLadderBottomLeft - 1)) / iLadderBottomLeft
                            vertDrawDirections(0) = leftStartXLocation + availableLength + (divThickness / 2)
                            For f As Integer = 1 To UBound(vertDrawDirections)
                                vertDrawDirections(f) = vertDrawDirections(f - 1) + (divThickness / 2) + availableLength + (divThickness / 2)
                            Next
                        End If
                    End If

                    If vertDrawDirections IsNot Nothing AndAlso UBound(vertDrawDirections) >= 0 Then

                        For f As Integer = 0 To UBound(vertDrawDirections)
                            fillGap = False
                            For Each oGB In oGlassBarHeadVTop
                                ' A vertical bar within 1/32 of the position counts as the same
                                ' bar.
                                If oGB IsNot Nothing AndAlso Math.Abs(oGB.DrawStartX - vertDrawDirections(f)) <= 0.03125 Then
                                    fillGap = True
                                    Exit For
                                End If
                            Next
                            ' A matching vertical bar is replaced by a full-height bar starting
                            ' one thickness above the sill start. Any other position gets a rung.
                            If fillGap = True And Not (oGB Is Nothing) Then
                                Dim gbar1 As GrilleBar = Nothing
                                ' The match is searched by reference, and only a bar found in the
                                ' list is removed.
                                For Each gbar1 In patternGlassBars
                                    If gbar1 Is oGB Then
                                        Exit For
                                    End If
                                Next
                                If gbar1 Is oGB Then
                                    patternGlassBars.Remove(gbar1)
                                End If

                                semiPatternBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(vertDrawDirections(f), sillStartYLocation + divThickness, CSng(PI / 2), divThickness, oGlass, rabbetGlasss, interiorGlass, joineryT))
                            Else
                                ' The rung runs from the sill (StartTouch) to half a thickness
                                ' below the innermost head-ladder bar.
                                semiPatternBars.Add(GetGrilleBarRoutines.GetLineGrilleBar(vertDrawDirections(f), sillStartYLocation + divThickness, CSng(PI / 2), divThickness, True, oGlassbarLeft(UBound(oGlassbarLeft) - oLadderSegs.Head + 1), oGlass, rabbetGlasss, interiorGlass, joineryT))
                                semiPatternBars(semiPatternBars.Count - 1).DrawStartX = vertDrawDirections(f)
                                semiPatternBars(semiPatternBars.Count - 1).DrawEndX = vertDrawDirections(f)
                                semiPatternBars(semiPatternBars.Count - 1).DrawEndY = oGlassbarLeft(UBound(oGlassbarLeft) - oLadderSegs.Head + 1).DrawEndY - (divThickness / 2)
                                semiPatternBars(semiPatternBars.Count - 1).StartTouch = True
                                semiPatternBars(semiPatternBars.Count - 1).EndTouch = False

                            End If

                        Next
                        ' The new bars are added after the loop, so removals during the scan do
                        ' not disturb the enumeration.
                        patternGlassBars.AddRange(semiPatternBars)
                    End If

                End If


            End If

        End If

        '---------------------------------------------------------------------------------------------------------
        If joineryT.TDLSettings.HasTDLGlass Then
            ' When TDL is enabled, TDL glass is generated from this call's bars using the
            ' configured offsets.
            Dim tdlCol As ArrayList = oGlass.GenerateTDLGlass(patternGlassBars, joineryT.TDLSettings.TDLGlassOffsetfromGlass, joineryT.TDLSettings.TDLGlassOffsetfromCLGrille)
        End If
        '---------------------------------------------------------------------------------------------------------

        GrilleBars.AddRange(patternGlassBars)
        ' Invalid bars are removed from the whole shared list, not only from this call's bars.
        GrillePatternHelperFunctions.RemoveInvalidGrilleBars(GrilleBars)

        'ia GP-1304
        hasRoutedDashes = GrillePatternHelperFunctions.UnitHasSurround(joineryT)
        ' The interior surround bars are added once, when any bar's midpoint lies inside this DO
        ' and the shape is not Curve or S. Exit For then stops enumerating the list that was just
        ' changed.
        If hasRoutedDashes = True Then
            For Each bar As GrilleBar In GrilleBars
                Dim barMidX As Single = bar.DrawStartX + (((bar.DrawEndX) - (bar.DrawStartX)) / 2)
                Dim barMidY As Single = bar.DrawStartY + (((bar.DrawEndY) - (bar.DrawStartY)) / 2)
                If barMidX >= oGlass.DOStartX And barMidX <= (oGlass.DOStartX + oGlass.DOWidth) Then
                    If barMidY >= oGlass.DOStartY And barMidY <= (oGlass.DOStartY + oGlass.DOHeight) Then
                        If oGlass.GlassShape = WindowTypes.Curve Or oGlass.GlassShape = WindowTypes.S Then
                        Else
                            GrilleBars.AddRange(interiorPattGlassBars)
                        End If
                        Exit For
                    End If
                End If
            Next
        End If

        ' Writes the computed coordinates back to the specify answers.
        SetSpecifyValues(oGlass)
        Dim hAddValue As Single
        ' Matching tolerance of 5% of the thickness. A thickness of 0.75 allows ±0.0375.
        hAddValue = (divThickness * 0.05)

        equalSpaces = True

        ' See if ladder pattern has equal spaces in it....
        If prevHorzDOCustomized Then
            ' With bring-through, each ideal equal position is checked for a previous bar within
            ' tolerance. The first miss clears equalSpaces and stops the check.
            If joineryT.IsDivisionTypeEqualCenterLines Then
                availableLength = startRailY / iHighCalc
            Else
                ' Glass-space spacing over a span of 30 with 3 spaces and thickness 1 gives (30 -
                ' 2)/3 ≈ 9.33, so ideal centres are 9.83 and 20.17 above the start.
                availableLength = (startRailY - (divThickness * (iHighCalc - 1))) / iHighCalc
            End If

            For x As Integer = 0 To iHighCalc - 2
                If x = 0 Then
                    If joineryT.IsDivisionTypeEqualCenterLines Then
                        ladderLoc = sillStartYLocation + availableLength
                    Else
                        ladderLoc = sillStartYLocation + availableLength + divThickness / 2
                    End If
                Else
                    If joineryT.IsDivisionTypeEqualCenterLines Then
                        ladderLoc = ladderLoc + availableLength
                    Else
                        ladderLoc = ladderLoc + availableLength + divThickness
                    End If
                End If
                equalSpaces = False
                For Each prevBar As GrilleBar In prevGrdBarList
                    If (ladderLoc + hAddValue) > prevBar.DrawStartY And (ladderLoc - hAddValue) < prevBar.DrawStartY Then
                        equalSpaces = True
                        Exit For
                    End If
                Next
                If Not equalSpaces Then
                    Exit For
                End If
            Next
        End If

        ' The vertical check runs only when vertical bars are brought through and the horizontal
        ' check passed.
        If bringVertThru2 And equalSpaces = True Then
            ' Now check if the vertical divisions are same
            If joineryT.IsDivisionTypeEqualCenterLines Then
                availableLength = startRailX / iNumWideCalc
            Else
                ' Same ideal-position rule across the width, compared with the previous vertical
                ' bars' DrawStartX.
                availableLength = (startRailX - divThickness * (iNumWideCalc - 1)) / iNumWideCalc
            End If
            For x As Integer = 0 To iNumWideCalc - 2
                If x = 0 Then
                    If joineryT.IsDivisionTypeEqualCenterLines Then
                        ladderLoc = leftStartXLocation + availableLength
                    Else
                        ladderLoc = leftStartXLocation + availableLength + (divThickness / 2)
                    End If
                Else
                    If joineryT.IsDivisionTypeEqualCenterLines Then
                        ladderLoc = ladderLoc + availableLength
                    Else
                        ladderLoc = ladderLoc + availableLength + divThickness
                    End If
                End If

                equalSpaces = False
                For Each prevBar As GrilleBar In prevVertGrdBarList
                    If (ladderLoc + hAddValue) > prevBar.DrawStartX And (ladderLoc - hAddValue) < prevBar.DrawStartX Then
                        equalSpaces = True
                        Exit For
                    End If
                Next
                If Not equalSpaces Then Exit For
            Next
        End If

        ' The answer is looked up by the Boolean's text, "True" or "False".
        oGlass.Questions("Equal Spacing").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Equal Spacing").Answers(CStr(equalSpaces)), AnsweredBy.USER)

        ' Lite counts are recalculated from the final bars.
        CalcNumLites(oGlass)

        'ia GP-1174
        hGrilleBarSpacingValue = GetGrilleBarSpacingValue(oGlass, joineryT, patternGlassBars, True)

        ' A positive maximum spacing turns on the check. A larger measured spacing adds a report
        ' limitation to the glass.
        If joineryT.MaxGrilleBarSpacingLimitationValue > CSng(0) Then
            If hGrilleBarSpacingValue > joineryT.MaxGrilleBarSpacingLimitationValue Then
                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "ReportLimit--Max Grille Bar Spacing Exceeded")
            End If
        End If
    End Sub

#End Region

End Class
