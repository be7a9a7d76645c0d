Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

#Region "Base Pattern Logic"

    Public Overridable Sub SetBringThroughVisibility(ByVal oGlass As Glass)

        Dim oJoineryInfo As JoineryInfoGothic = Me.GetJoineryTypeForPatternGothic(oGlass)


        Dim oGlassShape As WindowTypes
        Dim oFacing As FacingTypes
        Call GetGlassShape(oGlass, oGlassShape, oFacing)


        '******************GET THE CUTTER THICKNESS********************************
        '*  In a grille pattern all dimensions are calculated from the center     *
        '*****************************************************************************
        Dim sngGrilleThickness As Single = Grilleapp.BarThickness


        Dim DoNotSetType As Boolean = False
        Dim NoGrilleDivision As Boolean
        ' An exact "Typical" leaves both flags False. Any other value containing "Typical" sets
        ' DoNotSetType. Only "None" sets NoGrilleDivision.
        If oGlass.Questions("Grille Division Type").CurrentStringValue = "Typical" Then

        ElseIf InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            DoNotSetType = True
        ElseIf oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
            NoGrilleDivision = True
        End If


        Dim WithHorizontals As Boolean
        Dim WithVerticals As Boolean
        Dim IsCustomWindow As Boolean


        ' Each direction allowed by the joinery copies DoNotSetType. A disallowed direction is
        ' False, and an option not listed here leaves both False.
        Select Case oJoineryInfo.BringThroughOption
            Case BasePatternLibrary.BringThroughOptions.BringThroughBoth
                WithHorizontals = DoNotSetType
                WithVerticals = DoNotSetType
            Case BasePatternLibrary.BringThroughOptions.BringThroughVertical
                WithVerticals = DoNotSetType
                WithHorizontals = False
            Case BasePatternLibrary.BringThroughOptions.BringThroughHorizontal
                WithVerticals = False
                WithHorizontals = DoNotSetType
        End Select


        ' This is read once, before any answers change. It gates both Number High and Number Wide.
        Dim IsWideVisible As Boolean = oGlass.Questions("Number Wide").Visible

        Dim HorizontalGrilleBars As GrilleBarList = Me.GetPreviousHorizontalGrilleBars(oGlass)
        Dim HorizontalBarCount As Integer = HorizontalGrilleBars.Count

        Dim HorizontalBarThrough As Question = oGlass.Questions("Bring Horizontal Bars Through")

        If HorizontalBarCount >= 1 Then
            ' A question being shown again is preset to Yes. An answer on a question that is
            ' already visible is kept.
            If HorizontalBarThrough.Visible = False Then
                HorizontalBarThrough.SetCurrentAnswerAndAnsweredBy(HorizontalBarThrough.Answers("Yes"), AnsweredBy.System)
            End If
            ' With division type "None" the question stays hidden, but its answer is still set.
            HorizontalBarThrough.Visible = Not NoGrilleDivision
            HorizontalBarThrough.Locked = False

            '11-17-05  Where a transom bar is passing into a vetical that is passing thru a horizontal, the transom bar passing as a whole thru to the vertical will
            '          make a bridge join.  To prevent that, don't set the grill bar down to stops if passing thru.

            If Me.window.WindowType = WindowTypes.Custom Then IsCustomWindow = True

            If WithHorizontals Then
                'All Horizontal Bars are set down to stops.
                If oGlass.Questions("Number High").CurrentFloatValue <> HorizontalBarCount Then
                    HorizontalBarThrough.Answers("Yes").Visible = False
                    If HorizontalBarThrough.CurrentStringValue = "Yes" Then
                        HorizontalBarThrough.SetCurrentAnswerAndAnsweredBy(HorizontalBarThrough.Answers("No"), AnsweredBy.System)
                    End If
                End If
            End If
        Else
            'If there are no previous bars assume the no portion of the answer
            HorizontalBarThrough.Visible = False
            HorizontalBarThrough.SetCurrentAnswerAndAnsweredBy(HorizontalBarThrough.Answers("No"), AnsweredBy.System)
        End If


        If HorizontalBarThrough.CurrentStringValue = "Yes" Then
            If IsWideVisible Then
                Dim NumberHighQuestion As Question
                NumberHighQuestion = oGlass.Questions("Number High")

                ' With Adjacent, other shapes use one more than the bar count. For example, 2
                ' previous horizontal bars give Number High 3, but 2 on an arched top or quarter
                ' circle. Otherwise the bar count itself is used.
                If oJoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.Adjacent Then
                    Select Case oGlass.GlassShape
                        Case WindowTypes.ArchedTop, WindowTypes.QuarterCircle
                            NumberHighQuestion.SetCurrentAnswerAndAnsweredBy(NumberHighQuestion.Answers(HorizontalBarCount), AnsweredBy.System)
                        Case Else
                            NumberHighQuestion.SetCurrentAnswerAndAnsweredBy(NumberHighQuestion.Answers(HorizontalBarCount + 1), AnsweredBy.System)
                    End Select
                Else
                    NumberHighQuestion.SetCurrentAnswerAndAnsweredBy(NumberHighQuestion.Answers(HorizontalBarCount), AnsweredBy.System)
                End If

                'Once bars are brought through their values should be locked.
                NumberHighQuestion.Locked = True
            End If
        End If

        If Not IsCustomWindow Then 'Only process the verticals for non custom windows


            'Now if there are previous bars going in the Vertical direction calculate and display 
            'them as possible joints
            Dim VerticalBarThrough As Question = oGlass.Questions("Bring Vertical Bars Through")

            '**********************************************************************************
            ' Get all previous vertical grille bars
            '**********************************************************************************
            VerticalBarThrough.Locked = False

            Dim VerticalBarsOK As Boolean
            Dim HorizontalCount As Integer


            Dim lstGrilleBars As GrilleBarList = Me.GetPreviousVerticalGrilleBars(oGlass)

            VerticalBarsOK = ValidatePreviousGrilleBars(oGlass, lstGrilleBars, HorizontalCount, 0)





            If WithVerticals And VerticalBarsOK Then
                If IsWideVisible Then

                    Dim NumWide As Integer

                    NumWide = Convert.ToInt32(oGlass.Questions("Number Wide").CurrentFloatValue)
                    ' Opposite counts one more than Number Wide. For example, Number Wide 2 must
                    ' match a HorizontalCount of 3, or Yes is withheld below.
                    Select Case oJoineryInfo.WideHighReference
                        Case BasePatternLibrary.WideHighReference.Opposite
                            NumWide += 1
                    End Select

                    If HorizontalCount <> NumWide Then
                        VerticalBarsOK = False
                    End If

                End If
            End If

            ' This gives the same preset-to-Yes-on-show and No-when-empty rules as the horizontal
            ' question.
            If lstGrilleBars.Count > 0 Then
                If VerticalBarThrough.Visible = False Then
                    VerticalBarThrough.SetCurrentAnswerAndAnsweredBy(VerticalBarThrough.Answers("Yes"), AnsweredBy.System)
                End If
                VerticalBarThrough.Visible = Not NoGrilleDivision
            Else
                'If there are no previous bars assume the no portion of the answer
                VerticalBarThrough.Visible = False
                VerticalBarThrough.SetCurrentAnswerAndAnsweredBy(VerticalBarThrough.Answers("No"), AnsweredBy.System)
            End If

            'Answers will be Yes and Custom Aligned
            If VerticalBarsOK Then
                'Only if the answer is No do the question need to be set to yes
                If VerticalBarThrough.Answers("Yes").Visible = False And VerticalBarThrough.CurrentStringValue = "No" Then
                    VerticalBarThrough.SetCurrentAnswerAndAnsweredBy(VerticalBarThrough.Answers("Yes"), AnsweredBy.System)
                End If
                VerticalBarThrough.Answers("Yes").Visible = True
            Else
                VerticalBarThrough.Answers("Yes").Visible = False
            End If


            Dim GrilleDivisionPoints As GrilleBarList = Me.GetPreviousPoints(oGlass)

            Dim VerticalsAligned As Boolean
            Dim AlignedCount As Integer
            VerticalsAligned = ValidatePreviousGrilleBars(oGlass, GrilleDivisionPoints, AlignedCount, 0)

            ' Custom Aligned is offered only when the previous division points validate.
            If VerticalsAligned Then
                VerticalBarThrough.Answers("Custom Aligned").Visible = True
            Else
                VerticalBarThrough.Answers("Custom Aligned").Visible = False
            End If


            Dim aValue As Answer
            Dim VisibleFound As Boolean

            ' If the current answer has been hidden, switch to the first visible answer in list
            ' order. If no answer is visible, the current answer stays as it is. This runs only
            ' while the question is shown.
            If VerticalBarThrough.Visible Then
                For Each aValue In VerticalBarThrough.Answers
                    If aValue.StringValue = VerticalBarThrough.CurrentStringValue AndAlso aValue.Visible = False Then
                        VisibleFound = True
                    End If
                Next
                If VisibleFound Then
                    For Each aValue In VerticalBarThrough.Answers
                        If aValue.Visible Then
                            VerticalBarThrough.SetCurrentAnswerAndAnsweredBy(aValue, AnsweredBy.System)
                            Exit For
                        End If
                    Next
                End If
            End If


            If VerticalBarThrough.CurrentStringValue = "Yes" Then
                'If there is a number wide set it to the highest reference available
                Dim NumberWideQuestion As Question
                NumberWideQuestion = oGlass.Questions("Number Wide")

                If IsWideVisible Then
                    ' This is the inverse of the Opposite +1 check above. For example,
                    ' HorizontalCount 3 gives Number Wide 3 with Adjacent and 2 otherwise.
                    If oJoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.Adjacent Then
                        NumberWideQuestion.SetCurrentAnswerAndAnsweredBy(NumberWideQuestion.Answers(HorizontalCount), AnsweredBy.System)
                    Else
                        NumberWideQuestion.SetCurrentAnswerAndAnsweredBy(NumberWideQuestion.Answers(HorizontalCount - 1), AnsweredBy.System)
                    End If

                    'Once bars are brought through their values should be locked.
                    NumberWideQuestion.Locked = True
                End If
            ElseIf VerticalBarThrough.CurrentStringValue = "Custom Aligned" Then
                Dim NumberWideQuestion As Question
                NumberWideQuestion = oGlass.Questions("Number Wide")

                If IsWideVisible Then
                    ' This matches the Yes case, but uses the count of aligned division points.
                    If oJoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.Adjacent Then
                        NumberWideQuestion.SetCurrentAnswerAndAnsweredBy(NumberWideQuestion.Answers(AlignedCount), AnsweredBy.System)
                    Else
                        NumberWideQuestion.SetCurrentAnswerAndAnsweredBy(NumberWideQuestion.Answers(AlignedCount - 1), AnsweredBy.System)
                    End If

                    'Once bars are brought through their values should be locked.
                    NumberWideQuestion.Locked = True
                End If

            End If

        Else
            'Set question to no and make it invisible and dont change anything else
            Dim VerticalBarThrough As Question = oGlass.Questions("Bring Vertical Bars Through")
            ' For custom windows Number Wide is left untouched.
            VerticalBarThrough.SetCurrentAnswerAndAnsweredBy(VerticalBarThrough.Answers("No"), AnsweredBy.System)
            VerticalBarThrough.Visible = False

        End If

    End Sub

#End Region

End Class
