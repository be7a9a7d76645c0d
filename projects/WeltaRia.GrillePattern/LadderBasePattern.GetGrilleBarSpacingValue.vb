' Works out the vertical grille bar spacing for a glass pane and decides which numbered specify
' questions the pane shows. GetGrilleBarSpacingValue either measures the spacing from the topmost
' horizontal bar in a supplied bar list, or returns the value already answered in the "Grille Bar
' Spacing" question. When asked, it writes the measured value back to that question.
' SetSpecifyVisibility first hides every numbered vertical, lower vertical and horizontal specify
' question. It then derives bar counts from the pane's count questions, ladder type and custom
' specify type, and shows the first count minus one of each. Both methods look up questions and
' answers by exact name strings, so those strings must match what the pane defines.
Imports System.Convert
Imports WeltaRia
Imports TormeVex

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary
    ''' <summary>
    ''' Returns 0 when the pane has no "Grille Bar Spacing" question, when no horizontal bar is
    ''' found in measured mode, or when a non-measured pane has no positive stored value.
    ''' </summary>
    Private Function GetGrilleBarSpacingValue(ByVal oGlass As Glass, ByVal JoineryI As _
       JoineryInfoLadder, ByVal oGBList As GrilleBarList, ByVal SetQuestionValue As Boolean) As _
       Single
        Dim GB As GrilleBar
        Dim TopLadder As GrilleBar = Nothing
        ' Zero serves as the "no bar chosen yet" marker for the top-bar search below.
        Dim TopLadderDrawStartY As Single = 0
        Dim IsPrairie As Boolean = False
        Dim BarThickness As Single = Grilleapp.BarThickness
        Dim DOHeight As Single
        Dim DOStartY As Single
        ' The DOStartY and DOHeight passed here are the values the daylight-opening cases below
        ' measure from.
        GetDOHeight(oGlass, window, DOStartY, DOHeight, JoineryI)
        ' And binds tighter than Or, so BottomOnly, UpperSashPrairie and LowerSashPrairie qualify
        ' on ladder type alone, while TopOnly and NewEngland qualify only with a prairie division
        ' type.
        If (JoineryI.IsDivisionTypePrairie And (JoineryI.LadderType = LadderBasePattern.LadderType.TopOnly Or JoineryI.LadderType = LadderBasePattern.LadderType.BottomOnly Or JoineryI.LadderType = LadderBasePattern.LadderType.NewEngland)) Or JoineryI.LadderType = LadderBasePattern.LadderType.UpperSashPrairie _
        Or JoineryI.LadderType = LadderBasePattern.LadderType.BottomOnly Or JoineryI.LadderType = LadderBasePattern.LadderType.LowerSashPrairie Then
            ' Either of the two answers checked in this block switches on measured mode; each is
            ' checked on its own and a missing question is simply skipped.
            Dim HorizontalLadderComeThrough As Question = oGlass.Questions("Bring Horizontal Bars Through")
            If Not IsNothing(HorizontalLadderComeThrough) Then
                If HorizontalLadderComeThrough.CurrentStringValue = "Yes" Then
                    IsPrairie = True
                End If
            End If
            Dim GrilleDivisionType As Question = oGlass.Questions("Grille Division Type")
            If Not GrilleDivisionType Is Nothing Then
                ' Any division answer whose text contains "Specify" counts here.
                If InStr(GrilleDivisionType.CurrentStringValue, "Specify") > 0 Then
                    IsPrairie = True
                End If
            End If
        End If
        Dim OverallV As Question
        Dim Y1 As Single
        OverallV = oGlass.Questions("Grille Bar Spacing")
        If Not IsNothing(OverallV) Then
            If IsPrairie Then
                For Each GB In oGBList
                    If GB.GrilleBarType = GrilleBarTypes.HorizontalBar Then
                        ' Keeps the bar with the smallest DrawStartY, that is the topmost
                        ' horizontal bar in the list.
                        If GB.DrawStartY < TopLadderDrawStartY Or TopLadderDrawStartY = 0 Then
                            TopLadder = GB
                            TopLadderDrawStartY = TopLadder.DrawStartY
                        End If
                    End If
                Next
                ' Without a horizontal bar, Y1 stays 0 and the question is not written.
                If Not IsNothing(TopLadder) Then
                    ' Each case measures from the bottom edge of a reference area up to the top
                    ' bar, minus half of a thickness where the end point is a bar edge rather than
                    ' a bar centre.
                    Select Case JoineryI.Prairie_Craftsman_StartEndPoint
                        Case Prairie_Craftsman_StartEndPoints.OutsideUnit_CenterOfBar
                            ' For the upper and lower sash prairie types this case assigns
                            ' nothing, so Y1 stays 0.
                            If JoineryI.LadderType <> LadderBasePattern.LadderType.UpperSashPrairie And JoineryI.LadderType <> LadderBasePattern.LadderType.LowerSashPrairie Then
                                ' A division type display name containing "Lower" measures from
                                ' the pane's own daylight opening instead of the bottom of the
                                ' window.
                                If InStr(oGlass.Questions("Grille Division Type").DisplayName, "Lower") > 0 Then
                                    Y1 = oGlass.DOStartY + oGlass.DOHeight - TopLadder.DrawStartY
                                Else
                                    Y1 = window.StartY + window.Height - TopLadder.DrawStartY
                                End If
                            End If
                        Case Prairie_Craftsman_StartEndPoints.DaylightOpening_DaylightOpening
                            ' Example: DOStartY 10, DOHeight 40, top bar at 20 and bar thickness
                            ' 0.75 give 50 - 20 - 0.375 = 29.625.
                            Y1 = DOStartY + DOHeight - TopLadder.DrawStartY - BarThickness / 2
                            If JoineryI.CraftsmanCheckRailThickness > 0 Then
                                Y1 = DOStartY + DOHeight - TopLadder.DrawStartY - JoineryI.CraftsmanCheckRailThickness / 2
                            End If
                            ' Later assignments win, so an equal-division thickness overrides a
                            ' check-rail thickness, which overrides the default bar thickness.
                            If JoineryI.EqualDivisionBarThickness > 0 Then
                                Y1 = DOStartY + DOHeight - TopLadder.DrawStartY - JoineryI.EqualDivisionBarThickness / 2
                            End If
                        Case Prairie_Craftsman_StartEndPoints.DaylightOpening_CenterOfBar
                            ' Measured to the bar centre, so no half thickness is deducted on
                            ' either path.
                            Y1 = DOStartY + DOHeight - TopLadder.DrawStartY
                            If JoineryI.EqualDivisionBarThickness > 0 Then
                                Y1 = DOStartY + DOHeight - TopLadder.DrawStartY
                            End If
                        Case Prairie_Craftsman_StartEndPoints.DaylightOpening_TopOfBar
                            Y1 = DOStartY + DOHeight - TopLadder.DrawStartY - BarThickness / 2
                            If JoineryI.EqualDivisionBarThickness > 0 Then
                                Y1 = DOStartY + DOHeight - TopLadder.DrawStartY - JoineryI.EqualDivisionBarThickness / 2
                            End If
                        ' These two cases use the actual glass bounds rather than the daylight
                        ' opening.
                        Case Prairie_Craftsman_StartEndPoints.ActualGlass_CenterOfBar
                            Y1 = oGlass.StartY + oGlass.Height - TopLadder.DrawStartY
                        Case Prairie_Craftsman_StartEndPoints.ActualGlass_DaylightOpening
                            Y1 = oGlass.StartY + oGlass.Height - TopLadder.DrawStartY - BarThickness / 2
                            If JoineryI.CraftsmanCheckRailThickness > 0 Then
                                Y1 = oGlass.StartY + oGlass.Height - TopLadder.DrawStartY - JoineryI.CraftsmanCheckRailThickness / 2
                            End If
                            If JoineryI.EqualDivisionBarThickness > 0 Then
                                Y1 = oGlass.StartY + oGlass.Height - TopLadder.DrawStartY - JoineryI.EqualDivisionBarThickness / 2
                            End If
                    End Select
                    ' Passing False lets a caller measure the spacing without changing the stored
                    ' answer.
                    If SetQuestionValue = True Then
                        OverallV.SetCurrentFloatValueAndAnsweredBy(Y1, AnsweredBy.ProgramCalculated)
                    End If
                End If
            Else
                ' A zero or negative stored value is ignored, and the method returns 0.
                If OverallV.CurrentFloatValue > 0 Then
                    Y1 = OverallV.CurrentFloatValue
                End If
            End If
        End If
        Return Y1
    End Function
    ''' <summary>
    ''' Rebuilds which numbered specify questions are visible, and may program-set the specify
    ''' direction, the ladder count and the Corner DLO lock along the way.
    ''' </summary>
    Public Overrides Sub SetSpecifyVisibility(ByVal oGlass As Glass)
        Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass)
        Dim oGBList As New GrilleBarList
        Dim q_CustomSpecifyDirection As Question
        Dim q_SpecificDirection As Question
        Dim SingleSpecifyType As String = ""
        q_CustomSpecifyDirection = oGlass.Questions("Custom Specify Direction")
        q_SpecificDirection = Nothing
        Dim BarThickness As Single = Grilleapp.BarThickness
        Dim i As Integer
        'Setting all vertical loc to invisible to overcome a toggle issue.
        i = 1
        ' Each of these three loops stops at the first missing index, so only questions numbered
        ' contiguously from 1 are hidden.
        Do While Not oGlass.Questions("Vertical Specify " & i) Is Nothing
            oGlass.Questions("Vertical Specify " & i).Visible = False
            i = i + 1
        Loop
        i = 1
        Do While Not oGlass.Questions("Lower Vertical Specify " & i) Is Nothing
            oGlass.Questions("Lower Vertical Specify " & i).Visible = False
            i = i + 1
        Loop
        i = 1
        Do While Not oGlass.Questions("Horizontal Specify " & i) Is Nothing
            oGlass.Questions("Horizontal Specify " & i).Visible = False
            i = i + 1
        Loop
        'SetVisibility for Custom Specify Continued here
        If Not oGlass.Questions("Custom Specify Type") Is Nothing Then
            ' The custom specify type is offered only when the division type contains "Specify".
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                oGlass.Questions("Custom Specify Type").Visible = True
            Else
                oGlass.Questions("Custom Specify Type").Visible = False
            End If
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                ' SingleSpecifyType stays empty otherwise, which later zeroes every count so no
                ' specify question is shown.
                SingleSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
            End If
            If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
                If oGlass.Questions("Custom Specify Type").Visible = True Then
                    If Not q_CustomSpecifyDirection Is Nothing Then
                        q_SpecificDirection = q_CustomSpecifyDirection.Clone
                        Select Case SingleSpecifyType
                            Case "Daylight Opening", "CL Coordinates from OS Unit (Continuous)", "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Glass (Continuous)"
                                ' The direction question's answers are reset and then filtered
                                ' before the joinery setting decides whether the user may choose.
                                q_CustomSpecifyDirection.Answers.ShowAllAnswers()
                                FilterUnanswered(oGlass, oGlass.Questions("Custom Specify Direction"))
                                ' When the joinery allows a single direction, that answer is
                                ' program-set and the question hidden; otherwise the user chooses.
                                Select Case JoineryI.CustomSpecifyDirectionApplicable
                                    Case CustomSpecifyDirections.LeftToRightBottomToTopOnly ' Left to Right, Bottom to Top'
                                        q_CustomSpecifyDirection.Visible = False
                                        q_CustomSpecifyDirection.SetCurrentAnswerAndAnsweredBy(q_CustomSpecifyDirection.Answers("Left to Right, Bottom to Top"), AnsweredBy.ProgramCalculated)
                                    Case CustomSpecifyDirections.LeftToRightTopToBottomOnly
                                        q_CustomSpecifyDirection.Visible = False
                                        q_CustomSpecifyDirection.SetCurrentAnswerAndAnsweredBy(q_CustomSpecifyDirection.Answers("Left to Right, Top to Bottom"), AnsweredBy.ProgramCalculated)
                                    Case Else
                                        q_CustomSpecifyDirection.Visible = True
                                End Select
                            Case Else
                                ' The remaining specify types always get a fixed direction and a
                                ' hidden question; only this variant is set to top to bottom,
                                ' after its answer is made visible.
                                If SingleSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                                    q_CustomSpecifyDirection.Answers("Left to Right, Top to Bottom").Visible = True
                                    q_CustomSpecifyDirection.SetCurrentAnswerAndAnsweredBy(q_CustomSpecifyDirection.Answers("Left to Right, Top to Bottom"), AnsweredBy.ProgramCalculated)
                                    q_CustomSpecifyDirection.Visible = False
                                Else
                                    q_CustomSpecifyDirection.SetCurrentAnswerAndAnsweredBy(q_CustomSpecifyDirection.Answers("Left to Right, Bottom to Top"), AnsweredBy.ProgramCalculated)
                                    q_CustomSpecifyDirection.Visible = False
                                End If
                        End Select
                    End If
                Else
                    oGlass.Questions("Custom Specify Direction").Visible = False
                End If
            End If
            ' Corner DLO is locked whenever a custom specify type is in use and the joinery shows
            ' that question.
            If Len(SingleSpecifyType) > 0 Then
                If JoineryI.ShowCornerDLO Then
                    If Not IsNothing(oGlass.Questions("Corner DLO")) Then
                        oGlass.Questions("Corner DLO").Locked = True
                    End If
                End If
            End If
            ' CInt rounds to the nearest integer, with halves going to the even value.
            Dim TotalBarsWide As Integer = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
            Dim TotalBarsWideLower As Integer = CInt(oGlass.Questions("Lower Number Wide").CurrentFloatValue)
            Dim TotalBarsHigh As Integer = CInt(oGlass.Questions("Number High").CurrentFloatValue)
            ' Counts taken from the edge include one more gap, so Number Wide 3 becomes 4.
            If JoineryI.NumberWideReference = WideHighReference.FromEdge Then
                TotalBarsWide = TotalBarsWide + 1
                TotalBarsWideLower = TotalBarsWideLower + 1
            End If
            If JoineryI.NumberHighReference = WideHighReference.FromEdge Then
                TotalBarsHigh = TotalBarsHigh + 1
            End If

            ' For head or sill ladders with a Specify division, the ladder count answer whose
            ' value equals TotalBarsHigh - 1 is selected; if none matches, the current answer is
            ' left as it is.
            If (JoineryI.LadderType = LadderBasePattern.LadderType.TopOnly Or JoineryI.LadderType = LadderBasePattern.LadderType.BottomOnly Or JoineryI.LadderType = LadderBasePattern.LadderType.BottomOnly) And InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                Dim oGrilleAnswer As Answer
                If JoineryI.LadderType = LadderBasePattern.LadderType.BottomOnly Then
                    For Each oGrilleAnswer In oGlass.Questions("Ladder Count Sill").Answers
                        If oGrilleAnswer.FloatValue = TotalBarsHigh - 1 Then
                            oGlass.Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(oGrilleAnswer, AnsweredBy.ProgramCalculated)

                            Exit For
                        End If
                    Next
                Else
                    For Each oGrilleAnswer In oGlass.Questions("Ladder Count Head").Answers
                        If oGrilleAnswer.FloatValue = TotalBarsHigh - 1 Then
                            oGlass.Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(oGrilleAnswer, AnsweredBy.ProgramCalculated)

                            Exit For
                        End If
                    Next
                End If
            Else
                ' With vertical ladders only, the width count comes from Ladder Count. For
                ' example, a count of 2 gives 5 for "Left & Right" and 3 for a single side; other
                ' answers keep the earlier count.
                If oGlass.Questions("Horizontal Bars").CurrentStringValue = "None" Then
                    Select Case oGlass.Questions("Vertical Bars").CurrentStringValue
                        Case "Left & Right"
                            TotalBarsWide = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue * 2 + 1)
                        Case "Left Only", "Right Only", "Centered"
                            TotalBarsWide = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue + 1)
                    End Select
                End If
                If oGlass.Questions("Vertical Bars").CurrentStringValue = "None" Then
                    Select Case oGlass.Questions("Horizontal Bars").CurrentStringValue
                        Case "Top & Bottom"
                            TotalBarsHigh = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue * 2 + 1)
                        Case "Top Only", "Bottom Only", "Centered"
                            ' NewEngland keeps the height count taken from Number High.
                            If JoineryI.LadderType <> LadderBasePattern.LadderType.NewEngland Then
                                TotalBarsHigh = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue + 1)
                            End If
                    End Select
                End If
            End If
            ' The lower vertical count is kept only for NewEngland. It is cleared when the unit
            ' has exactly two panes whose daylight openings do not overlap vertically.
            If JoineryI.LadderType = LadderBasePattern.LadderType.NewEngland Then
                If glass.Count = 2 Then
                    If glass(0).DOStartY > glass(1).DOStartY + glass(1).DOHeight Or glass(1).DOStartY > glass(0).DOStartY + glass(0).DOHeight Then
                        TotalBarsWideLower = 0
                    End If
                End If
            Else
                TotalBarsWideLower = 0
            End If
            ' The specify type decides how many positions need an entry: baseline coordinates use
            ' the counts unchanged, and continuous and daylight-opening types add one more to each
            ' count above 1.
            Select Case SingleSpecifyType
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)" 'do nothing

                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                    ' Example: Number Wide 3, not from edge, becomes 4, so Vertical Specify 1 to 3
                    ' are shown.
                    If TotalBarsWide > 1 Then TotalBarsWide = TotalBarsWide + 1
                    If TotalBarsWideLower > 1 Then TotalBarsWideLower = TotalBarsWideLower + 1
                    If TotalBarsHigh > 1 Then TotalBarsHigh = TotalBarsHigh + 1
                Case Else
                    If SingleSpecifyType = "Hub(s) Width" Or SingleSpecifyType = "Outside to Outside" Then
                        ' Halving for hub and outside-to-outside types: even n gives n/2 - 1 + 1 =
                        ' n/2, so 6 gives 3; odd n gives (n - 1)/2 + 1, so 7 gives 4.
                        If TotalBarsWide Mod 2 = 0 Then
                            TotalBarsWide = ToInt32(TotalBarsWide / 2 - 1)
                        Else
                            TotalBarsWide = ToInt32((TotalBarsWide - 1) / 2)
                        End If
                        TotalBarsWide = TotalBarsWide + 1
                        If TotalBarsHigh Mod 2 = 0 Then
                            TotalBarsHigh = ToInt32(TotalBarsHigh / 2 - 1)
                        Else
                            TotalBarsHigh = ToInt32((TotalBarsHigh - 1) / 2)
                        End If
                        TotalBarsHigh = TotalBarsHigh + 1
                    Else
                        ' Any other type, including an empty one, shows no numbered specify
                        ' question.
                        TotalBarsWide = 0
                        TotalBarsWideLower = 0
                        TotalBarsHigh = 0
                    End If
            End Select
            ' Shows questions 1 to count - 1, skipping missing indexes; a count of 1 or less shows
            ' none.
            For i = 1 To TotalBarsWide - 1
                If Not oGlass.Questions("Vertical Specify " & i) Is Nothing Then
                    oGlass.Questions("Vertical Specify " & i).Visible = True
                End If
            Next
            For i = 1 To TotalBarsWideLower - 1
                If Not oGlass.Questions("Lower Vertical Specify " & i) Is Nothing Then
                    oGlass.Questions("Lower Vertical Specify " & i).Visible = True
                End If
            Next
            For i = 1 To TotalBarsHigh - 1
                If Not oGlass.Questions("Horizontal Specify " & i) Is Nothing Then
                    oGlass.Questions("Horizontal Specify " & i).Visible = True
                End If
            Next
        End If
    End Sub
End Class
