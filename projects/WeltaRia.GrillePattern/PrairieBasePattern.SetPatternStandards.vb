' Copies stored grille standards into a glass's questions, and reads those standards back out of a
' subunit's questions. SetPatternStandards gets the glass's joinery info and Prairie standards
' properties. When the standards are marked typical, it writes daylight openings, bar spacing, bar
' positions, spokes, counts, Frank lite settings, ladder counts and octagon type, tagging each
' answer AnsweredBy.Standards. It then runs a zero-daylight fallback whether or not standards
' applied. PopulateStandardPropertiesFromQA goes the other way, filling a
' StandardsPropertiesPrairie from "Standard ..." questions in a chain that stops at the first
' failed read; the three Specify overrides have empty bodies.
Imports WeltaRia.BasePatternLibrary

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

#Region " PRIVATE SUBS "
#Region " SetStandards "
    ''' <summary>
    ''' Later steps can overwrite earlier ones, so the order of assignments decides the final
    ''' answers: Grille Bar Spacing can be replaced by bar-to-bar spacing, and Number Wide can be
    ''' replaced by the Frank width.
    ''' </summary>
    Public Overrides Sub SetPatternStandards(ByVal SourceGlass As WeltaRia.Glass)

        ' Joinery is fetched before the standards check because the fallback at the end of the
        ' method also reads AllowUnansweredWorkflow from it.
        Dim oJoinery As JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(SourceGlass)
        Dim oQuestion As Question
        Dim bDoWork As Boolean = False

        Dim oStandardsProperties As StandardsPropertiesPrairie = GetStandardPatternPropertiesPrairie(SourceGlass)
        ' If the properties are missing or not typical, nothing in this block runs and only the
        ' trailing daylight fallback can change the glass.
        If oStandardsProperties IsNot Nothing AndAlso oStandardsProperties.IsCurrentAnswerTypical Then
            bDoWork = True


            '---RESETTING TO "NONE"---
            oQuestion = SourceGlass.Questions("Grille Division Type")
            ' The division type is reset to "None" only when both bar standards are None and the
            ' question has a "None" answer that is currently visible; a hidden "None" leaves the
            ' division type as it was.
            If oStandardsProperties.StandardVertBars = VerticalBarOptions.None AndAlso _
            oStandardsProperties.StandardHorzBars = HorizontalBarOptions.None AndAlso _
            oQuestion.Answers("None") IsNot Nothing Then
                If oQuestion.Answers("None").Visible Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("None"), AnsweredBy.Standards)
            End If
            '-----

            Dim fDaylt As Single
            Dim fVertDaylt As Single
            Dim fHorzDaylt As Single
            Dim fMinClass As Single
            fMinClass = 0
            fDaylt = 0
            fVertDaylt = 0
            fHorzDaylt = 0
            Dim bIsVertical As Boolean = False
            ' Any start point other than NotApplicable is treated as a vertical pattern, which
            ' selects the offset spacing branch below.
            If oJoinery.DivisionStartPoint = DivisionStartPointEnum.NotApplicable Then
                bIsVertical = False
            Else
                bIsVertical = True 'vertical pattern
            End If

            fDaylt = oStandardsProperties.StandardDOSize
            fMinClass = oJoinery.MinDaylightOpening

            ' The general size is raised to the joinery minimum, e.g. StandardDOSize 3 with
            ' MinDaylightOpening 4 gives 4. The vertical and horizontal sizes read next are not
            ' clamped themselves.
            If fDaylt < fMinClass Then fDaylt = fMinClass
            fVertDaylt = oStandardsProperties.StandardVertDOSize
            fHorzDaylt = oStandardsProperties.StandardHorzDOSize

            ' A zero directional size falls back to the clamped general size. For example, a
            ' vertical size of 0 with fDaylt 4 becomes 4, while a horizontal size of 2.5 stays
            ' 2.5.
            If fVertDaylt = 0 Then fVertDaylt = fDaylt
            If fHorzDaylt = 0 Then fHorzDaylt = fDaylt

            If bIsVertical Then
                SourceGlass.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(fVertDaylt, AnsweredBy.Standards)
                SourceGlass.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(fHorzDaylt, AnsweredBy.Standards)
                ' Spacing is shifted by how far the daylight opening (or the glass) starts above
                ' window.StartY, e.g. fDaylt 4, DOStartY 10, window.StartY 8 gives 6. Start points
                ' other than these two leave spacing untouched in the vertical branch.
                If oJoinery.DivisionStartPoint = DivisionStartPointEnum.BottomOfDO Then
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(fDaylt + SourceGlass.DOStartY - window.StartY, AnsweredBy.Standards)
                ElseIf oJoinery.DivisionStartPoint = DivisionStartPointEnum.BottomOfUnit Then
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(fDaylt + SourceGlass.StartY - window.StartY, AnsweredBy.Standards)
                End If
            Else
                SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(fDaylt, AnsweredBy.Standards)
            End If
            ' This runs after the spacing above, so for DblPrairie and Ladder the bar-to-bar
            ' standard replaces whatever spacing was just written.
            Select Case oJoinery.PatternType
                Case PatternTypes.DblPrairie, PatternTypes.Ladder
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(oStandardsProperties.StandardBarToBarSpacing, AnsweredBy.Standards)
            End Select
            oQuestion = SourceGlass.Questions("Vertical Bars")
            ' Each enum value maps to a fixed answer text; a value not listed here leaves the
            ' Vertical Bars answer unchanged.
            Select Case oStandardsProperties.StandardVertBars
                Case VerticalBarOptions.Left_And_Right
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Left & Right"), AnsweredBy.Standards)
                Case VerticalBarOptions.Left_Only
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Left Only"), AnsweredBy.Standards)
                Case VerticalBarOptions.Right_Only
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Right Only"), AnsweredBy.Standards)
                Case VerticalBarOptions.None
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("None"), AnsweredBy.Standards)
                Case VerticalBarOptions.Centered
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Centered"), AnsweredBy.Standards)
            End Select

            oQuestion = SourceGlass.Questions("Horizontal Bars")
            ' Same mapping for horizontal bars; unlisted values leave the current answer as is.
            Select Case oStandardsProperties.StandardHorzBars
                Case HorizontalBarOptions.Top_And_Bottom
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Top & Bottom"), AnsweredBy.Standards)
                Case HorizontalBarOptions.Top_Only
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Top Only"), AnsweredBy.Standards)
                Case HorizontalBarOptions.Bottom_Only
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Bottom Only"), AnsweredBy.Standards)
                Case HorizontalBarOptions.None
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("None"), AnsweredBy.Standards)
                Case HorizontalBarOptions.Centered
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Centered"), AnsweredBy.Standards)
            End Select

            ' Spokes are set only when the question exists, the joinery allows spoke selection,
            ' and an answer keyed by the number's text exists, e.g. 4 looks up answer "4";
            ' otherwise the current answer stays.
            If SourceGlass.Questions("Number of Spokes") IsNot Nothing Then
                If oJoinery.SpokeOptions = SpokeOptionsEnum.AllowSpokeSelection Then
                    If SourceGlass.Questions("Number of Spokes").Answers(CStr(oStandardsProperties.StandardNumberOfSpokes)) IsNot Nothing Then
                        SourceGlass.Questions("Number of Spokes").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number of Spokes").Answers(CStr(oStandardsProperties.StandardNumberOfSpokes)), AnsweredBy.Standards)
                    End If
                End If
            End If

            ' The test is >= 0, so a count of zero is still applied and only a negative count
            ' skips the question.
            If oStandardsProperties.NumberWide >= 0 Then
                oQuestion = SourceGlass.Questions("Number Wide")
                If oQuestion IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.NumberWide.ToString), AnsweredBy.Standards)
            End If
            If oStandardsProperties.NumberHigh >= 0 Then
                oQuestion = SourceGlass.Questions("Number High")
                If oQuestion IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.NumberHigh.ToString), AnsweredBy.Standards)
            End If
            If oStandardsProperties.StandardFrankSize > 0 Then
                oQuestion = SourceGlass.Questions("Frank Lite Size")
                If Not IsNothing(oQuestion) Then oQuestion.SetCurrentFloatValueAndAnsweredBy(oStandardsProperties.StandardFrankSize, AnsweredBy.Standards)
            End If
            ' This runs after the NumberWide step, so a positive Frank width overrides the Number
            ' Wide answer set above.
            If oStandardsProperties.StandardFrankNumWide > 0 Then
                oQuestion = SourceGlass.Questions("Number Wide")
                If oQuestion IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.StandardFrankNumWide.ToString), AnsweredBy.Standards)
            End If
            ' LitePattern12 forces full vertical Yes and full horizontal No. For other types the
            ' flags can only set Yes, so a False flag leaves the existing answer alone.
            Select Case oStandardsProperties.StandardFrankType
                Case FLWType.LitePattern12
                    oQuestion = SourceGlass.Questions("Full Vertical Bar")
                    If Not IsNothing(oQuestion) Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Standards)
                    oQuestion = SourceGlass.Questions("Full Horizontal Bar")
                    If Not IsNothing(oQuestion) Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("No"), AnsweredBy.Standards)
                Case Else
                    If oStandardsProperties.StandardFrankFullVerticalBar Then
                        oQuestion = SourceGlass.Questions("Full Vertical Bar")
                        If Not IsNothing(oQuestion) Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Standards)
                    End If
                    If oStandardsProperties.StandardFrankFullHorizontalBar Then
                        oQuestion = SourceGlass.Questions("Full Horizontal Bar")
                        If Not IsNothing(oQuestion) Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Standards)
                    End If
            End Select

            ' Each ladder count question is matched by the count's text as an answer key; a
            ' missing question or a count with no matching answer is skipped silently.
            oQuestion = SourceGlass.Questions("Ladder Count")
            If IsNothing(oQuestion) = False Then
                If oQuestion.Answers(oStandardsProperties.standardLadders.LadderCount.ToString) IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.standardLadders.LadderCount.ToString), AnsweredBy.Standards)
            End If
            oQuestion = SourceGlass.Questions("Ladder Count Head")
            If IsNothing(oQuestion) = False Then
                If oQuestion.Answers(oStandardsProperties.standardLadders.Head.ToString) IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.standardLadders.Head.ToString), AnsweredBy.Standards)
            End If
            oQuestion = SourceGlass.Questions("Ladder Count Sill")
            If IsNothing(oQuestion) = False Then
                If oQuestion.Answers(oStandardsProperties.standardLadders.Sill.ToString) IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.standardLadders.Sill.ToString), AnsweredBy.Standards)
            End If
            oQuestion = SourceGlass.Questions("Ladder Count Left")
            If IsNothing(oQuestion) = False Then
                If oQuestion.Answers(oStandardsProperties.standardLadders.LeftSide.ToString) IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.standardLadders.LeftSide.ToString), AnsweredBy.Standards)
            End If
            oQuestion = SourceGlass.Questions("Ladder Count Right")
            If IsNothing(oQuestion) = False Then
                If oQuestion.Answers(oStandardsProperties.standardLadders.RightSide.ToString) IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(oStandardsProperties.standardLadders.RightSide.ToString), AnsweredBy.Standards)
            End If

            oQuestion = SourceGlass.Questions("Octagon Pattern Type")
            If oQuestion IsNot Nothing Then
                Dim oAnsToSet As Answer
                oAnsToSet = Nothing
                ' oAnsToSet stays Nothing for any setting not listed or with no matching answer,
                ' and then the octagon question is left unchanged.
                Select Case oStandardsProperties.StandardOctagonSetting
                    Case OctagonPatternTypes.Normal
                        oAnsToSet = oQuestion.Answers("Normal")
                    Case OctagonPatternTypes.VerticalHorizontalBarsOnly
                        oAnsToSet = oQuestion.Answers("Vertical And Horizontal Bars Only")
                    Case OctagonPatternTypes.AngledBarsCutDown
                        oAnsToSet = oQuestion.Answers("Angled Bars Cut Down")
                End Select
                If oAnsToSet IsNot Nothing Then oQuestion.SetCurrentAnswerAndAnsweredBy(oAnsToSet, AnsweredBy.Standards)
            End If
        End If
        ' This runs whether or not standards were applied. When unanswered workflow is not
        ' allowed, either daylight opening still at 0 is given 4.0, so both openings end up
        ' non-zero.
        If Not oJoinery.AllowUnansweredWorkflow Then
            oQuestion = SourceGlass.Questions("Horizontal Bar Daylight Opening")
            If IsNothing(oQuestion) Then
            Else
                If oQuestion.CurrentFloatValue = 0 Then
                    oQuestion.SetCurrentFloatValueAndAnsweredBy(4.0, AnsweredBy.Standards)
                End If
            End If
            oQuestion = SourceGlass.Questions("Vertical Bar Daylight Opening")
            If IsNothing(oQuestion) Then
            Else
                If oQuestion.CurrentFloatValue = 0 Then
                    oQuestion.SetCurrentFloatValueAndAnsweredBy(4.0, AnsweredBy.Standards)
                End If
            End If
        End If
    End Sub
#End Region

#Region " PopulateStandards "
    ''' <summary>
    ''' Starts from the base class result and returns it unchanged when there is no subunit. Each
    ''' later read runs only while bReturn is still True, and a missing question leaves both bReturn
    ''' and its property untouched.
    ''' </summary>
    Public Overrides Function PopulateStandardPropertiesFromQA(ByVal SourceGlass As WeltaRia.Glass, ByVal oGlassSubunit As AWindow, ByVal oStandardProperties As StandardsProperties) As Boolean
        Dim bReturn As Boolean = False
        bReturn = MyBase.PopulateStandardPropertiesFromQA(SourceGlass, oGlassSubunit, oStandardProperties)

        Dim oQuestion As Question = Nothing
        Dim oStandardsProperties As StandardsPropertiesPrairie = TryCast(oStandardProperties, StandardsPropertiesPrairie)

        If oGlassSubunit IsNot Nothing Then

            oQuestion = CType(oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Bar Spacing"), Question)
            ' The bar spacing read is not gated on the base result: when this question exists, its
            ' parse result replaces bReturn, so a False from the base call can become True here.
            If oQuestion IsNot Nothing Then bReturn = Single.TryParse(GetQuestionNumericValue(oQuestion).ToString, oStandardsProperties.StandardDOSize)

            If bReturn Then
                oQuestion = CType(oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Horizontal Bars"), Question)
                If oQuestion IsNot Nothing Then
                    ' IsDefined with a string matches enum member names exactly and
                    ' case-sensitively, e.g. a backend name "Top_Only" maps to
                    ' HorizontalBarOptions.Top_Only. Any other text makes the whole read fail.
                    If [Enum].IsDefined(GetType(HorizontalBarOptions), oQuestion.CurrentAnswerBackendName) Then
                        oStandardsProperties.StandardHorzBars = CType([Enum].Parse(GetType(HorizontalBarOptions), oQuestion.CurrentAnswerBackendName), HorizontalBarOptions)
                        bReturn = bReturn
                    Else
                        bReturn = False
                    End If
                End If
            End If
            If bReturn Then
                oQuestion = CType(oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Vertical Bars"), Question)
                If oQuestion IsNot Nothing Then
                    ' Vertical bar names are checked against VerticalBarOptions the same way; an
                    ' unknown name sets bReturn False and stops the remaining reads.
                    If [Enum].IsDefined(GetType(VerticalBarOptions), oQuestion.CurrentAnswerBackendName) Then
                        oStandardsProperties.StandardVertBars = CType([Enum].Parse(GetType(VerticalBarOptions), oQuestion.CurrentAnswerBackendName), VerticalBarOptions)
                        bReturn = bReturn
                    Else
                        bReturn = False
                    End If
                End If
            End If

            If bReturn Then
                oQuestion = CType(oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Bar to Bar Spacing"), Question)
                ' A value that will not parse as Single sets bReturn False, which also skips the
                ' spokes read that follows.
                If oQuestion IsNot Nothing Then bReturn = Single.TryParse(GetQuestionNumericValue(oQuestion).ToString, oStandardsProperties.StandardBarToBarSpacing)
            End If
            If bReturn Then
                oQuestion = CType(oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number of Spokes"), Question)
                ' The numeric value goes through ToString and Integer.TryParse, so a fractional
                ' value such as 4.5 fails to parse and makes the result False.
                If oQuestion IsNot Nothing Then bReturn = Integer.TryParse(GetQuestionNumericValue(oQuestion).ToString, oStandardsProperties.StandardNumberOfSpokes) And bReturn
            End If
        End If

        Return bReturn

    End Function
#End Region

    ''' <summary>
    ''' These Specify overrides do nothing for this class, so no specify values, visibility or
    ''' validation are applied here.
    ''' </summary>
    Public Overrides Sub SetSpecifyValues(ByVal SourceGlass As WeltaRia.Glass)

    End Sub

    ''' <summary>
    ''' Empty body: the visibility of specify options is not changed by this class.
    ''' </summary>
    Public Overrides Sub SetSpecifyVisibility(ByVal SourceGlass As WeltaRia.Glass)

    End Sub

    ''' <summary>
    ''' Empty body: changes to specify questions are accepted without any check here.
    ''' </summary>
    Public Overrides Sub ValidateSpecifyOptions(ByVal SourceGlass As WeltaRia.Glass, ByVal ChangedQuestion As WeltaRia.Question, ByVal OrigQuestion As WeltaRia.Question)

    End Sub
#End Region
End Class
