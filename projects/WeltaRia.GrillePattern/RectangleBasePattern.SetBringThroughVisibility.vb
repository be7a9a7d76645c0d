' Decides, for one glass opening, whether the "Bring Horizontal Bars Through" and "Bring Vertical
' Bars Through" questions are shown, locked and answered, using grille bars and points gathered
' from earlier glass and whether they line up with this glass. When all openings are alike and
' this glass is not at the first glass's position, both answers are copied from glass(0) and
' hidden. When bars are brought through, "Number High" or "Number Wide" is derived from the bar
' count and locked, together with the matching per-bar "Specify" questions. Because answers are
' copied from glass(0), that glass is expected to be settled before the others.
Partial Public MustInherit Class RectangleBasePattern : Inherits PatternLibrary

    Public Overridable Sub SetBringThroughVisibility(ByVal oGlass As Glass, ByVal AllDosSame As Boolean)
        Dim JoineryInfo As JoineryInfoRectangle
        Dim DoHigh As Single, DoWide As Single
        Dim JoineryWide As Single, JoineryHigh As Single
        Dim i As Integer
        Dim NumFound As Integer
        Dim oQuestion As Question, oNumQuestion As Question
        Dim oHgrilleBars As GrilleBarList, oVgrilleBars As GrilleBarList
        Dim PointList As GrilleBarList
        Dim ValidateLine As Boolean
        Dim MatchTypical As Boolean

        ' The joinery info supplies the pattern type and whether counts refer to outside
        ' dimensions; DoHigh and JoineryHigh are filled by reference and used later for the
        ' cross-pattern spacing.
        JoineryInfo = GetJoineryTypeForPatternRectangle(oGlass)
        GetDOHeight(oGlass, window, DoHigh, JoineryHigh, JoineryInfo)
        GetDOWidth(oGlass, window, DoWide, JoineryWide, JoineryInfo)

        '---All openings alike and this glass is not the first one: follow the first glass---'
        MatchTypical = False
        ' A glass counts as the first one only when both its X and Y start lie within 0.0625 of
        ' glass(0); e.g. a start of (0.05, 40) against (0, 0) differs in Y, so MatchTypical
        ' becomes True when AllDosSame is set.
        If AllDosSame AndAlso Not (Math.Abs(oGlass.StartX - glass(0).StartX) <= 0.0625 And Math.Abs(oGlass.StartY - glass(0).StartY) <= 0.0625) Then
            MatchTypical = True
        End If

        ' With no grille division the Else branch at the end hides both questions and forces No.
        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
            oHgrilleBars = GetPreviousHorizontalGrilleBars(oGlass)
            ValidateLine = ValidatePreviousGrilleBars(oGlass, oHgrilleBars)

            NumFound = oHgrilleBars.Count
            oQuestion = oGlass.Questions("Bring Horizontal Bars Through")
            ' A zero count for diamond patterns sends the horizontal question to the hidden No
            ' branch below, unless MatchTypical copies glass(0).
            If JoineryInfo.PatternType = PatternTypes.Diamond Then NumFound = 0

            If Not MatchTypical Then
                '---DES is not on typical line
                If NumFound >= 1 Then
                    'This section determines if line can be typical Custom
                    If (oQuestion.Visible = False Or oQuestion.Locked = True) And ValidateLine = True Then
                        ' A hidden or locked question whose bars line up is reopened with Yes as
                        ' the generated answer.
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Generated_Value)
                        oQuestion.Answers("Yes").Visible = True
                        oQuestion.Locked = False
                    ElseIf ValidateLine = False Then
                        ' Bars that do not line up force No, hide the Yes answer and lock the
                        ' question so Yes cannot be chosen.
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("No"), AnsweredBy.Generated_Value)
                        oQuestion.Answers("Yes").Visible = False
                        oQuestion.Locked = True
                    ElseIf ValidateLine = True And oQuestion.Answers("Yes").Visible = False Then
                        ' A previously hidden Yes answer is restored and selected once the line
                        ' validates again.
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Generated_Value)
                        oQuestion.Answers("Yes").Visible = True
                        oQuestion.Locked = False
                    Else
                        ' Otherwise the current answer is kept and only the lock is released.
                        oQuestion.Locked = False
                    End If
                    oQuestion.Visible = True
                Else
                    ' With no earlier horizontal bars there is nothing to bring through, so the
                    ' question is hidden and answered No.
                    oQuestion.Visible = False
                    oQuestion.Locked = False
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("No"), AnsweredBy.Generated_Value)
                End If
            Else
                ' IF DES ARE ALL SAME, SET TO MATCH PREVIOUS GLASS AND DO NOT SHOW
                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(glass(0).Questions("Bring Horizontal Bars Through").CurrentAnswer.BackendName), AnsweredBy.Generated_Value)
                ' The copy is looked up by glass(0)'s backend name, so this glass must offer an
                ' answer with that same name.
                oQuestion.Visible = False
                oQuestion.Locked = False
            End If

            oNumQuestion = oGlass.Questions("Number High")
            If oQuestion.CurrentStringValue = "Yes" Then
                ' The Is Nothing check lets glass without a "Grille Bar Spacing" question skip
                ' this block; when present, the spacing is driven from the bars and locked.
                If JoineryInfo.PatternType = PatternTypes.Cross AndAlso Not oGlass.Questions("Grille Bar Spacing") Is Nothing Then
                    oGlass.Questions("Grille Bar Spacing").Locked = True

                    Dim gb As GrilleBar
                    ' Starting at -1 lets the first bar seed gby; the loop leaves the largest
                    ' DrawStartY.
                    Dim gby As Single = -1
                    For Each gb In oHgrilleBars
                        If gby < 0 Or gby < gb.DrawStartY Then gby = gb.DrawStartY
                    Next
                    If gby > 0 Then
                        ' Spacing is DoHigh plus JoineryHigh less the largest bar Y and half a bar
                        ' thickness; e.g. 30, 1, 20 and a thickness of 0.75 give 30 + 1 - 20 -
                        ' 0.375 = 10.625.
                        oGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(DoHigh + JoineryHigh - gby - Grilleapp.BarThickness / 2, AnsweredBy.Generated_Value)
                    End If

                    ' A cross pattern reports one horizontal bar whatever count was found, even
                    ' when no spacing was set.
                    NumFound = 1
                End If

                ' Outside-dimension joinery uses the count itself as the answer name, other
                ' references add one; e.g. two bars select "2" or "3", and that name must exist
                ' among the answers.
                If JoineryInfo.WideHighReference = WideHighReference.OutsideDimension Then
                    'outside dimensions
                    oNumQuestion.SetCurrentAnswerAndAnsweredBy(oNumQuestion.Answers(CStr(NumFound)), AnsweredBy.Generated_Value)
                Else
                    oNumQuestion.SetCurrentAnswerAndAnsweredBy(oNumQuestion.Answers(CStr(NumFound + 1)), AnsweredBy.Generated_Value)
                End If

                oNumQuestion.Locked = True
                ' Every "Horizontal Specify n" up to the number of "Number High" answers is locked
                ' where the glass has it.
                For i = 1 To oNumQuestion.Answers.Count
                    If Not oGlass.Questions("Horizontal Specify " & i) Is Nothing Then
                        oGlass.Questions("Horizontal Specify " & i).Locked = True
                    End If
                Next
            ElseIf InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Custom") > 0 Then
                'GRILLE DIVISION TYPE IS CUSTOM: USE GRILLE BARS AS-IS
            End If

            '---Vert---'
            oQuestion = oGlass.Questions("Bring Vertical Bars Through")
            ' Unlike the horizontal question, this one is unlocked up front and never locked here.
            oQuestion.Locked = False
            oVgrilleBars = GetPreviousVerticalGrilleBars(oGlass)

            ValidateLine = ValidatePreviousGrilleBars(oGlass, oVgrilleBars)

            ' An empty list for diamond patterns hides the vertical question and answers No,
            ' unless MatchTypical copies glass(0).
            If JoineryInfo.PatternType = PatternTypes.Diamond Then oVgrilleBars = New GrilleBarList

            If Not MatchTypical Then
                If oVgrilleBars.Count > 0 Then
                    ' Yes is generated only when the question was hidden; a visible question keeps
                    ' its current choice.
                    If oQuestion.Visible = False Then
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Generated_Value)
                    End If
                    oQuestion.Visible = True
                Else
                    oQuestion.Visible = False
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("No"), AnsweredBy.Generated_Value)
                End If
            Else
                ' IF DES ARE ALL SAME, SET TO MATCH PREVIOUS GLASS AND DO NOT SHOW
                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(glass(0).Questions("Bring Vertical Bars Through").CurrentAnswer.BackendName), AnsweredBy.Generated_Value)
                oQuestion.Visible = False
            End If

            ' This runs in every branch: a validating line turns a No into Yes when its Yes answer
            ' had been hidden, even right after the question was hidden with No.
            If ValidateLine Then
                If oQuestion.Answers("Yes").Visible = False And oQuestion.CurrentStringValue = "No" Then
                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("Yes"), AnsweredBy.Generated_Value)
                End If
                oQuestion.Answers("Yes").Visible = True
            Else
                oQuestion.Answers("Yes").Visible = False
            End If

            '---Add custom align Vals answer---
            PointList = GetPreviousPoints(oGlass)
            ' A separate list of earlier points decides whether "Custom Aligned" is offered.
            ValidateLine = ValidatePreviousGrilleBars(oGlass, PointList)
            If ValidateLine Then
                oQuestion.Answers("Custom Aligned").Visible = True
            Else
                oQuestion.Answers("Custom Aligned").Visible = False
            End If

            If oQuestion.Visible Then
                'NEED TO MAKE SURE VISIBLE ANSWER MATCHES
                Dim ans As Answer, bAnsMatch As Boolean
                ' bAnsMatch is set when the current answer is one that is now hidden, e.g. Yes
                ' after line validation failed.
                For Each ans In oQuestion.Answers
                    If ans.StringValue = oQuestion.CurrentStringValue Then
                        If ans.Visible = False Then bAnsMatch = True
                    End If
                Next

                If bAnsMatch = True Then
                    ' The first visible answer in list order replaces it, so answer order decides
                    ' the fallback.
                    For Each ans In oQuestion.Answers
                        If ans.Visible Then
                            oQuestion.SetCurrentAnswerAndAnsweredBy(ans, AnsweredBy.Generated_Value)
                            Exit For
                        End If
                    Next
                End If
            End If

            If oQuestion.CurrentStringValue = "Yes" Or oQuestion.CurrentStringValue = "Custom Aligned" Then

                ' "Custom Aligned" counts the earlier points instead of the vertical bars.
                If oQuestion.CurrentStringValue = "Custom Aligned" Then oVgrilleBars = PointList

                oNumQuestion = oGlass.Questions("Number Wide")
                'outside dimensions
                If JoineryInfo.WideHighReference = WideHighReference.OutsideDimension Then
                    ' Same rule as "Number High": three entries select "3" with outside
                    ' dimensions, otherwise "4".
                    oNumQuestion.SetCurrentAnswerAndAnsweredBy(oNumQuestion.Answers(CStr(oVgrilleBars.Count)), AnsweredBy.Generated_Value)
                Else
                    oNumQuestion.SetCurrentAnswerAndAnsweredBy(oNumQuestion.Answers(CStr(oVgrilleBars.Count + 1)), AnsweredBy.Generated_Value)
                End If
                oNumQuestion.Locked = True
                ' Every "Vertical Specify n" up to the number of "Number Wide" answers is locked
                ' where the glass has it.
                For i = 1 To oNumQuestion.Answers.Count
                    If Not oGlass.Questions("Vertical Specify " & i) Is Nothing Then
                        oGlass.Questions("Vertical Specify " & i).Locked = True
                    End If
                Next
            End If
        Else
            'NO GRILLE INVOLVEMENT
            oQuestion = oGlass.Questions("Bring Horizontal Bars Through")
            ' Without a grille division both questions are hidden and answered No.
            oQuestion.Visible = False
            oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("No"), AnsweredBy.Generated_Value)
            oQuestion = oGlass.Questions("Bring Vertical Bars Through")
            oQuestion.Visible = False
            oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers("No"), AnsweredBy.Generated_Value)
        End If

    End Sub

End Class
