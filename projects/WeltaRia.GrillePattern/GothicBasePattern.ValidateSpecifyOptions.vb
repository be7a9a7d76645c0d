' Keeps a glass's grille custom-specify answers consistent after a question changes, so that the
' vertical and horizontal spans still add up to the daylight opening. ValidateSpecifyOptions first
' reads the joinery settings, the opening sizes and the span counts. When the measuring direction
' flips, it reverses the horizontal changed flags. It then works out which spans are fixed, from
' the "Vertical Changed n" and "Horizontal Changed n" questions plus the question just edited. For
' each Custom Specify Type, it either spreads the leftover length evenly over the free spans or
' lays out evenly spaced defaults when nothing is fixed. When every span ends up fixed, it clears
' the flags and re-runs itself under the shared RecallValidateSpecifyOptions flag. Joinery fields
' overridden for a true-DLO layout are put back on every exit path.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports WeltaRia
Imports WeltaRia.Constants

Partial Public MustInherit Class GothicBasePattern

    Inherits PatternLibrary

    ''' <summary>
    ''' Validate the specify options for the patterns.
    ''' </summary>
    Overrides Sub ValidateSpecifyOptions(ByVal SourceGlass As WeltaRia.Glass, ByVal ChangedQuestion As WeltaRia.Question, _
                                         ByVal OrigQuestion As WeltaRia.Question)
        ' Reused for the vertical pass and then the horizontal pass; when True, every existing
        ' changed flag on that axis is reset to "False" before the flags are read.
        Dim WideningBarsOnly As Boolean                   'Used to identify which wideninig bar questions need to be validated
        ' Filled by GetDOHeight and used as the total height that the horizontal spans and the
        ' bars between them must fill, the counterpart of jSpecify for the width.
        Dim Offset As Single
        ' Filled by GetDOWidth and used as the total width that the vertical spans and the bars
        ' between them must fill, in both the remainder and the even-spacing formulas below.
        Dim jSpecify As Single
        Dim jDOHeight As Single                           'Daylight Opening Height
        Dim jDOWidth As Single                           'Daylight Opening Width
        ' Stays 0 for TwoIG and for any other division type, so those layouts reserve no bar
        ' between spans in the formulas; TwoIG steps add grilleApp.BarThickness explicitly where
        ' they need it.
        Dim BarThickness As Single
        ' Span counts from GetCSNumDLO; the span arrays below use indices 1 to these counts and
        ' leave index 0 unused.
        Dim NumVert As Integer
        Dim NumHoriz As Integer
        Dim WindowShape As WindowTypes
        Dim FacingType As FacingTypes 'These variables are going to indicate w/which side the user is controlling
        Dim i As Integer
        ' Holds each horizontal flag as text because a span can be "True", "Soft True" or "False";
        ' InStr(..., "True") treats both true forms as fixed, while only exact "Soft True" entries
        ' can be released later.
        Dim HorizSpecifics() As String
        Dim dPos, hPos As Single
        ' One Boolean per vertical span, True when the user has fixed that span's size.
        Dim VertSpecified() As Boolean
        Dim DivisionLimit As Integer
        ' Copies of the joinery fields taken before any true-DLO override, so that each of the
        ' three exit paths can put them back.
        Dim OrigJoineryDivisionStartPoint As BasePatternLibrary.DivisionStartPointEnum
        Dim OrigJoineryLSHeadOffset As Single
        Dim OrigJoineryLSLeftOffset As Single
        Dim OrigJoineryLSSillOffset As Single
        Dim OrigJoineryLSRightOffset As Single
        Dim JoinerInfo As JoineryInfoGothic
        Dim IsNonContinuousDLO As Boolean = False

        HorizSpecifics = Nothing

        ' WindowShape is used later only by the hub layout, to pick the circular case; FacingType
        ' is filled but not read here.
        Call GetGlassShape(SourceGlass, WindowShape, FacingType) 'Determine window shape

        ' These joinery settings supply the division type, start point, wide/high reference and
        ' offsets that every calculation below depends on.
        JoinerInfo = GetJoineryTypeForPatternGothic(SourceGlass) 'get OMG settings here
        OrigJoineryDivisionStartPoint = JoinerInfo.DivisionStartPoint
        OrigJoineryLSHeadOffset = JoinerInfo.LightSpeed_HeadOffset
        OrigJoineryLSLeftOffset = JoinerInfo.LightSpeed_LeftOffset
        OrigJoineryLSSillOffset = JoinerInfo.LightSpeed_SillOffset
        OrigJoineryLSRightOffset = JoinerInfo.LightSpeed_RightOffset
        'Check if this is a non-Continuous DLO
        If Me.ShouldCustomSpecifyDLOTypesUseTrueDLO(SourceGlass, CType(JoinerInfo, BasePatternLibrary.JoineryInfo)) Then
            'The window is a radius window SL..SH
            IsNonContinuousDLO = True
            'set JoinerInfo so it doesn't offset for DLO
            JoinerInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.SightLine
            'set JoinerInfo so it doesn't offset for LS
            JoinerInfo.LightSpeed_HeadOffset = 0.0
            JoinerInfo.LightSpeed_LeftOffset = 0.0
            JoinerInfo.LightSpeed_SillOffset = 0.0
            JoinerInfo.LightSpeed_RightOffset = 0.0
        End If ' IsNonContinuousDLO()

        ' The division type decides how bar width enters the math: OneIG subtracts BarThickness
        ' between spans, while TwoIG keeps it at 0 and adds bar shares per span instead.
        If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.TwoIG Then
            BarThickness = 0.0
        ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
            BarThickness = grilleApp.BarThickness
        End If

        ' Both calls receive the possibly overridden JoinerInfo, so a true-DLO glass is measured
        ' from the sight line with no LightSpeed offsets; jDOWidth and jDOHeight then act as the
        ' opening's reference in the StartX/StartY conversions below.
        Call GetDOWidth(SourceGlass, window, jDOWidth, jSpecify, JoinerInfo)   'Specify or calculated offset
        Call GetDOHeight(SourceGlass, window, jDOHeight, Offset, JoinerInfo)
        'Size the specify arrays if they should be wrong
        If VertSpecified Is Nothing Or HorizSpecifics Is Nothing Then
            ReDim VertSpecified(0)
            ReDim HorizSpecifics(0)
        End If

        Call GetCSNumDLO(SourceGlass, NumVert, NumHoriz, JoinerInfo)
        Dim LowerRectPatValue As Question
        Dim LowerRectPatIsPhantom As Boolean = False
        ' The flag is True only when the lower rectangle question exists, is visible and its text
        ' contains "Phantom"; it later reserves one bar fewer and leaves the last horizontal
        ' span's value unchanged.
        LowerRectPatValue = SourceGlass.Questions.Item("Lower Rectangle Pattern")
        If Not IsNothing(LowerRectPatValue) Then
            If LowerRectPatValue.Visible Then
                If InStr(LowerRectPatValue.CurrentStringValue, "Phantom") > 0 Then
                    LowerRectPatIsPhantom = True
                End If
            End If
        End If

        ' Flags are reversed only when a real change is reported, so a call with Nothing
        ' questions, such as the nested re-run below, never reverses them.
        If Not IsNothing(ChangedQuestion) And Not IsNothing(OrigQuestion) Then

            If ChangedQuestion.BackendName = "Custom Specify Type" Or ChangedQuestion.BackendName = "Custom Specify Direction" Then
                Dim TypesChanged As Boolean 'changed to True if the types indicated from and to are reverse of each other.

                TypesChanged = False
                ' TypesChanged is set for a switch between the two daylight types in either
                ' direction, or for a direction change that swaps Top to Bottom with Bottom to
                ' Top; a switch between any other types leaves the flags alone.
                If ChangedQuestion.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" And OrigQuestion.CurrentStringValue = "Daylight Opening" Then 'the custom specify direction is being shown adnOWindow Type Question
                    TypesChanged = True
                ElseIf ChangedQuestion.CurrentStringValue = "Daylight Opening" And OrigQuestion.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" Then
                    TypesChanged = True
                ElseIf ChangedQuestion.BackendName = "Custom Specify Direction" Then

                    If (InStr(ChangedQuestion.CurrentStringValue, "Top to Bottom") > 0 And InStr(OrigQuestion.CurrentStringValue, "Bottom to Top") > 0) _
                    Or (InStr(OrigQuestion.CurrentStringValue, "Top to Bottom") > 0 And InStr(ChangedQuestion.CurrentStringValue, "Bottom to Top") > 0) Then
                        TypesChanged = True
                    End If
                End If
                If TypesChanged Then 'reset the custom specify answers based on the old types and new direction.
                    ' The baseline and unit CL types reverse flags 1 to NumHoriz-1, while the
                    ' other types reverse flags 1 to NumHoriz.
                    If SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Glass (Baseline)" Or SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Unit" Then
                        Dim HorizontalLines() As String
                        ReDim HorizontalLines(NumHoriz - 1)
                        'Store the currentcustom specify values 
                        For i = 1 To UBound(HorizontalLines)
                            If Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then HorizontalLines(i) = SourceGlass.Questions.Item("Horizontal Changed " & i).CurrentStringValue
                        Next i
                        'Now write out the specify values in reverse order.
                        For i = 1 To UBound(HorizontalLines)
                            ' Entry i receives entry UBound-(i-1): with three flags, 1 gets 3, 2
                            ' keeps 2 and 3 gets 1, which reverses the order to match the flipped
                            ' counting direction.
                            If Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then SourceGlass.Questions.Item("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy(HorizontalLines(UBound(HorizontalLines) - (i - 1)), AnsweredBy.DefaultValue)
                        Next i
                    Else
                        Dim HorizontalLines() As String
                        ReDim HorizontalLines(NumHoriz)
                        'Store the currentcustom specify values 
                        For i = 1 To UBound(HorizontalLines)
                            If Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then HorizontalLines(i) = SourceGlass.Questions.Item("Horizontal Changed " & i).CurrentStringValue
                        Next i
                        'Now write out the specify values in reverse order.
                        For i = 1 To UBound(HorizontalLines)
                            If Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then SourceGlass.Questions.Item("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy(HorizontalLines(UBound(HorizontalLines) - (i - 1)), AnsweredBy.DefaultValue)
                        Next i
                    End If
                    'Update the appropriate specify answers to the Q&A.
                    Call SetSpecifyValues(SourceGlass)
                End If
            End If

        End If
        'initialize the custom specify questions to false
        WideningBarsOnly = False

        ' Without a "Specify" division type, or after the span count across was just changed,
        ' earlier fixed vertical spans no longer apply, so all of their flags are cleared.
        If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
            WideningBarsOnly = True
        ElseIf Not ChangedQuestion Is Nothing Then
            If ChangedQuestion.BackendName = "Number Wide" Then
                WideningBarsOnly = True
            End If
        End If

        ' ReDim without Preserve starts every span as not fixed; the flags are then read from the
        ' questions.
        ReDim VertSpecified(NumVert)

        If WideningBarsOnly Then
            i = 1
            ' Walks "Vertical Changed 1", "2", and so on until a name is missing, so it clears
            ' every such question present, even past NumVert.
            Do While Not SourceGlass.Questions.Item("Vertical Changed " & i) Is Nothing
                SourceGlass.Questions.Item("Vertical Changed " & i).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.DefaultValue)
                i += 1
            Loop
        End If

        ' A span whose changed question is missing stays False.
        For i = 1 To UBound(VertSpecified)
            If Not SourceGlass.Questions.Item("Vertical Changed " & i) Is Nothing Then
                If SourceGlass.Questions.Item("Vertical Changed " & i).CurrentStringValue = "True" Then
                    VertSpecified(i) = True
                Else
                    VertSpecified(i) = False
                End If
            End If
        Next i

        WideningBarsOnly = False

        ' Same rule for the horizontal axis, keyed on a change to the span count up.
        If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
            WideningBarsOnly = True
        ElseIf Not ChangedQuestion Is Nothing Then
            If ChangedQuestion.BackendName = "Number High" Then
                WideningBarsOnly = True
            End If
        End If

        ReDim HorizSpecifics(NumHoriz)

        If WideningBarsOnly Then
            i = 1
            Do While Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing
                SourceGlass.Questions.Item("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.DefaultValue)
                i += 1
            Loop

            ' SetSpringlineHorizontalChanged runs after the clear and before the flags are read in
            ' the next loop, so whatever it writes is seen there.
            Call SetSpringlineHorizontalChanged(SourceGlass)
        End If ' WideningBarsOnly

        For i = 1 To UBound(HorizSpecifics)
            ' A missing question leaves Nothing in the array, which InStr reports as no match, so
            ' that span is not counted as fixed.
            If Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then HorizSpecifics(i) = SourceGlass.Questions.Item("Horizontal Changed " & i).CurrentStringValue
        Next i

        'Mark the specific divisions
        If Not ChangedQuestion Is Nothing Then

            ' The edited span is marked fixed even if its flag was just cleared, so the value the
            ' user typed is kept and the other spans absorb the difference; the match is by exact
            ' name, so an edit to a "Vertical Changed" question marks nothing.
            If InStr(ChangedQuestion.BackendName, "Vertical") > 0 Then
                i = 1
                Do While Not SourceGlass.Questions.Item("Vertical Specify " & i) Is Nothing
                    If "Vertical Specify " & i = ChangedQuestion.BackendName Then 'Set the appropriate vertical specify as the specific value
                        VertSpecified(i) = True
                        Exit Do
                    End If
                    i += 1
                Loop
            End If

            If InStr(ChangedQuestion.BackendName, "Horizontal") > 0 Then
                i = 1
                Do While Not SourceGlass.Questions.Item("Horizontal Specify " & i) Is Nothing
                    If "Horizontal Specify " & i = ChangedQuestion.BackendName Then
                        ' The edited horizontal span becomes a hard "True", which, unlike "Soft
                        ' True", is never released when all spans turn out to be fixed.
                        HorizSpecifics(i) = "True"
                        Exit Do
                    End If
                    i += 1
                Loop
            End If
        End If
        Dim SpecifyType, SpecifyDirection As String
        SpecifyType = SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue
        If SourceGlass.Questions.Item("Custom Specify Direction") IsNot Nothing Then
            'if the question is being shown, the direction is from the question.
            SpecifyDirection = SourceGlass.Questions.Item("Custom Specify Direction").CurrentStringValue
        Else ' the question is not being shown so get the default.
            SpecifyDirection = "Left to Right, Bottom to Top"
            ' Only the daylight type that names top-to-bottom changes the default; every other
            ' type counts horizontal spans bottom to top.
            If SpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then SpecifyDirection = "Left to Right, Top to Bottom"
        End If

        ' Vertical pass: the continuous and daylight types redistribute around fixed spans, while
        ' the baseline, unit and hub types lay out defaults only when no vertical span is fixed.
        Select Case SpecifyType

            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", _
            "CL Coordinates from OS Unit (Continuous)"

                Dim VertSpanCounter As Integer
                Dim VertAnswers() As Single

                ' DivisionLimit is the number of vertical spans that must fill jSpecify.
                DivisionLimit = NumVert

                ReDim VertAnswers(DivisionLimit)

                ' Answers are read in daylight terms: middle spans as stored, and the first and
                ' last shifted from the glass or unit edge to the opening edge. For example, a
                ' glass first answer of 10 with StartX 2 and jDOWidth 3 becomes 10 + 2 - 3 = 9.
                ' With a single span, only the first-edge shift applies.
                For i = 1 To UBound(VertAnswers)
                    If i = 1 Then
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue
                        ElseIf InStr(SpecifyType, "Glass") > 0 Then
                            VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue + SourceGlass.StartX - jDOWidth
                        Else 'CL COORDINATES, change the measurements to daylight offsets
                            VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue + window.StartX - jDOWidth
                        End If
                    ElseIf i = UBound(VertAnswers) Then
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue
                        ElseIf InStr(SpecifyType, "Glass") > 0 Then
                            ' The last span is shifted by the gap between the opening's far edge
                            ' (jDOWidth + jSpecify) and the glass's far edge (StartX + Width).
                            VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue + (jDOWidth + jSpecify) - SourceGlass.StartX - SourceGlass.Width
                        Else
                            VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue + (jDOWidth + jSpecify) - window.StartX - window.Width
                        End If
                    Else
                        VertAnswers(i) = SourceGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue
                    End If
                Next i

                ' hPos accumulates the width already taken by fixed spans, including any bar share
                ' added below; VertSpanCounter counts those spans.
                hPos = 0
                VertSpanCounter = 0

                For i = 1 To UBound(VertSpecified)
                    If VertSpecified(i) Then
                        ' With TwoIG, BarThickness is 0, so a fixed daylight span adds
                        ' grilleApp.BarThickness directly to hPos: half a bar for an end span and
                        ' a full bar for an inner one.
                        If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.TwoIG And InStr(SpecifyType, "Daylight") > 0 Then
                            If i = 1 Or i = UBound(VertSpecified) Then
                                hPos = hPos + grilleApp.BarThickness / 2
                            Else
                                hPos = hPos + grilleApp.BarThickness
                            End If
                        ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG And InStr(SpecifyType, "CL Coord") > 0 Then
                            If i = 1 Or i = UBound(VertSpecified) Then 'From the DO to the SL only
                                VertAnswers(i) -= grilleApp.BarThickness / 2
                            Else 'From the SL to SL
                                VertAnswers(i) -= grilleApp.BarThickness
                            End If
                        End If
                        hPos = hPos + VertAnswers(i)
                        VertSpanCounter = VertSpanCounter + 1
                    End If
                Next i
                'If all the specifics values are filled in then reset the sizing
                If VertSpanCounter > 1 And VertSpanCounter = DivisionLimit Then

                    ' The loop starts at 0, so it sets "Vertical Changed 1" through "Vertical
                    ' Changed DivisionLimit + 1" to "False".
                    ReDim VertSpecified(DivisionLimit)
                    For i = 0 To UBound(VertSpecified)
                        SourceGlass.Questions("Vertical Changed " & i + 1).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.DefaultValue)
                    Next
                    ' Puts back the fields overridden for a non-continuous DLO before leaving.
                    If IsNonContinuousDLO Then
                        JoinerInfo.DivisionStartPoint = OrigJoineryDivisionStartPoint
                        JoinerInfo.LightSpeed_HeadOffset = OrigJoineryLSHeadOffset
                        JoinerInfo.LightSpeed_LeftOffset = OrigJoineryLSLeftOffset
                        JoinerInfo.LightSpeed_SillOffset = OrigJoineryLSSillOffset
                        JoinerInfo.LightSpeed_RightOffset = OrigJoineryLSRightOffset
                    End If
                    ' The first all-fixed hit sets the flag and re-runs with the same questions;
                    ' an all-fixed hit inside that run re-runs once more with Nothing questions,
                    ' which skip this recursion. The flag is cleared before returning.
                    If RecallValidateSpecifyOptions Then 'We've been here before and no longer need to resize as all the specifics values are full
                        If Not ChangedQuestion Is Nothing And Not OrigQuestion Is Nothing Then
                            Call ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)
                        End If
                    Else
                        RecallValidateSpecifyOptions = True
                        Call ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                    End If
                    RecallValidateSpecifyOptions = False
                    Exit Sub
                ElseIf VertSpanCounter > 0 Then
                    ' Leftover width is jSpecify minus the bars between all spans minus the fixed
                    ' spans. For example, with jSpecify 30, a OneIG bar of 1, three spans and one
                    ' fixed inner span of 8, the leftover is 30 - 2 - 8 = 20, and each of the two
                    ' free spans gets 10.
                    hPos = jSpecify - BarThickness * (DivisionLimit - 1) - hPos
                    VertSpanCounter = DivisionLimit - VertSpanCounter 'This is how many unspecified vert spans remain
                    If VertSpanCounter > 0 Then
                        dPos = hPos / VertSpanCounter 'Modify this to reflect remaining positions
                        ' Every answer, fixed ones included, is converted back into the question's
                        ' own frame, because the read step and the bar reductions above changed
                        ' them too.
                        For i = 1 To UBound(VertSpecified)
                            If Not VertSpecified(i) And UBound(VertAnswers) >= i Then
                                VertAnswers(i) = dPos
                            End If
                            If InStr(SpecifyType, "Daylight") > 0 Then
                                ' For TwoIG daylight, free spans give up the same bar share that
                                ' fixed spans added to hPos; a free inner span of 10 with a bar of
                                ' 1 is written as 9.
                                If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.TwoIG And Not VertSpecified(i) Then
                                    If i = 1 Or (i = UBound(VertSpecified)) Then 'Add the sl of the miter
                                        VertAnswers(i) -= grilleApp.BarThickness / 2
                                    Else
                                        VertAnswers(i) -= grilleApp.BarThickness
                                    End If
                                End If
                            ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                ' Glass edge spans get the inverse of the read shift, plus half a
                                ' bar for OneIG; OneIG inner spans get a full bar back, restoring
                                ' the amount removed when they were read.
                                If i = 1 Then
                                    VertAnswers(i) = VertAnswers(i) - SourceGlass.StartX + jDOWidth
                                    If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                        VertAnswers(i) += grilleApp.BarThickness / 2
                                    End If
                                ElseIf (i = UBound(VertSpecified)) Then
                                    VertAnswers(i) = VertAnswers(i) - (jDOWidth + jSpecify) + SourceGlass.StartX + SourceGlass.Width
                                    If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                        VertAnswers(i) += grilleApp.BarThickness / 2
                                    End If
                                ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                    VertAnswers(i) += grilleApp.BarThickness
                                End If
                            Else
                                ' Unit types apply the same inverse shifts against window.StartX
                                ' and window.Width.
                                If i = 1 Then
                                    VertAnswers(i) = VertAnswers(i) - window.StartX + jDOWidth
                                    If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                        VertAnswers(i) += grilleApp.BarThickness / 2
                                    End If
                                ElseIf (i = UBound(VertSpecified)) Then
                                    VertAnswers(i) = VertAnswers(i) - (jDOWidth + jSpecify) + window.StartX + window.Width
                                    If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                        VertAnswers(i) += grilleApp.BarThickness / 2
                                    End If
                                ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                    VertAnswers(i) += grilleApp.BarThickness
                                End If
                            End If
                        Next i
                        ' Writes every vertical answer, fixed or not, recording each as answered
                        ' by default value.
                        For i = 1 To UBound(VertAnswers)
                            SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(VertAnswers(i), AnsweredBy.DefaultValue)
                        Next i
                    End If
                End If

            ' Applies only when no vertical span is fixed. CenterLinetoCenterLine divides
            ' jSpecify, minus Number Wide - 1 bars, by Number Wide; otherwise it divides jSpecify,
            ' minus Number Wide bars, by Number Wide + 1. With jSpecify 30, a bar of 1 and Number
            ' Wide 2, that gives 29 / 2 = 14.5 or 28 / 3 ≈ 9.33.
            Case "CL Coordinates from OS Glass (Baseline)"
                Dim CLSpecified As Boolean
                Dim CLOffset As Single

                CLSpecified = True

                For i = 1 To UBound(VertSpecified)
                    If VertSpecified(i) Then
                        CLSpecified = False
                        Exit For
                    End If
                Next i

                If CLSpecified Then
                    If JoinerInfo.WideHighReference = BasePatternLibrary.WideHighReference.CenterLinetoCenterLine Then
                        CLOffset = (jSpecify - BarThickness * (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue - 1)) / (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue)
                    Else
                        CLOffset = (jSpecify - BarThickness * (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue)) / (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue + 1)
                    End If
                    ' Answers are cumulative: the first is CLOffset moved into the glass frame,
                    ' and each next one adds CLOffset to the answer just written, so the count
                    ' follows NumVert rather than Number Wide.
                    SourceGlass.Questions.Item("Vertical Specify " & 1).SetCurrentFloatValueAndAnsweredBy(CLOffset - SourceGlass.StartX + jDOWidth, AnsweredBy.DefaultValue)
                    For i = 2 To UBound(VertSpecified)
                        If i = UBound(VertSpecified) Then 'Set the position from the sightline of the outer array to the end of the glass
                            SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Vertical Specify " & i - 1).CurrentFloatValue + CLOffset - (jDOWidth + jSpecify) + SourceGlass.StartX + SourceGlass.Width, AnsweredBy.DefaultValue)
                        Else
                            SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Vertical Specify " & i - 1).CurrentFloatValue + CLOffset, AnsweredBy.DefaultValue)
                        End If
                    Next i

                End If

            ' Same spacing rule, but the unit layout is cumulative from the unit start: the first
            ' answer adds half a bar, each next adds CLOffset plus a full bar, and the last gets
            ' no far-edge shift.
            Case "CL Coordinates from OS Unit"
                Dim CLSpecified As Boolean
                Dim CLOffset As Single

                CLSpecified = True

                For i = 1 To UBound(VertSpecified)
                    If VertSpecified(i) Then
                        CLSpecified = False
                        Exit For
                    End If
                Next i

                If CLSpecified Then
                    If JoinerInfo.WideHighReference = BasePatternLibrary.WideHighReference.CenterLinetoCenterLine Then
                        CLOffset = (jSpecify - BarThickness * (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue - 1)) / (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue)
                    Else
                        CLOffset = (jSpecify - BarThickness * (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue)) / (SourceGlass.Questions.Item("Number Wide").CurrentFloatValue + 1)
                    End If
                    SourceGlass.Questions.Item("Vertical Specify " & 1).SetCurrentFloatValueAndAnsweredBy(jDOWidth - window.StartX + CLOffset + BarThickness / 2, AnsweredBy.DefaultValue)
                    For i = 2 To UBound(VertSpecified)
                        SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Vertical Specify " & i - 1).CurrentFloatValue + CLOffset + BarThickness, AnsweredBy.DefaultValue)
                    Next i

                End If

            ' HubOffset is the clear width of one of NumVert equal spans after the bars between
            ' them. A circular window with an even count starts at two spans plus a bar; odd
            ' counts and other shapes start at one span plus a bar; each next answer adds two
            ' spans and a bar. For jSpecify 29, a bar of 1 and three spans, HubOffset is 9 and the
            ' answers are 10, 29 and 48.
            Case "Hub(s) Width", "Outside to Outside"
                Dim HubsSpecified As Boolean
                Dim HubOffset As Single

                HubsSpecified = True

                For i = 1 To UBound(VertSpecified)
                    If VertSpecified(i) Then
                        HubsSpecified = False
                        Exit For
                    End If
                Next i

                If HubsSpecified Then
                    HubOffset = (jSpecify - BarThickness * (NumVert - 1)) / NumVert
                    Select Case WindowShape
                        Case WindowTypes.Circular
                            Select Case NumVert Mod 2
                                Case 0
                                    SourceGlass.Questions.Item("Vertical Specify " & 1).SetCurrentFloatValueAndAnsweredBy((HubOffset) * 2 + BarThickness, AnsweredBy.DefaultValue)
                                    For i = 2 To UBound(VertSpecified)
                                        SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Vertical Specify " & i - 1).CurrentFloatValue + (2 * HubOffset) + BarThickness, AnsweredBy.DefaultValue)
                                    Next i
                                Case 1
                                    SourceGlass.Questions.Item("Vertical Specify " & 1).SetCurrentFloatValueAndAnsweredBy((HubOffset) + BarThickness, AnsweredBy.DefaultValue)
                                    For i = 2 To UBound(VertSpecified)
                                        SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Vertical Specify " & i - 1).CurrentFloatValue + (2 * HubOffset) + BarThickness, AnsweredBy.DefaultValue)
                                    Next i
                            End Select
                        Case Else
                            SourceGlass.Questions.Item("Vertical Specify " & 1).SetCurrentFloatValueAndAnsweredBy((HubOffset) + BarThickness, AnsweredBy.DefaultValue)
                            For i = 2 To UBound(VertSpecified)
                                SourceGlass.Questions.Item("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Vertical Specify " & i - 1).CurrentFloatValue + (2 * HubOffset) + BarThickness, AnsweredBy.DefaultValue)
                            Next i
                    End Select
                End If

        End Select

        ' For the horizontal pass, the hub and outside-to-outside types give way to the visible
        ' lower rectangle's own specify type, so the horizontal spans can use a different scheme
        ' from the vertical ones.
        If Not IsNothing(SourceGlass.Questions.Item("Lower Rectangle Specify Type")) Then
            If SourceGlass.Questions.Item("Lower Rectangle Specify Type").Visible And (SpecifyType = "Hub(s) Width" Or SpecifyType = "Outside to Outside") Then
                SpecifyType = SourceGlass.Questions.Item("Lower Rectangle Specify Type").CurrentAnswer.StringValue
            End If
        End If

        'Set the positions for the horizontal spans
        Select Case SpecifyType

            ' Mirrors the vertical pass against Offset and the Y coordinates, adding the counting
            ' direction, "Soft True" flags and the phantom lower rectangle.
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", _
            "CL Coordinates from OS Unit (Continuous)"

                Dim HorizSpanCounter As Integer
                Dim HorizAnswers() As Single
                Dim HorizActualPosition As Integer

                DivisionLimit = NumHoriz

                ReDim HorizAnswers(DivisionLimit)

                ' HorizActualPosition maps iteration order to span index: Bottom to Top reads 1 to
                ' N, otherwise N to 1. The edge shifts follow i, so with three spans counted top
                ' to bottom, span 3 gets the StartY shift and span 1 the far-edge shift.
                For i = 1 To UBound(HorizAnswers)
                    If InStr(SpecifyDirection, "Bottom to Top") > 0 Then
                        HorizActualPosition = i
                    Else
                        HorizActualPosition = UBound(HorizAnswers) + 1 - i
                    End If
                    If i = 1 Then
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue
                        ElseIf InStr(SpecifyType, "Glass") > 0 Then
                            HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue + SourceGlass.StartY - jDOHeight
                        Else 'CL COORDINATES, change the measurements to daylight offsets
                            HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue + window.StartY - jDOHeight
                        End If
                    ElseIf i = UBound(HorizAnswers) Then
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue
                        ElseIf InStr(SpecifyType, "Glass") > 0 Then
                            HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue + (jDOHeight + Offset) - SourceGlass.StartY - SourceGlass.Height
                        Else
                            HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue + (jDOHeight + Offset) - window.StartY - window.Height
                        End If
                    Else
                        HorizAnswers(HorizActualPosition) = SourceGlass.Questions.Item("Horizontal Specify " & HorizActualPosition).CurrentFloatValue
                    End If
                Next i

                ' This sum tests flags and adjusts answers by i directly, not by the mapped
                ' position.
                hPos = 0
                HorizSpanCounter = 0

                For i = 1 To UBound(HorizSpecifics)
                    If InStr(HorizSpecifics(i), "True") > 0 Then
                        If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.TwoIG And InStr(SpecifyType, "Daylight") > 0 Then
                            If i = 1 Or i = UBound(HorizSpecifics) Then
                                hPos = hPos + grilleApp.BarThickness / 2
                            Else
                                hPos = hPos + grilleApp.BarThickness
                            End If
                        ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG And InStr(SpecifyType, "CL Coord") > 0 Then
                            If i = 1 Then 'From the DO to the SL only
                                HorizAnswers(i) -= grilleApp.BarThickness / 2
                            ElseIf i = UBound(HorizSpecifics) Then
                                If Not LowerRectPatIsPhantom Then 'We don't want to change the springline PDO for the phantom pattern
                                    HorizAnswers(i) -= grilleApp.BarThickness / 2
                                End If
                            Else 'From the SL to SL
                                HorizAnswers(i) -= grilleApp.BarThickness
                            End If
                        End If
                        hPos = hPos + HorizAnswers(i)
                        HorizSpanCounter = HorizSpanCounter + 1
                    End If
                Next i

                ' Before every span is treated as fixed, "Soft True" spans are released from the
                ' top index down: each is set to "False", its size and bar share are taken back
                ' out of hPos, and the count drops. The reset below happens only if every flag is
                ' a hard "True".
                If HorizSpanCounter > 1 And HorizSpanCounter = DivisionLimit Then
                    For i = UBound(HorizSpecifics) To 1 Step -1
                        If HorizSpecifics(i) = "Soft True" Then
                            HorizSpecifics(i) = "False"
                            hPos = hPos - HorizAnswers(i)
                            If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.TwoIG And InStr(SpecifyType, "Daylight") > 0 Then
                                If (i = 1) Or (i = UBound(HorizSpecifics)) Then
                                    hPos = hPos - grilleApp.BarThickness / 2
                                Else
                                    hPos = hPos - grilleApp.BarThickness
                                End If
                            ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG And InStr(SpecifyType, "CL Coord") > 0 Then
                                If i = 1 Or i = UBound(HorizSpecifics) Then
                                    HorizAnswers(i) -= grilleApp.BarThickness / 2
                                Else 'From the SL to SL
                                    HorizAnswers(i) -= grilleApp.BarThickness
                                End If
                            End If
                            HorizSpanCounter = HorizSpanCounter - 1
                        End If
                    Next i
                End If

                'If all the specifics values are filled in then reset the sizing
                If HorizSpanCounter > 1 And HorizSpanCounter = DivisionLimit Then

                    ' Same reset as the vertical pass, clearing "Horizontal Changed 1" through
                    ' DivisionLimit + 1; ChangedQuestion is dereferenced just after, so this path
                    ' needs a non-Nothing question.
                    ReDim HorizSpecifics(DivisionLimit)
                    For i = 0 To UBound(HorizSpecifics)
                        SourceGlass.Questions("Horizontal Changed " & i + 1).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.DefaultValue)
                    Next
                    ' Puts back the fields overridden for a non-continuous DLO before leaving.
                    If IsNonContinuousDLO Then
                        JoinerInfo.DivisionStartPoint = OrigJoineryDivisionStartPoint
                        JoinerInfo.LightSpeed_HeadOffset = OrigJoineryLSHeadOffset
                        JoinerInfo.LightSpeed_LeftOffset = OrigJoineryLSLeftOffset
                        JoinerInfo.LightSpeed_SillOffset = OrigJoineryLSSillOffset
                        JoinerInfo.LightSpeed_RightOffset = OrigJoineryLSRightOffset
                    End If
                    If ChangedQuestion.BackendName <> "Horizontal Specify " & UBound(HorizSpecifics) Then
                        Call SetSpringlineHorizontalChanged(SourceGlass)
                    End If
                    ' Same re-entry guard as the vertical pass.
                    If RecallValidateSpecifyOptions Then 'We've been here before and no longer need to resize as all the specifics values are full
                        If Not ChangedQuestion Is Nothing And Not OrigQuestion Is Nothing Then
                            Call ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)
                        End If
                    Else
                        RecallValidateSpecifyOptions = True
                        Call ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                    End If
                    RecallValidateSpecifyOptions = False
                    Exit Sub
                ElseIf HorizSpanCounter > 0 Then
                    ' The phantom case reserves one bar fewer. With Offset 40, a bar of 1, four
                    ' spans and fixed spans summing to 10, the leftover is 40 - 3 - 10 = 27, or 40
                    ' - 2 - 10 = 28 with a phantom pattern.
                    If LowerRectPatIsPhantom Then
                        hPos = Offset - BarThickness * (DivisionLimit - 2) - hPos
                    Else
                        hPos = Offset - BarThickness * (DivisionLimit - 1) - hPos
                    End If
                    HorizSpanCounter = DivisionLimit - HorizSpanCounter 'This is how many unspecified horiz spans remain
                    If HorizSpanCounter > 0 Then

                        dPos = hPos / HorizSpanCounter ' Calculate the size of the remaining spans.
                        For i = 1 To UBound(HorizSpecifics)
                            If InStr(SpecifyDirection, "Bottom to Top") > 0 Then
                                HorizActualPosition = i
                            Else
                                HorizActualPosition = UBound(HorizSpecifics) + 1 - i
                            End If

                            ' Only spans whose flag is exactly "False" take the even share, so
                            ' released "Soft True" spans are refilled along with the free ones.
                            If HorizSpecifics(HorizActualPosition) = "False" And UBound(HorizAnswers) >= HorizActualPosition Then
                                HorizAnswers(HorizActualPosition) = dPos
                            End If

                            If InStr(SpecifyType, "Daylight") > 0 Then
                                If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.TwoIG And HorizSpecifics(HorizActualPosition) = "False" Then
                                    If (i = 1) Or (i = UBound(HorizSpecifics)) Then
                                        HorizAnswers(HorizActualPosition) -= grilleApp.BarThickness / 2
                                    Else
                                        HorizAnswers(HorizActualPosition) -= grilleApp.BarThickness
                                    End If
                                End If
                            ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                If i = 1 Then
                                    HorizAnswers(HorizActualPosition) = HorizAnswers(HorizActualPosition) - SourceGlass.StartY + jDOHeight
                                    If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                        HorizAnswers(HorizActualPosition) += grilleApp.BarThickness / 2
                                    End If
                                ElseIf (i = UBound(HorizSpecifics)) Then
                                    HorizAnswers(HorizActualPosition) = HorizAnswers(HorizActualPosition) - (jDOHeight + Offset) + SourceGlass.StartY + SourceGlass.Height
                                    If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                        HorizAnswers(HorizActualPosition) += grilleApp.BarThickness / 2
                                    End If
                                ElseIf JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                    HorizAnswers(HorizActualPosition) += grilleApp.BarThickness
                                End If
                            Else
                                ' Unit types fold OneIG into the frame shift: edge spans get half
                                ' a bar after the shift and inner spans a full bar, while other
                                ' division types shift only the edges.
                                If JoinerInfo.DivisionType = BasePatternLibrary.DivisionType.OneIG Then
                                    If i = 1 Then
                                        HorizAnswers(HorizActualPosition) = HorizAnswers(HorizActualPosition) - window.StartY + jDOHeight + grilleApp.BarThickness / 2
                                    ElseIf (i = UBound(HorizSpecifics)) Then
                                        HorizAnswers(HorizActualPosition) = HorizAnswers(HorizActualPosition) - (jDOHeight + Offset) + window.StartY + window.Height + grilleApp.BarThickness / 2
                                    Else
                                        HorizAnswers(HorizActualPosition) += grilleApp.BarThickness
                                    End If
                                Else
                                    If i = 1 Then
                                        HorizAnswers(HorizActualPosition) = HorizAnswers(HorizActualPosition) - window.StartY + jDOHeight
                                    ElseIf (i = UBound(HorizSpecifics)) Then
                                        HorizAnswers(HorizActualPosition) = HorizAnswers(HorizActualPosition) - (jDOHeight + Offset) + window.StartY + window.Height
                                    End If
                                End If 'I for horiz specify
                            End If
                            ' With a phantom lower rectangle, non-daylight types take half a bar
                            ' off the last two spans in iteration order.
                            If LowerRectPatIsPhantom And InStr(SpecifyType, "Daylight") = 0 Then
                                If (i = UBound(HorizSpecifics)) Or i = UBound(HorizSpecifics) - 1 Then
                                    HorizAnswers(HorizActualPosition) -= BarThickness / 2
                                End If
                            End If
                        Next i
                        ' Writes every horizontal answer by span index, recorded as default-value
                        ' answers.
                        For i = 1 To UBound(HorizAnswers)
                            SourceGlass.Questions.Item("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy(HorizAnswers(i), AnsweredBy.DefaultValue)
                        Next i
                    End If
                End If

            ' Same even spacing as the vertical baseline case, using Offset, Number High and the Y
            ' frame; it runs only when no horizontal flag contains "True".
            Case "CL Coordinates from OS Glass (Baseline)"
                Dim CLSpecified As Boolean
                Dim CLOffset As Single

                CLSpecified = True

                For i = 1 To UBound(HorizSpecifics)
                    If InStr(HorizSpecifics(i), "True") > 0 Then
                        CLSpecified = False
                        Exit For
                    End If
                Next i

                If CLSpecified Then
                    If JoinerInfo.WideHighReference = BasePatternLibrary.WideHighReference.CenterLinetoCenterLine Then
                        CLOffset = (Offset - BarThickness * (SourceGlass.Questions.Item("Number High").CurrentFloatValue - 1)) / (SourceGlass.Questions.Item("Number High").CurrentFloatValue)
                    Else
                        CLOffset = (Offset - BarThickness * (SourceGlass.Questions.Item("Number High").CurrentFloatValue)) / (SourceGlass.Questions.Item("Number High").CurrentFloatValue + 1)
                    End If
                    SourceGlass.Questions.Item("Horizontal Specify " & 1).SetCurrentFloatValueAndAnsweredBy(CLOffset - SourceGlass.StartY + jDOHeight, AnsweredBy.DefaultValue)
                    For i = 2 To UBound(HorizSpecifics)
                        If i = UBound(HorizSpecifics) Then 'Set the position from the sightline of the outer array to the end of the glass
                            SourceGlass.Questions.Item("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Horizontal Specify " & i - 1).CurrentFloatValue + CLOffset - (jDOHeight + Offset) + SourceGlass.StartY + SourceGlass.Height, AnsweredBy.DefaultValue)
                        Else
                            SourceGlass.Questions.Item("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Horizontal Specify " & i - 1).CurrentFloatValue + CLOffset, AnsweredBy.DefaultValue)
                        End If
                    Next i

                End If

            ' Same cumulative unit layout as the vertical pass, on the Y axis from window.StartY.
            Case "CL Coordinates from OS Unit"
                Dim CLSpecified As Boolean
                Dim CLOffset As Single

                CLSpecified = True

                For i = 1 To UBound(HorizSpecifics)
                    If InStr(HorizSpecifics(i), "True") > 0 Then
                        CLSpecified = False
                        Exit For
                    End If
                Next i

                If CLSpecified Then
                    If JoinerInfo.WideHighReference = BasePatternLibrary.WideHighReference.CenterLinetoCenterLine Then
                        CLOffset = (Offset - BarThickness * (SourceGlass.Questions.Item("Number High").CurrentFloatValue - 1)) / (SourceGlass.Questions.Item("Number High").CurrentFloatValue)
                    Else
                        CLOffset = (Offset - BarThickness * (SourceGlass.Questions.Item("Number High").CurrentFloatValue)) / (SourceGlass.Questions.Item("Number High").CurrentFloatValue + 1)
                    End If
                    SourceGlass.Questions.Item("Horizontal Specify " & 1).SetCurrentFloatValueAndAnsweredBy(jDOHeight - window.StartY + CLOffset + BarThickness / 2, AnsweredBy.DefaultValue)
                    For i = 2 To UBound(HorizSpecifics)
                        SourceGlass.Questions.Item("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Horizontal Specify " & i - 1).CurrentFloatValue + CLOffset + BarThickness, AnsweredBy.DefaultValue)
                    Next i

                End If

        End Select

        ' Flags are written back as "True" or "False" through Boolean.ToString, so the edited span
        ' stays fixed for the next validation.
        For i = 1 To UBound(VertSpecified)
            If Not SourceGlass.Questions.Item("Vertical Changed " & i) Is Nothing Then
                SourceGlass.Questions.Item("Vertical Changed " & i).SetCurrentStringValueAndAnsweredBy(VertSpecified(i).ToString, AnsweredBy.DefaultValue)
            End If
        Next i

        ' Horizontal flags keep their text form, so any "Soft True" not released above survives
        ' into the next call.
        For i = 1 To UBound(HorizSpecifics)
            If Not SourceGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then
                SourceGlass.Questions.Item("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy(HorizSpecifics(i).ToString, AnsweredBy.DefaultValue)
            End If
        Next i
        ' Reached only when neither pass took its all-fixed exit, since those exits restore these
        ' fields themselves.
        If IsNonContinuousDLO Then
            'return the OMG values to their starting values
            JoinerInfo.DivisionStartPoint = OrigJoineryDivisionStartPoint
            JoinerInfo.LightSpeed_HeadOffset = OrigJoineryLSHeadOffset
            JoinerInfo.LightSpeed_LeftOffset = OrigJoineryLSLeftOffset
            JoinerInfo.LightSpeed_SillOffset = OrigJoineryLSSillOffset
            JoinerInfo.LightSpeed_RightOffset = OrigJoineryLSRightOffset
        End If ' IsNonContinuousDLO()
    End Sub

End Class 
