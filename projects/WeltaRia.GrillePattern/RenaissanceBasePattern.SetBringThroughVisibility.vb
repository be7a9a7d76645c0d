' Adjusts a glass's grille questionnaire so that the "Bring Horizontal Bars Through" and "Bring
' Vertical Bars Through" questions show or hide their answers according to the grille bars
' returned for the glass. The one method first takes the bring-through rules from the joinery and
' the "Grille Division Type" answer. It then handles the horizontal question, and when that is Yes
' it derives and locks the count questions from bar counts. Only after that does it handle the
' vertical question, because a radius-circle window or a hub configuration found in the horizontal
' pass sets DivCondition, which skips the vertical pass. Option Strict Off lets Single answers and
' Double arithmetic flow into Integer variables with implicit rounding.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

    Public Overridable Sub SetBringThroughVisibility(ByVal oGlass As WeltaRia.Glass)

        Dim joinery As JoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oGlass)
        Dim DivCondition As Boolean
        Dim i_condition As Boolean
        Dim h_condition As Boolean
        Dim strHi As Single
        Dim bar_list As WeltaRia.GrilleBarList
        Dim i_question As WeltaRia.Question
        Dim oQuestion As WeltaRia.Question
        Dim index, i_prev, h_prev As Integer
        Dim i As Integer
        Dim wellCondition As Boolean
        Dim pointlist As WeltaRia.GrilleBarList
        Dim intPrev, intNew As Integer
        Dim condition As Boolean = False
        'Determine the glass shape to use appropriately later on.
        Dim wndType As WeltaRia.WindowTypes
        ' A glass with no shape of its own falls back to the window's type, so the shape branches
        ' below always have a concrete shape.
        If oGlass.GlassShape = WindowTypes.None_NA Then
            wndType = Me.window.WindowType
        Else
            wndType = oGlass.GlassShape
        End If
        Dim differentGrids As Boolean = False
        condition = False
        ' An exact "Typical" leaves condition False, while any other value that contains "Typical"
        ' sets it True. "None" instead marks differentGrids, which later keeps both bring-through
        ' questions hidden.
        If oGlass.Questions("Grille Division Type").CurrentStringValue = "Typical" Then
        ElseIf InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            condition = True
        ElseIf oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
            differentGrids = True
        End If
        ' To_Frame applies the division check to both directions, Stop_at_First_Bar only to the
        ' vertical one (i_condition), and None only to the horizontal one (h_condition). Any other
        ' option leaves both False.
        Select Case joinery.BringThroughOption
            Case BringThroughOptions.To_Frame
                h_condition = condition
                i_condition = condition
            Case BringThroughOptions.Stop_at_First_Bar
                i_condition = condition
                h_condition = False
            Case BringThroughOptions.None
                i_condition = False
                h_condition = condition
        End Select
        strHi = Grilleapp.BarThickness

        Dim vFlag As Boolean = False
        Dim hFlag As Boolean = False
        Dim highFlag As Boolean = False
        ' These flags record visibility before anything below changes it. They decide which count
        ' question the derived counts are written to.
        vFlag = oGlass.Questions("Number Of Radius Bars").Visible
        hFlag = oGlass.Questions("Number Wide").Visible
        highFlag = oGlass.Questions("Number High").Visible

        bar_list = GetPreviousHorizontalGrilleBars(oGlass)
        index = bar_list.Count
        i_question = oGlass.Questions("Bring Horizontal Bars Through")
        If index >= 1 Then
            If Not (i_question.Visible) Then
                i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("Yes"), AnsweredBy.Program)
            End If
            i_question.Answers("Yes").Visible = True
            i_question.Visible = True
            i_question.Visible = Not (differentGrids)
            i_question.Locked = False
            ' The window type is checked here, not wndType, so a radius circle arc window skips
            ' the whole vertical pass even if the glass has its own shape.
            If Me.window.WindowType = WindowTypes.Radius_Circle_Arc Then
                DivCondition = True
            End If
            If h_condition Then
                ' Yes is offered only when Number High equals the bar count. For example, 2 bars
                ' with Number High at 3 hide Yes and turn a current Yes into No.
                If oGlass.Questions("Number High").CurrentFloatValue <> index Then
                    i_question.Answers("Yes").Visible = False
                    If i_question.CurrentStringValue = "Yes" Then
                        i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("No"), AnsweredBy.Program)
                    End If
                End If
            End If
        Else
            ' With no previous horizontal bars, nothing can be brought through, so the question is
            ' hidden and forced to No.
            i_question.Visible = False
            i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("No"), AnsweredBy.Program)
        End If

        If i_question.CurrentStringValue = "Yes" Then
            If highFlag Then
                oQuestion = oGlass.Questions("Number High")
                Select Case wndType
                    Case WindowTypes.Rectangle
                        ' For a rectangle, NumberHighByRectangle counts only arc-or-straight
                        ' sections and adds one. At_Center uses all bars plus one, and At_Side
                        ' uses the bar count itself. For example, 3 bars of which 2 are sections
                        ' give "3" in both of the first two cases.
                        Select Case joinery.HorizontalDivisionReference
                            Case HorizontalDivisionReference.NumberHighByRectangle
                                index = 0
                                For Each gBar As GrilleBar In bar_list
                                    If gBar.GrilleBarType = GrilleBarTypes.Arc_or_Straight_Section Then index = index + 1
                                Next
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index + 1)), AnsweredBy.Program)
                            Case HorizontalDivisionReference.NumberHigh_At_Center
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index + 1)), AnsweredBy.Program)
                            Case HorizontalDivisionReference.NumberHigh_At_Side
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index)), AnsweredBy.Program)
                        End Select
                    Case Else
                        ' For other shapes, the section count is used without the extra one.
                        ' At_Center adds the radius bar count, and adds one more for a center
                        ' reference. For example, index 2 with 1 radius bar gives "4" for center
                        ' and "3" for side.
                        Select Case joinery.HorizontalDivisionReference
                            Case HorizontalDivisionReference.NumberHighByRectangle
                                index = 0
                                For Each gBar As GrilleBar In bar_list
                                    If gBar.GrilleBarType = GrilleBarTypes.Arc_or_Straight_Section Then index = index + 1
                                Next
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index)), AnsweredBy.Program)
                            Case HorizontalDivisionReference.NumberHigh_At_Center
                                If joinery.WideHighReference = WideHighReference.Center Then
                                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index + oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 1)), AnsweredBy.Program)
                                Else
                                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index + oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)), AnsweredBy.Program)
                                End If
                            Case HorizontalDivisionReference.NumberHigh_At_Side
                                If joinery.WideHighReference = WideHighReference.Center Then
                                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index + 1)), AnsweredBy.Program)
                                Else
                                    oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index)), AnsweredBy.Program)
                                End If
                        End Select
                End Select
                oQuestion.Locked = True

                ' In hub configurations, only hub or well divider bars are counted. Number Wide
                ' becomes that count plus one and Number Of Radius Bars the count itself, each
                ' only if that answer exists, and both are locked either way. DivCondition then
                ' suppresses the vertical pass.
                Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                    Case "Closed Hub", "Solid Hub", "Split Hub"
                        index = 0
                        For Each gBar As GrilleBar In bar_list
                            If gBar.GrilleBarType = GrilleBarTypes.Hub_or_Well_Divider Then
                                index = index + 1
                            End If
                        Next
                        oQuestion = oGlass.Questions("Number Wide")
                        If Not IsNothing(oQuestion) Then
                            If Not IsNothing(oQuestion.Answers(CStr(index + 1))) Then
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index + 1)), AnsweredBy.Program)

                            End If
                            oQuestion.Locked = True
                        End If

                        oQuestion = oGlass.Questions("Number Of Radius Bars")
                        If Not IsNothing(oQuestion) Then
                            If Not IsNothing(oQuestion.Answers(CStr(index))) Then
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index)), AnsweredBy.Program)
                            End If
                            oQuestion.Locked = True
                        End If
                        DivCondition = True
                End Select
            Else
                ' When Number High is hidden, the radius bar count takes index, which in this
                ' branch is still the number of previous horizontal bars.
                oQuestion = oGlass.Questions("Number Of Radius Bars")
                oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(index)), AnsweredBy.Program)
                oQuestion.Locked = True
            End If

            ' The upper bound comes from whichever count question oQuestion last pointed to
            ' (Number High, Number Wide or Number Of Radius Bars). Specify questions that do not
            ' exist are skipped.
            For k As Integer = 1 To oQuestion.Answers.Count
                If (Not IsNothing(oGlass.Questions("Horizontal Specify " & k))) Then
                    oGlass.Questions("Horizontal Specify " & k).Locked = True
                End If
            Next
        End If

        If Not (DivCondition) Then
            i_question = oGlass.Questions("Bring Vertical Bars Through")
            i_question.Locked = False

            pointlist = GetPreviousVerticalGrilleBars(oGlass)
            ' i_prev and h_prev are read after this call as the previous vertical and radius
            ' counts for the checks below.
            wellCondition = ValidatePreviousGrilleBars(oGlass, pointlist, i_prev, h_prev)
            ' When the division check applies to verticals, the previous count must match Number
            ' Wide if it is visible, and otherwise Number Of Radius Bars. A mismatch withdraws Yes
            ' below.
            If i_condition And wellCondition Then
                'Make sure that number of the Previous Verticals coincide with Num Wide
                If hFlag Then
                    If i_prev <> oGlass.Questions("Number Wide").CurrentFloatValue Then
                        wellCondition = False
                    End If
                Else
                    If h_prev <> oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                        wellCondition = False
                    End If
                End If
            End If

            ' This uses the same pattern as the horizontal question: a hidden question defaults to
            ' Yes when previous verticals exist, and with none it is hidden and set to No.
            If pointlist.Count > 0 Then
                If Not (i_question.Visible) Then
                    i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("Yes"), AnsweredBy.Program)
                End If
                i_question.Visible = Not (differentGrids)
            Else
                i_question.Visible = False
                i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("No"), AnsweredBy.Program)
            End If

            ' When Yes becomes available again after being hidden and the answer is No, Yes is
            ' restored as the default.
            If wellCondition Then
                If Not (i_question.Answers("Yes").Visible) And i_question.CurrentStringValue = "No" Then
                    i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("Yes"), AnsweredBy.Program)
                End If
                i_question.Answers("Yes").Visible = True
            Else
                i_question.Answers("Yes").Visible = False
            End If

            ' This second check runs on previous points and decides only whether "Custom Aligned"
            ' is offered. intNew from it is used in the Custom Aligned branch.
            bar_list = GetPreviousPoints(oGlass)
            wellCondition = ValidatePreviousGrilleBars(oGlass, bar_list, intNew, intPrev)
            If wellCondition Then i_question.Answers("Custom Aligned").Visible = True Else i_question.Answers("Custom Aligned").Visible = False

            Dim ansLoop As WeltaRia.Answer
            Dim FoundState As Boolean
            ' If the current answer has just been hidden, the first visible answer in collection
            ' order replaces it. If no answer is visible, the current one is kept.
            If i_question.Visible Then
                For Each ansLoop In i_question.Answers
                    If ansLoop.StringValue = i_question.CurrentStringValue AndAlso Not (ansLoop.Visible) Then
                        FoundState = True
                    End If
                Next

                If FoundState Then
                    For Each ansLoop In i_question.Answers
                        If ansLoop.Visible Then
                            i_question.SetCurrentAnswerAndAnsweredBy(ansLoop, AnsweredBy.Program)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Number Wide becomes i_prev for a center reference and i_prev - 1 for a side
            ' reference. Outside hub configurations, DefaultNumSpokes is called with that target
            ' only when the current value differs, before the answer is set.
            If i_question.CurrentStringValue = "Yes" Then
                oQuestion = oGlass.Questions("Number Wide")
                If hFlag Then
                    If joinery.WideHighReference = WideHighReference.Center Then
                        If Not (oGlass.Questions("Pattern Configuration").CurrentStringValue = "Closed Hub") And Not (oGlass.Questions("Pattern Configuration").CurrentStringValue = "Solid Hub") And Not (oGlass.Questions("Pattern Configuration").CurrentStringValue = "Split Hub") Then
                            If oQuestion.CurrentFloatValue <> i_prev Then Call DefaultNumSpokes(oGlass, i_prev)
                        End If
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(i_prev)), AnsweredBy.Program)
                    Else
                        If Not (oGlass.Questions("Pattern Configuration").CurrentStringValue = "Closed Hub") And Not (oGlass.Questions("Pattern Configuration").CurrentStringValue = "Solid Hub") And Not (oGlass.Questions("Pattern Configuration").CurrentStringValue = "Split Hub") Then
                            If oQuestion.CurrentFloatValue <> i_prev - 1 Then Call DefaultNumSpokes(oGlass, i_prev - 1)
                        End If
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(i_prev - 1)), AnsweredBy.Program)
                    End If
                    oQuestion.Locked = True

                    Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                        Case "Closed Hub", "Solid Hub", "Split Hub"
                            ' Only Eyebrow and Polygon recompute h_prev, and they use the glass's
                            ' own shape rather than wndType. Other shapes keep the value from
                            ' ValidatePreviousGrilleBars. For example, i_prev 8 gives 3 for
                            ' Eyebrow and 7 for Polygon.
                            Select Case oGlass.GlassShape
                                Case WindowTypes.Eyebrow
                                    ' The Double result is rounded to an even number when it is
                                    ' assigned: i_prev 5 gives 1.5, stored as 2, and i_prev 7
                                    ' gives 2.5, also stored as 2.
                                    h_prev = i_prev / 2 - 1
                                Case WindowTypes.Polygon
                                    h_prev = i_prev - 1
                            End Select
                            ' The answer is made visible before it is selected, and the question
                            ' is locked only if that answer exists.
                            If Not IsNothing(oGlass.Questions("Number Of Radius Bars").Answers(CStr(h_prev))) Then
                                oGlass.Questions("Number Of Radius Bars").Answers(CStr(h_prev)).Visible = True
                                oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Of Radius Bars").Answers(CStr(h_prev)), AnsweredBy.Program)
                                oGlass.Questions("Number Of Radius Bars").Locked = True
                            End If

                            ' For At_Center, Number High is only raised, never lowered, to h_prev
                            ' + 1 (center) or h_prev (side). This reassigns oQuestion, which
                            ' changes the bound of the loop below.
                            Select Case joinery.HorizontalDivisionReference
                                Case HorizontalDivisionReference.NumberHigh_At_Center
                                    index = h_prev + 1
                                    Select Case joinery.WideHighReference
                                        Case WideHighReference.Side
                                            index = h_prev
                                    End Select
                                    oQuestion = oGlass.Questions("Number High")
                                    If Not oQuestion Is Nothing Then
                                        If oQuestion.CurrentFloatValue < index Then
                                            oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(index.ToString), AnsweredBy.Program)
                                        End If
                                    End If
                            End Select
                    End Select
                End If

                ' The bound is the answer count of Number Wide, or of Number High when the hub
                ' branch reassigned oQuestion.
                For i = 1 To oQuestion.Answers.Count
                    If (Not IsNothing(oGlass.Questions("Vertical Specify " & i))) Then
                        oGlass.Questions("Vertical Specify " & i).Locked = True
                    End If
                Next

            ElseIf i_question.CurrentStringValue = "Custom Aligned" Then
                ' Custom Aligned sets Number Wide from intNew, minus one for a side reference, and
                ' only when Number Wide was visible at the start.
                oQuestion = oGlass.Questions("Number Wide")

                If hFlag Then
                    If joinery.WideHighReference = WideHighReference.Center Then
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(intNew)), AnsweredBy.Program)
                    Else
                        oQuestion.SetCurrentAnswerAndAnsweredBy(oQuestion.Answers(CStr(intNew - 1)), AnsweredBy.Program)
                    End If
                    oQuestion.Locked = True
                End If
            End If
        Else
            ' When DivCondition is set, vertical bars are never brought through, so the question
            ' is forced to No and hidden.
            i_question = oGlass.Questions("Bring Vertical Bars Through")
            i_question.SetCurrentAnswerAndAnsweredBy(i_question.Answers("No"), AnsweredBy.Program)
            i_question.Visible = False
        End If

    End Sub

End Class
