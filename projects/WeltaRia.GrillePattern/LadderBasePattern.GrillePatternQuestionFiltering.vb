' Sets which grille questions a glass asks, which are locked, and which answers the system fills
' in, based on the ladder joinery setup returned by GetJoineryTypeForPatternLadder and on the
' current "Grille Division Type" answer. The override runs the base filtering first, then branches
' on the division type (Typical, None or other). It then shows or hides bar, spacing and count
' questions for each LadderType, and derives the per-wall "Ladder Count" answers from the bar
' answers it has just settled. Later steps read answers that earlier steps set, so reordering the
' blocks changes the result. It then calls SetBringThroughVisibility, SetSpecifyVisibility,
' SetAnswerVisibility and ValidateCurrentAnswers, and hides questions on every glass that is not
' at glass(0)'s start point when all DOs share one setup.
Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

    Public Overrides Sub GrillePatternQuestionFiltering(ByVal oGlass As ParadigmPlus.Glass)

        ' The base filtering runs first so that every visibility, lock and answer set below
        ' overrides what the base class decided for this glass.
        MyBase.GrillePatternQuestionFiltering(oGlass)

        Dim intNumWide As Integer
        Dim intNumHigh As Integer

        Dim aryTemp() As Double
        Dim aryTemp2() As Double
        Dim bln2ndDOisDifferent As Boolean
        Dim blnAllowShowBar As Boolean
        Dim blnAllBarsShadowOn As Boolean
        Dim blnSpecialBoolean As Boolean
        Dim strFull As String = ""

        bln2ndDOisDifferent = False
        aryTemp = New Double(1) {}
        aryTemp2 = New Double(1) {}

        Dim BarSetup As LadderBasePattern.JoineryInfoLadder
        Dim oAnswer As Answer = Nothing
        Dim oCentered As Answer
        Dim oQ As Question
        Dim oNumberQ As Question
        Dim intGrilleCount As Integer
        Dim intBarsCount As Integer
        Dim intSide As Integer
        Dim intMaxBarValue As Single
        Dim sngAvailableBarArea As Single
        Dim intCheckRailValue As Single

        BarSetup = GetJoineryTypeForPatternLadder(oGlass)
        ' AllDOsSame is captured here and passed to SetBringThroughVisibility near the end; the
        ' same flag also decides whether non-first glasses are fully hidden.
        blnAllBarsShadowOn = BarSetup.AllDOsSame

        ' intNumWide and intNumHigh are used later only as loop bounds for the "Applied"
        ' questions; if they stay 0 those loops never run, because Do Until 1 >= 0 is true at
        ' once.
        Call Me.GetDivisionWideHigh(oGlass, intNumWide, intNumHigh, False, 0)

        bln2ndDOisDifferent = False

        'If this glass is different from the other two, it is the new glass which
        'dictates some of the questions asked
        If glass.Count = 2 Then
            ' The two DOs count as different only when their vertical spans do not overlap, e.g.
            ' glass(0) DOStartY 0 with DOHeight 30 and glass(1) DOStartY 40 gives 40 > 30, so
            ' True; touching or overlapping spans stay False. The test only runs when there are
            ' exactly two glass entries.
            If (glass(0).DOStartY > glass(1).DOStartY + glass(1).DOHeight) Or _
                    (glass(1).DOStartY > glass(0).DOStartY + glass(0).DOHeight) Then
                bln2ndDOisDifferent = True
            End If
        End If


        ' BarSetup is fetched again for the same glass, so it holds the same setup used for
        ' blnAllBarsShadowOn.
        BarSetup = GetJoineryTypeForPatternLadder(oGlass)
        ' The "Custom Specify" division answer is offered only when the joinery setup allows it,
        ' and is hidden again on each call when it does not.
        If BarSetup.CustomSpecifyValid Then
            oGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = True
        Else
            oGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
        End If

        '--------------------------------------------------
        ' OREP #174070 - 05/18/15
        ' When a typical glass is selected only the Bring Through question should be active.
        '--------------------------------------------------
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            ' Typical leaves only the division type itself and any question whose backend name
            ' contains "Bring" (case-insensitive through CompareMethod.Text) unlocked; InStr
            ' returns 0 when the text is absent, so <= 0 means "not a Bring question".
            For Each oQ In oGlass.Questions
                If (oQ.BackendName <> "Grille Division Type") And (InStr(oQ.BackendName, "Bring", CompareMethod.Text) <= 0) Then
                    oQ.Locked = True 'Questions Locked if type is typical
                Else
                    oQ.Locked = False
                End If
            Next

        ElseIf oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
            '--------------------------------------------------

            For Each oQ In oGlass.Questions
                ' Only visible questions are locked here; hidden ones keep whatever lock state
                ' they had, which matters if a later step shows them again.
                If (oQ.BackendName <> "Grille Division Type") And oQ.Visible Then
                    oQ.Locked = True
                End If
            Next

            ' The reset index depends on how the count is referenced: answer index 1 when Number
            ' Wide counts lites, index 0 otherwise. Number High below follows the same rule with
            ' its own reference.
            If BarSetup.NumberWideReference = BasePatternLibrary.WideHighReference.Lites Then
                oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Wide").Answers(1), AnsweredBy.System)
            Else
                oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Wide").Answers(0), AnsweredBy.System)
            End If
            If BarSetup.NumberHighReference = BasePatternLibrary.WideHighReference.Lites Then
                oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number High").Answers(1), AnsweredBy.System)
            Else
                oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number High").Answers(0), AnsweredBy.System)
            End If
            ' With no division, both bar placements are forced to "None" so that the later steps
            ' that read these answers see no bars on any wall.
            oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("None"), AnsweredBy.System)
            oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("None"), AnsweredBy.System)


        Else
            'If the type is not NONE, unlock the current answers and values so the user can change them to match the door
            For Each oQ In oGlass.Questions
                ' Every question is unlocked, including ones locked by an earlier call under
                ' Typical or None, so the user can edit again.
                oQ.Locked = False
            Next

        End If

        ' The lookup returns Nothing for an absent question, the same behaviour the Applied loops
        ' further down depend on, so glasses without a ladder count skip this block.
        If Not IsNothing(oGlass.Questions("ladder Count")) Then

            If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then

                ' Prairie, NewEngland and BottomOnly ladders are forced to a "Single" ladder count
                ' and the question is hidden; the upper and lower sash prairie types only hide it
                ' and keep the current answer.
                If BarSetup.IsDivisionTypePrairie = True Or BarSetup.LadderType = LadderType.NewEngland Or BarSetup.LadderType = LadderType.BottomOnly Then
                    'Prairie = only a single pane
                    oGlass.Questions("Ladder Count").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Ladder Count").Answers("Single"), AnsweredBy.System)
                    oGlass.Questions("Ladder Count").Visible = False
                ElseIf BarSetup.LadderType = LadderType.UpperSashPrairie OrElse BarSetup.LadderType = LadderType.LowerSashPrairie Then
                    oGlass.Questions("Ladder Count").Visible = False
                Else
                    oGlass.Questions("Ladder Count").Visible = True
                End If

            Else
                oGlass.Questions("Ladder Count").Visible = False
            End If
            ' All answers are made visible first so FilterUnanswered starts from the full list
            ' rather than from what the previous call left hidden.
            oGlass.Questions("Ladder Count").ShowAllAnswers()
            FilterUnanswered(oGlass, oGlass.Questions("Ladder Count"))
        End If

        'If the user is not using the ladder, do not ask these bar questions
        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
            ' Bar placement questions are hidden for prairie TopOnly or BottomOnly, for
            ' NewEngland, and for BottomOnly of any division type, since those layouts have a
            ' fixed single bar.
            If (BarSetup.IsDivisionTypePrairie = True And (BarSetup.LadderType = LadderType.TopOnly Or BarSetup.LadderType = LadderType.BottomOnly)) _
                                Or (BarSetup.LadderType = LadderType.NewEngland) Or BarSetup.LadderType = LadderType.BottomOnly Then

                'A prairie joinery only has 1 bar, so remove these two questions on the top only
                'Prairie grille does not have these questions
                oGlass.Questions("Horizontal Bars").Visible = False
                oGlass.Questions("Vertical Bars").Visible = False

            Else
                oGlass.Questions("Horizontal Bars").Visible = True
                oGlass.Questions("Vertical Bars").Visible = True

            End If
        Else
            'Grille Division None, so do not ask these questions
            oGlass.Questions("Horizontal Bars").Visible = False
            oGlass.Questions("Vertical Bars").Visible = False
        End If


        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
            'If the user is not using the ladder, do not ask these bar questions
            If oGlass.Questions("Horizontal Bars").CurrentStringValue = "None" Then
                ' Without horizontal bars, "None" is removed from the vertical choices so at least
                ' one wall keeps bars; a current "None" is then moved to the first visible answer,
                ' and stays unchanged if no answer is visible.
                oGlass.Questions("Vertical Bars").Answers("None").Visible = False
                'Set the current value to the 1st visible value
                If oGlass.Questions("Vertical Bars").CurrentStringValue = "None" Then

                    For Each oAnswer In oGlass.Questions("Vertical Bars").Answers
                        If oAnswer.Visible Then
                            oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.System)
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Once horizontal bars exist, vertical "None" becomes a valid choice again.
                oGlass.Questions("Vertical Bars").Answers("None").Visible = True

            End If
        End If

        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
            ' These three ladder types get a fixed layout: horizontal forced to "Bottom Only" for
            ' BottomOnly and "Top Only" otherwise, vertical forced to "None", and both locked. The
            ' vertical "None" answer is made visible again because the step above may have hidden
            ' it.
            If BarSetup.LadderType = LadderType.TopOnly Or BarSetup.LadderType = LadderType.NewEngland Or BarSetup.LadderType = LadderType.BottomOnly Then
                'If the ladder is ontop rail only, there can not be a vertical bar
                If BarSetup.LadderType = LadderType.BottomOnly Then
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Bottom Only"), AnsweredBy.System)
                Else
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top Only"), AnsweredBy.System)
                End If

                oGlass.Questions("Horizontal Bars").Locked = True
                oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("None"), AnsweredBy.System)
                oGlass.Questions("Vertical Bars").Answers("None").Visible = True
                oGlass.Questions("Vertical Bars").Locked = True
            End If
        End If


        '-------------------------
        'OREP fix 48024
        If BarSetup.LadderType = LadderType.TopOnly And oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
        End If

        ' "Corner DLO" starts hidden on every call and is shown only for a prairie division with
        ' LadderType.Ladder, as ShowCornerDLO decides; the other listed types leave it hidden.
        oQ = oGlass.Questions("Corner DLO")
        'Set up the visibility of questions
        If Not IsNothing(oQ) Then
            oQ.Visible = False
            If BarSetup.IsDivisionTypePrairie Then
                Select Case BarSetup.LadderType
                    Case LadderType.Inverted, LadderType.UpperSashPrairie, LadderType.NewEngland, _
                            LadderType.BottomOnly, LadderType.Empress, LadderType.Frank

                    Case LadderType.Ladder
                        oQ.Visible = BarSetup.ShowCornerDLO
                        ' A negative value is treated as unset: it is replaced by
                        ' Prairie_Craftsman_Size, and SetCornerDLO is then called with this glass.
                        If oQ.CurrentFloatValue < 0 Then
                            oQ.SetCurrentFloatValueAndAnsweredBy(BarSetup.Prairie_Craftsman_Size, AnsweredBy.System)
                            '9/23/2005 added this to carry over the DLO value to the secondary glass
                            Call SetCornerDLO(oGlass)
                        End If
                End Select
            End If
        End If

        If oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
            ' An exception from any of these lines skips the rest of the block, so if "Number
            ' Wide" were missing the other two would stay as they were.
            Try
                oGlass.Questions("Number Wide").Visible = False
                oGlass.Questions("Number High").Visible = False
                oGlass.Questions("Corner DLO").Visible = False
            Catch
            End Try
        ElseIf BarSetup.IsDivisionTypePrairie Then
            ' Upper and lower sash prairie derive their Number Wide and Number High from the bar
            ' answers further down, so the user is not asked for them.
            If BarSetup.LadderType = LadderType.UpperSashPrairie OrElse BarSetup.LadderType = LadderType.LowerSashPrairie Then
                oGlass.Questions("Number Wide").Visible = False
                oGlass.Questions("Number High").Visible = False
            End If
        End If

        ' Bar spacing is hidden, then shown again only by the test below. Because And binds
        ' tighter than Or, NewEngland qualifies only when the two DOs are not different, while
        ' prairie TopOnly or BottomOnly, any BottomOnly, and both sash prairie types always
        ' qualify, provided the division type is visible and is neither "Custom Specify" nor
        ' "None".
        oGlass.Questions("Grille Bar Spacing").Visible = False
        '-----------------------------------------------------
        '4/25/2014 - OREP 162153 - Added Prairie Upper and Lower Sash Options
        '5/27/2014 - OREP #139816 - Grille Bar Spacing should appear even if set as coinciding
        If (BarSetup.IsDivisionTypePrairie = True And (BarSetup.LadderType = LadderType.TopOnly _
                            Or BarSetup.LadderType = LadderType.BottomOnly _
                            Or BarSetup.LadderType = LadderType.NewEngland And Not bln2ndDOisDifferent) _
                     Or (BarSetup.LadderType = LadderType.UpperSashPrairie) Or _
                            (BarSetup.LadderType = LadderType.BottomOnly) Or _
                            (BarSetup.LadderType = LadderType.LowerSashPrairie)) _
                     AndAlso oGlass.Questions("Grille Division Type").CurrentStringValue <> "Custom Specify" _
                     AndAlso oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" _
                     AndAlso oGlass.Questions("Grille Division Type").Visible Then
            '----------------------------------------------------
            oGlass.Questions("Grille Bar Spacing").Visible = True
        End If

        ' For a NewEngland ladder on overlapping DOs the lower section gets its own counts, with
        ' "Lower Number High" pinned to answer "1" and locked; the Try lets glasses without these
        ' questions pass silently.
        Try
            If (BarSetup.LadderType = LadderType.NewEngland And oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" _
                                And Not bln2ndDOisDifferent) Then
                oGlass.Questions("Lower Number Wide").Visible = True
                oGlass.Questions("Lower Number High").Visible = True
                oGlass.Questions("Lower Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Lower Number High").Answers("1"), AnsweredBy.System)
                oGlass.Questions("Lower Number High").Locked = True
            Else
                oGlass.Questions("Lower Number Wide").Visible = False
                oGlass.Questions("Lower Number High").Visible = False
            End If
        Catch
        End Try

        ' Checkrail spacing applies only to the two sash prairie types and only when a division is
        ' chosen; it is reset to hidden first on each call.
        oQ = oGlass.Questions("Checkrail Spacing")
        If Not IsNothing(oQ) Then
            oQ.Visible = False
            If BarSetup.LadderType = LadderType.UpperSashPrairie OrElse BarSetup.LadderType = LadderType.LowerSashPrairie Then
                If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                    oQ.Visible = True
                End If
            End If
        End If

        ' Applied bar questions are numbered from 1 upward; the loop hides each until the first
        ' missing number, so a gap in the numbering leaves higher numbers untouched.
        intBarsCount = 1
        Do Until oGlass.Questions("Vertical Applied " & intBarsCount) Is Nothing
            oGlass.Questions("Vertical Applied " & intBarsCount).Visible = False
            intBarsCount += 1
        Loop

        intBarsCount = 1
        Do Until oGlass.Questions("Horizontal Applied " & intBarsCount) Is Nothing
            oGlass.Questions("Horizontal Applied " & intBarsCount).Visible = False
            intBarsCount += 1
        Loop

        'If the user is using a Craftsman grille, all available bars need to be shown to allow the bar to overlay the door
        If BarSetup.CraftsmanCheckRail Then
            ' With per-bar checkrail selection, Applied questions 1 to count minus 1 are shown,
            ' e.g. intNumHigh 3 shows "Horizontal Applied 1" and "2"; numbers that have no
            ' question are skipped.
            If BarSetup.CheckRailSetup = CheckRailSetups.SelectperBar Then
                intBarsCount = 1
                Do Until intBarsCount >= intNumHigh
                    oQ = oGlass.Questions("Horizontal Applied " & intBarsCount)
                    If Not IsNothing(oQ) Then
                        oQ.Visible = True
                    End If
                    intBarsCount += 1
                Loop

                intBarsCount = 1
                Do Until intBarsCount >= intNumWide
                    oQ = oGlass.Questions("Vertical Applied " & intBarsCount)
                    If Not IsNothing(oQ) Then
                        oQ.Visible = True
                    End If
                    intBarsCount += 1
                Loop

            End If
        End If

        ' Answer visibility is refreshed here so the per-wall filter below reads current answer
        ' visibility; it is run again after the later steps have changed answers.
        Call SetAnswerVisibility(oGlass)
        oNumberQ = Nothing

        '6/5/2014 - OREP #163621 - Changed filter to also show with Sill and Checkrail Ladder Counts
        'Filter the location off both walls
        For intSide = 0 To 1
            blnAllowShowBar = False
            ' Side 0 handles the vertical bars with Number Wide and side 1 the horizontal bars
            ' with Number High. This branch covers every ladder that is neither a prairie division
            ' nor BottomOnly.
            If Not (BarSetup.IsDivisionTypePrairie Or BarSetup.LadderType = LadderType.BottomOnly) Then
                If intSide = 0 Then
                    oQ = oGlass.Questions("Vertical Bars")
                    oNumberQ = oGlass.Questions("Number Wide")
                ElseIf intSide = 1 Then
                    oQ = oGlass.Questions("Horizontal Bars")
                    oNumberQ = oGlass.Questions("Number High")
                End If

                ' The grille count for a wall is ladder count × 2 + 1, less 1 when the count is
                ' referenced to width or height, e.g. ladder count 1 gives 3, or 2 with a Width
                ' reference. Assigning the Double to an Integer rounds it to the nearest integer.
                intGrilleCount = oGlass.Questions("Ladder Count").CurrentFloatValue * 2 + 1  'Total number of Grilles
                'Subtract the seeing piece out of the total for the current wall if needed
                If ((intSide = 0) And (BarSetup.NumberWideReference = BasePatternLibrary.WideHighReference.Width)) _
                        Or ((intSide = 1) And BarSetup.NumberHighReference = BasePatternLibrary.WideHighReference.Height) Then
                    intGrilleCount -= 1
                End If
                'OREP fix 52127
                If intGrilleCount < 0 Then intGrilleCount = 0

                ' The loop leaves oAnswer on the first answer whose backend name contains "&", the
                ' answer that puts bars on both walls, which the check below shows or hides.
                For Each oAnswer In oQ.Answers
                    If InStr(oAnswer.BackendName, "&") > 0 Then Exit For
                Next
                'Display the answer if allowed

                If oNumberQ.Answers(intGrilleCount).Visible Then
                    ' When the matching count answer is visible, the both-walls answer is made
                    ' visible and, if it was hidden before, also becomes the current answer.
                    ' Otherwise a current both-walls answer is moved to the first visible answer.
                    If oAnswer.Visible = False Then oQ.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.System)
                    oAnswer.Visible = True
                Else
                    If oQ.CurrentStringValue = oAnswer.StringValue Then

                        For Each oAnswer In oQ.Answers
                            If oAnswer.Visible Then
                                oQ.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.System)
                                Exit For
                            End If
                        Next

                    End If

                End If

                ' In this branch "Centered" is always hidden, whatever CenterValid says.
                oCentered = oQ.Answers("Centered")
                If Not IsNothing(oCentered) Then oCentered.Visible = False
                ' Both references are cleared so the next side cannot reuse this side's question
                ' or answer.
                oQ = Nothing
                oAnswer = Nothing

            ElseIf BarSetup.LadderType = LadderType.Ladder Or BarSetup.LadderType = LadderType.Empress Then
                ' This branch is reached only for prairie or BottomOnly setups whose type is
                ' Ladder or Empress. It checks whether a wall has room for a bar on both sides.
                If intSide = 0 Then
                    'Vertical bar - filter of left & right values
                    If BarSetup.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.Sash Then
                        ' A Sash start point measures from the whole glass, any other start point
                        ' from the DO; the offset is removed once per side.
                        sngAvailableBarArea = oGlass.Width - (2 * BarSetup.LightSpeedWidthOffset)
                    Else
                        sngAvailableBarArea = oGlass.DOWidth - (2 * BarSetup.LightSpeedWidthOffset)
                    End If
                    If Not IsNothing(oGlass.Questions("Corner DLO")) Then
                        ' When "Corner DLO" is absent, intCheckRailValue keeps its previous value,
                        ' which is 0 on the first side.
                        intCheckRailValue = oGlass.Questions("Corner DLO").CurrentFloatValue
                    End If
                    ' The minimum centre DLO is the threshold the remaining area is compared
                    ' against below.
                    intMaxBarValue = BarSetup.MinCenterVerticalDLO
                    oQ = oGlass.Questions("Vertical Bars")
                    oAnswer = oQ.Answers("Left & Right")
                ElseIf intSide = 1 Then
                    'Horizontal bar - filter of top & bottom values
                    If BarSetup.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.Sash Then
                        sngAvailableBarArea = oGlass.Height - (2 * BarSetup.LightSpeedHeightOffset)
                    Else
                        sngAvailableBarArea = oGlass.DOHeight - (2 * BarSetup.LightSpeedHeightOffset)
                    End If
                    If Not IsNothing(oGlass.Questions("Corner DLO")) Then
                        intCheckRailValue = oGlass.Questions("Corner DLO").CurrentFloatValue
                    End If
                    intMaxBarValue = BarSetup.MinCenterHorizontalDLO
                    oQ = oGlass.Questions("Horizontal Bars")
                    oAnswer = oQ.Answers("Top & Bottom")
                End If


                'The size of the bar has to factor in for the checkrail value and the bar thickness
                'Neither is counted in the glass size
                sngAvailableBarArea = sngAvailableBarArea - (2 * intCheckRailValue) - (2 * Grilleapp.BarThickness)

                ' OREP #147758
                'Setup the visible property on the centered answer
                oCentered = oQ.Answers("Centered")
                ' "Centered" is hidden first and then shown only when CenterValid is Always; the
                ' area test below may show it again for Only_When_Both_are_Not.
                If Not IsNothing(oCentered) Then oCentered.Visible = False
                If BarSetup.CenterValid = CenterValidTypes.Always AndAlso Not IsNothing(oCentered) Then oCentered.Visible = True

                'If the DLO value is too low, modify the application to Centered
                'Modified for Notched Bar 7073 PROD
                If sngAvailableBarArea < intMaxBarValue Then
                    'Use ladders
                    If BarSetup.CenterValid = CenterValidTypes.Only_When_Both_are_Not AndAlso Not IsNothing(oCentered) Then oCentered.Visible = True
                    ' Example: DO width 40, offset 2, Corner DLO 5 and bar thickness 1 give 40 − 4
                    ' − 10 − 2 = 24; with a minimum of 26 the both-sides answer is hidden, and a
                    ' current both-sides answer moves to "Centered" if that answer exists.
                    oAnswer.Visible = False
                    If oQ.CurrentAnswer Is oAnswer AndAlso Not IsNothing(oCentered) Then oQ.SetCurrentAnswerAndAnsweredBy(oCentered, AnsweredBy.System)
                    ' For a too-narrow vertical wall, the head, sill and left counts are set to
                    ' answer index 1 and the right count to 0, all hidden. blnSpecialBoolean stops
                    ' the prairie branch further down from overwriting these counts.
                    If InStr(oQ.BackendName, "Vertical") > 0 Then
                        With oGlass
                            Dim intVerticalLadder As Integer = 1
                            .Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Head").Answers(intVerticalLadder), AnsweredBy.System)
                            .Questions("Ladder Count Head").Visible = False
                            .Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Sill").Answers(intVerticalLadder), AnsweredBy.System)
                            .Questions("Ladder Count Sill").Visible = False
                            .Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Left").Answers(intVerticalLadder), AnsweredBy.System)
                            .Questions("Ladder Count Left").Visible = False
                            .Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Right").Answers(0), AnsweredBy.System)
                            .Questions("Ladder Count Right").Visible = False
                            blnSpecialBoolean = True
                        End With
                    End If
                    ' The horizontal side runs after the vertical one, so when both are too narrow
                    ' these values (head 0, the rest 1) are the ones left in place.
                    If InStr(oQ.BackendName, "Horizontal") > 0 Then
                        With oGlass
                            Dim intHorizontalLadder As Integer = 1
                            .Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Head").Answers(0), AnsweredBy.System)
                            .Questions("Ladder Count Head").Visible = False
                            .Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Sill").Answers(intHorizontalLadder), AnsweredBy.System)
                            .Questions("Ladder Count Sill").Visible = False
                            .Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Left").Answers(intHorizontalLadder), AnsweredBy.System)
                            .Questions("Ladder Count Left").Visible = False
                            .Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Right").Answers(intHorizontalLadder), AnsweredBy.System)
                            .Questions("Ladder Count Right").Visible = False
                            blnSpecialBoolean = True
                        End With
                    End If

                Else
                    'Use bars
                    If BarSetup.CenterValid = CenterValidTypes.Only_When_Both_are_Not AndAlso Not IsNothing(oCentered) Then oCentered.Visible = False
                    ' With enough room the both-sides answer is shown again, and a current
                    ' "Centered" that is now hidden moves back to it.
                    oAnswer.Visible = True

                    If Not IsNothing(oCentered) AndAlso Not oCentered.Visible AndAlso oQ.CurrentAnswer Is oCentered Then
                        oQ.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.System)
                    End If
                End If

                oQ = Nothing
                oAnswer = Nothing
            End If
        Next


        ' Empress shows all four wall counts and then hides each wall the current bar answers do
        ' not name, resetting it to index 0. Walls that are named lose their 0 answer so a zero
        ' count cannot be picked. Both bar questions need a current answer here.
        If BarSetup.LadderType = LadderType.Empress Then
            oGlass.Questions("Ladder Count Head").Visible = True
            oGlass.Questions("Ladder Count Sill").Visible = True
            oGlass.Questions("Ladder Count Left").Visible = True
            oGlass.Questions("Ladder Count Right").Visible = True
            oQ = oGlass.Questions("Horizontal Bars")
            If InStr(oQ.CurrentAnswer.StringValue, "Top") = 0 Then
                oGlass.Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Ladder Count Head").Answers(0), AnsweredBy.System)
                oGlass.Questions("Ladder Count Head").Visible = False
            Else
                oGlass.Questions("Ladder Count Head").Answers(0).Visible = False
            End If
            If InStr(oQ.CurrentAnswer.StringValue, "Bottom") = 0 Then
                oGlass.Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Ladder Count Sill").Answers(0), AnsweredBy.System)
                oGlass.Questions("Ladder Count Sill").Visible = False
            Else
                oGlass.Questions("Ladder Count Sill").Answers(0).Visible = False
            End If

            oQ = oGlass.Questions("Vertical Bars")
            If InStr(oQ.CurrentAnswer.StringValue, "Left") = 0 Then
                oGlass.Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Ladder Count Left").Answers(0), AnsweredBy.System)
                oGlass.Questions("Ladder Count Left").Visible = False
            Else
                oGlass.Questions("Ladder Count Left").Answers(0).Visible = False
            End If
            If InStr(oQ.CurrentAnswer.StringValue, "Right") = 0 Then
                oGlass.Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Ladder Count Right").Answers(0), AnsweredBy.System)
                oGlass.Questions("Ladder Count Right").Visible = False
            Else
                oGlass.Questions("Ladder Count Right").Answers(0).Visible = False
            End If

            ' Custom division derives the lite counts from the wall ladder counts, e.g. head 2 and
            ' sill 1 select Number High answer index 2 + 1 + 1 = 4, and then locks both counts.
            If oGlass.Questions("Grille Division Type").CurrentStringValue = "Custom" Then
                oGlass.Questions("First Bar Spacing").Visible = True
                oGlass.Questions("Second Bar Spacing").Visible = True
                oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number High").Answers(CInt(oGlass.Questions("Ladder Count Head").CurrentFloatValue + oGlass.Questions("Ladder Count Sill").CurrentFloatValue + 1)), AnsweredBy.System)
                oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Wide").Answers(CInt(oGlass.Questions("Ladder Count Left").CurrentFloatValue + oGlass.Questions("Ladder Count Right").CurrentFloatValue + 1)), AnsweredBy.System)
                oGlass.Questions("Number High").Locked = True
                oGlass.Questions("Number Wide").Locked = True
            End If

        Else
            ' Every type other than Empress hides the spacing and wall count questions; their
            ' answers are still set below.
            With oGlass
                .Questions("First Bar Spacing").Visible = False
                .Questions("Second Bar Spacing").Visible = False

                .Questions("Ladder Count Sill").Visible = False
                .Questions("Ladder Count Head").Visible = False
                .Questions("Ladder Count Left").Visible = False
                .Questions("Ladder Count Right").Visible = False
            End With

            ' Prairie and BottomOnly give each wall a count of 0 or 1 from the bar answer text,
            ' e.g. horizontal "Top & Bottom" with vertical "None" gives head 1, sill 1, left 0 and
            ' right 0. This is skipped when the narrow-wall step already set the counts.
            If BarSetup.IsDivisionTypePrairie = True Or BarSetup.LadderType = LadderType.BottomOnly Then
                If Not blnSpecialBoolean Then
                    With oGlass
                        Dim msLS As New LadderSegs
                        msLS.LadderCount = .Questions("Ladder Count").CurrentFloatValue
                        'If the horizontal bar question is answered, add the ladder count to the wall selected for the ladder count
                        oQ = oGlass.Questions("Horizontal Bars")
                        If Not IsNothing(oQ) Then
                            If InStr(oQ.CurrentStringValue, "Bottom") > 0 Then msLS.Sill = 1
                            If InStr(oQ.CurrentStringValue, "Top") > 0 Then msLS.Head = 1
                        End If
                        oQ = oGlass.Questions("Vertical Bars")
                        If Not IsNothing(oQ) Then
                            If InStr(oQ.CurrentStringValue, "Left") > 0 Then msLS.LeftSide = 1
                            If InStr(oQ.CurrentStringValue, "Right") > 0 Then msLS.RightSide = 1
                        End If

                        .Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Head").Answers(msLS.Head), AnsweredBy.System)
                        .Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Sill").Answers(msLS.Sill), AnsweredBy.System)
                        .Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Left").Answers(msLS.LeftSide), AnsweredBy.System)
                        .Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Right").Answers(msLS.RightSide), AnsweredBy.System)

                    End With
                End If

            Else
                ' Every other type gives each wall named in the bar answers the current Ladder
                ' Count as its answer index and all other walls index 0, e.g. a count of 2 with
                ' "Top Only" sets head to index 2 and sill to 0. Contains is case-sensitive.
                With oGlass
                    '----------------------------------------------------------------
                    ' OREP #174147 - 05/22/15
                    ' The Ladder Count Answer values were incorrectly being set, removed +1 logic
                    Dim strHoriBars As String = .Questions("Horizontal Bars").CurrentStringValue
                    Dim strVerticalBars As String = .Questions("Vertical Bars").CurrentStringValue
                    Dim intCurLadderCount As Integer = .Questions("Ladder Count").CurrentFloatValue

                    If strHoriBars.Contains("Top") Then
                        .Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Head").Answers(intCurLadderCount), AnsweredBy.System)
                    Else
                        .Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Head").Answers(0), AnsweredBy.System)
                    End If

                    If strHoriBars.Contains("Bottom") Then
                        .Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Sill").Answers(intCurLadderCount), AnsweredBy.System)
                    Else
                        .Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Sill").Answers(0), AnsweredBy.System)
                    End If

                    If strVerticalBars.Contains("Left") Then
                        .Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Left").Answers(intCurLadderCount), AnsweredBy.System)
                    Else
                        .Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Left").Answers(0), AnsweredBy.System)
                    End If

                    If strVerticalBars.Contains("Right") Then
                        .Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Right").Answers(intCurLadderCount), AnsweredBy.System)
                    Else
                        .Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(.Questions("Ladder Count Right").Answers(0), AnsweredBy.System)
                    End If
                    '----------------------------------------------------------------
                End With
            End If
        End If
        '--------------------------------------------------
        ' ORER # 100919 - 09/12/13
        ' Show Vertical and Horizontal Full Bar questions if the grille pattern is Frank
        If BarSetup.LadderType = LadderType.Frank Then
            ' Frank uses a fixed layout: the bar and count questions are hidden, Number Wide and
            ' Number High are set by answer name to "4" and "6", and the full-bar questions are
            ' shown instead.
            oGlass.Questions("Horizontal Bars").Visible = False
            oGlass.Questions("Vertical Bars").Visible = False
            oGlass.Questions("Number Wide").Visible = False
            oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Wide").Answers("4"), AnsweredBy.System)
            oGlass.Questions("Number High").Visible = False
            oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number High").Answers("6"), AnsweredBy.System)
            oGlass.Questions("Grille Division Type").Visible = True
            oGlass.Questions("Full Vertical Bar").Visible = True
            oGlass.Questions("Full Horizontal Bar").Visible = True

        Else
            'OREP 174163 - Full Bars should not be displayed for any other Grille Style if Full Vertical Bar is selected
            Try
                ' If "Full Vertical Bar" is missing, the exception is swallowed and the horizontal
                ' line is skipped too.
                oGlass.Questions("Full Vertical Bar").Visible = False
                oGlass.Questions("Full Horizontal Bar").Visible = False
            Catch
            End Try
        End If
        '-----------------------------------------

        'Added for 73613
        If BarSetup.LadderType = LadderType.UpperSashPrairie _
                OrElse BarSetup.LadderType = LadderType.LowerSashPrairie Then

            ' For sash prairie the lite counts come from the bar answers: wide starts at 1 and
            ' high at 2, each named wall adds 1, and a Width or Height reference removes 1. For
            ' example, "Left & Right" with "Top Only" and both references set gives wide 2 and
            ' high 2.
            Dim strHorBars As String = ""
            Dim strVerBars As String = ""
            Dim intWideCount As Integer = 1
            Dim intHighCount As Integer = 2

            oQ = oGlass.Questions("Horizontal Bars")
            If Not IsNothing(oQ) Then strHorBars = oQ.CurrentStringValue

            oQ = oGlass.Questions("Vertical Bars")
            If Not IsNothing(oQ) Then strVerBars = oQ.CurrentStringValue

            If InStr(strVerBars, "Left") > 0 Then intWideCount += 1
            If InStr(strVerBars, "Right") > 0 Then intWideCount += 1

            If InStr(strHorBars, "Top") > 0 Then intHighCount += 1
            If InStr(strHorBars, "Bottom") > 0 Then intHighCount += 1

            Select Case BarSetup.NumberHighReference
                Case BasePatternLibrary.WideHighReference.Height
                    intHighCount -= 1
            End Select
            Select Case BarSetup.NumberWideReference
                Case BasePatternLibrary.WideHighReference.Width
                    intWideCount -= 1
            End Select

            oQ = oGlass.Questions("Number Wide")
            ' The answers are looked up by the count's text, so a count with no matching answer
            ' name depends on how the Answers indexer treats unknown keys.
            If Not IsNothing(oQ) Then oQ.SetCurrentAnswerAndAnsweredBy(oQ.Answers(intWideCount.ToString), AnsweredBy.System)
            oQ = oGlass.Questions("Number High")
            If Not IsNothing(oQ) Then oQ.SetCurrentAnswerAndAnsweredBy(oQ.Answers(intHighCount.ToString), AnsweredBy.System)

            ' SetDOSizeVisibility is called only for the two sash prairie types.
            Call SetDOSizeVisibility(BarSetup.DoSizing)
        End If
        '---------------------------------

        Call SetBringThroughVisibility(oGlass, blnAllBarsShadowOn)
        Call SetSpecifyVisibility(oGlass)
        ' These run after all answers above are settled so that visibility reflects the final
        ' values; ValidateCurrentAnswers then resets any current answer that the filtering has
        ' made invalid.
        Call SetAnswerVisibility(oGlass)

        'Reset the current answers if required
        Call GrillePatternHelperFunctions.ValidateCurrentAnswers(oGlass)

        ' When every DO shares one setup, only the glass whose StartX and StartY equal glass(0)'s
        ' keeps its questions; every other glass has all its questions hidden, so glass(0) must
        ' exist here.
        If BarSetup.AllDOsSame Then

            'If this is not the first glass, hide all questions because they are not required
            If Not (oGlass.StartX = glass(0).StartX And oGlass.StartY = glass(0).StartY) Then
                For Each oQ In oGlass.Questions
                    oQ.Visible = False
                Next
            End If

        End If
        '-------------------------------------------
        ' ORER # 100643 - 06/28/12
        ' Only the questions used in the current pattern should be visible
        '
        For Each oQ In Questions
            ' Questions here is the class's own collection, not oGlass.Questions; every item in it
            ' is hidden at the end of each call, for every ladder type.
            oQ.Visible = False
        Next
        '-------------------------------------------


    End Sub

End Class
