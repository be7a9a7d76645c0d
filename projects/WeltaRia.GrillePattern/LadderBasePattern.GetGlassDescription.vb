' Works out ladder-pattern glass descriptions and fills a pane's "Bring Horizontal/Vertical Bars
' Through" questions from bars found in earlier panes. GetGlassDescription adjusts the base
' description using the joinery info from GetJoineryTypeForPatternLadder and the class-level glass
' list. SetBringThroughVisibility gathers earlier bars through GetPreviousHorizontalGrilleBars,
' GetPreviousVerticalGrilleBars and GetPreviousPoints and checks them with
' ValidatePreviousGrilleBars. It then sets visibility, program answers and locks on the
' bring-through questions and on the Number High, Number Wide, ladder count and specify questions
' that depend on them. GetPreviousHorizontalGrilleBars walks the grilleEngine steps and collects
' horizontal bars from panes ordered before oGlass that cross oGlass's daylight height. It also
' adds synthetic bars at the middle of gaps between stacked panes, merging any bars that lie
' within half a bar thickness of each other.
Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

#Region "Methods - Non-public"
#Region "Functions - Non-public"
#Region "Functions - Specific Messages"

    ''' <summary>
    ''' Starts from the base description, empties it when every daylight opening is the same, then
    ''' appends " Upper" for New England ladders unless the class's panes form a split switch. Trim
    ''' stops a cleared description from leaving a leading space, so "" &amp; " Upper" becomes
    ''' "Upper".
    ''' </summary>
    Public Overrides Function GetGlassDescription(ByVal oglass As Glass, _
                        ByVal FullGlassList As GlassList, _
                        ByVal oWindow As AWindow, _
                        ByRef Joinery As JoineryInfo) As String

        ' Joinery is passed by reference to the base call, so any change the base makes to it
        ' reaches this method's caller.
        Dim Description As String = MyBase.GetGlassDescription(oglass, FullGlassList, oWindow, Joinery)
        Dim JoineryInfoLadder As LadderBasePattern.JoineryInfoLadder
        Dim IsSplitSwitch As Boolean

        ' The ladder joinery info is derived from oglass itself, not from the Joinery argument.
        JoineryInfoLadder = GetJoineryTypeForPatternLadder(oglass)

        ' With identical daylight openings the base text is dropped, so the result is either empty
        ' or just "Upper".
        If JoineryInfoLadder.AllDOsSame Then
            Description = ""
        End If

        IsSplitSwitch = False

        ' A split switch needs exactly two panes in the class's glass list, one starting beyond
        ' the other's far edge with no overlap. Example: glass(0) DOStartY 0, DOHeight 30 and
        ' glass(1) DOStartY 35 gives 35 > 30, so it is a split switch. A DOStartY of 25 would
        ' overlap and would not be one. AndAlso checks the count first, so both indexes exist
        ' before the Or is evaluated.
        If glass.Count = 2 AndAlso ((glass(0).DOStartY > glass(1).DOStartY + glass(1).DOHeight) Or (glass(1).DOStartY > glass(0).DOStartY + glass(0).DOHeight)) Then 'This is a split switch
            IsSplitSwitch = True
        End If

        ' Only New England ladders get the suffix, and a split switch suppresses it.
        If JoineryInfoLadder.LadderType = LadderBasePattern.LadderType.NewEngland And Not IsSplitSwitch Then
            Description = Trim(Description & " Upper")
        End If

        Return Description

    End Function

