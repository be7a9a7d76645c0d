' Decides which custom-specify grille questions on a sunburst glass are visible, locked or
' answered by the pattern. The decision rests on the glass's shape code, the grille division type,
' the lower rectangle setting and the radius bar count. The method first hides and unlocks the
' numbered Vertical Specify, Horizontal Specify and Align Radius questions from 1 upward. It then
' narrows the Custom Specify Type and Lower Rectangle Specify Type answer lists by shape and picks
' or exposes a Custom Specify Direction. Finally it re-shows and locks only as many numbered
' questions as the helper counts allow, so the reset must stay ahead of every step that sets
' Visible or Locked to True.
#If DEBUG Then
#Const _DODEBUG = True
#End If
Imports System.Math
Imports TormeVex
Imports WeltaRia

Imports ZALDETIA.Debug
Imports ZALDETIA

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary
    ''' <summary>
    ''' Works only through side effects on SourceGlass's questions and their answers; nothing is
    ''' returned, and every later step reads the question state left by the earlier ones.
    ''' </summary>
    Public Overrides Sub SetSpecifyVisibility(ByVal SourceGlass As WeltaRia.Glass)
        Dim DivisionType, sSpecify As String
        ' TotalLitesHigh feeds the radius bar count and the CL lock split. NumVertLites and
        ' lrXlites are the counts of Vertical and Horizontal Specify questions to show.
        Dim TotalLitesHigh, TotalLitesWide, lrXlites, NumVertLites, NumRadBars As Integer
        Dim ThisAnswer As Answer
        Dim i As Integer
        Dim GLArray As New GrilleBarList
        Dim WindowType As WindowTypes
        Dim TmpBool As Boolean
        Dim IsHubShape As Boolean
        Dim BarThick As Single
        Dim joineryInfo As JoineryInfoSunburst
        Dim lrSpecifyTypeQuestion As WeltaRia.Question
        Dim lrSpecifyType As String
        Dim ContiguousQuestionsThisApply As Boolean

        ' Stays empty unless the division type contains "Specify", and the later gate on
        ' Len(sSpecify) relies on that.
        sSpecify = ""

        ' WindowType is only read after this call, and every shape-based Select Case below depends
        ' on the code it holds from here.
        GetGlassShape(SourceGlass, WindowType)
        joineryInfo = GetJoineryTypeForPatternSunburst(SourceGlass)

        Select Case WindowType
            Case 8, 12, 14, 16, 18, 20, 21, 22, 25, 26, 27
                IsHubShape = True
        End Select

        BarThick = Grilleapp.BarThickness

        ' InStr returns 0 when "Specify" is absent from the division type, so any division type
        ' containing it counts as a specify division.
        If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            sSpecify = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
        End If

        ' Each reset loop walks the names 1, 2, 3 and so on until the first missing question. With
        ' questions 1 to 4 present, it handles those four and stops at 5, and a gap in numbering
        ' ends the walk early.
        i = 1
        Do While Not SourceGlass.Questions("Vertical Specify " & i) Is Nothing
            'Turn off all the vertical fields
            SourceGlass.Questions("Vertical Specify " & i).Visible = False
            ' Unlocking here means a question is locked again further down only when the current
            ' settings call for it.
            SourceGlass.Questions("Vertical Specify " & i).Locked = False
            i += 1
        Loop
        i = 1
        Do While Not SourceGlass.Questions("Horizontal Specify " & i) Is Nothing
            'Turn off all the HorizontalSpecify fields
            SourceGlass.Questions("Horizontal Specify " & i).Visible = False
            SourceGlass.Questions("Horizontal Specify " & i).Locked = False
            i += 1
        Loop
        i = 1
        ' The same walk as above, except that outside a specify division each Align Radius
        ' question also gets "Yes" recorded as answered by the pattern while staying hidden.
        Do While Not SourceGlass.Questions("Align Radius " & i & " with Vertical") Is Nothing
            'Turn off all the 'Align Vert with Radius...' fields
            SourceGlass.Questions("Align Radius " & i & " with Vertical").Visible = False
            SourceGlass.Questions("Align Radius " & i & " with Vertical").Locked = False
            'Set the answer to yes
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") = 0 Then
                SourceGlass.Questions("Align Radius " & i & " with Vertical").SetCurrentAnswerAndAnsweredBy _
                (SourceGlass.Questions("Align Radius " & i & " with Vertical").Answers("Yes"), AnsweredBy.Pattern)
            End If
            i += 1
        Loop

        'Filter Out Radius bar answer choices
        If Not SourceGlass.Questions("Custom Specify Type") Is Nothing Then
            ' The type question is offered only in a specify division; its visibility later gates
            ' the Custom Specify Direction logic.
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                SourceGlass.Questions("Custom Specify Type").Visible = True
            Else
                SourceGlass.Questions("Custom Specify Type").Visible = False
            End If
            'rehide answers
            SourceGlass.Questions("Custom Specify Type").Answers.ShowAllAnswers()
            FilterUnanswered(SourceGlass, SourceGlass.Questions("Custom Specify Type"))

            ' Hub(s) Width starts hidden for every shape. It comes back only for shapes 14 and 16
            ' in the loop below, or for shapes 12, 18, 21, 8, 20 and 25 when there is at least one
            ' radius bar.
            SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width").Visible = False
            'While PP doesn't currently support an answer of 'Outside to Outside', these 2 answers will lay out about a  radius + 1 bar thickness offset from each other
            If Not SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside") Is Nothing Then
                SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside").Visible = False
            End If
            Select Case WindowType
                ' For these shapes the listed back-end names keep whatever visibility the
                ' filtering left, because their Case bodies are empty. Every other answer is
                ' hidden.
                Case 14, 15, 16, 22 'First hub is already located on CL
                    For Each ThisAnswer In SourceGlass.Questions("Custom Specify Type").Answers
                        With ThisAnswer
                            Select Case .BackendName
                                Case "CL Coordinates from OS Glass (Baseline)"
                                Case "CL Coordinates from OS Unit"
                                Case "CL Coordinates from OS Glass (Continuous)"
                                Case "CL Coordinates from OS Unit (Continuous)"
                                Case "Daylight Opening"
                                Case "Daylight Opening (Left to Right, Top to Bottom)"
                                Case "Hub(s) Width", "Outside to Outside"
                                    ' Shapes 15 and 22 fall through here, so Hub(s) Width and
                                    ' Outside to Outside stay hidden from the lines above.
                                    If WindowType = 14 Or WindowType = 16 Then
                                        .Visible = True
                                    End If
                                Case Else
                                    .Visible = False
                            End Select
                        End With
                    Next
                    ' The lower rectangle list gets the same treatment, except that it has no
                    ' Daylight Opening answers and hub-based answers are shown only for shape 14.
                    For Each ThisAnswer In SourceGlass.Questions("Lower Rectangle Specify Type").Answers
                        With ThisAnswer
                            Select Case .BackendName
                                Case "CL Coordinates from OS Glass (Baseline)"
                                Case "CL Coordinates from OS Unit"
                                Case "CL Coordinates from OS Glass (Continuous)"
                                Case "CL Coordinates from OS Unit (Continuous)"
                                Case "Hub(s) Width", "Outside to Outside"
                                    If WindowType = 14 Then
                                        .Visible = True
                                    End If
                                Case Else
                                    .Visible = False
                            End Select
                        End With
                    Next

                Case 12, 18, 21 'First hub is already located on CL
                    ' CurrentFloatValue is 0 when there are no radius bars, so the hub-based
                    ' answers are offered only once at least one radius bar is chosen.
                    If SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue > 0 Then
                        SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width").Visible = True
                        If Not SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside") Is Nothing Then
                            SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside").Visible = True
                        End If
                    End If
                Case 8, 20, 25 'Multiple Circular Arc with out comman center
                    If SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue > 0 Then
                        SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width").Visible = True
                        If Not SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside") Is Nothing Then
                            SourceGlass.Questions("Custom Specify Type").Answers("Outside to Outside").Visible = True
                        End If
                    End If
            End Select
            ' Runs after all answer visibility for the type question is settled, so the check sees
            ' the final list.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Custom Specify Type"))

            lrSpecifyTypeQuestion = SourceGlass.Questions("Lower Rectangle Specify Type")
            If Not IsNothing(lrSpecifyTypeQuestion) Then
                ' Hidden by default; shown only when the lower rectangle pattern is on and the
                ' custom type is hub-based. Because sSpecify is empty outside a specify division,
                ' it can never show there.
                lrSpecifyTypeQuestion.Visible = False
                If SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    lrSpecifyType = sSpecify
                    Select Case lrSpecifyType
                        Case "Hub(s) Width", "Outside to Outside"
                            lrSpecifyTypeQuestion.Visible = True
                    End Select
                End If
            End If

            If Not (SourceGlass.Questions("Custom Specify Direction") Is Nothing) Then
                ' The direction question matters only while the type question is visible, which is
                ' in a specify division.
                If (SourceGlass.Questions("Custom Specify Type").Visible) Then
                    DivisionType = sSpecify
                    ' Uses the lower rectangle type when a hub-based upper type hands the layout
                    ' to it. Custom "Hub(s) Width" with lower "Daylight Opening" gives
                    ' DivisionType "Daylight Opening" and takes the first direction branch below.
                    If ((DivisionType = "Hub(s) Width") Or (DivisionType = "Outside to Outside")) AndAlso Not SourceGlass.Questions("Lower Rectangle Specify Type") Is Nothing AndAlso (SourceGlass.Questions("Lower Rectangle Specify Type").Visible) Then
                        DivisionType = SourceGlass.Questions("Lower Rectangle Specify Type").CurrentStringValue
                    End If
                    'Show the question if custom visible and
                    'If radius division is less than 90
                    'Means must divide the custom specify back into upper and lower rectangle
                    Dim IsSpecifyDirectionApplicable As Boolean = False
                    ' With the lower rectangle on, the direction always applies. Otherwise it
                    ' needs radius bars and one of shapes 13, 15 to 19, or 21 to 24. Shapes 12 and
                    ' 14, and any unlisted code such as 8, 20 or 25, leave it off.
                    If (SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes") Then
                        IsSpecifyDirectionApplicable = True
                    Else
                        If SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue > 0 Then
                            Select Case WindowType
                                Case 22, 21
                                    IsSpecifyDirectionApplicable = True
                                Case 16, 18
                                    IsSpecifyDirectionApplicable = True
                                Case 12, 14
                                    'Is Specify Direction Applicable = False
                                Case 24, 23
                                    IsSpecifyDirectionApplicable = True
                                Case 19, 17
                                    IsSpecifyDirectionApplicable = True
                                Case 13
                                    IsSpecifyDirectionApplicable = True
                                Case 15
                                    IsSpecifyDirectionApplicable = True
                            End Select
                        End If
                    End If

                    If Not IsSpecifyDirectionApplicable Then
                        SourceGlass.Questions("Custom Specify Direction").Visible = False
                    Else
                        'rehide answers
                        '*****Do specified division direction choices here (Continuous or contiguous factor has been taken out)
                        Select Case DivisionType
                            ' For these coordinate and daylight types, the joinery may force a
                            ' single direction; otherwise the user picks from the filtered list.
                            Case "Daylight Opening", "CL Coordinates from OS Unit (Continuous)", "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Glass (Continuous)"
                                'Show appropriate answers
                                SourceGlass.Questions("Custom Specify Direction").Answers.ShowAllAnswers()
                                FilterUnanswered(SourceGlass, SourceGlass.Questions("Custom Specify Direction"))

                                'Select Case directions for special cases (typically sightline dim units: unit at edge of glass)
                                Select Case joineryInfo.CustomSpecifyDirectionApplicable
                                    Case BasePatternLibrary.CustomSpecifyDirections.LowerLeftOnly
                                        'Invisible question w/currentanswer; puts circles in positive x & y directions
                                        SourceGlass.Questions("Custom Specify Direction").Visible = False
                                        SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy _
                                        (SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.Pattern)
                                    Case BasePatternLibrary.CustomSpecifyDirections.UpperLeftOnly
                                        'Invisible question w/currentanswer; puts circles in positive x & negative y directions
                                        SourceGlass.Questions("Custom Specify Direction").Visible = False
                                        SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy _
                                        (SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.Pattern)
                                    Case Else 'Standard case: around braberen
                                        SourceGlass.Questions("Custom Specify Direction").Visible = True
                                End Select
                            ' This type already implies top-to-bottom, so the answer is forced and
                            ' the question hidden.
                            Case "Daylight Opening (Left to Right, Top to Bottom)"
                                'Show appropriate answers
                                SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom").Visible = True
                                'Invisible question w/currentanswer; putscircles in positive x & negative y directions
                                SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy _
                                (SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.Pattern)
                                SourceGlass.Questions("Custom Specify Direction").Visible = False
                            ' Covers hub-based types whose lower question is hidden, an empty type
                            ' and any unlisted name. These default to bottom-to-top and hide the
                            ' question.
                            Case Else
                                'Invisible question w/currentanswer; puts circles in positive x & y directions
                                SourceGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy _
                                (SourceGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.Pattern)
                                SourceGlass.Questions("Custom Specify Direction").Visible = False
                        End Select
                    End If
                Else
                    SourceGlass.Questions("Custom Specify Direction").Visible = False
                End If
            End If

            ' TotalLitesHigh from this call is used in the radius bar recount and in the CL lock
            ' split at the end.
            GetNumberLitesWideHigh(SourceGlass, TotalLitesHigh, TotalLitesWide, joineryInfo)
            NumRadBars = 0
            ' The float value is converted to Integer by rounding. If reading it throws, the Try
            ' leaves NumRadBars at 0.
            Try
                NumRadBars = SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
            Catch
            End Try
            ' Align Radius questions can reappear only in a specify division with a non-empty
            ' custom type, and only when the lower rectangle pattern is on.
            If Len(sSpecify) > 0 Then
                Try
                    If SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        Select Case WindowType
                            Case 8, 12, 14, 16, 18, 20, 21, 22, 25
                                ' For these shapes the count comes from the lites high. For 7
                                ' lites, 6 Mod 2 is 0, giving (7-1)/2 = 3. For 6 lites, 5 Mod 2 is
                                ' 1, giving (6-2)/2 = 2. Shapes 15, 17 and 24 use lites minus one,
                                ' and other shapes keep the question's value.
                                If (TotalLitesHigh - 1) Mod 2 = 1 Then
                                    NumRadBars = (TotalLitesHigh - 2) / 2
                                Else
                                    NumRadBars = (TotalLitesHigh - 1) / 2
                                End If
                            Case 15, 17, 24
                                NumRadBars = TotalLitesHigh - 1
                        End Select
                        For i = 1 To NumRadBars
                            ' The Align Radius question for bar i is shown only if the radius bar
                            ' answer named i is visible. An exception anywhere in this block ends
                            ' it through the empty Catch, leaving later Align Radius questions
                            ' hidden.
                            If Not SourceGlass.Questions("Align Radius " & i & " with Vertical") Is Nothing And Not SourceGlass.Questions("Number Of Radius Bars").CurrentAnswer Is Nothing Then
                                If SourceGlass.Questions("Number Of Radius Bars").Answers(i.ToString).Visible Then
                                    SourceGlass.Questions("Align Radius " & i & " with Vertical").Visible = True
                                End If
                            End If
                        Next
                    End If
                Catch
                End Try
            End If

            'Verify that lowerrectangle has answers associated with rad bars
            GetSpecifyRadBars(SourceGlass, Nothing, Nothing, joineryInfo)

            ' Supplies how many Vertical and Horizontal Specify questions apply. When the helper
            ' reports that they do not apply, both counts are zeroed, so the show and lock loops
            ' below do nothing.
            GetNumberCSQuestionsVisibleWideHigh(SourceGlass, NumVertLites, lrXlites, joineryInfo, ContiguousQuestionsThisApply)
            If Not ContiguousQuestionsThisApply Then
                NumVertLites = 0
                lrXlites = 0
            End If

            Select Case sSpecify 'We now know the division type and how many divisions
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                Case Else
            End Select

            lrSpecifyTypeQuestion = SourceGlass.Questions("Lower Rectangle Specify Type")
            If Not IsNothing(lrSpecifyTypeQuestion) Then
                If lrSpecifyTypeQuestion.Visible AndAlso Not lrSpecifyTypeQuestion.CurrentAnswer Is Nothing Then
                    sSpecify = lrSpecifyTypeQuestion.CurrentAnswer.StringValue
                End If
            End If

            Select Case sSpecify 'We now know the division type and how many divisions
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                Case Else
            End Select

            Select Case WindowType
                Case 14 'X=5,  Y=5, 2Rtypes Hw/o, 1V per R, none,      2Rtypes
                Case 15 'X=2LC, Y=5, 1Rtype Hw/o, none,     none,      none,      Before change = 16                               'Specify answers must be inserted in project file if not existing.
                Case 16 'X=5,  Y=5, 2Rtypes Hw/o, 1V per r, 1V per r, 2Rtypes
                Case 17
                Case 18 'X=5L,  Y=3, 1Rtype Hw, none,      none,        1Rtype                                       'Specify answers must be inserted in project file if not existing.
                Case 19
                Case 20 'X=3L/U,Y=3, 1Rtype Hw/3LorU, none,none,      1Rtype
                Case 21 'X=5L,  Y=3, 1Rtype Hw, none,      none,        1Rtype                                       'Specify answers must be inserted in project file if not existing.
                Case 22 'X=5,  Y=5, 2Rtypes 1V,    1V per Rtype, 1V per Rtype, 2Rtypes
                Case 23
                Case 24
                Case 25 'X=3L/U,Y=3, 1Rtype, Hw, none,      none,        1Rtype
                Case 26
                Case 27
            End Select

            ' Decides whether the Vertical Specify questions shown below are locked. They are
            ' locked when vertical bars run through, when shapes 13, 19 or 23 have horizontal bars
            ' through, or when there are no radius bars and no lower rectangle.
            If SourceGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Then
                TmpBool = True
            Else
                If (WindowType = 13 Or WindowType = 19 Or WindowType = 23) And SourceGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" Then
                    TmpBool = True
                Else
                    If NumRadBars <= 0 And SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                        TmpBool = True
                    End If
                End If
            End If

            ' Shows the first NumVertLites questions and skips any number with no question.
            For i = 1 To NumVertLites
                If Not SourceGlass.Questions("Vertical Specify " & i) Is Nothing Then
                    SourceGlass.Questions("Vertical Specify " & i).Visible = True
                    If TmpBool Then
                        SourceGlass.Questions("Vertical Specify " & i).Locked = True
                    End If
                End If
            Next

            ' Reset so that locking the horizontal questions depends only on whether horizontal
            ' bars run through.
            TmpBool = False
            If SourceGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" Then
                TmpBool = True
            End If
            For i = 1 To lrXlites
                If Not SourceGlass.Questions("Horizontal Specify " & i) Is Nothing Then
                    SourceGlass.Questions("Horizontal Specify " & i).Visible = True
                    If TmpBool Then
                        SourceGlass.Questions("Horizontal Specify " & i).Locked = True
                    End If
                End If
            Next

            ' Re-reads the upper custom type, so the locking below follows it rather than any
            ' lower rectangle type picked up earlier.
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                sSpecify = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
            End If
            ' Hub-based types add no extra locks. For the shapes listed at the top of the method,
            ' other types lock the upper part of the Vertical Specify range.
            Select Case sSpecify 'We now know the division type and how many divisions
                Case "Hub(s) Width", "Outside to Outside"
                Case Else
                    Select Case WindowType
                        Case 8, 12, 14, 16, 18, 20, 21, 22, 25, 26, 27
                            For i = 1 To NumVertLites
                                Select Case sSpecify 'We now know the division type and how many divisions
                                    Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                                        ' CL types split by lites high. For 6 lites, questions
                                        ' above 2 lock, leaving 1 and 2 editable. For 7 lites, 3.5
                                        ' is the bound, so questions 1 to 3 stay editable.
                                        If TotalLitesHigh / 2 = CInt(TotalLitesHigh / 2) Then
                                            If i > TotalLitesHigh / 2 - 1 Then
                                                SourceGlass.Questions("Vertical Specify " & i).Locked = True
                                            End If
                                        Else
                                            If i > TotalLitesHigh / 2 Then
                                                SourceGlass.Questions("Vertical Specify " & i).Locked = True
                                            End If
                                        End If
                                    Case Else
                                        ' Other types split by the question count. With 4
                                        ' questions, 1 and 2 stay editable; with 5, the bound is
                                        ' (5+1)/2 = 3, so 1 to 3 stay editable.
                                        If NumVertLites Mod 2 = 0 Then
                                            If i > NumVertLites / 2 Then
                                                SourceGlass.Questions("Vertical Specify " & i).Locked = True
                                            End If
                                        Else
                                            If i > (NumVertLites + 1) / 2 Then
                                                SourceGlass.Questions("Vertical Specify " & i).Locked = True
                                            End If
                                        End If
                                End Select
                            Next
                    End Select
            End Select

        End If

    End Sub

End Class
