' Decides which answers a glass's grille questions may offer, and moves current answers off any
' that become hidden, marking them as set by the program. Two passes come first. One handles the
' width and Number Wide, the other the height and Number High; each takes the opening span, finds
' the light counts whose light size stays between the type's minimum and maximum, and hides the
' rest. Later stages then narrow these lists in a fixed order: ladder-count floors, prairie and
' New England locks, company limits, Empress side counts, perimeter bar choices, check-rail
' applied bars and, for matching openings, a cross-glass intersection of Number High. Each stage
' reads the Visible flags and current answers the earlier ones left, and locals such as minX, minY
' and horvert are reused between stages, so the order of stages matters.
Imports GP1010.ProductTypes
Imports WeltaRia.GrillePattern.GrillePattern
Imports TormeVex.GeneralMath
Imports ZALDETIA.ic.Logic
Imports ZALDETIA.ic.Utilities
Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

#Region " Membership Functions "

    ''' <summary>
    ''' Later stages run on the results of earlier ones and can overwrite current answers that
    ''' earlier stages chose, so a new rule must be placed after every stage whose output it depends
    ''' on.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal oGlass As WeltaRia.Glass)

        ' a and b are passed to GetDivisionWideHigh below and read again only as the upper bounds
        ' of the applied-bar loops near the end.
        Dim a%
        Dim b%

        Dim NumberPerInterval As Single
        Dim CheckLightCount As Single
        Dim temp As String
        Dim maxlite As Single
        Dim minlite As Single

        Dim ListOfAnswers As AnswerList
        Dim j%, k%
        Dim type As LadderBasePattern.JoineryInfoLadder

        Dim OverallWidth As Single
        Dim OverallHeight As Single
        Dim LbarSpacing As Single
        Dim MinLBar As Single
        Dim CntrHBar As Integer
        Dim CntrVBar As Integer
        ' minX holds the light-count limit found by each pass of the main loop; minY is only used
        ' by the prairie and New England stages.
        Dim minX, minY, maxX As Integer
        Dim LightsWide As Single
        Dim LightsHigh As Single
        ' horvert is the pass index of the main loop (0 for width, 1 for height) and is reused as
        ' a counter by the Empress, check-rail and cross-glass stages.
        Dim horvert As Integer

        Dim CountOfDivisions As Integer

        Dim qWideHigh As Question 'Number Wide or Number High
        Dim qHorizontal As Question
        Dim qVertical As Question
        Dim qWide As Question

        Dim aWideHigh As Answer
        Dim aWide As Answer

        qWideHigh = Nothing
        qVertical = Nothing
        qHorizontal = Nothing

        aWideHigh = Nothing
        ' type supplies the ladder type, spacing limits, reference modes and prairie settings that
        ' every stage below reads.
        type = Me.GetJoineryTypeForPatternLadder(oGlass)

        Me.GetDivisionWideHigh(oGlass, b, a, False, 0)

        Dim qff As Question
        Dim qff2 As Question

        ' Each pass sets qWideHigh, qVertical, qHorizontal and CheckLightCount before the shared
        ' light-size loop that follows the If.
        For horvert = 0 To 1

            If (horvert = 0) Then

                Select Case type.LadderType
                    Case LadderType.Empress
                End Select

                qWideHigh = oGlass.Questions("Number Wide")
                qWide = qWideHigh
                ' In the width pass qVertical holds Horizontal Bars and qHorizontal holds Vertical
                ' Bars; the height pass maps them the other way, and the prairie ladder rules
                ' further down read whichever mapping the current pass set.
                qVertical = oGlass.Questions("Horizontal Bars")
                qHorizontal = oGlass.Questions("Vertical Bars")

                ' The CheckLightCount passed here is the span that the light-size loop divides
                ' into lights during the width pass.
                Me.GetDOWidth(oGlass, window, OverallWidth, CheckLightCount, type)
            Else
                Select Case type.LadderType
                    Case LadderType.Empress
                End Select

                qWideHigh = oGlass.Questions("Number High")
                qVertical = oGlass.Questions("Vertical Bars")
                qHorizontal = oGlass.Questions("Horizontal Bars")

                ' A Grille Bar Spacing below the type's minimum is raised to it, but LbarSpacing
                ' keeps the lower value read first, and that older value is what the minlite check
                ' tests. LbarSpacing is only set in this height pass, so during the width pass it
                ' is still 0 and that check cannot fire.
                If Not type.MinGrilleBarSpacing <= 0 Then
                    qff = oGlass.Questions("Grille Bar Spacing")
                    If Not IsNothing(qff) Then
                        LbarSpacing = qff.CurrentFloatValue
                        If LbarSpacing < type.MinGrilleBarSpacing Then
                            qff.SetCurrentFloatValueAndAnsweredBy(type.MinGrilleBarSpacing, AnsweredBy.Program)
                        End If
                    End If
                End If

                ' As in the width pass, CheckLightCount from GetDOHeight is the span divided into
                ' lights, unless the block below replaces it.
                Me.GetDOHeight(oGlass, window, OverallHeight, CheckLightCount, type)

                ' Operator precedence groups this as three alternatives: a prairie division with
                ' TopOnly, BottomOnly or NewEngland; BottomOnly with Grille Bar Spacing visible;
                ' or Grille Bar Spacing hidden, all openings the same and a spacing above 0. In
                ' any of them the span becomes the bar spacing less an offset.
                If type.IsDivisionTypePrairie And _
                  (type.LadderType = LadderType.TopOnly _
                  Or type.LadderType = LadderType.BottomOnly _
                  Or type.LadderType = LadderType.NewEngland) _
                  Or _
                  (type.LadderType = LadderType.BottomOnly _
                  AndAlso oGlass.Questions("Grille Bar Spacing").Visible) _
                  Or _
                  (Not oGlass.Questions("Grille Bar Spacing").Visible _
                  And type.AllDOsSame _
                  AndAlso oGlass.Questions("Grille Bar Spacing").CurrentFloatValue > 0) Then

                    ' Each start/end point subtracts a different offset from the spacing. With
                    ' spacing 5 and bar thickness 1, DaylightOpening_CenterOfBar gives 4.5 and
                    ' DaylightOpening_TopOfBar gives 4; ActualGlass_DaylightOpening with Height 30
                    ' and DOHeight 28 gives 5 - 1 = 4. Any other value keeps the span from
                    ' GetDOHeight.
                    Select Case type.Prairie_Craftsman_StartEndPoint
                        ' OutsideUnit_CenterOfBar removes the gap between window.StartY +
                        ' window.Height and the far edge of the opening at DOStartY + DOHeight,
                        ' plus half a bar.
                        Case Prairie_Craftsman_StartEndPoints.OutsideUnit_CenterOfBar
                            CheckLightCount = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue - _
                              (window.StartY + window.Height - oGlass.DOStartY - oGlass.DOHeight) - Grilleapp.BarThickness / 2
                        Case Prairie_Craftsman_StartEndPoints.DaylightOpening_DaylightOpening
                            CheckLightCount = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue
                        Case Prairie_Craftsman_StartEndPoints.DaylightOpening_CenterOfBar
                            CheckLightCount = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue - _
                              Grilleapp.BarThickness / 2
                        Case Prairie_Craftsman_StartEndPoints.ActualGlass_CenterOfBar
                            CheckLightCount = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue - _
                              ((oGlass.Height - oGlass.DOHeight) / 2) - (Grilleapp.BarThickness / 2)
                        Case Prairie_Craftsman_StartEndPoints.ActualGlass_DaylightOpening
                            CheckLightCount = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue - _
                              ((oGlass.Height - oGlass.DOHeight) / 2)
                        Case Prairie_Craftsman_StartEndPoints.DaylightOpening_TopOfBar
                            CheckLightCount = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue - _
                              (Grilleapp.BarThickness)
                    End Select
                End If


            End If

            ' minlite takes the last applicable of three sources: Grilleapp.MinDistance by
            ' default, then the type's MinDLODistance when above 0, then the type's
            ' MinGrilleBarSpacing under the condition below.
            minlite = Grilleapp.MinDistance
            If type.MinDLODistance > 0 Then
                minlite = type.MinDLODistance
            End If

            ' The spacing as first read must be positive and under Grilleapp.MinDistance. For
            ' example, with MinDistance 3, MinGrilleBarSpacing 2 and a spacing read as 1.5,
            ' minlite becomes 2.
            If (LbarSpacing > 0 And LbarSpacing < Grilleapp.MinDistance And type.MinGrilleBarSpacing > 0) Then
                minlite = type.MinGrilleBarSpacing
            End If

            ' A maxlite of 0 or less turns off the maximum-size test in the loop.
            maxlite = type.MaxDLODistance

            ListOfAnswers = qWideHigh.Answers

            ' The sentinels mean that no limit was found. If no count makes lights too small, minX
            ' stays 99 and no answer is hidden for being too many; if none makes them too large,
            ' maxX stays -99 and no answer is hidden for being too few.
            minX = 99 : maxX = -99
            'Determine the minimum number of laders to meet the minimum light size;
            For j = 1 To ListOfAnswers.Count

                ' The light size for j lights is the span minus the j - 1 bars between them,
                ' divided by j. With span 30, bar 1 and j = 3 this gives (30 - 2) / 3 = 9.33; with
                ' minlite 10 that j is the first to fail, so minX becomes 3.
                NumberPerInterval = (CheckLightCount - (Grilleapp.BarThickness * (j - 1))) / j

                ' With corner validation, two corner widths also come off the span: the Corner DLO
                ' value when above 0, otherwise Prairie_Craftsman_Size. Span 30, corner 3, bar 1
                ' and j = 2 give (30 - 6 - 1) / 2 = 11.5. Nothing changes when the Corner DLO
                ' question is absent.
                If (type.IsDivisionTypePrairie AndAlso type.ValidateCorner) Then
                    If Not IsNothing(oGlass.Questions("Corner DLO")) Then
                        If (oGlass.Questions("Corner DLO").CurrentFloatValue > 0) Then
                            NumberPerInterval = (CheckLightCount - (oGlass.Questions("Corner DLO").CurrentFloatValue * 2) - Grilleapp.BarThickness * (j - 1)) / j
                        Else
                            NumberPerInterval = (CheckLightCount - (type.Prairie_Craftsman_Size * 2) - Grilleapp.BarThickness * (j - 1)) / j
                        End If
                    End If
                End If

                ' Math.Min keeps the smallest count whose lights fall below minlite, and Math.Max
                ' below keeps the largest count whose lights exceed maxlite; the answers strictly
                ' between the two stay offered.
                If (NumberPerInterval < minlite) Then
                    minX = Math.Min(j, minX)
                End If

                If (maxlite > 0 AndAlso NumberPerInterval > maxlite) Then
                    maxX = Math.Max(j, maxX)
                End If

            Next

            ' For a prairie Ladder the computed minX is replaced by fixed counts taken from the
            ' bar answers. It is 4 when Centered is offered in qVertical, 3 if qHorizontal's
            ' current answer has no "&", and 2 if that answer is None. It is 3 whenever a visible
            ' qHorizontal is set to Centered, which is checked last and wins.
            If type.LadderType = LadderType.Ladder And type.IsDivisionTypePrairie Then
                If qVertical.Visible Then
                    If Not IsNothing(qVertical.Answers("Centered")) Then
                        If qVertical.Answers("Centered").Visible Then
                            minX = 4

                            If InStr(qHorizontal.CurrentAnswer.StringValue, "&") = 0 Then
                                minX = minX - 1
                                If qHorizontal.CurrentStringValue = "None" Then
                                    minX = 2
                                End If
                            End If
                        End If
                    End If
                End If

                If qHorizontal.Visible Then
                    If qHorizontal.CurrentAnswer.StringValue = "Centered" Then
                        minX = 3
                    End If
                End If
            End If

            ' In the width pass a Unit reference lowers the limit by one, and the result is kept
            ' in LightsWide for the Empress stage.
            If horvert = 0 Then

                If type.NumberWideReference = BasePatternLibrary.WideHighReference.Unit Then
                    minX = minX - 1
                End If

                LightsWide = minX
            Else

                ' In the height pass the Unit reduction is skipped for prairie TopOnly, BottomOnly
                ' and NewEngland and for any BottomOnly. Without a Unit reference, TopOnly and
                ' BottomOnly instead raise the limit by one with a floor of 3, so minX 1 becomes 3
                ' and 4 becomes 5; LightsHigh keeps the result for the Empress stage.
                If type.NumberHighReference = BasePatternLibrary.WideHighReference.Unit Then
                    If ((type.IsDivisionTypePrairie And _
                          (type.LadderType = LadderType.TopOnly _
                          Or type.LadderType = LadderType.BottomOnly _
                          Or type.LadderType = LadderType.NewEngland)) Or _
                          type.LadderType = LadderType.BottomOnly) Then

                    Else
                        minX = minX - 1
                    End If

                ElseIf (type.LadderType = LadderType.TopOnly Or _
                    type.LadderType = LadderType.BottomOnly) Then
                    minX = minX + 1
                    minX = Math.Max(minX, 3)
                End If

                LightsHigh = minX
            End If

            ' Each answer is first hidden, then shown only if its value is below minX, then hidden
            ' again if it is at or below maxX. The offered values therefore satisfy maxX < value <
            ' minX, so minX 5 and maxX 1 leave 2, 3 and 4. Entries that come back as Nothing are
            ' skipped.
            For j = 0 To ListOfAnswers.Count
                aWideHigh = Nothing
                aWideHigh = ListOfAnswers(j)

                If Not aWideHigh Is Nothing Then
                    aWideHigh.Visible = False

                    'Added more robust check for non-validation of answers from above that can lead
                    'to duplicate answer values being marked as not visible when they could be in fact visible
                    If aWideHigh.FloatValue < minX Then
                        aWideHigh.Visible = True
                    End If

                    'Added more robust check for non-validation of answers from above that can lead
                    'to duplicate answer values being marked as not visible when they could be in fact visible
                    If Not aWideHigh.Visible AndAlso qWideHigh.CurrentFloatValue = aWideHigh.FloatValue AndAlso aWideHigh.FloatValue >= minX Then
                        ' When the current answer is one just hidden for being minX or more, the
                        ' current answer moves to the entry at index minX - 1.
                        qWideHigh.SetCurrentAnswerAndAnsweredBy(qWideHigh.Answers(minX - 1), AnsweredBy.Program)
                    End If

                    If aWideHigh.Visible Then
                        'Added more robust check for non-validation of answers from above that can lead
                        'to duplicate answer values being marked as not visible when they could be in fact visible
                        If aWideHigh.FloatValue <= maxX Then aWideHigh.Visible = False

                        'Added more robust check for non-validation of answers from above that can lead
                        'to duplicate answer values being marked as not visible when they could be in fact visible
                        If Not aWideHigh.Visible AndAlso qWideHigh.CurrentFloatValue = aWideHigh.FloatValue AndAlso aWideHigh.FloatValue >= minX Then
                            qWideHigh.SetCurrentAnswerAndAnsweredBy(qWideHigh.Answers(minX - 1), AnsweredBy.Program)
                        End If

                        If aWideHigh.Visible AndAlso aWideHigh.FloatValue <= maxX Then
                            aWideHigh.Visible = False
                        End If

                    End If
                End If
            Next
            ' ValidateCurrentAnswer gets qWideHigh only after every answer's Visible flag for the
            ' pass is settled.
            ValidateCurrentAnswer(qWideHigh)
        Next

        ' With a DLO reference the first Number Wide or Number High entry is hidden, whatever the
        ' light sizes allowed.
        If (type.NumberWideReference = BasePatternLibrary.WideHighReference.DLO) AndAlso Not oGlass.Questions("Number Wide").Answers(0) Is Nothing Then
            oGlass.Questions("Number Wide").Answers(0).Visible = False
        End If
        If (type.NumberHighReference = BasePatternLibrary.WideHighReference.DLO) AndAlso Not oGlass.Questions("Number High").Answers(0) Is Nothing Then
            oGlass.Questions("Number High").Answers(0).Visible = False
        End If

        'End of Unit Count
        'We should have a min and max vertical 
        'and a min and max horizontal evaluation just using the wide and high for
        'these passes.

        'get number of ladders

        CountOfDivisions = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue)
        ' Each pass of this loop hides the lowest answers that the chosen bars and ladder count
        ' cannot go below. With Ladder Count 2, a bar answer containing "&" gives CntrVBar 5,
        ' other bar answers give 3, and None gives 1; a Unit reference takes one off. Indexes 0 to
        ' CntrVBar - 1 are hidden, and if the current answer is then hidden, index CntrVBar
        ' becomes current.
        For k = 0 To 1

            If k = 0 Then
                qWideHigh = oGlass.Questions("Number Wide")
                temp = "Vertical"
            Else
                qWideHigh = oGlass.Questions("Number High")
                temp = "Horizontal"
            End If

            If (InStr(oGlass.Questions(temp & " Bars").CurrentStringValue, "&") > 0) Then
                CntrVBar = (CountOfDivisions * 2) + 1
            Else
                If oGlass.Questions(temp & " Bars").CurrentStringValue = "None" Then
                    CntrVBar = 1
                Else
                    CntrVBar = CountOfDivisions + 1
                End If
            End If

            ' New England horizontal bars count as a single light when there are exactly two
            ' glasses whose DOStartY to DOStartY + DOHeight ranges do not overlap.
            If (type.LadderType = LadderType.NewEngland And temp = "Horizontal") _
              AndAlso glass.Count = 2 _
              AndAlso (glass.Item(0).DOStartY > glass.Item(1).DOStartY + glass.Item(1).DOHeight _
              Or glass.Item(1).DOStartY > glass.Item(0).DOStartY + glass.Item(0).DOHeight) Then
                CntrVBar = 1
            End If

            If (k = 0 And type.NumberWideReference = BasePatternLibrary.WideHighReference.Unit) Or (k = 1 And type.NumberHighReference = BasePatternLibrary.WideHighReference.Unit) Then
                CntrVBar = CntrVBar - 1
            End If

            ListOfAnswers = qWideHigh.Answers

            ' minX is reused as the index here, so the light-count limit from the main loop is
            ' gone after this point.
            For minX = 0 To (CntrVBar - 1)
                If Not ListOfAnswers(minX) Is Nothing Then
                    ListOfAnswers(minX).Visible = False
                End If
            Next minX

            ValidateCurrentAnswer(qWideHigh)

            If Not qWideHigh.CurrentAnswer Is Nothing Then
                If Not qWideHigh.CurrentAnswer.Visible Then
                    qWideHigh.SetCurrentAnswerAndAnsweredBy(qWideHigh.Answers(CntrVBar), AnsweredBy.Program)
                End If
            End If
        Next k

        ' For prairie types other than New England, BottomOnly and TopOnly, a bar question whose
        ' current value is None (the Not ... <> test is an equality check) locks the count across
        ' it to a single Number Wide or Number High answer.
        If type.IsDivisionTypePrairie Then

            Select Case type.LadderType
                Case LadderType.NewEngland, LadderType.BottomOnly, LadderType.TopOnly
                    'do not allow anything end at a bar 
                Case Else

                    'case 35455 - when all edge types are 1 then empress pattern will be calculated like new england
                    'if horizontal barts are none, allow to set ladder count wide 
                    'instead of ladder count left, ladder count right and ladder count head, ladder count sill
                    'set number wide to ladder count left + ladder count right 
                    'set number high to ladder count sill + ladder count head
                    If Not oGlass.Questions("Horizontal Bars").CurrentStringValue <> "None" Then
                        ' Number Wide becomes 2 when the vertical bars are Centered, otherwise
                        ' Left + Right + 1, so 1 + 2 + 1 = 4. Every other Number Wide answer is
                        ' hidden and the matching one is made current.
                        Select Case oGlass.Questions("Vertical Bars").CurrentStringValue
                            Case "Centered"
                                minX = 2
                            Case Else
                                minX = CInt(oGlass.Questions("Ladder Count Left").CurrentFloatValue + oGlass.Questions("Ladder Count Right").CurrentFloatValue) + 1
                        End Select

                        If (minX > 0) Then
                            For Each ctr As Answer In oGlass.Questions("Number Wide").Answers
                                If ctr.FloatValue <> minX Then
                                    ctr.Visible = False
                                Else
                                    oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(ctr, AnsweredBy.Program)
                                End If
                            Next
                        End If
                    End If

                    'case 36435 - when all edge types are 1 then empress pattern will be calculated like new england
                    'if vertical barts are none, allow to set ladder count high 
                    'instead of ladder count sill, ladder count head 
                    'set number high to ladder count sill + ladder count head

                    If Not oGlass.Questions("Vertical Bars").CurrentStringValue <> "None" Then

                        Select Case oGlass.Questions("Horizontal Bars").CurrentStringValue
                            Case "Centered"
                                minY = 2
                            Case Else
                                minY = CInt(oGlass.Questions("Ladder Count Head").CurrentFloatValue + oGlass.Questions("Ladder Count Sill").CurrentFloatValue) + 1
                        End Select

                        ' Number High is locked to Head + Sill + 1, with one more for upper and
                        ' lower sash prairie. Head 1 and Sill 2 give 4, or 5 for a sash prairie.
                        ' The matching answer is made visible and current and all others are
                        ' hidden.
                        minY = CInt(oGlass.Questions("Ladder Count Head").CurrentFloatValue + oGlass.Questions("Ladder Count Sill").CurrentFloatValue) + 1
                        'Case 40865
                        Select Case type.LadderType
                            Case LadderType.LowerSashPrairie, LadderType.UpperSashPrairie
                                minY = minY + 1
                        End Select
                        If (minY > 0) Then
                            For Each ctr As Answer In oGlass.Questions("Number High").Answers
                                If ctr.FloatValue <> minY Then
                                    ctr.Visible = False
                                Else
                                    ctr.Visible = True
                                    oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(ctr, AnsweredBy.Program)
                                End If
                            Next
                        End If
                    End If

            End Select
        End If

        ' For New England, Lower Number Wide offers the visible Number Wide values, matched by
        ' BackendName, except the first and last visible ones. If Number Wide shows 2, 3, 4 and 5,
        ' Lower Number Wide shows 3 and 4.
        If type.LadderType = LadderType.NewEngland Then
            If Not oGlass.Questions("Lower Number Wide") Is Nothing Then
                oGlass.Questions("Lower Number Wide").HideAllAnswers()
                For Each temp_q As Answer In oGlass.Questions("Number Wide").Answers
                    If temp_q.Visible Then
                        If Not oGlass.Questions("Lower Number Wide").Answers(temp_q.BackendName) Is Nothing Then
                            oGlass.Questions("Lower Number Wide").Answers(temp_q.BackendName).Visible = True
                        End If
                    End If
                Next
                Dim wasalreadyset As Boolean = False
                ' minY is reused as the index here. wasalreadyset lets only the first visible
                ' Number Wide entry that has a Lower counterpart hide that counterpart, while
                ' aWide ends on the last visible entry, which the step after the loop hides.
                For minY = 0 To oGlass.Questions("Number Wide").Answers.Count - 1 Step 1
                    If Not wasalreadyset AndAlso oGlass.Questions("Number Wide").Answers(minY).Visible Then
                        If Not oGlass.Questions("Lower Number Wide").Answers(oGlass.Questions("Number Wide").Answers(minY).BackendName) Is Nothing Then
                            oGlass.Questions("Lower Number Wide").Answers(oGlass.Questions("Number Wide").Answers(minY).BackendName).Visible = False
                            wasalreadyset = True
                        End If
                    End If

                    If oGlass.Questions("Number Wide").Answers(minY).Visible Then
                        aWide = oGlass.Questions("Number Wide").Answers(minY)
                    End If
                Next
                ' aWide is Nothing when no Number Wide entry is visible, and this step is then
                ' skipped.
                If (Not aWide Is Nothing) AndAlso aWide.Visible Then
                    If Not oGlass.Questions("Lower Number Wide").Answers(aWide.BackendName) Is Nothing Then
                        oGlass.Questions("Lower Number Wide").Answers(aWide.BackendName).Visible = False
                    End If
                End If
            End If
        End If

        Dim maxnumwide As Integer
        Dim minnumwide As Integer
        Dim maxnumhigh As Integer
        Dim minnumhigh As Integer

        maxnumwide = -1
        minnumwide = -1
        maxnumhigh = -1
        minnumhigh = -1

        ' All four limits start at -1, so any limit the call leaves at -1 skips its filtering
        ' block below.
        GetCompanyMinMaximums(oGlass, maxnumwide, minnumwide, maxnumhigh, minnumhigh)

        If maxnumwide >= 0 Then
            For Each itterator As Answer In oGlass.Questions("Number Wide").Answers
                If itterator.FloatValue < maxnumwide Then
                    'if its less than the minimum wide, it cannot possibly be visible
                    itterator.Visible = False
                End If
            Next
        End If
        If minnumwide >= 0 Then
            For Each itterator As Answer In oGlass.Questions("Number Wide").Answers
                If itterator.FloatValue > maxnumwide Then
                    'if its greater than the maximum wide, it cannot possibly be visible
                    itterator.Visible = False
                End If
            Next
        End If
        'high
        If maxnumhigh >= 0 Then
            For Each itterator As Answer In oGlass.Questions("Number High").Answers
                If itterator.FloatValue < maxnumhigh Then
                    'its less than the minimum wide so its not possible to be visible
                    itterator.Visible = False
                End If
            Next
        End If
        If minnumhigh >= 0 Then
            For Each itterator As Answer In oGlass.Questions("Number High").Answers
                If itterator.FloatValue > maxnumhigh Then
                    'its greater than the minimum so its not possible to be visible
                    itterator.Visible = False
                End If
            Next

        End If

        ' For Empress the ladder counts per side come from LightsHigh and LightsWide found in the
        ' main passes. For Top & Bottom, each of Head and Sill gets up to round((LightsHigh - 2) /
        ' 2) entries, so LightsHigh 8 gives 3 each. Any other horizontal answer gives its single
        ' side LightsHigh - 2 entries, here 6.
        If type.LadderType = LadderType.Empress Then
            ' prevent from the same as above 

            ' get the min and max lights index from Horizontal Bars

            Dim Hbars As String
            Dim Vbars As String

            Hbars = oGlass.Questions("Horizontal Bars").CurrentStringValue

            MinLBar = (LightsHigh - 2) / 2
            MinLBar = Round(MinLBar, 0, RoundDirection.Nearest)
            ' When the per-side count rounds to 0, the Top & Bottom answer is withdrawn and the
            ' count becomes (LightsHigh - 1) / 2. For LightsHigh 2 that is 0.5, which CInt rounds
            ' to 0, so the loops below show nothing.
            If MinLBar = 0 Then
                If Not IsNothing(oGlass.Questions("Horizontal Bars").Answers("Top & Bottom")) Then
                    oGlass.Questions("Horizontal Bars").Answers("Top & Bottom").Visible = False
                    ValidateCurrentAnswer(oGlass.Questions("Horizontal Bars"))
                    MinLBar = (LightsHigh - 1) / 2
                    If MinLBar < 1 Then
                    End If
                End If
            End If

            Select Case Hbars
                Case "Top & Bottom"

                    For horvert = 0 To 1

                        If horvert = 0 Then
                            qff2 = oGlass.Questions("Ladder Count Head")
                        End If

                        If horvert = 1 Then
                            qff2 = oGlass.Questions("Ladder Count Sill")
                        End If

                        ' HideAllAnswers runs first, then indexes 1 to CInt(MinLBar) are shown.
                        ' The Try stops at the first index whose Visible cannot be set, leaving
                        ' the earlier ones shown.
                        qff2.Answers.HideAllAnswers()
                        For j = 1 To CInt(MinLBar)

                            Try
                                ' setting visiblity property may fail when users change glass size and Empress pattern is Obliqued
                                qff2.Answers(j).Visible = True
                            Catch
                                Exit For
                            End Try

                        Next j
                        ' If the current Head or Sill answer ended up hidden, the first visible
                        ' entry found from index 0 becomes current. The While stops as soon as the
                        ' current answer is visible or the list is used up.
                        If Not qff2.CurrentAnswer.Visible Then
                            For j = 1 To CInt(MinLBar)
                                Try
                                    qff2.Answers(j).Visible = True
                                Catch
                                    Exit For
                                End Try

                            Next j

                            j = 0

                            While Not qff2.CurrentAnswer.Visible AndAlso j < qff2.Answers.Count
                                If qff2.Answers(j).Visible Then
                                    qff2.SetCurrentAnswerAndAnsweredBy(qff2.Answers(j), AnsweredBy.Program)
                                End If
                                j = j + 1
                            End While
                        End If

                    Next horvert


                Case Else
                    MinLBar = LightsHigh - 2

                    ' A horizontal answer containing "Top" drives Ladder Count Head; any other
                    ' drives Ladder Count Sill.
                    If InStr(Hbars, "Top") > 0 Then
                        qff2 = oGlass.Questions("Ladder Count Head")
                    Else
                        qff2 = oGlass.Questions("Ladder Count Sill")
                    End If
                    qff2.Answers.HideAllAnswers()
                    For j = 1 To CInt(MinLBar)
                        Try
                            qff2.Answers(j).Visible = True
                        Catch
                            Exit For
                        End Try

                    Next j
            End Select


            ' The vertical side repeats the same rule with LightsWide, Left & Right, and Ladder
            ' Count Left and Right. Vbars is read only after the Left & Right answer may have been
            ' withdrawn and validated.
            MinLBar = (LightsWide - 2) / 2
            MinLBar = Round(MinLBar, 0, RoundDirection.Nearest)
            If MinLBar = 0 Then
                oGlass.Questions("Vertical Bars").Answers("Left & Right").Visible = False
                ValidateCurrentAnswer(oGlass.Questions("Vertical Bars"))
                MinLBar = (LightsWide - 1) / 2
            End If

            If MinLBar < 1 Then
            End If

            Vbars = oGlass.Questions("Vertical Bars").CurrentStringValue

            Select Case Vbars
                Case "Left & Right"
                    For horvert = 0 To 1

                        If horvert = 0 Then
                            qff2 = oGlass.Questions("Ladder Count Left")
                        End If
                        If horvert = 1 Then
                            qff2 = oGlass.Questions("Ladder Count Right")
                        End If
                        qff2.Answers.HideAllAnswers()
                        For j = 1 To CInt(MinLBar)

                            Try
                                ' setting visiblity property may fail when users change glass size and Empress pattern is Obliqued
                                qff2.Answers(j).Visible = True

                            Catch
                                Exit For
                            End Try


                        Next j
                    Next horvert
                Case Else
                    MinLBar = LightsWide - 2

                    ' A vertical answer containing "Right" drives Ladder Count Right; any other
                    ' drives Ladder Count Left.
                    If InStr(Vbars, "Right") > 0 Then
                        qff2 = oGlass.Questions("Ladder Count Right")
                    Else
                        qff2 = oGlass.Questions("Ladder Count Left")
                    End If

                    qff2.Answers.HideAllAnswers()

                    For j = 1 To CInt(MinLBar)

                        Try
                            ' setting visiblity property may fail when users change glass size and Empress pattern is Obliqued
                            qff2.Answers(j).Visible = True
                        Catch
                            Exit For
                        End Try
                    Next j
            End Select
            ' Number Wide and Number High then take the entries at index Left + Right + 1 and Sill
            ' + Head + 1, so Left 1 and Right 1 select index 3. This overrides the current answers
            ' chosen by earlier stages.
            CntrHBar = CInt(oGlass.Questions("Ladder Count Left").CurrentFloatValue + oGlass.Questions("Ladder Count Right").CurrentFloatValue + 1)
            CntrVBar = CInt(oGlass.Questions("Ladder Count Sill").CurrentFloatValue + oGlass.Questions("Ladder Count Head").CurrentFloatValue + 1)
            oGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Wide").Answers(CntrHBar), AnsweredBy.Program)
            oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number High").Answers(CntrVBar), AnsweredBy.Program)
        End If

        'End of ladder Count
        If (type.PerimeterValid) Then
            oGlass.Questions("Grille Division Type").Answers("Typical Perimeter").Visible = True
        Else
            oGlass.Questions("Grille Division Type").Answers("Typical Perimeter").Visible = False
        End If

        ' For sash prairie types with Typical Perimeter, qWideHigh still holds Number High from
        ' the last ladder-count pass, and its DisplayName picks the bar answers. The checks run
        ' case-insensitively in the order Lower, Upper, Left, Right, Center, so a name holding
        ' several of these words takes the first match. No match gives Left & Right with Top &
        ' Bottom.
        If type.LadderType = LadderType.UpperSashPrairie OrElse type.LadderType = LadderType.LowerSashPrairie Then
            If oGlass.Questions("Grille Division Type").CurrentStringValue = "Typical Perimeter" Then
                If InStr(qWideHigh.DisplayName, "Lower", CompareMethod.Text) > 0 Then
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.Program)
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Bottom Only"), AnsweredBy.Program)
                ElseIf InStr(qWideHigh.DisplayName, "Upper", CompareMethod.Text) > 0 Then
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.Program)
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top Only"), AnsweredBy.Program)
                ElseIf InStr(qWideHigh.DisplayName, "Left", CompareMethod.Text) > 0 Then
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("Left Only"), AnsweredBy.Program)
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Program)
                ElseIf InStr(qWideHigh.DisplayName, "Right", CompareMethod.Text) > 0 Then
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("Right Only"), AnsweredBy.Program)
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Program)
                ElseIf InStr(qWideHigh.DisplayName, "Center", CompareMethod.Text) > 0 Then
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("None"), AnsweredBy.Program)
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Program)
                Else
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.Program)
                    oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Program)
                End If
            End If
        End If
        ' This runs after the bar answers above may have been changed by the program, so it sees
        ' their final values.
        ValidateCurrentAnswers(oGlass)

        If type.LadderType = LadderType.Frank Then
        End If

        ' With per-bar check-rail setup, every answer of the Horizontal Applied N and Vertical
        ' Applied N questions is offered. N starts at 1 and doubles each pass, so the questions
        ' visited are 1, 2, 4, 8 and so on below a, or below b for the vertical set.
        If type.CraftsmanCheckRail = True AndAlso type.CheckRailSetup = LadderBasePattern.CheckRailSetups.SelectperBar Then
            horvert = 1
            Do While horvert < a

                If Not IsNothing(oGlass.Questions("Horizontal Applied " & CStr(horvert))) Then

                    qWide = oGlass.Questions("Horizontal Applied " & CStr(horvert))

                    If Not IsNothing(qWide) Then
                        qWide.ShowAllAnswers()
                        ValidateCurrentAnswer(qWide)
                    End If
                End If
                horvert = horvert + horvert
            Loop

            horvert = 1
            Do While horvert < b

                If Not IsNothing(oGlass.Questions("Vertical Applied " & CStr(horvert))) Then

                    qWide = oGlass.Questions("Vertical Applied " & CStr(horvert))

                    If Not IsNothing(qWide) Then
                        qWide.ShowAllAnswers()
                        ValidateCurrentAnswer(qWide)
                    End If
                End If
                horvert = horvert + horvert
            Loop
        End If

        ' With all openings the same and more than one glass, and only while oGlass is the last
        ' glass, the first glass's Number High keeps an answer visible only if no other glass has
        ' the same BackendName answer hidden. An answer that is missing from another glass does
        ' not cause it to be hidden.
        If (type.AllDOsSame) And (glass.Count > 1) Then
            If (oGlass Is glass.Item(glass.Count - 1)) Then
                For horvert = 1 To glass.Count - 1
                    For Each ctr As Answer In glass.Item(0).Questions("Number High").Answers
                        If ctr.Visible Then
                            If Not glass.Item(horvert).Questions("Number High").Answers(ctr.BackendName) Is Nothing Then
                                If Not glass.Item(horvert).Questions("Number High").Answers(ctr.BackendName).Visible Then
                                    ctr.Visible = False
                                End If
                            End If
                        End If
                    Next
                Next

                ValidateCurrentAnswer(oGlass.Questions("Number High"))
            End If
        End If
    End Sub

#End Region

End Class
