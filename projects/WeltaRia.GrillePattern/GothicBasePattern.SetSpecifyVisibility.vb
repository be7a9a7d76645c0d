' Sets which grille questions on a glass are visible, and which of their answers show, from the
' window type, the grille division type and the lower-rectangle answers. It first reads the glass
' type and joinery info, then hides every numbered vertical and horizontal bar question. It
' filters the "Custom Specify Type" answers and re-validates the current answer before reading its
' value. That value then decides whether "Lower Rectangle Specify Type" and "Custom Specify
' Direction" show. Last, bar questions are re-shown up to the counts left by GetCSNumVisible, each
' locked or unlocked from its "Bring Bars Through" answer.
Imports WeltaRia
Imports ZALDETIA.BSDLibrary
Imports TormeVex.CommonGrilleFunctions

' ********* Gothic Pattern Base Library *****************
Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary
#Region "set Specify Visibility"

    ''' <summary>
    '''  SetSpecifyVisibility - This subroutine enables the user to specify information about the placement of the grille and spacer bar. 
    ''' </summary>
    Public Overrides Sub SetSpecifyVisibility(ByVal SourceGlass As WeltaRia.Glass)
        Dim BarThickness As Single
        Dim index As Integer
        Dim objctClass As New GrilleBarList
        Dim Verts As Integer
        Dim Horizs As Integer
        Dim BringBarsThrough As Boolean ' Flag for bringing the grille bars to the edge of the glass.
        Dim JoineryInfo As GothicBasePattern.JoineryInfoGothic
        Dim ans As Answer
        Dim GlassQuestion As Question
        Dim CustomSpecify As String = String.Empty
        Dim specifyDir As String
        Dim PhantomLayerSpecify As Boolean
        Dim GlassType As WindowTypes
        Dim GlassShape As FacingTypes
        Dim questionName As String

        ' GlassType chooses the answer-filtering branch further down; GlassShape is filled here
        ' but not read again in this method.
        GetGlassShape(SourceGlass, GlassType, GlassShape)
        ' JoineryInfo is read later only for CustomSpecifyDirectionApplicable, which can force a
        ' direction and hide the direction question.
        JoineryInfo = GetJoineryTypeForPatternGothic(SourceGlass)

        BarThickness = Grilleapp.BarThickness
        'Make sure all Verticals are not visible.
        index = 1
        ' The scan stops at the first missing index, so numbering must run 1, 2, 3… with no gap;
        ' if only 1, 2 and 4 exist, question 4 keeps whatever visibility it had.
        Do Until IsNothing(SourceGlass.Questions("Vertical Specify " & index))
            SourceGlass.Questions("Vertical Specify " & index).Visible = False
            index = index + 1
        Loop
        'Make sure all Horizontals are not visible.
        index = 1
        Do Until IsNothing(SourceGlass.Questions("Horizontal Specify " & index))
            SourceGlass.Questions("Horizontal Specify " & index).Visible = False
            index = index + 1
        Loop

        GlassQuestion = SourceGlass.Questions("Lower Rectangle Pattern")

        ' The phantom flag is raised only while the pattern question is visible and its value
        ' contains "Phantom"; it lets the lower rectangle type show even when the answer is not
        ' "Yes".
        If IsNothing(GlassQuestion) = False Then
            If GlassQuestion.Visible = True Then
                If InStr(GlassQuestion.CurrentStringValue, "Phantom") > 0 Then PhantomLayerSpecify = True
            End If
        End If

        ' All re-showing happens inside this block, so a glass without "Custom Specify Type" ends
        ' with every bar question hidden.
        If Not IsNothing(SourceGlass.Questions("Custom Specify Type")) Then
            ' InStr is a substring test, so any division type whose text contains "Specify" makes
            ' the type question visible.
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                SourceGlass.Questions("Custom Specify Type").Visible = True
            Else
                SourceGlass.Questions("Custom Specify Type").Visible = False
            End If

            ' Answers are reset to shown and then filtered on every call, so the hiding below
            ' always starts from the same state rather than from the previous call's result.
            SourceGlass.Questions("Custom Specify Type").Answers.ShowAllAnswers()
            FilterUnanswered(SourceGlass, SourceGlass.Questions("Custom Specify Type"))

            ' Not applicable for round windows, currently.
            If Not IsNothing(SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width")) Then
                SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width").Visible = False
            End If
            ' Not applicable for round windows, currently.
            If Not IsNothing(SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside")) Then
                SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside").Visible = False
            End If

            Select Case GlassType
                Case WindowTypes.PentA, WindowTypes.PentB
                    Dim ques As Question = SourceGlass.Questions("Custom Specify Type")
                    ' For PentA/PentB the coordinate and daylight answers are skipped and keep
                    ' their visibility from the reset above; all unlisted answers are hidden.
                    For Each ans In ques.Answers

                        questionName = ans.BackendName
                        Select Case questionName
                            Case "CL Coordinates from OS Glass (Baseline)"
                                Continue For
                            Case "CL Coordinates from OS Unit"
                                Continue For
                            Case "CL Coordinates from OS Glass (Continuous)"
                                Continue For
                            Case "CL Coordinates from OS Unit (Continuous)"
                                Continue For
                            Case "Daylight Opening (Left to Right, Top to Bottom)"
                                Continue For
                            Case "Hub(s) Width", "Outside to Outside"
                                ' This tests the glass's own GlassShape property, not the local
                                ' GlassType, so on PentB the two answers stay hidden from the
                                ' earlier step.
                                If SourceGlass.GlassShape = WindowTypes.PentA Then
                                    ans.Visible = True
                                End If
                            Case Else
                                ans.Visible = False
                        End Select
                    Next

                    ' The lower rectangle list has no daylight case, so "Daylight Opening (Left to
                    ' Right, Top to Bottom)" falls to Case Else and is hidden here; its answers
                    ' get no ShowAllAnswers reset, so the skipped ones keep prior visibility.
                    Dim quesL As Question = SourceGlass.Questions("Lower Rectangle Specify Type")
                    For Each ans In quesL.Answers

                        questionName = ans.BackendName
                        Select Case questionName
                            Case "CL Coordinates from OS Glass (Baseline)"
                                Continue For
                            Case "CL Coordinates from OS Unit"
                                Continue For
                            Case "CL Coordinates from OS Glass (Continuous)"
                                Continue For
                            Case "CL Coordinates from OS Unit (Continuous)"
                                Continue For
                            Case "Hub(s) Width", "Outside to Outside"
                                If SourceGlass.GlassShape = WindowTypes.PentA Then
                                    ans.Visible = True
                                End If
                            Case Else
                                ans.Visible = False
                        End Select

                    Next

                    Exit Select
                ' Segment shapes re-show both answers that were hidden by default above.
                Case WindowTypes.R_CIR_SEG, WindowTypes.L_CIR_SEG, WindowTypes.R_ELL_SEG '' for pent, the Hub(s) Width" and "Outside to Outside" answers were set to visible diffferently (framing)
                    If Not IsNothing(SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width")) Then
                        SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width").Visible = True
                    End If
                    If Not IsNothing(SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside")) Then
                        SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside").Visible = True
                    End If
            End Select

            'Re-validate the current value.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Custom Specify Type"))

            ' CustomSpecify is read only after re-validation and stays empty when the division
            ' type lacks "Specify", which later forces the default direction.
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                CustomSpecify = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
            End If


            GlassQuestion = SourceGlass.Questions("Lower Rectangle Specify Type")

            ' Hidden first on every call; shown only when the lower rectangle is "Yes" or phantom
            ' and the chosen type is hub width or outside to outside, e.g. a visible "Phantom…"
            ' pattern with "Hub(s) Width" shows it.
            If Not IsNothing(GlassQuestion) Then
                GlassQuestion.Visible = False
                If (Not IsNothing(SourceGlass.Questions("Lower Rectangle Pattern")) AndAlso SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes") Or PhantomLayerSpecify = True Then

                    Select Case CustomSpecify
                        Case "Hub(s) Width", "Outside to Outside"
                            GlassQuestion.Visible = True
                    End Select
                End If
            End If

            'Custom Specify Direction should only be visible if Lower Rectangle is present.
            'Otherwise, Left to Right, Bottom to Top is the default.
            If Not IsNothing(SourceGlass.Questions("Custom Specify Direction")) Then
                ' If the type question is hidden, the direction question is hidden too, whatever
                ' its other inputs.
                If SourceGlass.Questions("Custom Specify Type").Visible Then
                    specifyDir = CustomSpecify

                    ' For hub and outside types the direction follows the lower rectangle's own
                    ' type; "Outside to Outside" with a lower value of "CL Coordinates from OS
                    ' Unit" goes on as that coordinate type.
                    If (specifyDir = "Hub(s) Width" Or specifyDir = "Outside to Outside") And Not (IsNothing(SourceGlass.Questions("Lower Rectangle Specify Type"))) Then
                        specifyDir = SourceGlass.Questions("Lower Rectangle Specify Type").CurrentStringValue
                    End If


                    ' A missing question or an exact "No" hides the direction here. Phantom answers go on to
                    ' the specifyDir rules.
                    If IsNothing(SourceGlass.Questions("Lower Rectangle Pattern")) OrElse SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                        SourceGlass.Questions("Custom Specify Direction").Visible = False
                    Else
                        ' Coordinate types and plain "Daylight Opening" are the only values that
                        ' can leave the direction open to the user.
                        Select Case specifyDir
                            Case "CL Coordinates from OS Unit (Continuous)", _
                                "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)", _
                                "CL Coordinates from OS Glass (Continuous)", "Daylight Opening"
                                SourceGlass.Questions("Custom Specify Direction").Answers.ShowAllAnswers()
                                FilterUnanswered(SourceGlass, SourceGlass.Questions("Custom Specify Direction"))

                                ' A joinery limit overrides the user: the only allowed direction
                                ' is set with AnsweredBy.System and the question is hidden; any
                                ' other value shows the filtered list.
                                Select Case JoineryInfo.CustomSpecifyDirectionApplicable
                                    Case BasePatternLibrary.CustomSpecifyDirections.LTR_BTT_ONLY
                                        SourceGlass.Questions("Custom Specify Direction").Visible = False
                                        SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.System)
                                    Case BasePatternLibrary.CustomSpecifyDirections.LTR_TTB_ONLY
                                        SourceGlass.Questions("Custom Specify Direction").Visible = False
                                        SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.System)
                                    Case Else
                                        SourceGlass.Questions("Custom Specify Direction").Visible = True
                                End Select

                            Case Else 'Select Case specifyDir
                                ' The daylight answer is made visible before it is set, then the
                                ' question is hidden, so the forced value stays among the shown
                                ' answers.
                                If specifyDir = "Daylight Opening (Left to Right, Top to Bottom)" Then
                                    SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom").Visible = True
                                    SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.System)
                                    SourceGlass.Questions("Custom Specify Direction").Visible = False
                                Else
                                    ' Every other value, including an empty CustomSpecify, falls
                                    ' back to left to right, bottom to top.
                                    SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.System)
                                    SourceGlass.Questions("Custom Specify Direction").Visible = False
                                End If
                        End Select
                    End If
                Else 'If SourceGlass.Questions("Custom Specify Type").Visible Then
                    SourceGlass.Questions("Custom Specify Direction").Visible = False
                End If
            End If

            ' Verts and Horizs are zero until this call sets them, and they bound the re-show
            ' loops below.
            GetCSNumVisible(SourceGlass, Verts, Horizs, JoineryInfo)

            ' Only the exact text "Yes" locks the vertical bar questions.
            If SourceGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Then
                BringBarsThrough = True
            End If

            Dim i As Integer
            'Make sure all Verticals are visible.
            For i = 1 To Verts
                ' Indexes with no question are skipped, so a count above the number of existing
                ' questions leaves nothing extra to show.
                If Not IsNothing(SourceGlass.Questions("Vertical Specify " & i)) Then
                    SourceGlass.Questions("Vertical Specify " & i).Visible = True
                    If BringBarsThrough = True Then
                        ' Locked follows the Bring Vertical Bars Through answer on each call.
                        SourceGlass.Questions("Vertical Specify " & i).Locked = True
                    Else
                        SourceGlass.Questions("Vertical Specify " & i).Locked = False
                    End If
                End If
            Next

            ' Reset so the horizontal lock depends only on the horizontal answer, not on the
            ' vertical one read above.
            BringBarsThrough = False
            If SourceGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" Then
                BringBarsThrough = True
            End If

            'Make sure all Horizontals are visible.
            For i = 1 To Horizs
                If Not IsNothing(SourceGlass.Questions("Horizontal Specify " & i)) Then
                    SourceGlass.Questions("Horizontal Specify " & i).Visible = True
                    ' As with verticals, the lock is set or cleared on every call, so changing the
                    ' answer back to anything but "Yes" unlocks these questions.
                    If BringBarsThrough = True Then
                        SourceGlass.Questions("Horizontal Specify " & i).Locked = True
                    Else
                        SourceGlass.Questions("Horizontal Specify " & i).Locked = False
                    End If
                End If
            Next


        End If

    End Sub
#End Region

End Class
