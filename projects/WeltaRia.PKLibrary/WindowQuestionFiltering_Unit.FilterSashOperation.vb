' Works out which sash operation answers each of up to ten panel questions in the "Unit" group may
' offer, based on the window's other unit answers. Units that are neither lift-and-slide nor
' multi-slide have all ten questions hidden, and the method returns at once. For the other units,
' the method picks a code for each panel in use and passes it, with the panel's question and the
' hinging text, to FilterSashOperationSub. Outside "Specify Other", each panel's code is one
' character of the hinging text. Under "Specify Other", each panel's code comes from the pocket,
' the sill type and the backend answer read back from an earlier panel's question, so panels are
' handled strictly in order from 1 to 10. The questions for the panels in use are then validated
' through ValidateCurrentQuestion.
Option Strict Off
Option Explicit On

Imports WeltaRia.CommonClassLibrary
Imports ZALDETIA.PKClassLibrary.PK200.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary


#Region "Question Group - Unit - Sash Operation"
    ''' <summary>
    ''' Source Window Method for filtering the Sash Operation questions
    ''' from the Hinging, Pocket and Sill Type values
    ''' </summary>
    ''' <param name="SourceWindow">Current Window Object</param>
    Private Sub FilterSashOperation(ByVal SourceWindow As AWindow, ByVal sQNumberPanels As Integer)

        'Variables
        Dim bIsLiftandSlide As Boolean
        ' Both flags are set once from the CC_ helpers and choose the path. When both are False
        ' the questions are hidden. Otherwise the lift-and-slide test comes first, so a unit
        ' flagged as both follows the lift-and-slide rules under "Specify Other".
        Dim bIsMultiSlide As Boolean

        ' sCurrentAnswer is the code handed to FilterSashOperationSub for whichever panel is being
        ' filtered. It is overwritten before each call and is never read back from a question.
        Dim sCurrentAnswer As String = ""
        ' These slots hold backend answers read back from earlier panel questions. L holds the 1st
        ' panel, R the 2nd, LL the 3rd, LR the 4th, RL the 5th and RR the 6th. The rules for each
        ' later panel compare against them.
        Dim sCurrentAnswerL As String = ""
        Dim sCurrentAnswerR As String = ""
        Dim sCurrentAnswerLL As String = ""
        Dim sCurrentAnswerLR As String = ""
        Dim sCurrentAnswerRL As String = ""
        Dim sCurrentAnswerRR As String = ""

        ' These four are filled from the Unit group through GetQuestionCurrentBackEndValue, each
        ' called with the same trailing arguments.
        Dim sUnitType As String
        Dim sPocket As String
        Dim sSillType As String
        Dim sHinging As String

        Dim qUnitPanels As Question
        ' There is one reference per panel position, so the chained rules can pass each question
        ' to FilterSashOperationSub and then read its backend answer.
        Dim qFirstSashOp As Question
        Dim qSecondSashOp As Question
        Dim qThirdSashOp As Question
        Dim qFourthSashOp As Question
        Dim qFifthSashOp As Question
        Dim qSixthSashOp As Question
        Dim qSeventhSashOp As Question
        Dim qEighthSashOp As Question
        Dim qNinthSashOp As Question
        Dim qTenthSashOp As Question

        ' Questions are looked up by exact name in the "Unit" group. sQNumberPanels is the panel
        ' count, and counts from 1 to 10 are handled.
        qFirstSashOp = SourceWindow.QuestionGroups("Unit").Questions("1st Sash Operation")
        qSecondSashOp = SourceWindow.QuestionGroups("Unit").Questions("2nd Sash Operation")
        qThirdSashOp = SourceWindow.QuestionGroups("Unit").Questions("3rd Sash Operation")
        qFourthSashOp = SourceWindow.QuestionGroups("Unit").Questions("4th Sash Operation")
        qFifthSashOp = SourceWindow.QuestionGroups("Unit").Questions("5th Sash Operation")
        qSixthSashOp = SourceWindow.QuestionGroups("Unit").Questions("6th Sash Operation")
        qSeventhSashOp = SourceWindow.QuestionGroups("Unit").Questions("7th Sash Operation")
        qEighthSashOp = SourceWindow.QuestionGroups("Unit").Questions("8th Sash Operation")
        qNinthSashOp = SourceWindow.QuestionGroups("Unit").Questions("9th Sash Operation")
        ' Every lookup runs before any test, whatever the panel count, so a window using two
        ' panels still needs all ten questions to be present.
        qTenthSashOp = SourceWindow.QuestionGroups("Unit").Questions("10th Sash Operation")

        ' If any one of the ten questions is missing, the method returns with nothing hidden,
        ' filtered or validated. This holds even for a unit with fewer panels than ten.
        If qFirstSashOp Is Nothing Then
            Exit Sub
        End If
        If qSecondSashOp Is Nothing Then
            Exit Sub
        End If
        If qThirdSashOp Is Nothing Then
            Exit Sub
        End If
        If qFourthSashOp Is Nothing Then
            Exit Sub
        End If
        If qFifthSashOp Is Nothing Then
            Exit Sub
        End If
        If qSixthSashOp Is Nothing Then
            Exit Sub
        End If
        If qSeventhSashOp Is Nothing Then
            Exit Sub
        End If
        If qEighthSashOp Is Nothing Then
            Exit Sub
        End If
        If qNinthSashOp Is Nothing Then
            Exit Sub
        End If
        If qTenthSashOp Is Nothing Then
            Exit Sub
        End If

        ' Both flags come from the window itself, not from the hinging text or the panel count. A
        ' unit that is neither type is therefore hidden whatever its other answers are.
        bIsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
        bIsMultiSlide = CC_IsMultiSlide(SourceWindow)

        ' Only units that are neither lift-and-slide nor multi-slide have these questions hidden.
        ' This method never sets Visible to True.
        If (bIsLiftandSlide = False) And (bIsMultiSlide = False) Then

            ' The exits above ensure every question exists, so each of these checks passes.
            If qFirstSashOp IsNot Nothing Then
                qFirstSashOp.Visible = False
            End If

            If qSecondSashOp IsNot Nothing Then
                qSecondSashOp.Visible = False
            End If

            If qThirdSashOp IsNot Nothing Then
                qThirdSashOp.Visible = False
            End If

            If qFourthSashOp IsNot Nothing Then
                qFourthSashOp.Visible = False
            End If

            If qFifthSashOp IsNot Nothing Then
                qFifthSashOp.Visible = False
            End If

            If qSixthSashOp IsNot Nothing Then
                qSixthSashOp.Visible = False
            End If

            If qSeventhSashOp IsNot Nothing Then
                qSeventhSashOp.Visible = False
            End If

            If qEighthSashOp IsNot Nothing Then
                qEighthSashOp.Visible = False
            End If

            If qNinthSashOp IsNot Nothing Then
                qNinthSashOp.Visible = False
            End If

            If qTenthSashOp IsNot Nothing Then
                qTenthSashOp.Visible = False
            End If

            ' Returning here also skips the validation at the end, so hidden questions are not
            ' validated.
            Exit Sub

        Else

            ' The answer slots start empty on every call. A slot compared before it is filled
            ' matches no letter, so those comparisons fall through to the later branches.
            sCurrentAnswer = ""
            sCurrentAnswerL = ""
            sCurrentAnswerR = ""
            sCurrentAnswerLL = ""
            sCurrentAnswerLR = ""
            sCurrentAnswerRL = ""
            sCurrentAnswerRR = ""

            sUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
            ' Pocket and sill type are used only by the "Specify Other" rules. The per-character
            ' path depends on sHinging alone.
            sPocket = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
            sSillType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sill Type", True, "")
            ' sHinging decides between the two paths. Outside "Specify Other" it is also the
            ' source of each panel's letter, and it is passed unchanged as the last argument to
            ' every FilterSashOperationSub call.
            sHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")


            ' The original pocket text is kept in sPocket1 only for this Select. From here on,
            ' sPocket holds a single letter or "".
            Dim sPocket1 As String
            sPocket1 = sPocket
            sPocket = ""
            ' The pocket text is reduced to one letter: N for none, L for left, R for right, B for
            ' both. The ISV and OSV variants of a side are treated alike. Any other text leaves
            ' sPocket as "", which matches no pocket test below. In the multi-slide rules every
            ' Select Case then misses, and each panel is passed the unchanged sCurrentAnswer.
            Select Case sPocket1

                ' Each Case compares the whole pocket answer text, so any text not listed here
                ' falls through with sPocket still "".
                Case "No Pocket(s)"
                    sPocket = "N"

                Case "Pocket on Left - ISV", "Pocket on Left - OSV"
                    sPocket = "L"

                Case "Pocket on Right - ISV", "Pocket on Right - OSV"
                    sPocket = "R"

                ' B is grouped with L in some rules and with R in others. For example, the 1st
                ' lift-and-slide panel gives "L" for both L and B, while a 2-panel unit's 2nd
                ' panel gives "R" for both R and B.
                Case "Pocket on Both Sides"
                    sPocket = "B"

            End Select

            ' Outside "Specify Other", the hinging text is read one character per panel, so panel
            ' n is given character n. Example: with 4 panels, the 3rd panel gets Mid(sHinging, 3,
            ' 1). If the text is shorter than the panel count, Mid returns "" for the positions
            ' past its end. This path serves both lift-and-slide and multi-slide units.
            If sHinging <> "Specify Other" Then
                ' Panel counts are tested cumulatively, so a count of n filters questions 1 to n
                ' and leaves the rest untouched here. A count of 0 or less filters none of them.
                If sQNumberPanels >= 1 Then
                    ' Example: a hinging text "LSR" with 3 panels gives "L", "S" and "R" to the
                    ' 1st, 2nd and 3rd questions.
                    sCurrentAnswer = Mid(sHinging, 1, 1)
                    ' FilterSashOperationSub receives both the single character for this panel and
                    ' the full hinging text.
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFirstSashOp, sHinging)
                End If

                If sQNumberPanels >= 2 Then
                    sCurrentAnswer = Mid(sHinging, 2, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSecondSashOp, sHinging)
                End If

                If sQNumberPanels >= 3 Then
                    sCurrentAnswer = Mid(sHinging, 3, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qThirdSashOp, sHinging)
                End If

                If sQNumberPanels >= 4 Then
                    sCurrentAnswer = Mid(sHinging, 4, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFourthSashOp, sHinging)
                End If

                ' Each block repeats the pattern at the next position. The one shared
                ' sCurrentAnswer is reassigned just before each call, so no panel sees another
                ' panel's character.
                If sQNumberPanels >= 5 Then
                    sCurrentAnswer = Mid(sHinging, 5, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFifthSashOp, sHinging)
                End If

                If sQNumberPanels >= 6 Then
                    sCurrentAnswer = Mid(sHinging, 6, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSixthSashOp, sHinging)
                End If

                If sQNumberPanels >= 7 Then
                    sCurrentAnswer = Mid(sHinging, 7, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSeventhSashOp, sHinging)
                End If

                If sQNumberPanels >= 8 Then
                    sCurrentAnswer = Mid(sHinging, 8, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qEighthSashOp, sHinging)
                End If

                If sQNumberPanels >= 9 Then
                    sCurrentAnswer = Mid(sHinging, 9, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qNinthSashOp, sHinging)
                End If

                ' This uses = rather than >=, so a count above 10 fills no tenth panel. The 1st to
                ' 9th panels are still filtered.
                If sQNumberPanels = 10 Then
                    sCurrentAnswer = Mid(sHinging, 10, 1)
                    FilterSashOperationSub(SourceWindow, sCurrentAnswer, qTenthSashOp, sHinging)
                End If

            Else
                '........L&S ********************************..........
                If bIsLiftandSlide = True Then
                    ' sSlideDirection is "L" or "R" when every panel is forced to one side, and
                    ' "N" otherwise. It is worked out once, before any panel is handled.
                    Dim sSlideDirection As String = ""
                    ' When True, this flag enables the solid-panel rules used for panels 2 to 10.
                    ' No rule for the 1st panel reads it.
                    Dim bPocket_on_Solid_Panel As Boolean = False
                    ' Solid-panel pocket case: an even count from 4 to 10, a sill type containing
                    ' "Flush" (String.Contains is case-sensitive) and any pocket other than none.
                    ' An unrecognised pocket ("") also counts as not "N". Example: 6 panels, a
                    ' Flush sill and pockets on both sides give True. Two panels never do.
                    If (sQNumberPanels = 4 Or sQNumberPanels = 6 Or sQNumberPanels = 8 Or sQNumberPanels = 10) And _
                        sSillType.Contains("Flush") And (sPocket <> "N") Then
                        bPocket_on_Solid_Panel = True
                    End If
                    ' For odd counts 3 to 9 with a Flush sill and a one-sided pocket, every panel
                    ' gets that side's letter. Each rule below tests sSlideDirection first, and
                    ' for the 1st panel the left-pocket test gives the same "L". Example: 5
                    ' panels, Flush sill, pocket on right gives "R" for all five. "N" means no
                    ' forced direction.
                    If (sQNumberPanels = 3 Or sQNumberPanels = 5 Or sQNumberPanels = 7 Or sQNumberPanels = 9) And _
                        sSillType.Contains("Flush") And sPocket = "L" Then
                        sSlideDirection = "L"
                    ElseIf (sQNumberPanels = 3 Or sQNumberPanels = 5 Or sQNumberPanels = 7 Or sQNumberPanels = 9) And _
                        sSillType.Contains("Flush") And sPocket = "R" Then
                        sSlideDirection = "R"
                    Else
                        ' A count of 1, 2 or any even number, a sill without "Flush", or a pocket
                        ' other than L or R all end here with "N".
                        sSlideDirection = "N"
                    End If

                    '.........1ST SASH OP ........
                    If sQNumberPanels = 1 Then
                        ' A single lift-and-slide panel under "Specify Other" passes the whole
                        ' hinging text, which on this path is "Specify Other" itself, as its code.
                        ' sCurrentAnswerL is left unset, and no later panel block runs.
                        sCurrentAnswer = sHinging
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFirstSashOp, sHinging)
                    ElseIf sQNumberPanels >= 2 Then
                        ' The 1st panel of a multi-panel unit depends only on the pocket and the
                        ' slide direction. Codes with the "LS-" prefix are passed to
                        ' FilterSashOperationSub unchanged.
                        If sPocket = "N" Then
                            ' Worked example: 2 panels with no pocket give "LS-SR" here, and the
                            ' 2-panel rule below then gives "LS-SL" to the 2nd panel.
                            sCurrentAnswer = "LS-SR"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "L"
                        ElseIf sSlideDirection <> "N" Then
                            ' A forced direction can reach this test only with pocket R, because
                            ' pocket L is caught above. It gives "R" where the next test would
                            ' give "LS-SR".
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "LS-SR"
                        ElseIf sPocket = "B" Then
                            ' If sPocket is "" for an unrecognised pocket, no branch matches and
                            ' sCurrentAnswer stays "" from the reset above.
                            sCurrentAnswer = "L"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFirstSashOp, sHinging)
                        ' The next panel's rule reads back this question's backend answer, not the
                        ' value just passed in, so whatever answer the question holds after
                        ' FilterSashOperationSub drives the chain. Each panel's filter call must
                        ' run before the next panel's rule is worked out.
                        sCurrentAnswerL = qFirstSashOp.CurrentAnswerBackendName
                    End If

                    '.........2ND SASH OP ........
                    If sQNumberPanels = 2 Then
                        ' The 2-panel case ignores the 1st panel's answer and decides on the
                        ' pocket alone.
                        If sPocket = "N" Or sPocket = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "R" Or sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSecondSashOp, sHinging)

                    ElseIf sQNumberPanels > 2 Then
                        ' From 3 panels up, a forced direction wins over every rule below. It
                        ' never meets the solid-panel override, because that override needs an
                        ' even count and a forced direction needs an odd one.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection

                        ElseIf sPocket = "R" And sCurrentAnswerL = "R" Then
                            sCurrentAnswer = "R"

                        ElseIf sPocket = "R" And sCurrentAnswerL = "S" And bPocket_on_Solid_Panel = True Then
                            ' Pocket right with a 1st answer of "S" gives "L" on a solid-panel
                            ' pocket unit and "LS-LR" otherwise.
                            sCurrentAnswer = "L"

                        ElseIf sPocket = "R" And sCurrentAnswerL = "S" Then
                            sCurrentAnswer = "LS-LR"
                        ElseIf sPocket = "N" And sCurrentAnswerL = "R" And sQNumberPanels = 4 Then
                            sCurrentAnswer = "LS-RA"
                        ElseIf sPocket = "N" And sCurrentAnswerL = "R" Then
                            sCurrentAnswer = "R"

                        ElseIf sPocket = "N" And sCurrentAnswerL = "S" Then
                            sCurrentAnswer = "LS-SLR"

                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "LS-LR"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        ' This override runs after the chain above and replaces its result. On a
                        ' solid-panel pocket unit with pocket left or both sides, the 2nd panel
                        ' always gets "L". With pocket right it gets "L" only when the 1st panel's
                        ' answer is "L". Example: 4 panels, Flush sill, pocket on left: the 1st
                        ' panel gets "L", the chain gives "LS-LR", and this changes it to "L".
                        If bPocket_on_Solid_Panel = True Then
                            If sPocket = "L" Or sPocket = "B" Then
                                sCurrentAnswer = "L"
                            ElseIf sPocket = "R" And sCurrentAnswerL = "L" Then
                                sCurrentAnswer = "L"
                            End If
                        End If

                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSecondSashOp, sHinging)
                        ' Stored for the 3rd panel's rule, which runs only for 3 or more panels.
                        sCurrentAnswerR = qSecondSashOp.CurrentAnswerBackendName
                    End If

                    '.........3RD SASH OP ........

                    If sQNumberPanels = 3 Then
                        ' For exactly 3 panels the rules read the 2nd panel's answer from
                        ' sCurrentAnswerR. A forced direction here comes only from a Flush sill
                        ' with a one-sided pocket.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerR = "L" Then

                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerR = "S" Then
                            ' With no pocket, a previous "S" or "R" both give "S", and only a
                            ' previous "L" gives "LS-SL".
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerR = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "L" And sCurrentAnswerR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            ' With pocket left, any previous answer other than "L" gives "S".
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            ' Pocket right or both sides gives "R" whatever the 2nd panel holds.
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qThirdSashOp, sHinging)
                        ' Kept for the 4th panel's rule.
                        sCurrentAnswerLL = qThirdSashOp.CurrentAnswerBackendName
                    ElseIf sQNumberPanels > 3 Then
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection

                        ElseIf sCurrentAnswerR = "R" And sPocket <> "R" And sPocket <> "B" Then
                            sCurrentAnswer = "R"

                        ElseIf sCurrentAnswerR = "R" Then
                            sCurrentAnswer = "R"

                        ElseIf sCurrentAnswerR = "S" Then
                            sCurrentAnswer = "S"

                        ElseIf sCurrentAnswerR = "A" Then
                            sCurrentAnswer = "A"

                        ElseIf sCurrentAnswerR = "L" And (sPocket = "R" Or sPocket = "B") And (bPocket_on_Solid_Panel = True) And sQNumberPanels = 4 Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerR = "L" And bPocket_on_Solid_Panel = True And sQNumberPanels >= 6 Then
                            sCurrentAnswer = "L"

                        Else
                            ' Every other case, including a previous "L" outside the solid-panel
                            ' tests, gives "LS-LR".
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qThirdSashOp, sHinging)
                        sCurrentAnswerLL = qThirdSashOp.CurrentAnswerBackendName
                    End If

                    '.........4RD SASH OP ........
                    If sQNumberPanels = 4 Then
                        ' The 4-panel closing rules read the 3rd panel's answer from
                        ' sCurrentAnswerLL.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerLL = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerLL = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerLL = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerLL = "A" Then
                            sCurrentAnswer = "L"
                        ElseIf sPocket = "L" And sCurrentAnswerLL = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        ElseIf sPocket = "L" And sCurrentAnswerLL <> "R" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        ' With exactly 4 panels the 4th answer is not read back, since no later
                        ' panel uses it.
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFourthSashOp, sHinging)
                    ElseIf sQNumberPanels > 4 Then
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerLL = "R" And sPocket <> "R" And sPocket <> "B" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerLL = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerLL = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerL = "S" And sQNumberPanels = 6 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerL = "S" And sQNumberPanels > 6 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        ElseIf sPocket = "B" And sQNumberPanels = 6 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "R"
                        ElseIf (sPocket = "B" Or sPocket = "L") And sQNumberPanels > 6 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFourthSashOp, sHinging)
                        ' Kept for the 5th panel's rule.
                        sCurrentAnswerLR = qFourthSashOp.CurrentAnswerBackendName
                    End If

                    '.........5RD SASH OP ........
                    If sQNumberPanels = 5 Then
                        ' For exactly 5 panels the rule reads the 4th panel's answer from
                        ' sCurrentAnswerLR. It has the same outcomes as the 3-panel closing rule.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerLR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerLR = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerLR = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "L" And sCurrentAnswerLR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        ' This is the last panel for this count, so it is not read back.
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFifthSashOp, sHinging)
                    ElseIf sQNumberPanels > 5 Then
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerLR = "R" And sPocket <> "R" And sPocket <> "B" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerLR = "R" Then
                            sCurrentAnswer = "R"

                        ElseIf sCurrentAnswerLR = "S" Then
                            sCurrentAnswer = "S"

                        ElseIf sCurrentAnswerL = "S" And sQNumberPanels = 8 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerL = "S" And sQNumberPanels > 8 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"

                        ElseIf sCurrentAnswerLR = "L" And sQNumberPanels = 6 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"

                        ElseIf sPocket = "B" And sQNumberPanels = 8 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "R"

                        ElseIf (sPocket = "L" Or sPocket = "B") And sQNumberPanels = 10 And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFifthSashOp, sHinging)
                        ' Kept in RL for the 6th panel's rule.
                        sCurrentAnswerRL = qFifthSashOp.CurrentAnswerBackendName
                    End If

                    '.........6RD SASH OP ........
                    If sQNumberPanels = 6 Then
                        ' For exactly 6 panels the rule reads the 5th panel's answer from
                        ' sCurrentAnswerRL. With pocket left, a previous "L" gives "L" on a
                        ' solid-panel unit and "LS-SL" otherwise, and any other answer gives "S".
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerRL = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerRL = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerRL = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "L" And sCurrentAnswerRL = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        ElseIf sPocket = "L" And sCurrentAnswerRL = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        ' This is the last panel for this count, so its answer is not read back.
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSixthSashOp, sHinging)
                    ElseIf sQNumberPanels > 6 Then
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerRL = "R" And sPocket <> "R" And sPocket <> "B" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRL = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRL = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerRL = "L" And bPocket_on_Solid_Panel = True And sQNumberPanels < 10 Then
                            sCurrentAnswer = "L"
                        ElseIf (sPocket = "R" Or sPocket = "B") And bPocket_on_Solid_Panel = True And sQNumberPanels = 10 Then
                            sCurrentAnswer = "R"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSixthSashOp, sHinging)
                        ' Stored in RR for the 7th panel's rule.
                        sCurrentAnswerRR = qSixthSashOp.CurrentAnswerBackendName
                    End If

                    '.........7RD SASH OP ........
                    If sQNumberPanels = 7 Then
                        ' For exactly 7 panels the tests read the 6th panel's answer from
                        ' sCurrentAnswerRR. With no pocket, any answer other than "L" gives "S".
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerRR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerRR = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "L" And sCurrentAnswerRR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        ' This is the final panel for 7, so it is not read back.
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSeventhSashOp, sHinging)
                    ElseIf sQNumberPanels > 7 Then
                        ' For more than 7 panels the same copy-forward pattern applies, keyed on
                        ' the 6th panel's answer in sCurrentAnswerRR.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerRR = "R" And sPocket <> "R" And sPocket <> "B" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRR = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRR = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerRR = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSeventhSashOp, sHinging)
                        ' From the seventh panel on, the slot names no longer match positions: RL
                        ' and RR are reused in turn. RL takes the 7th panel's answer, RR the
                        ' 8th's, then RL the 9th's, so later rules reading RL or RR see the most
                        ' recent of those panels.
                        sCurrentAnswerRL = qSeventhSashOp.CurrentAnswerBackendName
                    End If

                    '.........8RD SASH OP ........
                    If sQNumberPanels = 8 Then
                        ' For exactly 8 panels the rule reads the 7th panel's answer, now held in
                        ' sCurrentAnswerRL.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerRL = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerRL = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerRL = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        ElseIf sPocket = "L" And sCurrentAnswerRL = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qEighthSashOp, sHinging)
                    ElseIf sQNumberPanels > 8 Then
                        ' More than 8 panels means 9 or 10 here, and only 9 can carry a forced
                        ' direction.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerRL = "R" And (sPocket = "R" Or sPocket = "B") Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRL = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRL = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerRL = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qEighthSashOp, sHinging)
                        ' RR now holds the 8th panel's answer in place of the 6th.
                        sCurrentAnswerRR = qEighthSashOp.CurrentAnswerBackendName
                    End If

                    '.........9RD SASH OP ........

                    If sQNumberPanels = 9 Then
                        ' For exactly 9 panels the rule reads the 8th panel's answer from
                        ' sCurrentAnswerRR. It has the same outcomes as the 3- and 5-panel closing
                        ' rules.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sPocket = "N" And sCurrentAnswerRR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerRR = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerRR = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "L" And sCurrentAnswerRR = "L" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qNinthSashOp, sHinging)
                    ElseIf sQNumberPanels > 9 Then
                        ' Only a count of 10 reaches here. Since 10 is even, sSlideDirection is
                        ' "N" and the first test does not match.
                        If sSlideDirection <> "N" Then
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerRR = "R" And sPocket <> "R" And sPocket <> "B" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRR = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sCurrentAnswerRR = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerRR = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        Else
                            sCurrentAnswer = "LS-LR"
                        End If
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qNinthSashOp, sHinging)
                        ' RL now holds the 9th panel's answer for the 10th panel's rule.
                        sCurrentAnswerRL = qNinthSashOp.CurrentAnswerBackendName
                    End If

                    '.........10TH SASH OP ........
                    If sQNumberPanels = 10 Then
                        ' A previous "S" gives "S" for every pocket, and it is tested before the
                        ' pocket-specific rules.
                        If sSlideDirection <> "N" Then
                            ' This block runs only for 10 panels, so, as for the 9th panel above,
                            ' the forced-direction test does not match.
                            sCurrentAnswer = sSlideDirection
                        ElseIf sCurrentAnswerRL = "S" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "N" And sCurrentAnswerRL <> "R" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "N" And sCurrentAnswerRL = "R" Then
                            sCurrentAnswer = "S"
                        ElseIf sCurrentAnswerRL = "L" And bPocket_on_Solid_Panel = True Then
                            sCurrentAnswer = "L"
                        ElseIf sPocket = "L" And sCurrentAnswerRL <> "R" Then
                            sCurrentAnswer = "LS-SL"
                        ElseIf sPocket = "L" Then
                            sCurrentAnswer = "S"
                        ElseIf sPocket = "R" Then
                            sCurrentAnswer = "R"
                        ElseIf sPocket = "B" Then
                            sCurrentAnswer = "R"
                        End If
                        ' The 10th question is the last one, so its answer is not read back.
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qTenthSashOp, sHinging)
                    End If

                    '........M&S ........
                ElseIf bIsMultiSlide = True Then

                    ' Multi-slide rules keep the same chain. Each panel from the 2nd on is chosen
                    ' from the pocket letter and the previous panel's backend answer, read back
                    ' after its filter call. "Astragal Only" and "Screen Only" are compared as
                    ' whole text, unlike the Contains test on "Flush" above.
                    If sQNumberPanels >= 1 Then
                        ' Pocket left or both sides starts with "L". No pocket starts with "S" for
                        ' one panel or an "Astragal Only" sill, and "MS-SR" otherwise. Pocket
                        ' right starts with "R" for up to 3 panels. Example: 3 panels, no pocket,
                        ' "Astragal Only": the 1st gets "S". If it reads back as "S", the 2nd gets
                        ' "L" and then the 3rd gets "L".
                        Select Case sPocket
                            Case "N"
                                ' A single no-pocket panel gets "S" whatever the sill.
                                If sQNumberPanels = 1 Then
                                    sCurrentAnswer = "S"

                                ElseIf sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "S"
                                Else
                                    ' Example: 4 panels, no pocket and a "Screen Only" sill give
                                    ' "MS-SR". The 2nd panel's rule then depends on whether the
                                    ' 1st panel reads back as "S" or "R".
                                    sCurrentAnswer = "MS-SR"
                                End If
                            Case "L"
                                sCurrentAnswer = "L"
                            Case "R"
                                ' Example: pocket right with 4 panels and a sill other than
                                ' "Astragal Only" gives "MS-SR". With 3 panels or fewer it would
                                ' give "R".
                                If sQNumberPanels <= 3 Then
                                    sCurrentAnswer = "R"
                                ElseIf sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "S"
                                Else
                                    sCurrentAnswer = "MS-SR"
                                End If
                            Case "B"
                                sCurrentAnswer = "L"
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFirstSashOp, sHinging)
                        ' This is read back even for a single panel, although no later rule then
                        ' reads it.
                        sCurrentAnswerL = qFirstSashOp.CurrentAnswerBackendName
                    End If

                    '........2ND SASH OP ........

                    If sQNumberPanels >= 2 Then

                        Select Case sPocket
                            Case "N"
                                ' With no pocket, a previous "S" gives "L" for a "Screen Only" or
                                ' "Astragal Only" sill and "MS-SL" for any other sill.
                                If sCurrentAnswerL = "S" And (sSillType = "Screen Only" Or sSillType = "Astragal Only") Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerL = "S" Then
                                    sCurrentAnswer = "MS-SL"
                                ElseIf sCurrentAnswerL = "R" And sQNumberPanels = 2 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerL = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            Case "L"
                                ' Pocket left gives "L" to the 2nd panel whatever the 1st holds.
                                sCurrentAnswer = "L"
                            Case "R"
                                ' Pocket right gives "R" for up to 3 panels or after a previous
                                ' "R", and "L" after a previous "S". Any other answer keeps the
                                ' 1st panel's code.
                                If sCurrentAnswerL = "R" Or sQNumberPanels <= 3 Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerL = "S" Then
                                    sCurrentAnswer = "L"
                                End If
                            Case "B"
                                ' With pockets on both sides, panel n from 2 to 5 gets "L" when
                                ' the count is at least 2n, and "R" otherwise. Panels 6 and later
                                ' always get "R". Example: 6 panels give L, L, L, R, R, R.
                                If sQNumberPanels >= 4 Then
                                    sCurrentAnswer = "L"
                                Else
                                    sCurrentAnswer = "R"
                                End If
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSecondSashOp, sHinging)
                        ' The 2nd panel's answer is read back so the 3rd panel's rule sees what
                        ' the question actually holds.
                        sCurrentAnswerR = qSecondSashOp.CurrentAnswerBackendName

                    End If

                    '........3RD SASH OP ........

                    If sQNumberPanels >= 3 Then
                        Select Case sPocket
                            Case "N"
                                ' The no-pocket rules for panels 3 to 9 share one pattern. A
                                ' previous "S" is copied. On the last panel, a previous "R"
                                ' becomes "S" and an "L" is copied. One panel before the last, an
                                ' "L" becomes "R" on an "Astragal Only" sill. Elsewhere "R" is
                                ' copied and "L" gives "MS-LR". An unmatched answer keeps the
                                ' earlier code.
                                If sCurrentAnswerR = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerR = "R" And sQNumberPanels = 3 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerR = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerR = "L" And sQNumberPanels = 3 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerR = "L" And sQNumberPanels = 4 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "L"
                                ' With pocket left, the 3rd panel gets "L" for every count except
                                ' 4. For 4 it gets "R" with an "Astragal Only" sill and "MS-LR"
                                ' otherwise.
                                If sQNumberPanels <= 3 Or sQNumberPanels >= 5 Then
                                    sCurrentAnswer = "L"
                                ElseIf sQNumberPanels = 4 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                Else
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "R"
                                ' With pocket right, panel n from 2 to 5 gets "R" when the
                                ' previous answer is "R" or the count is at most 2n - 1. Example:
                                ' the 3rd panel gets "R" for up to 5 panels whatever came before.
                                If sCurrentAnswerR = "R" Or sQNumberPanels <= 5 Then
                                    sCurrentAnswer = "R"
                                Else
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "B"
                                If sQNumberPanels >= 6 Then
                                    sCurrentAnswer = "L"
                                Else
                                    sCurrentAnswer = "R"
                                End If
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qThirdSashOp, sHinging)
                        sCurrentAnswerLL = qThirdSashOp.CurrentAnswerBackendName

                    End If

                    '........4RD SASH OP ........

                    If sQNumberPanels >= 4 Then
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerLL = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerLL = "R" And sQNumberPanels = 4 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerLL = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerLL = "L" And sQNumberPanels = 4 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerLL = "L" And sQNumberPanels = 5 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerLL = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "L"
                                ' With pocket left, the 4th panel gets "L" for 7 or more panels
                                ' whatever came before.
                                If (sCurrentAnswerLL = "L" And sQNumberPanels = 4) Or sQNumberPanels >= 7 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerLL = "L" And sQNumberPanels = 5 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerLL = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                ElseIf sCurrentAnswerLL = "R" And sQNumberPanels = 4 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerLL = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            Case "R"
                                ' Pocket right gives "R" for up to 7 panels. For 8 or more panels,
                                ' a previous answer other than "R" gives "MS-LR".
                                If sCurrentAnswerLL = "R" Or sQNumberPanels <= 7 Then
                                    sCurrentAnswer = "R"
                                Else
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "B"
                                If sQNumberPanels >= 8 Then
                                    sCurrentAnswer = "L"
                                Else
                                    sCurrentAnswer = "R"
                                End If
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFourthSashOp, sHinging)
                        sCurrentAnswerLR = qFourthSashOp.CurrentAnswerBackendName

                    End If

                    '........5RD SASH OP ........
                    If sQNumberPanels >= 5 Then
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerLR = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerLR = "R" And sQNumberPanels = 5 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerLR = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerLR = "L" And sQNumberPanels = 5 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerLR = "L" And sQNumberPanels = 6 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerLR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "L"
                                ' With pocket left, the 5th panel gets "L" for 9 or more panels
                                ' whatever came before.
                                If (sCurrentAnswerLR = "L" And sQNumberPanels = 5) Or sQNumberPanels >= 9 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerLR = "L" And sQNumberPanels = 6 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerLR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                ElseIf sCurrentAnswerLR = "R" And sQNumberPanels = 5 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerLR = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            Case "R"
                                ' This tests sCurrentAnswerLR, the 4th panel's answer, as the
                                ' previous panel.
                                If sCurrentAnswerLR = "R" Or sQNumberPanels <= 9 Then
                                    sCurrentAnswer = "R"
                                Else
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "B"
                                If sQNumberPanels = 10 Then
                                    sCurrentAnswer = "L"
                                Else
                                    sCurrentAnswer = "R"
                                End If

                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qFifthSashOp, sHinging)
                        ' RL holds the 5th panel's answer for the 6th panel's rule.
                        sCurrentAnswerRL = qFifthSashOp.CurrentAnswerBackendName
                    End If
                    '........6TH SASH OP ........

                    If sQNumberPanels >= 6 Then
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerRL = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" And sQNumberPanels = 6 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRL = "L" And sQNumberPanels = 6 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRL = "L" And sQNumberPanels = 7 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRL = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "L"
                                ' From the 6th panel on, pocket left follows the no-pocket
                                ' pattern, except that a previous "S" matches nothing and keeps
                                ' the earlier code.
                                If sCurrentAnswerRL = "L" And sQNumberPanels = 6 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRL = "L" And sQNumberPanels = 7 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRL = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                ElseIf sCurrentAnswerRL = "R" And sQNumberPanels = 6 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            ' Pocket right or both sides gives "R" to each panel from the 6th to
                            ' the 10th, whatever came before.
                            Case "R"
                                sCurrentAnswer = "R"
                            Case "B"
                                sCurrentAnswer = "R"
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSixthSashOp, sHinging)
                        sCurrentAnswerRR = qSixthSashOp.CurrentAnswerBackendName
                    End If

                    '........7TH SASH OP ........

                    If sQNumberPanels >= 7 Then
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerRR = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRR = "R" And sQNumberPanels = 7 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRR = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRR = "L" And sQNumberPanels = 7 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRR = "L" And sQNumberPanels = 8 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "L"
                                If sCurrentAnswerRR = "L" And sQNumberPanels = 7 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRR = "L" And sQNumberPanels = 8 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                ElseIf sCurrentAnswerRR = "R" And sQNumberPanels = 7 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRR = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            Case "R"
                                sCurrentAnswer = "R"
                            Case "B"
                                sCurrentAnswer = "R"
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qSeventhSashOp, sHinging)
                        ' As in the lift-and-slide rules, RL and RR are reused from here. RL holds
                        ' the 7th panel, then RR the 8th, then RL the 9th.
                        sCurrentAnswerRL = qSeventhSashOp.CurrentAnswerBackendName
                    End If

                    '........8TH SASH OP ........

                    If sQNumberPanels >= 8 Then
                        ' The 8th panel's rules read the 7th panel's answer, held in
                        ' sCurrentAnswerRL.
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerRL = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" And sQNumberPanels = 8 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRL = "L" And sQNumberPanels = 8 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRL = "L" And sQNumberPanels = 9 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRL = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If
                            Case "L"
                                If sCurrentAnswerRL = "L" And sQNumberPanels = 8 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRL = "L" And sQNumberPanels = 9 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRL = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                ElseIf sCurrentAnswerRL = "R" And sQNumberPanels = 8 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            Case "R"
                                sCurrentAnswer = "R"
                            Case "B"
                                sCurrentAnswer = "R"
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qEighthSashOp, sHinging)
                        ' RR now holds the 8th panel's answer in place of the 6th.
                        sCurrentAnswerRR = qEighthSashOp.CurrentAnswerBackendName
                    End If

                    '........9TH SASH OP ........
                    If sQNumberPanels >= 9 Then
                        ' The 9th panel's rules read the 8th panel's answer from sCurrentAnswerRR.
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerRR = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRR = "R" And sQNumberPanels = 9 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRR = "R" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRR = "L" And sQNumberPanels = 9 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRR = "L" And sQNumberPanels = 10 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                End If

                            Case "L"
                                If sCurrentAnswerRR = "L" And sQNumberPanels = 9 Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRR = "L" And sQNumberPanels = 10 And sSillType = "Astragal Only" Then
                                    sCurrentAnswer = "R"
                                ElseIf sCurrentAnswerRR = "L" Then
                                    sCurrentAnswer = "MS-LR"
                                ElseIf sCurrentAnswerRR = "R" And sQNumberPanels = 9 Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRR = "R" Then
                                    sCurrentAnswer = "R"
                                End If
                            Case "R"
                                sCurrentAnswer = "R"
                            Case "B"
                                sCurrentAnswer = "R"
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qNinthSashOp, sHinging)
                        ' RL now holds the 9th panel's answer for the 10th panel's rule.
                        sCurrentAnswerRL = qNinthSashOp.CurrentAnswerBackendName
                    End If
                    '........10TH SASH OP ........
                    If sQNumberPanels = 10 Then
                        ' The 10th panel is always the last. With no pocket, "S" and "L" are
                        ' copied and "R" becomes "S". With pocket left, "L" is copied and "R"
                        ' becomes "S". With pocket left, a previous "S" matches nothing and keeps
                        ' the 9th panel's code.
                        Select Case sPocket
                            Case "N"
                                If sCurrentAnswerRL = "S" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "R" Then
                                    sCurrentAnswer = "S"
                                ElseIf sCurrentAnswerRL = "L" Then
                                    sCurrentAnswer = "L"
                                End If
                            Case "L"
                                If sCurrentAnswerRL = "L" Then
                                    sCurrentAnswer = "L"
                                ElseIf sCurrentAnswerRL = "R" Then
                                    sCurrentAnswer = "S"
                                End If
                            Case "R"
                                sCurrentAnswer = "R"
                            Case "B"
                                sCurrentAnswer = "R"
                        End Select
                        FilterSashOperationSub(SourceWindow, sCurrentAnswer, qTenthSashOp, sHinging)
                    End If
                End If
            End If

            ' Only the questions for the panels in use are validated, in panel order. A count of
            ' 0, below 0 or above 10 validates none. Questions beyond the count are neither
            ' validated nor hidden by this method.
            Select Case sQNumberPanels
                ' Validation runs after both the per-character path and the "Specify Other" path.
                ' Each case lists questions 1 to n in the same order they were filtered.
                Case 1
                    ' Each call passes Nothing as the second argument.
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                Case 2
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                Case 3
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                Case 4
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                Case 5
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                    ValidateCurrentQuestion(qFifthSashOp, Nothing)

                Case 6
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                    ValidateCurrentQuestion(qFifthSashOp, Nothing)
                    ValidateCurrentQuestion(qSixthSashOp, Nothing)
                Case 7
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                    ValidateCurrentQuestion(qFifthSashOp, Nothing)
                    ValidateCurrentQuestion(qSixthSashOp, Nothing)
                    ValidateCurrentQuestion(qSeventhSashOp, Nothing)
                Case 8
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                    ValidateCurrentQuestion(qFifthSashOp, Nothing)
                    ValidateCurrentQuestion(qSixthSashOp, Nothing)
                    ValidateCurrentQuestion(qSeventhSashOp, Nothing)
                    ValidateCurrentQuestion(qEighthSashOp, Nothing)
                Case 9
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                    ValidateCurrentQuestion(qFifthSashOp, Nothing)
                    ValidateCurrentQuestion(qSixthSashOp, Nothing)
                    ValidateCurrentQuestion(qSeventhSashOp, Nothing)
                    ValidateCurrentQuestion(qEighthSashOp, Nothing)
                    ValidateCurrentQuestion(qNinthSashOp, Nothing)
                ' Ten is the largest case, matching the ten questions fetched at the start.
                Case 10
                    ValidateCurrentQuestion(qFirstSashOp, Nothing)
                    ValidateCurrentQuestion(qSecondSashOp, Nothing)
                    ValidateCurrentQuestion(qThirdSashOp, Nothing)
                    ValidateCurrentQuestion(qFourthSashOp, Nothing)
                    ValidateCurrentQuestion(qFifthSashOp, Nothing)
                    ValidateCurrentQuestion(qSixthSashOp, Nothing)
                    ValidateCurrentQuestion(qSeventhSashOp, Nothing)
                    ValidateCurrentQuestion(qEighthSashOp, Nothing)
                    ValidateCurrentQuestion(qNinthSashOp, Nothing)
                    ValidateCurrentQuestion(qTenthSashOp, Nothing)


            End Select
        End If

    End Sub

#End Region


End Class