#End Region
#End Region
#Region "Subs/Functions - Help"

    ''' <summary>
    ''' Sets custom visibility and answers for brought thru bar questions
    ''' </summary>
    ''' <param name="oGlass">
    ''' Current Glass that is being answered
    ''' </param>
    ''' <param name="AllDosSame">
    ''' Boolean
    ''' </param>
    ''' <remarks>
    ''' This procedure will set the visibility and answer for the
    ''' BringHorizontalBarsThrounghQuestion and the BringVerticalBarThroughQuestion
    ''' </remarks>
    Public Overridable Sub SetBringThroughVisibility(ByVal oGlass As Glass, ByVal AllDosSame As Boolean)

        ' Throughout this method, answers set with AnsweredBy.Program are kept apart from user
        ' answers, and Locked is set on questions whose values are copied from earlier bars.
        Dim BarIndex As Integer
        Dim bAllowBringThrough As Boolean
        Dim JoineryInfoLadder As LadderBasePattern.JoineryInfoLadder
        Dim PreventVertical As Boolean
        Dim XAnswer As Answer
        Dim TopLadderCount, BottomLadderCount As Integer
        Dim LowestPointsY, LowerY, HigherY As Single
        Dim HorizontalQuestion, VerticalQuestion, WideHighQuestion, HorizontalBarsQuestion As Question
        Dim BringHorizontalBarsThroughQuestion, BringVerticalBarsThroughQuestion As Question
        Dim ManyBars As Integer
        Dim LadderCountValue As Single
        Dim GrilleBar As GrilleBar
        Dim PreviousHorizontalGrilleBars As GrilleBarList
        Dim PreviousVerticalGrilleBars As GrilleBarList
        Dim PreviousPoints As GrilleBarList
        Dim PreviousGrilleBarsValidated As Boolean
        Dim bAnswerFound As Boolean

        ' bAllowBringThrough is True only when all daylight openings are the same and oGlass is
        ' not the first pane of the class list, matched by StartX and StartY. In that case both
        ' bring-through answers are copied from glass(0) and the questions are hidden instead of
        ' being worked out.
        bAllowBringThrough = False
        JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass)
        If AllDosSame Then
            If Not (oGlass.StartX = glass(0).StartX And oGlass.StartY = glass(0).StartY) Then
                bAllowBringThrough = True
            End If
        End If

        ' All of the bring-through logic runs only when a grille division is chosen. The Else
        ' branch at the end hides both questions and answers No.
        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then

            'Horizontal Answers
            PreviousHorizontalGrilleBars = GetPreviousHorizontalGrilleBars(oGlass)
            PreviousGrilleBarsValidated = ValidatePreviousGrilleBars(oGlass, PreviousHorizontalGrilleBars)
            ' ManyBars, the number of earlier horizontal bars, later picks the Number High answer.
            ManyBars = PreviousHorizontalGrilleBars.Count

            BringHorizontalBarsThroughQuestion = oGlass.Questions("Bring Horizontal Bars Through")
            'added the lock here to overcome the following senario.. conditions icw glass high one and two.. glass without any previous horizontal bars.. then return to glass one and change something.. back to glass two.. the initial horizontal bars question selection would not be answered.. because the lock is false.. as keepusersanswers will not unlock
            BringHorizontalBarsThroughQuestion.Locked = False

            If (bAllowBringThrough = False) Then
                If PreviousHorizontalGrilleBars.Count > 0 Then
                    ' A question that was hidden defaults to Yes by program when it becomes
                    ' visible. A question that was already visible keeps its current answer.
                    If BringHorizontalBarsThroughQuestion.Visible = False Or BringHorizontalBarsThroughQuestion.Locked = True Then
                        BringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringHorizontalBarsThroughQuestion.Answers("Yes"), AnsweredBy.Program)
                    End If
                    BringHorizontalBarsThroughQuestion.Visible = True
                Else ' No bars, so set it so that it doesn't bring bars through.
                    ' No earlier horizontal bars means nothing can be brought through, so the
                    ' question is hidden and forced to No.
                    BringHorizontalBarsThroughQuestion.Visible = False
                    BringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringHorizontalBarsThroughQuestion.Answers("No"), AnsweredBy.Program)
                End If
            Else
                ' Copies the first pane's answer by matching its BackendName against this pane's
                ' answers, then hides the question.
                BringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringHorizontalBarsThroughQuestion.Answers(glass(0).Questions("Bring Horizontal Bars Through").CurrentAnswer.BackendName), AnsweredBy.Program)
                BringHorizontalBarsThroughQuestion.Visible = False
            End If

            ' 10/21/02 - If no was disabled and we set the only visible answer to yes, may need to mak it so that the yes is enabled.
            If BringHorizontalBarsThroughQuestion.Answers("Yes").Visible = False And BringHorizontalBarsThroughQuestion.CurrentStringValue = "No" Then
                ' This if means that we want to bring horizontals thru so set to yes and making yes visible.
                BringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringHorizontalBarsThroughQuestion.Answers("Yes"), AnsweredBy.Program)
            End If

            ' Always make the yes answer visible but leave the no because of the above statement
            BringHorizontalBarsThroughQuestion.Answers("Yes").Visible = True

            ' Upper and lower sash prairie ladders always end with No, overriding every choice
            ' made above.
            Select Case JoineryInfoLadder.LadderType
                ' 04/30/03 - Want to remove Top & Bottom bars when only bringing bars through
                Case LadderBasePattern.LadderType.UpperSashPrairie, LadderBasePattern.LadderType.LowerSashPrairie
                    BringHorizontalBarsThroughQuestion.Visible = False
                    BringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringHorizontalBarsThroughQuestion.Answers("No"), AnsweredBy.Program)
            End Select

            ' When bars are brought through, their positions come from earlier panes, so the
            ' spacing questions are locked rather than answered.
            If BringHorizontalBarsThroughQuestion.CurrentStringValue = "Yes" Then

                HorizontalQuestion = oGlass.Questions("Grille Bar Spacing")
                If Not IsNothing(HorizontalQuestion) Then
                    HorizontalQuestion.Locked = True
                End If

                HorizontalQuestion = oGlass.Questions("Checkrail Spacing")
                If Not IsNothing(HorizontalQuestion) Then
                    HorizontalQuestion.Locked = True
                End If

                ' Number High is answered from ManyBars. Under the Bars reference it uses ManyBars
                ' + 1, otherwise ManyBars. Example: two earlier bars pick Answers(3) under Bars
                ' and Answers(2) otherwise.
                WideHighQuestion = oGlass.Questions("Number High")

                Select Case JoineryInfoLadder.LadderType
                    ' 04/30/03 - Don't but this in when we are dealing with Ladder Frank
                    Case LadderBasePattern.LadderType.Frank, LadderBasePattern.LadderType.UpperSashPrairie, LadderBasePattern.LadderType.LowerSashPrairie
                        ' Don't add any of the questions
                    Case Else
                        Select Case JoineryInfoLadder.NumberHighReference
                            Case BasePatternLibrary.WideHighReference.Bars
                                WideHighQuestion.SetCurrentAnswerAndAnsweredBy(WideHighQuestion.Answers(ManyBars + 1), AnsweredBy.Program)
                            Case Else
                                WideHighQuestion.SetCurrentAnswerAndAnsweredBy(WideHighQuestion.Answers(ManyBars), AnsweredBy.Program)
                        End Select
                End Select

                WideHighQuestion.Locked = True

                BottomLadderCount = 0
                TopLadderCount = 0

                ' 10/03/03 - Setup a Lower Boundary Point
                LowerY = oGlass.DOHeight / 2

                For Each GrilleBar In PreviousHorizontalGrilleBars

                    'Calculate the correct Y Point here
                    HigherY = GrilleBar.DrawStartY - oGlass.DOStartY
                    ' Bars in the first half count as Bottom only when the Horizontal Bars answer
                    ' contains "Bottom". Bars in the second half count as Top only when it
                    ' contains "Top". Example: DOHeight 40, DOStartY 100 and a bar at 110 gives
                    ' offset 10 < 20, so the bar is Bottom under "Top & Bottom". Under an answer
                    ' naming only "Top", every bar counts as Top.
                    If HigherY < LowerY Then
                        If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                            BottomLadderCount = BottomLadderCount + 1
                        Else
                            TopLadderCount = TopLadderCount + 1
                        End If
                    Else
                        ' 01/06/03 - Added to handle only vertical answers in an upper and lower sash joinery
                        If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                            TopLadderCount = TopLadderCount + 1
                        Else
                            BottomLadderCount = BottomLadderCount + 1
                        End If
                    End If

                Next

                ' For a plain Ladder with a prairie division, each count is collapsed to 0 or 1.
                ' With only one earlier bar, "Top & Bottom" is hidden, since one bar can fill only
                ' one side.
                If JoineryInfoLadder.LadderType = LadderBasePattern.LadderType.Ladder And JoineryInfoLadder.IsDivisionTypePrairie = True Then 'Need to handle this prairie thing
                    If BottomLadderCount > 0 Then BottomLadderCount = 1
                    If TopLadderCount > 0 Then TopLadderCount = 1

                    If ManyBars = 1 Then
                        HorizontalBarsQuestion = oGlass.Questions("Horizontal Bars")
                        If Not IsNothing(HorizontalBarsQuestion) Then
                            XAnswer = HorizontalBarsQuestion.Answers("Top & Bottom")
                            If Not IsNothing(XAnswer) Then
                                XAnswer.Visible = False
                            End If
                        End If
                    End If

                End If

                ' A visible Ladder Count overrides both counts with its value, converted from
                ' Single to Integer by Visual Basic rounding.
                If oGlass.Questions("Ladder Count").Visible = True Then
                    BottomLadderCount = oGlass.Questions("Ladder Count").CurrentFloatValue
                    TopLadderCount = oGlass.Questions("Ladder Count").CurrentFloatValue
                End If

                ' Any exception while setting the head count is swallowed, so the sill and later
                ' steps still run. Only a visible head question is answered here.
                Try

                    HorizontalQuestion = oGlass.Questions("Ladder Count Head")
                    If Not IsNothing(HorizontalQuestion) Then
                        If HorizontalQuestion.Visible = True Then
                            HorizontalQuestion.SetCurrentAnswerAndAnsweredBy(HorizontalQuestion.Answers(TopLadderCount), AnsweredBy.Program)
                            HorizontalQuestion.Locked = True
                        End If
                    End If

                Catch
                End Try

                Try
                    ' Same as the head question but for the bottom count. Hidden head and sill
                    ' questions are filled later from Ladder Count.
                    HorizontalQuestion = oGlass.Questions("Ladder Count Sill")
                    If Not IsNothing(HorizontalQuestion) Then
                        If HorizontalQuestion.Visible = True Then
                            HorizontalQuestion.SetCurrentAnswerAndAnsweredBy(HorizontalQuestion.Answers(BottomLadderCount), AnsweredBy.Program)
                            HorizontalQuestion.Locked = True
                        End If
                    End If
                Catch
                End Try

                ' 01/21/03 - Added this if code to handle an empress ladder branch (force bars to be top and bottom)
                If JoineryInfoLadder.LadderType = LadderBasePattern.LadderType.Empress Then
                    ' Empress forces "Top & Bottom" only when both sides have bars. Horizontal
                    ' Bars is locked either way.
                    If TopLadderCount > 0 And BottomLadderCount > 0 Then
                        oGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Program)
                    End If
                    HorizontalQuestion = oGlass.Questions("Horizontal Bars")
                    If Not IsNothing(HorizontalQuestion) Then
                        HorizontalQuestion.Locked = True
                    End If
                End If

                ' 12/24/02 - Lock all of the horizontal specify answers because we are bringing horizontal bars through and
                ' no specify answers should be required.
                If Not IsNothing(HorizontalQuestion) Then
                    For BarIndex = 1 To HorizontalQuestion.Answers.Count
                        If Not IsNothing(oGlass.Questions("Horizontal Specify " & BarIndex)) Then
                            oGlass.Questions("Horizontal Specify " & BarIndex).Locked = True
                        End If
                    Next
                End If

                ' Don't handle the ladder branch if we are dealing with an Empress joinery, it is taken care of seperately.
                Select Case JoineryInfoLadder.LadderType
                    Case LadderBasePattern.LadderType.Empress
                        ' Don't do anything 
                    Case Else
                        ' Hides every ladder count above the number of earlier horizontal bars.
                        ' Example: two bars hide answers 3 and 4. ValidateCurrentAnswer runs after
                        ' the hiding, so the current answer is checked against the reduced set.
                        HorizontalQuestion = oGlass.Questions("ladder Count")
                        If Not IsNothing(HorizontalQuestion) Then
                            For Each XAnswer In HorizontalQuestion.Answers
                                If XAnswer.FloatValue > PreviousHorizontalGrilleBars.Count Then
                                    XAnswer.Visible = False
                                End If
                            Next

                            GrillePatternHelperFunctions.ValidateCurrentAnswer(HorizontalQuestion)

                            'What is the correct count
                            LadderCountValue = HorizontalQuestion.CurrentFloatValue
                            ' Hidden sill and head questions copy the validated Ladder Count
                            ' value. Visible ones were already set from the Top and Bottom counts
                            ' above.
                            HorizontalQuestion = oGlass.Questions("Ladder Count Sill")
                            If Not IsNothing(HorizontalQuestion) AndAlso Not HorizontalQuestion.Visible Then
                                HorizontalQuestion.SetCurrentAnswerAndAnsweredBy(HorizontalQuestion.Answers(LadderCountValue), AnsweredBy.Program)
                            End If
                            HorizontalQuestion = oGlass.Questions("Ladder Count Head")
                            If Not IsNothing(HorizontalQuestion) AndAlso Not HorizontalQuestion.Visible Then
                                HorizontalQuestion.SetCurrentAnswerAndAnsweredBy(HorizontalQuestion.Answers(LadderCountValue), AnsweredBy.Program)
                            End If
                        End If
                End Select
            End If

            'VERTICAL STARTS
            BringVerticalBarsThroughQuestion = oGlass.Questions("Bring Vertical Bars Through")
            ' Unlocked before the vertical answers are recomputed, as with the horizontal
            ' question.
            BringVerticalBarsThroughQuestion.Locked = False

            PreviousVerticalGrilleBars = GetPreviousVerticalGrilleBars(oGlass, True)
            PreventVertical = ValidatePreviousGrilleBars(oGlass, PreviousVerticalGrilleBars)

            If oGlass.Questions("Number Wide").Answers(PreviousVerticalGrilleBars.Count) IsNot Nothing Then
                If Not oGlass.Questions("Number Wide").Answers(PreviousVerticalGrilleBars.Count).Visible Then
                    PreventVertical = False
                End If
            End If

            If (bAllowBringThrough = False) Then

                If PreviousVerticalGrilleBars.Count > 0 Then
                    ' Unlike the horizontal case, only a hidden question defaults to Yes. A lock
                    ' does not.
                    If BringVerticalBarsThroughQuestion.Visible = False Then
                        BringVerticalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringVerticalBarsThroughQuestion.Answers("Yes"), AnsweredBy.Program)
                    End If
                    BringVerticalBarsThroughQuestion.Visible = True
                Else
                    BringVerticalBarsThroughQuestion.Visible = False
                    BringVerticalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringVerticalBarsThroughQuestion.Answers("No"), AnsweredBy.Program)
                End If
            Else
                ' Mirrors the first pane by BackendName, as on the horizontal side.
                BringVerticalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringVerticalBarsThroughQuestion.Answers(glass(0).Questions("Bring Vertical Bars Through").CurrentAnswer.BackendName), AnsweredBy.Program)
                BringVerticalBarsThroughQuestion.Visible = False
            End If

            If (PreventVertical = True) Then
                ' When Yes was hidden and the answer fell to No, the answer is moved back to Yes
                ' before Yes is made visible again.
                If (BringVerticalBarsThroughQuestion.Answers("Yes").Visible = False And BringVerticalBarsThroughQuestion.CurrentStringValue = "No") Then
                    BringVerticalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringVerticalBarsThroughQuestion.Answers("Yes"), AnsweredBy.Program)
                End If
                ' Always make the yes answer visible but leave the no because of the above statement
                BringVerticalBarsThroughQuestion.Answers("Yes").Visible = True
            Else
                BringVerticalBarsThroughQuestion.Answers("Yes").Visible = False
            End If

            'Vertical points
            PreviousPoints = GetPreviousPoints(oGlass)
            ' The result is reused for point bars, and Custom Aligned is offered only when the
            ' earlier points validate.
            PreventVertical = ValidatePreviousGrilleBars(oGlass, PreviousPoints)

            If PreventVertical = True Then
                BringVerticalBarsThroughQuestion.Answers("Custom Aligned").Visible = True
            Else
                BringVerticalBarsThroughQuestion.Answers("Custom Aligned").Visible = False
            End If

            ' If the current answer has just been hidden, the first visible answer in list order
            ' replaces it. bAnswerFound starts as False because it is a fresh local variable.
            If BringVerticalBarsThroughQuestion.Visible = True Then

                For Each XAnswer In BringVerticalBarsThroughQuestion.Answers
                    If XAnswer.StringValue = BringVerticalBarsThroughQuestion.CurrentStringValue Then
                        If XAnswer.Visible = False Then
                            bAnswerFound = True
                        End If
                    End If

                Next
                If bAnswerFound = True Then
                    For Each XAnswer In BringVerticalBarsThroughQuestion.Answers
                        If XAnswer.Visible = True Then
                            BringVerticalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(XAnswer, AnsweredBy.Program)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Custom Aligned counts the earlier points instead of the vertical bars when answering
            ' Number Wide.
            If BringVerticalBarsThroughQuestion.CurrentStringValue = "Yes" Or BringVerticalBarsThroughQuestion.CurrentStringValue = "Custom Aligned" Then
                ' 01/24/04 - Added the handling of the custom aligned condition.
                If BringVerticalBarsThroughQuestion.CurrentStringValue = "Custom Aligned" Then
                    PreviousVerticalGrilleBars = PreviousPoints
                End If

                VerticalQuestion = oGlass.Questions("Number Wide")


                ' Same rule as Number High. Example: four earlier bars pick Answers(5) under the
                ' Bars reference and Answers(4) otherwise.
                Select Case JoineryInfoLadder.NumberWideReference
                    Case BasePatternLibrary.WideHighReference.Bars
                        VerticalQuestion.SetCurrentAnswerAndAnsweredBy(VerticalQuestion.Answers(PreviousVerticalGrilleBars.Count + 1), AnsweredBy.Program)
                    Case Else
                        VerticalQuestion.SetCurrentAnswerAndAnsweredBy(VerticalQuestion.Answers(PreviousVerticalGrilleBars.Count), AnsweredBy.Program)
                End Select

                VerticalQuestion.Locked = True

                ' New England windows with a Lower Number Wide question fill it from
                ' GetPreviousVerticalGrilleBars(oGlass, False) using the same +1 rule, then lock
                ' it. With no such bars it is left as it was.
                If (JoineryInfoLadder.LadderType = LadderBasePattern.LadderType.NewEngland And Not oGlass.Questions("Lower Number Wide") Is Nothing) Then 'This is a special case window
                    ' 04/04/03 - Deleted Two if blocks which were checks whether Bring Horizontal Bar Through is yes or no
                    ' because it was creating an error.
                    PreviousVerticalGrilleBars = GetPreviousVerticalGrilleBars(oGlass, False)
                    If Not IsNothing(PreviousVerticalGrilleBars) Then
                        If PreviousVerticalGrilleBars.Count > 0 Then 'Cannot have zero wides... Included above to save time
                            Select Case JoineryInfoLadder.NumberWideReference
                                Case BasePatternLibrary.WideHighReference.Bars
                                    oGlass.Questions("Lower Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Lower Number Wide").Answers(PreviousVerticalGrilleBars.Count + 1), AnsweredBy.Program)
                                Case Else
                                    oGlass.Questions("Lower Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Lower Number Wide").Answers(PreviousVerticalGrilleBars.Count), AnsweredBy.Program)
                            End Select
                            oGlass.Questions("Lower Number Wide").Locked = True
                        End If
                    End If
                End If

                ' Empress always answers "Left & Right" and then counts earlier vertical bars on
                ' each side of the pane's half width.
                If JoineryInfoLadder.LadderType = LadderBasePattern.LadderType.Empress Then
                    Dim RightLadderCount As Integer = 0
                    Dim LeftLadderCount As Integer = 0

                    'Force vertical answers to be Left & Right
                    oGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.Program)

                    ' The pane is split at half its daylight width. Offsets from DOStartX below it
                    ' count as Left only when the Vertical Bars answer mentions Left, and the
                    ' rest count as Right only when it mentions Right. After the forced "Left
                    ' & Right", the first half goes to Left and the second half to Right.
                    LowestPointsY = oGlass.DOWidth / 2


                    ' HigherY is reused here as a horizontal offset from DOStartX, and
                    ' LowestPointsY is reused as the half-width boundary.
                    For Each GrilleBar In PreviousVerticalGrilleBars
                        'Calculate the correct X Point here
                        HigherY = GrilleBar.DrawStartX - oGlass.DOStartX
                        If HigherY < LowestPointsY Then
                            If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Left") > 0 Then
                                LeftLadderCount = LeftLadderCount + 1
                            Else
                                RightLadderCount = RightLadderCount + 1
                            End If
                        Else
                            ' 01/06/03 - Added to handle only vertical answers in an upper and lower sash joinery
                            If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Right") > 0 Then
                                RightLadderCount = RightLadderCount + 1
                            Else
                                LeftLadderCount = LeftLadderCount + 1
                            End If
                        End If
                    Next


                    ' A visible Ladder Count clamps each side: a side with at least that many bars
                    ' takes the Ladder Count value, and a side with fewer takes 0. Example: Ladder
                    ' Count 2, Left 3 and Right 1 gives Left 2 and Right 0.
                    If oGlass.Questions("Ladder Count").Visible = True Then
                        If (LeftLadderCount >= oGlass.Questions("Ladder Count").CurrentFloatValue) Then
                            LeftLadderCount = oGlass.Questions("Ladder Count").CurrentFloatValue
                        Else
                            LeftLadderCount = 0
                        End If

                        If (RightLadderCount >= oGlass.Questions("Ladder Count").CurrentFloatValue) Then
                            RightLadderCount = oGlass.Questions("Ladder Count").CurrentFloatValue
                        Else
                            RightLadderCount = 0
                        End If
                    End If

                    ' If the left question is missing or lacks the answer, the exception is
                    ' swallowed. The question is locked before it is answered.
                    Try
                        VerticalQuestion = oGlass.Questions("Ladder Count Left")
                        VerticalQuestion.Locked = True
                        VerticalQuestion.SetCurrentAnswerAndAnsweredBy(VerticalQuestion.Answers(LeftLadderCount), AnsweredBy.Program)
                    Catch
                    End Try

                    Try
                        VerticalQuestion = oGlass.Questions("Ladder Count Right")
                        VerticalQuestion.Locked = True
                        VerticalQuestion.SetCurrentAnswerAndAnsweredBy(VerticalQuestion.Answers(RightLadderCount), AnsweredBy.Program)
                    Catch
                    End Try

                    ' For Empress, VerticalQuestion ends as Vertical Bars. Otherwise it is still
                    ' Number Wide, and its answer count bounds the specify loop below.
                    VerticalQuestion = oGlass.Questions("Vertical Bars")
                    VerticalQuestion.Locked = True

                End If

                ' 12/24/02 - Lock all of the vertical specify answers because we are bringing horizontal bars through and
                ' no specify answers should be required.
                For BarIndex = 1 To VerticalQuestion.Answers.Count
                    ' Locks each existing "Vertical Specify n" question up to that answer count
                    ' and skips the missing ones.
                    If Not IsNothing(oGlass.Questions("Vertical Specify " & BarIndex)) Then
                        oGlass.Questions("Vertical Specify " & BarIndex).Locked = True
                    End If
                Next

                ' 01/06/03 - Make sure all tops and bottoms get locked
                If Not oGlass.Questions("Lower Number Wide") Is Nothing AndAlso oGlass.Questions("Lower Number Wide").Locked = True Then
                    For BarIndex = 1 To VerticalQuestion.Answers.Count
                        If Not IsNothing(oGlass.Questions("Lower Vertical Specify " & BarIndex)) Then
                            oGlass.Questions("Lower Vertical Specify " & BarIndex).Locked = True
                        End If
                    Next
                End If

            End If
        Else 'no grille division

            ' Without a division no bars can be brought through, so both questions are hidden and
            ' forced to No.
            BringHorizontalBarsThroughQuestion = oGlass.Questions("Bring Horizontal Bars Through")
            BringHorizontalBarsThroughQuestion.Visible = False
            BringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringHorizontalBarsThroughQuestion.Answers("No"), AnsweredBy.Program)

            BringVerticalBarsThroughQuestion = oGlass.Questions("Bring Vertical Bars Through")
            BringVerticalBarsThroughQuestion.Visible = False
            BringVerticalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(BringVerticalBarsThroughQuestion.Answers("No"), AnsweredBy.Program)
        End If

    End Sub

    ''' <summary>
    ''' Does nothing in this class. The parameters are passed ByVal, so an override cannot return
    ''' changed limits through them.
    ''' </summary>
    Public Overridable Sub GetCompanyMinMaximums(ByVal oGlass As Glass, ByVal sMinWide As Single, ByVal sMaxWide As Single, ByVal sMinHigh As Single, ByVal sMaxHigh As Single)

        'DO NOT DELETE !!!!!!!!

    End Sub

    ''' <summary>
    ''' Get the Previous Horizontal Grille Bars
    ''' </summary>
    ''' <param name="oGlass"></param>
    ''' <returns>GrillBarList</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetPreviousHorizontalGrilleBars(ByVal oGlass As Glass) As GrilleBarList

        Dim X, barThickness, newDrawY As Single
        Dim GrilleBar, NewGrilleBar As GrilleBar
        Dim NewGrilleBars As New GrilleBarList
        Dim GlassTwo, GlassOneCopy, GlassTwoCopy As Glass
        Dim Found As Boolean
        Dim GlassOneCounter As Integer
        Dim GlassCompareCounter As Integer
        Dim GlasssTwoCounter As Integer
        Dim HorizontalMathPoint As Single
        Dim JoineryInfoLadder As LadderBasePattern.JoineryInfoLadder
        Dim Step30 As [Step]
        Dim CurrentWindow As AWindow

        GlassOneCopy = Nothing
        GlassTwoCopy = Nothing
        GlassTwo = Nothing

        ' The joinery info is only passed to GetCustomPreviousBars at the end.
        JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass)

        ' Without a grilleEngine, the list holds only what the mull and custom-bar calls add.
        If Not IsNothing(grilleEngine) Then

            ' Half of barThickness is the tolerance used both to tell whether a bar is horizontal
            ' and to merge bars at nearly the same Y.
            barThickness = GrilleApp.BarThickness

            ' Steps are walked in order. Within each window, panes are walked until oGlass is
            ' reached, so only panes listed before oGlass contribute bars.
            For Each Step30 In grilleEngine.Steps
                CurrentWindow = Step30.window
                If Not IsNothing(CurrentWindow.Grillepattern) Then
                    For Each GlassTwo In CurrentWindow.Glass
                        If GlassTwo Is oGlass Then
                            Exit For
                        End If

                        'Glass two is the glass above and oglass is the glass below If glass two is the glass above
                        For Each GrilleBar In CurrentWindow.Grillepattern.GrilleBars

                            newDrawY = GrilleBar.DrawStartY

                            ' A bar counts as horizontal when its end Y is within half a bar
                            ' thickness of its start Y. Example: thickness 1, start 50 and end
                            ' 50.3 gives 50.5 > 50.3 and 49.5 < 50.3, so the bar passes.
                            If newDrawY + barThickness / 2 > GrilleBar.DrawEndY And newDrawY - barThickness / 2 < GrilleBar.DrawEndY Then

                                'Must be in the correct X range
                                X = GrilleBar.DrawStartX + ((GrilleBar.DrawEndX - GrilleBar.DrawStartX) / 2)

                                ' The bar's X midpoint must lie strictly inside the earlier pane's
                                ' daylight width, and its Y must lie strictly inside both the
                                ' earlier pane's and oGlass's daylight heights.
                                If X > GlassTwo.DOStartX And X < GlassTwo.DOStartX + GlassTwo.DOWidth Then
                                    If GrilleBar.DrawStartY > GlassTwo.DOStartY And GrilleBar.DrawStartY < GlassTwo.DOStartY + GlassTwo.DOHeight Then
                                        If GrilleBar.DrawStartY > oGlass.DOStartY And GrilleBar.DrawStartY < oGlass.DOStartY + oGlass.DOHeight Then

                                            Found = False
                                            ' Merges bars whose Y lies within half a thickness of
                                            ' a bar already kept. The first bar found at a spot
                                            ' wins.
                                            For Each NewGrilleBar In NewGrilleBars
                                                If NewGrilleBar.DrawStartY + barThickness / 2 > GrilleBar.DrawStartY And NewGrilleBar.DrawStartY - barThickness / 2 < GrilleBar.DrawStartY Then
                                                    Found = True
                                                    Exit For
                                                End If
                                            Next
                                            ' 02/12/03 - Added since we do not want custom aligned bars to show up have one bar of the correct type per spot
                                            ' This should resolve the price issue. Since there could already be two bars a Lock and Shelf so before we do the price difference we should
                                            ' get rid of one of them.
                                            Select Case GrilleBar.GrilleBarType
                                                ' Custom aligned and vertical point bars are never
                                                ' added here, even at a new Y.
                                                Case GrilleBarTypes.CustomAligned, GrilleBarTypes.VerticalPoint
                                                    Found = True
                                            End Select

                                            If Found = False Then
                                                NewGrilleBars.Add(GrilleBar)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next '// next (look for passed oGlass's grilles)
                    Next 'Next glass
                End If

                ' now if you have lopped off any glass
                ' we need to look for the "internal"
                ' grillepattern
                If CurrentWindow.glass.Count > 1 Then
                    ' Compares each pair of panes in the window once. The pane whose bottom edge
                    ' comes before the other's start becomes GlassOneCopy, and overlapping pairs
                    ' are skipped.
                    For GlassOneCounter = 0 To CurrentWindow.glass.Count - 1
                        Dim goingContinue As Boolean = False
                        For GlassCompareCounter = GlassOneCounter + 1 To CurrentWindow.glass.Count - 1
                            goingContinue = False
                            If CurrentWindow.glass(GlassOneCounter).DOStartY + CurrentWindow.glass(GlassOneCounter).DOHeight < CurrentWindow.glass(GlassCompareCounter).DOStartY Then
                                GlassOneCopy = CurrentWindow.glass(GlassOneCounter)
                                GlassTwoCopy = CurrentWindow.glass(GlassCompareCounter)
                            ElseIf CurrentWindow.glass(GlassCompareCounter).DOStartY + CurrentWindow.glass(GlassCompareCounter).DOHeight < CurrentWindow.glass(GlassOneCounter).DOStartY Then
                                GlassOneCopy = CurrentWindow.glass(GlassCompareCounter)
                                GlassTwoCopy = CurrentWindow.glass(GlassOneCounter)
                            Else
                                goingContinue = True
                            End If

                            If Not goingContinue Then
                                ' A pair is skipped when any pane in the class list lies strictly
                                ' between them, so only neighbouring panes produce a gap bar.
                                For GlasssTwoCounter = 0 To (Me.glass.Count - 1)
                                    If GlassOneCopy.DOStartY + GlassOneCopy.DOHeight < Me.glass(GlasssTwoCounter).DOStartY And
                                        Me.glass(GlasssTwoCounter).DOStartY + Me.glass(GlasssTwoCounter).DOHeight < GlassTwoCopy.DOStartY Then
                                        goingContinue = True

                                    End If
                                Next
                            End If

                            If Not goingContinue Then
                                ' The synthetic bar sits at the middle of the gap. Example:
                                ' GlassOne DOStartY 0 and DOHeight 40, with GlassTwo at 44, gives
                                ' 40 + (44 - 40) / 2 = 42.
                                HorizontalMathPoint = GlassOneCopy.DOStartY + GlassOneCopy.DOHeight + ((GlassTwoCopy.DOStartY - (GlassOneCopy.DOStartY + GlassOneCopy.DOHeight)) / 2)

                                ' The gap midpoint must lie strictly inside oGlass's daylight
                                ' height.
                                If HorizontalMathPoint > oGlass.DOStartY And HorizontalMathPoint < oGlass.DOStartY + oGlass.DOHeight Then 'Only if it is in the oGlass range

                                    Found = False
                                    For Each NewGrilleBar In NewGrilleBars
                                        If NewGrilleBar.DrawStartY + barThickness / 2 > HorizontalMathPoint And _
                                            NewGrilleBar.DrawStartY - barThickness / 2 < HorizontalMathPoint Then
                                            Found = True
                                            Exit For
                                        End If
                                    Next

                                    ' Only the type and Y values are set on the created bar. It is
                                    ' added only when no kept bar lies within half a thickness of
                                    ' the midpoint.
                                    If Not Found Then
                                        'Create a grille bar 
                                        GrilleBar = New GrilleBar
                                        GrilleBar.GrilleBarType = GrilleBarTypes.HorizontalBar
                                        GrilleBar.DrawStartY = HorizontalMathPoint
                                        GrilleBar.DrawEndY = HorizontalMathPoint

                                        NewGrilleBars.Add(GrilleBar)
                                    End If
                                End If

                            End If


                        Next
                    Next
                End If 'lopped glass
                ' Stops walking the steps once the window containing oGlass has been processed,
                ' which is when the inner pane loop exited on oGlass.
                If GlassTwo Is oGlass Then Exit For
            Next 'Next window
        End If

        'call gets other mulls from other steps
        Call GetPreviousHorizontalMulls(oGlass, window, NewGrilleBars)

        ' GetPreviousHorizontalMulls receives the list built so far together with the class's
        ' window. GetCustomPreviousBars runs last, and its return value replaces the list that is
        ' returned.
        NewGrilleBars = GetCustomPreviousBars(oGlass, NewGrilleBars, JoineryInfoLadder)

        Return NewGrilleBars

    End Function

#End Region
#End Region
End Class
