' Drives the grille "bring bars through" options for one glass of the window by reading the bars
' already placed on earlier glass and the outline of this glass, then showing, hiding, locking or
' answering the related grille questions. The joinery settings from
' GetJoineryTypeForPatternPrairie, the bar lists from GetPreviousHorizontalGrilleBars,
' GetPreviousVerticalGrilleBars and GetPreviousPoints, and the checks from
' ValidatePreviousGrilleBars and IsSupportBar feed two passes, horizontal first and then vertical.
' Each pass first decides whether its through question is offered, then uses its answer to lock
' daylight-opening and spacing questions and to fill Number High or Number Wide from a bar count.
' Answers the code chooses are recorded with AnsweredBy.Internal, and glass(0) serves as the
' reference glass whenever this glass is offset from it.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ZALDETIA.BaseObjectWrapper
Imports ZALDETIA.Framework.BaseObjectWrapper

Imports TormeVex

Imports ZALDETIA.Data
Imports ZALDETIA.DataObjectWrapper
Imports ZALDETIA.DataObjects
Imports ZALDETIA.Documents
Imports WeltaRia
Imports WeltaRia.PatternLibrary
Imports ZALDETIA.Framework
Imports ZALDETIA.Framework.ThreeDObjects

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

#Region " Grille Set-up Methods "
    ''' <summary>
    ''' Entry point for one glass; the local flags below are filled by segment scans and joinery
    ''' checks and are read throughout both passes, so this routine keeps no state of its own
    ''' between calls.
    ''' </summary>
    Public Overridable Sub SetBringThroughVisibility(ByVal SourceGlass As ParadigmPlus.Glass)
        Dim JoineryTypeForPattern As JoineryInfoPrairie
        Dim GlassWidthDiffers As Boolean = False
        ' The joinery settings for this glass decide corner bars, centering rules, pattern type
        ' and support-bar options used later.
        JoineryTypeForPattern = GetJoineryTypeForPatternPrairie(SourceGlass)
        ' When every daylight opening is meant to match but this glass starts more than 0.0625
        ' away from glass(0) in X or Y, the glass counts as different; both passes then copy the
        ' through answers from glass(0) and hide the questions instead of working them out here.
        If JoineryTypeForPattern.AllDOsSame AndAlso Not (Abs(SourceGlass.StartX - glass(0).StartX) <= 0.0625 And _
                                                        Abs(SourceGlass.StartY - glass(0).StartY) <= 0.0625) Then
            GlassWidthDiffers = True
        End If
        Dim CornerBarPresent As Boolean = False
        ' Corner bars count as present for a Corners_Only option, or for EquallySpaced when the
        ' division type contains "Typical"; the flag makes each pass also lock the opposite
        ' daylight-opening question.
        If JoineryTypeForPattern.BringThroughOption = BasePatternLibrary.BringThroughOptions.Corners_Only Then
            CornerBarPresent = True
        End If
        Dim LeftSegmentPresent As Boolean = False
        Dim RightSegmentPresent As Boolean = False
        Dim TopSegmentPresent As Boolean = False
        Dim BottomSegmentPresent As Boolean = False
        Dim HiddenAnswerSelected As Boolean = False
        If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            If JoineryTypeForPattern.BringThroughOption = BasePatternLibrary.BringThroughOptions.EquallySpaced Then
                CornerBarPresent = True
            End If
        End If
        Dim tempAns As ParadigmPlus.Answer
        Dim bringHorizontalBarsThroughQuestion As ParadigmPlus.Question
        Dim tempgb As GrilleBar
        Dim horizontalBarDOQuestion As ParadigmPlus.Question
        ' A division type of "None" skips all bar logic and goes to the Else branch at the end,
        ' which hides both through questions and answers them "No".
        If SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then
            Dim previousHorizontalBars As GrilleBarList = Me.GetPreviousHorizontalGrilleBars(SourceGlass)
            ' GreaterThan1 is the verdict on whether the earlier bars support bringing bars
            ' through; it is recomputed later for the vertical bars and again for the custom
            ' points.
            Dim GreaterThan1 As Boolean = Me.ValidatePreviousGrilleBars(SourceGlass, previousHorizontalBars)
            Dim PreviousPointsArraySize As Integer = previousHorizontalBars.Count
            bringHorizontalBarsThroughQuestion = CType(SourceGlass.Questions.Item("Bring Horizontal Bars Through"), ParadigmPlus.Question)
            ' The glass outline is split into oriented segments; TopLeft and BottomLeft count as
            ' left, but no diagonal counts as right, so only a true Right segment sets the right
            ' flag.
            Dim compSegArray As DrawSurroundRoutines.CompSegment() = DrawSurroundRoutines.GetCompSegments(SourceGlass.GlassSegments, SourceGlass.GlassShape, window.Facing)
            Dim tempCompSeg As DrawSurroundRoutines.CompSegment
            If Not IsNothing(compSegArray) Then
                For Each tempCompSeg In compSegArray
                    Select Case tempCompSeg.Orientation
                        Case Is = DrawSurroundRoutines.Orientation.Bottom
                            BottomSegmentPresent = True
                        Case Is = DrawSurroundRoutines.Orientation.Top
                            TopSegmentPresent = True
                        Case Is = DrawSurroundRoutines.Orientation.Left, _
                                  DrawSurroundRoutines.Orientation.TopLeft, _
                                  DrawSurroundRoutines.Orientation.BottomLeft
                            LeftSegmentPresent = True
                        Case Is = DrawSurroundRoutines.Orientation.Right
                            RightSegmentPresent = True
                    End Select
                Next
            End If
            ' Horizontal bars can only run through when the glass has both a left and a right
            ' edge; otherwise the count is forced to -1, which fails the ">= 1" test below and
            ' hides the question with "No".
            If LeftSegmentPresent And RightSegmentPresent Then
            Else
                PreviousPointsArraySize = -1
            End If
            If Not bringHorizontalBarsThroughQuestion Is Nothing Then
                ' With a matching glass and at least one earlier horizontal bar, the question is
                ' shown; the branches below decide its answer and lock state from GreaterThan1.
                If GlassWidthDiffers = False Then
                    If PreviousPointsArraySize >= 1 Then
                        ' A hidden or locked question whose bars are now valid is reopened with
                        ' "Yes" chosen, so a glass that just became eligible defaults to bringing
                        ' bars through.
                        If (bringHorizontalBarsThroughQuestion.Visible = False Or _
                            bringHorizontalBarsThroughQuestion.Locked = True) And _
                           GreaterThan1 = True Then
                            bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("Yes"), AnsweredBy.Internal)
                            bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible = True
                            bringHorizontalBarsThroughQuestion.Locked = False
                        ElseIf GreaterThan1 = False Then
                            bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("No"), AnsweredBy.Internal)
                            bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible = False
                            bringHorizontalBarsThroughQuestion.Locked = True
                        ElseIf GreaterThan1 = True And bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible = False Then
                            bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("Yes"), AnsweredBy.Internal)
                            bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible = True
                            bringHorizontalBarsThroughQuestion.Locked = False
                        Else
                            bringHorizontalBarsThroughQuestion.Locked = False
                        End If
                        bringHorizontalBarsThroughQuestion.Visible = True
                    Else
                        ' No earlier horizontal bars, or a missing side edge, hides the question,
                        ' unlocks it and answers "No".
                        bringHorizontalBarsThroughQuestion.Visible = False
                        bringHorizontalBarsThroughQuestion.Locked = False
                        bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("No"), AnsweredBy.Internal)
                    End If
                Else
                    ' An offset glass takes the answer whose name matches the backend name of
                    ' glass(0)'s current answer, and the question is hidden so it follows that
                    ' glass.
                    bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item(glass.Item(0).Questions.Item("Bring Horizontal Bars Through").CurrentAnswer.BackendName), AnsweredBy.Internal)
                    bringHorizontalBarsThroughQuestion.Visible = False
                    bringHorizontalBarsThroughQuestion.Locked = False
                End If
                ' Bringing horizontal bars through fixes their positions, so the related layout
                ' questions are locked or set from the earlier bars.
                If bringHorizontalBarsThroughQuestion.CurrentStringValue = "Yes" Then
                    horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Horizontal Bar Daylight Opening"), ParadigmPlus.Question)
                    If Not IsNothing(horizontalBarDOQuestion) Then
                        ' The daylight-opening question is locked only when the window holds a
                        ' single glass; with more glass it stays as it was.
                        If window.glass.Count = 1 Then
                            horizontalBarDOQuestion.Locked = True
                        End If
                    End If
                    If CornerBarPresent Then
                        horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Vertical Bar Daylight Opening"), ParadigmPlus.Question)
                        If Not IsNothing(horizontalBarDOQuestion) Then
                            If window.glass.Count = 1 Then
                                horizontalBarDOQuestion.Locked = True
                            End If
                        End If
                    End If
                    ' Despite its name, FullGlassHeight is half the daylight-opening height, so
                    ' the comparisons below test each bar against the vertical midpoint of the
                    ' opening.
                    Dim FullGlassHeight As Single = CSng(SourceGlass.DOHeight / 2)
                    Dim centerH As Integer = 0
                    Dim positiveH As Integer = 0
                    Dim negativeH As Integer = 0
                    For Each tempgb In previousHorizontalBars
                        Select Case JoineryTypeForPattern.CenterValid
                            Case Is = CenterValidTypes.Always
                                ' window.StartY is subtracted on both sides, so the test is
                                ' DrawStartY against DOStartY + DOHeight/2; with DOStartY 10 and
                                ' DOHeight 40 the midpoint is 30, and a bar at 30.005 counts as
                                ' centered only when CenterValid is Always.
                                If Abs((tempgb.DrawStartY - window.StartY) - (FullGlassHeight + SourceGlass.DOStartY - window.StartY)) < 0.0078125 Then
                                    centerH += 1
                                    Continue For
                                End If
                        End Select
                        ' Bars at or below the midpoint value count as positiveH and larger ones
                        ' as negativeH; without the Always rule a bar exactly on the midpoint
                        ' counts as positive.
                        If (tempgb.DrawStartY - window.StartY) <= (FullGlassHeight + SourceGlass.DOStartY - window.StartY) Then
                            positiveH += 1
                        ElseIf (tempgb.DrawStartY - window.StartY) > (FullGlassHeight + SourceGlass.DOStartY - window.StartY) Then
                            negativeH += 1
                        End If

                    Next
                    Select Case JoineryTypeForPattern.PatternType
                        Case Is = PatternTypes.Ladder
                            horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Grille Bar Spacing"), ParadigmPlus.Question)
                            If Not IsNothing(horizontalBarDOQuestion) Then
                                horizontalBarDOQuestion.Locked = False
                                ' Spacing is unlocked first and locked again only when more than
                                ' one bar lies on the same side of the midpoint, for example two
                                ' bars at 20 and 25 with a midpoint of 30.
                                If positiveH > 1 Or negativeH > 1 Then horizontalBarDOQuestion.Locked = True
                            End If
                        Case Is = PatternTypes.Prairie
                            Dim prairieQuestion As ParadigmPlus.Question = CType(SourceGlass.Questions.Item("Horizontal Bars"), ParadigmPlus.Question)
                            If Not IsNothing(prairieQuestion) Then
                                tempAns = Nothing
                                ' "Centered" is chosen only when every earlier bar sat on the
                                ' midpoint; any off-center bar leaves the current answer
                                ' untouched.
                                If centerH > 0 And positiveH = 0 And negativeH = 0 Then
                                    tempAns = CType(prairieQuestion.Answers.Item("Centered"), ParadigmPlus.Answer)
                                End If
                                If Not IsNothing(tempAns) Then prairieQuestion.SetCurrentAnswerAndAnsweredBy(tempAns, AnsweredBy.Internal)
                            End If
                    End Select
                Else
                    ' Without "Yes", the horizontal daylight-opening question is unlocked; the
                    ' vertical one is left as it is.
                    horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Horizontal Bar Daylight Opening"), ParadigmPlus.Question)
                    If Not IsNothing(horizontalBarDOQuestion) Then
                        horizontalBarDOQuestion.Locked = False
                    End If
                End If
                ' The count is rebuilt as the number of support bars among the earlier horizontal
                ' bars, and is used as the key of a Number High answer, so three support bars
                ' select the answer named "3".
                PreviousPointsArraySize = 0
                For Each tempgb In previousHorizontalBars
                    If Me.IsSupportBar(SourceGlass, tempgb, JoineryTypeForPattern) Then
                        PreviousPointsArraySize += 1
                    End If
                Next
                horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Number High"), ParadigmPlus.Question)
                If Not IsNothing(horizontalBarDOQuestion) Then
                    ' Number High is locked and set only when an answer for that count exists, is
                    ' visible and the bars are brought through; otherwise it stays as the user
                    ' left it.
                    tempAns = CType(horizontalBarDOQuestion.Answers.Item(PreviousPointsArraySize.ToString), ParadigmPlus.Answer)
                    If Not IsNothing(tempAns) Then
                        If tempAns.Visible Then
                            If bringHorizontalBarsThroughQuestion.CurrentStringValue = "Yes" Then
                                horizontalBarDOQuestion.Locked = True
                                horizontalBarDOQuestion.SetCurrentAnswerAndAnsweredBy(tempAns, AnsweredBy.Internal)
                            End If
                        End If
                    End If
                End If
            End If

            'CREATE VERTICAL QUESTIONS
            bringHorizontalBarsThroughQuestion = CType(SourceGlass.Questions.Item("Bring Vertical Bars Through"), ParadigmPlus.Question)
            ' The horizontal-question variable is reused for the vertical question from here on,
            ' so every reference below concerns "Bring Vertical Bars Through".
            If Not bringHorizontalBarsThroughQuestion Is Nothing Then
                ' The vertical question is always unlocked first, so no lock from an earlier call
                ' carries over.
                bringHorizontalBarsThroughQuestion.Locked = False
                Dim previousVerticalBars As GrilleBarList = Me.GetPreviousVerticalGrilleBars(SourceGlass)
                GreaterThan1 = Me.ValidatePreviousGrilleBars(SourceGlass, previousVerticalBars)
                PreviousPointsArraySize = previousVerticalBars.Count
                Select Case SourceGlass.GlassShape
                    ' On a trapezoid whose Horizontal Bars answer mentions "Top", fewer than two
                    ' earlier vertical bars make the bars invalid whatever
                    ' ValidatePreviousGrilleBars returned.
                    Case Is = WindowTypes.Trapezoid
                        'If the bars through question is present on a 4 sided 
                        'Then Either a top or bottom segment must be present 
                        If Not IsNothing(SourceGlass.Questions.Item("Horizontal Bars")) Then
                            If InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                                If previousVerticalBars.Count < 2 Then
                                    GreaterThan1 = False
                                End If
                            End If
                        End If
                    ' Round, rounded-rectangle and diamond glass skip the edge check, keeping the
                    ' full count of earlier vertical bars.
                    Case Is = WindowTypes.Round, WindowTypes.RoundedRectangle, WindowTypes.Diamond
                    Case Else
                        ' The top and bottom flags may already be set by the first scan and are
                        ' not reset, so this second scan can only add to them.
                        compSegArray = DrawSurroundRoutines.GetCompSegments(SourceGlass.GlassSegments, SourceGlass.GlassShape, window.Facing)
                        If Not IsNothing(compSegArray) Then
                            For Each tempCompSeg In compSegArray
                                Select Case tempCompSeg.Orientation
                                    Case Is = DrawSurroundRoutines.Orientation.Bottom
                                        BottomSegmentPresent = True
                                    Case Is = DrawSurroundRoutines.Orientation.Top
                                        TopSegmentPresent = True
                                End Select
                            Next
                        End If
                        ' Vertical bars need both a top and a bottom edge; without them the count
                        ' becomes -1 and the question is hidden with "No".
                        If TopSegmentPresent And BottomSegmentPresent Then
                        Else
                            PreviousPointsArraySize = -1
                        End If
                End Select
                ' Unlike the horizontal pass, only a hidden question is defaulted to "Yes" here; a
                ' visible one keeps its answer.
                If GlassWidthDiffers = False Then
                    If PreviousPointsArraySize > 0 Then
                        If bringHorizontalBarsThroughQuestion.Visible = False Then
                            bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(CType(bringHorizontalBarsThroughQuestion.Answers.Item("Yes"), ParadigmPlus.Answer), AnsweredBy.Internal)
                        End If
                        bringHorizontalBarsThroughQuestion.Visible = True
                    Else
                        bringHorizontalBarsThroughQuestion.Visible = False
                        bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("No"), AnsweredBy.Internal)
                    End If
                Else
                    ' An offset glass copies the vertical answer of glass(0) by backend name and
                    ' hides the question, as in the horizontal pass.
                    bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item(glass.Item(0).Questions.Item("Bring Vertical Bars Through").CurrentAnswer.BackendName), AnsweredBy.Internal)
                    bringHorizontalBarsThroughQuestion.Visible = False
                End If
                ' GreaterThan1 decides whether "Yes" is offered; when valid bars return while
                ' "Yes" was hidden and "No" is current, "Yes" is selected again before being
                ' shown.
                If GreaterThan1 = True Then
                    If Not bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible And _
                       bringHorizontalBarsThroughQuestion.CurrentStringValue = "No" Then
                        bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("Yes"), AnsweredBy.Internal)
                    End If
                    bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible = True
                Else
                    bringHorizontalBarsThroughQuestion.Answers.Item("Yes").Visible = False
                End If
                ' Same layout locking as the horizontal pass, with the axes swapped: the vertical
                ' daylight opening, then the horizontal one when corner bars are present.
                If bringHorizontalBarsThroughQuestion.CurrentStringValue = "Yes" Then
                    horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Vertical Bar Daylight Opening"), ParadigmPlus.Question)
                    If Not IsNothing(horizontalBarDOQuestion) Then
                        If window.glass.Count = 1 Then
                            horizontalBarDOQuestion.Locked = True
                        End If
                    End If
                    If CornerBarPresent Then
                        horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Horizontal Bar Daylight Opening"), ParadigmPlus.Question)
                        If Not IsNothing(horizontalBarDOQuestion) Then
                            If window.glass.Count = 1 Then
                                horizontalBarDOQuestion.Locked = True
                            End If
                        End If
                    End If
                    ' HalfGlassWidth puts the split at DOStartX + DOWidth/2; with DOStartX 0 and
                    ' DOWidth 36 bars are compared to 18, within 0.0078125 for centered.
                    Dim HalfGlassWidth As Single = CSng(SourceGlass.DOWidth / 2)
                    Dim centerV As Integer = 0
                    Dim positiveV As Integer = 0
                    Dim negativeV As Integer = 0
                    For Each tempgb In previousVerticalBars
                        Select Case JoineryTypeForPattern.CenterValid
                            Case Is = CenterValidTypes.Always
                                If Abs((tempgb.DrawStartX - window.StartX) - (HalfGlassWidth + SourceGlass.DOStartX - window.StartX)) < 0.0078125 Then
                                    centerV += 1
                                    Continue For
                                End If
                        End Select
                        If (tempgb.DrawStartX - window.StartX) <= (HalfGlassWidth + SourceGlass.DOStartX - window.StartX) Then
                            positiveV += 1
                        ElseIf (tempgb.DrawStartX - window.StartX) > (HalfGlassWidth + SourceGlass.DOStartX - window.StartX) Then
                            negativeV += 1
                        End If

                    Next
                    Select Case JoineryTypeForPattern.PatternType
                        Case Is = PatternTypes.Ladder
                            horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Grille Bar Spacing"), ParadigmPlus.Question)
                            If Not IsNothing(horizontalBarDOQuestion) Then
                                ' Spacing is not unlocked here first, so a lock set in the
                                ' horizontal pass remains even when the vertical bars are evenly
                                ' split.
                                If positiveV > 1 Or negativeV > 1 Then horizontalBarDOQuestion.Locked = True
                            End If
                        Case Is = PatternTypes.Prairie
                            Dim prairieQuestion As ParadigmPlus.Question = CType(SourceGlass.Questions.Item("Vertical Bars"), ParadigmPlus.Question)
                            If Not IsNothing(prairieQuestion) Then
                                tempAns = Nothing
                                If centerV > 0 And positiveV = 0 And negativeV = 0 Then
                                    tempAns = CType(prairieQuestion.Answers.Item("Centered"), ParadigmPlus.Answer)
                                End If
                                If Not IsNothing(tempAns) Then prairieQuestion.SetCurrentAnswerAndAnsweredBy(tempAns, AnsweredBy.Internal)
                            End If
                    End Select
                Else
                    horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Vertical Bar Daylight Opening"), ParadigmPlus.Question)
                    If Not IsNothing(horizontalBarDOQuestion) Then
                        horizontalBarDOQuestion.Locked = False
                    End If
                End If
                ' This second shape check turns the count into the Number Wide answer key; a
                ' trapezoid with "Top" drops two bars, so four earlier bars select "2".
                Select Case SourceGlass.GlassShape
                    Case Is = WindowTypes.Trapezoid
                        'If the bars through question is present on a 4 sided 
                        'Then Either a top or bottom segment must be present 
                        If Not IsNothing(SourceGlass.Questions.Item("Horizontal Bars")) Then
                            If InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                                PreviousPointsArraySize = PreviousPointsArraySize - 2
                            ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                                ' A trapezoid with "Bottom" keeps its count only when the joinery
                                ' allows stub, full or optional supports; any other support
                                ' setting gives -1, so Number Wide is left alone.
                                If JoineryTypeForPattern.SupportBarsValid = SupportBarsValid.StubSupports _
                                    Or JoineryTypeForPattern.SupportBarsValid = SupportBarsValid.FullSupports _
                                    Or JoineryTypeForPattern.SupportBarsValid = SupportBarsValid.OptionalSupports Then
                                Else
                                    PreviousPointsArraySize = -1
                                End If
                            End If
                        End If
                    ' Triangles and equal-leg glass use the number of support bars among the
                    ' earlier vertical bars as the count.
                    Case Is = WindowTypes.Triangle, WindowTypes.EqualLeg
                        PreviousPointsArraySize = 0
                        For Each tempgb In previousVerticalBars
                            If Me.IsSupportBar(SourceGlass, tempgb, JoineryTypeForPattern) Then
                                PreviousPointsArraySize += 1
                            End If
                        Next
                    ' Every other shape, including rectangles, gives -1, so Number Wide is never
                    ' filled from earlier bars for them.
                    Case Else
                        PreviousPointsArraySize = -1
                End Select
                horizontalBarDOQuestion = CType(SourceGlass.Questions.Item("Number Wide"), ParadigmPlus.Question)
                If Not IsNothing(horizontalBarDOQuestion) Then
                    ' Number Wide is skipped only when the pattern is a Frank pattern with a
                    ' Custom type; every other pattern may have it set.
                    If True = _
                        JoineryTypeForPattern.PatternType <> PatternTypes.Frank OrElse _
                        JoineryTypeForPattern.FrankSettings.FrankType <> FLWType.Custom _
                        Then
                        ' A negative count means no answer is chosen; otherwise the answer named
                        ' by the count is used only when it exists, is visible and bars are
                        ' brought through.
                        If PreviousPointsArraySize >= 0 Then
                            tempAns = CType(horizontalBarDOQuestion.Answers.Item(PreviousPointsArraySize.ToString), ParadigmPlus.Answer)
                            If Not IsNothing(tempAns) Then
                                If tempAns.Visible Then
                                    If bringHorizontalBarsThroughQuestion.CurrentStringValue = "Yes" Then
                                        horizontalBarDOQuestion.Locked = True
                                        horizontalBarDOQuestion.SetCurrentAnswerAndAnsweredBy(tempAns, AnsweredBy.Internal)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' The "Custom Aligned" answer is offered only when the custom points from
                ' GetPreviousPoints pass the same validation as the bars.
                Dim customBarPoints As GrilleBarList = Me.GetPreviousPoints(SourceGlass)
                GreaterThan1 = Me.ValidatePreviousGrilleBars(SourceGlass, customBarPoints)
                If GreaterThan1 Then
                    bringHorizontalBarsThroughQuestion.Answers.Item("Custom Aligned").Visible = True
                Else
                    bringHorizontalBarsThroughQuestion.Answers.Item("Custom Aligned").Visible = False
                End If
                ' If the chosen answer has just been hidden, the first visible answer in
                ' collection order replaces it, so a shown question never keeps a hidden answer.
                If bringHorizontalBarsThroughQuestion.Visible Then
                    Dim Ans As ParadigmPlus.Answer
                    For Each Ans In bringHorizontalBarsThroughQuestion.Answers
                        If Ans.StringValue = bringHorizontalBarsThroughQuestion.CurrentStringValue Then
                            If Ans.Visible = False Then
                                HiddenAnswerSelected = True
                            End If
                        End If
                    Next
                    If HiddenAnswerSelected Then
                        For Each Ans In bringHorizontalBarsThroughQuestion.Answers
                            If Ans.Visible Then
                                bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(Ans, AnsweredBy.Internal)
                                Exit For
                            End If
                        Next
                    End If
                End If
                If bringHorizontalBarsThroughQuestion.CurrentStringValue = "Yes" Or bringHorizontalBarsThroughQuestion.CurrentStringValue = "Custom Aligned" Then
                    If bringHorizontalBarsThroughQuestion.CurrentStringValue = "Custom Aligned" Then
                        previousVerticalBars = customBarPoints
                    End If
                End If
            End If
        Else
            ' With no grille division, both through questions are hidden and set to "No", so no
            ' bars are brought through from earlier glass.
            bringHorizontalBarsThroughQuestion = CType(SourceGlass.Questions.Item("Bring Horizontal Bars Through"), ParadigmPlus.Question)
            If Not bringHorizontalBarsThroughQuestion Is Nothing Then
                bringHorizontalBarsThroughQuestion.Visible = False
                bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("No"), AnsweredBy.Internal)
            End If
            ' The vertical question is handled only when the horizontal question exists, and is
            ' then used without its own Nothing check.
            If Not bringHorizontalBarsThroughQuestion Is Nothing Then
                bringHorizontalBarsThroughQuestion = CType(SourceGlass.Questions.Item("Bring Vertical Bars Through"), ParadigmPlus.Question)
                bringHorizontalBarsThroughQuestion.Visible = False
                bringHorizontalBarsThroughQuestion.SetCurrentAnswerAndAnsweredBy(bringHorizontalBarsThroughQuestion.Answers.Item("No"), AnsweredBy.Internal)
            End If
        End If

    End Sub

#End Region


End Class
