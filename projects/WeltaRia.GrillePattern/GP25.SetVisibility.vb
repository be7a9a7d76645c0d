' Works out, for one pane of glass in a grille pattern, which questions and answers are shown,
' which are locked and which answers are forced, using the pattern's joinery settings and the
' other panes in the glass collection. The call for the pane that starts where the first pane
' starts also does shared setup: it refreshes the prompt descriptions of every pane and runs
' ValidateGAIandGlass. The division type answer is settled first, because nearly every later
' visibility rule reads it. The work ends by passing the pane to the bring-through, specify and
' answer visibility helpers and then to ValidateCurrentAnswers, so they see the final state.
#Region "Imports"
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.Interface

Imports System.Windows.Forms

#End Region

Partial Public Class GP25
    Inherits clsGrillePattern

#Region "Properties"

#End Region

#Region "Methods - Private"

    ''' <summary>
    ''' Most checks match panes by their start coordinates rather than by reference, so a different
    ''' object at the same corner counts as the same pane.
    ''' </summary>
    Private Sub SetVisibility(ByVal oGlass As Glass)
        Dim i(), j() As Integer
        Dim strGlassDescription As String
        Dim answer As Answer
        Dim question As Question
        Dim bSuccess As Boolean
        Dim multiDLOBars() As Double = New Double(1) {}
        Dim multiDLODividers() As Double = New Double(1) {}
        Dim oGlassLoop As Glass
        Dim lIndx As Integer
        Dim bDOSame As Boolean
        Dim bVertSame As Boolean
        Dim bHorzSame As Boolean
        Dim nGlassCount As Integer
        Dim iControlResult As Integer
        Dim bPromptUser As Boolean

        ' bDOSame is read from the JoineryI value held before this call, because JoineryI is
        ' reassigned from this pane only further down.
        bDOSame = JoineryI.AllDOsSame
        nGlassCount = glass.Count
        iControlResult = 1
        ' Only the call for the pane that starts where glass(0) starts refreshes descriptions for
        ' all panes; calls for other panes skip this loop.
        If oGlass.StartX = glass(0).StartX And oGlass.StartY = glass(0).StartY Then
            bPromptUser = False
            For Each oGlassLoop In glass
                If Not bDOSame Then
                    strGlassDescription = GetGlassDescription(oGlassLoop, window.glass, window, JoineryI)
                End If
                ' The first pane (iControlResult is 1 on the first pass) is always prompted, and
                ' other panes only when they got a non-empty description. When AllDOsSame is true
                ' no description is fetched, so only the first pane is prompted.
                If Len(strGlassDescription) > 0 Or iControlResult = 1 Then
                    bPromptUser = True
                End If
                SetGlassQuestionDescriptions(oGlassLoop, strGlassDescription, bPromptUser)

                bPromptUser = False
                strGlassDescription = Nothing
                iControlResult = iControlResult + 1
            Next
        End If

        If glass.Count > 0 Then
            ' JoineryI is refreshed from this pane before the index lookup and before every rule
            ' below.
            JoineryI = GetPatternJoineryType(oGlass)
        End If

        If oGlass.StartX = glass(0).StartX And oGlass.StartY = glass(0).StartY Then
            ValidateGAIandGlass()
        End If

        'find index of glass object passed in as parameter
        For iControlResult = 0 To glass.Count - 1
            ' The match allows a tolerance of 0.0625 in each coordinate. If no pane matches, the
            ' loop leaves iControlResult equal to glass.Count.
            If Math.Abs(glass(iControlResult).StartX - oGlass.StartX) < 0.0625 And Math.Abs(glass(iControlResult).StartY - oGlass.StartY) < 0.0625 Then Exit For
        Next
        If iControlResult <= window.glass.Count - 1 Then
            ' The Boolean from GetStandardNum decides the branch: when it is true and the current
            ' answer's backend name contains "Typical", SetStandardNum applies the standard
            ' numbers for this index.
            bSuccess = GetStandardNum(iControlResult, j, i)

            If bSuccess Then
                If InStr(oGlass.Questions("Grille Division Type").CurrentAnswer.BackendName, "Typical") > 0 Then
                    SetStandardNum(iControlResult)
                End If
            Else
                ' On failure the "Typical" answer is hidden, and a pane already set to Typical is
                ' moved to "Custom" so it does not keep a hidden answer.
                oGlass.Questions("Grille Division Type").Answers("Typical").Visible = False
                If oGlass.Questions("Grille Division Type").CurrentStringValue = "Typical" Then
                    oGlass.Questions("Grille Division Type").CurrentAnswer = oGlass.Questions("Grille Division Type").Answers("Custom")
                End If
            End If
        End If

        ' "None" is hidden when there is only one pane, and also when there are several panes and
        ' AllDOsSame is true. Otherwise it is shown, except on the last pane, where it is shown
        ' only if some earlier pane has a division type other than "None". Example: with three
        ' panes and the first two on "None", the third cannot pick "None".
        If glass.Count > 1 Then
            If bDOSame Then
                bVertSame = False
            Else
                bVertSame = True
                If oGlass.StartX = glass(glass.Count - 1).StartX And oGlass.StartY = glass(glass.Count - 1).StartY Then
                    bVertSame = False
                    For lIndx = 0 To glass.Count - 1
                        If oGlass.StartX = glass(lIndx).StartX And oGlass.StartY = glass(lIndx).StartY Then Exit For
                        If glass(lIndx).Questions("Grille Division Type").CurrentStringValue <> "None" Then
                            bVertSame = True
                            Exit For
                        End If

                    Next
                End If
            End If
            oGlass.Questions.Item("Grille Division Type").Answers.Item("None").Visible = bVertSame
        Else
            oGlass.Questions.Item("Grille Division Type").Answers.Item("None").Visible = False
        End If

        ' If "None" was hidden while it was selected, the first visible answer in collection order
        ' replaces it; if no answer is visible the selection stays "None".
        If Not oGlass.Questions.Item("Grille Division Type").Answers.Item("None").Visible AndAlso oGlass.Questions.Item("Grille Division Type").CurrentStringValue = "None" Then
            For Each answer In oGlass.Questions.Item("Grille Division Type").Answers
                If answer.Visible Then
                    oGlass.Questions.Item("Grille Division Type").CurrentAnswer = answer
                    Exit For
                End If
            Next
        End If

        Select Case oGlass.Questions.Item("Grille Division Type").CurrentStringValue

            ' For Typical, every question except Grille Division Type is locked. Visible questions
            ' whose backend name contains "Bring" (case-insensitive) keep their current lock
            ' state.
            Case "Typical"
                For Each question In oGlass.Questions
                    If question.Visible Then
                        If InStr(question.BackendName, "Bring", CompareMethod.Text) <= 0 Then
                            If question.BackendName <> "Grille Division Type" Then
                                question.Locked = True
                            Else
                                question.Locked = False
                            End If
                        End If

                    Else
                        If question.BackendName <> "Grille Division Type" Then
                            question.Locked = True
                        Else
                            question.Locked = False
                        End If
                    End If
                Next

            ' For None, every visible question other than Grille Division Type is locked, and
            ' hidden ones are left as they were.
            Case "None"
                For Each question In oGlass.Questions
                    If question.BackendName <> "Grille Division Type" And question.Visible Then

                        question.Locked = True
                        If JoineryI.LockMultiDLODivisionType Then
                            question.Locked = True
                        End If
                    End If
                Next

                ' Number Wide and Number High are forced to their first answer, which is also made
                ' visible, for bar-count referencing or diamond patterns, and to their second
                ' answer otherwise. Both questions are then hidden.
                If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Or JoineryI.PatternType = PatternTypes.Diamond Then
                    oGlass.Questions("Number Wide").Answers(0).Visible = True
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(0)
                    oGlass.Questions("Number High").Answers(0).Visible = True
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(0)
                Else
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(1)
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(1)
                End If
                oGlass.Questions("Number Wide").Visible = False
                oGlass.Questions("Number High").Visible = False

            Case Else
                ' An answer whose string value is not "Typical" but whose backend name contains it
                ' gets the Typical locking, except that hidden questions are unlocked here rather
                ' than locked.
                If InStr(oGlass.Questions("Grille Division Type").CurrentAnswer.BackendName, "Typical") > 0 Then

                    For Each question In oGlass.Questions
                        If question.Visible Then
                            If InStr(question.BackendName, "Bring", CompareMethod.Text) <= 0 Then
                                If question.BackendName <> "Grille Division Type" Then
                                    question.Locked = True
                                Else
                                    question.Locked = False
                                End If
                            End If
                        Else
                            question.Locked = False
                        End If
                    Next
                Else

                    ' Every other division type unlocks all questions.
                    For Each question In oGlass.Questions
                        question.Locked = False
                    Next

                End If

        End Select
        ' "Custom Specify" is offered only when the joinery allows it and no bar type question
        ' that exists and has an answer is set to anything other than "Rectangle".
        If JoineryI.CustomSpecifyValid Then
            Dim customSpecify As Boolean = JoineryI.CustomSpecifyValid
            question = oGlass.Questions.Item("Vertical Bar Type")

            If Not question Is Nothing AndAlso Not question.CurrentAnswer Is Nothing Then
                Select Case question.CurrentAnswer.BackendName
                    Case "Rectangle"
                    Case Else
                        customSpecify = False
                End Select
            End If

            question = oGlass.Questions.Item("Horizontal Bar Type")
            If Not question Is Nothing AndAlso Not question.CurrentAnswer Is Nothing Then
                Select Case question.CurrentAnswer.BackendName
                    Case "Rectangle"
                    Case Else
                        customSpecify = False
                End Select
            End If
            oGlass.Questions.Item("Grille Division Type").Answers.Item("Custom Specify").Visible = customSpecify
        Else
            oGlass.Questions.Item("Grille Division Type").Answers.Item("Custom Specify").Visible = False
        End If

        question = oGlass.Questions.Item("Grille Bar Spacing")
        If Not question Is Nothing Then
            If JoineryI.PatternType = PatternTypes.Cross Then
                ' For cross patterns the spacing is shown when the division type is not "None" and
                ' either the panes differ or this is the glass(0) object itself. This check
                ' compares references, not coordinates.
                If (Not bDOSame Or (bDOSame And oGlass Is glass(0))) And (Not oGlass.Questions.Item("Grille Division Type").CurrentStringValue = "None") Then
                    question.Visible = True
                Else
                    question.Visible = False
                End If
                ' For a Typical division, cross spacing is fixed to the joinery's standard cross
                ' size and locked.
                If oGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Typical" Then
                    question.CurrentFloatValue = JoineryI.Standard_Cross_Size
                    question.Locked = True
                End If
                If oGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then
                    ' Unless the type is None, a cross pattern forces both counts to the "2"
                    ' answer. The count questions are locked and hidden whatever the division
                    ' type.
                    oGlass.Questions.Item("Number Wide").CurrentAnswer = oGlass.Questions.Item("Number Wide").Answers("2")
                    oGlass.Questions.Item("Number High").CurrentAnswer = oGlass.Questions.Item("Number High").Answers("2")
                End If
                oGlass.Questions.Item("Number Wide").Locked = True
                oGlass.Questions.Item("Number Wide").Visible = False
                oGlass.Questions.Item("Number High").Locked = True
                oGlass.Questions.Item("Number High").Visible = False
            Else
                question.Visible = False
            End If
        End If

        question = oGlass.Questions.Item("Horizontal Bar Type")
        If Not IsNothing(question) Then
            Dim ans As Answer
            question.Visible = False

            ' Horizontal Bar Type starts hidden. For the fixed settings its answer is forced to
            ' "Rectangle", "Match Head" or "Match Sill". Only YesOptional shows the question, and
            ' only when the division type is not "None".
            Select Case JoineryI.MatchHeadSillValid
                Case MatchHeadSill.No, MatchHeadSill.YesAlwaysHead, MatchHeadSill.YesAlwaysSill
                    ans = question.Answers("Rectangle")
                    Select Case JoineryI.MatchHeadSillValid
                        Case MatchHeadSill.YesAlwaysHead
                            ans = question.Answers("Match Head")
                        Case MatchHeadSill.YesAlwaysSill
                            ans = question.Answers("Match Sill")
                    End Select
                    ' If the wanted answer does not exist, the current answer stays unchanged.
                    If IsNothing(ans) Then Exit Select
                    question.CurrentAnswer = ans
                Case MatchHeadSill.YesOptional
                    If oGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then question.Visible = True
            End Select
        End If

        question = oGlass.Questions.Item("Vertical Bar Type")
        If Not IsNothing(question) Then
            Dim ans As Answer
            question.Visible = False

            ' Vertical Bar Type follows the same pattern, forcing "Rectangle" or "Match Side", or
            ' showing the question for YesOptional.
            Select Case JoineryI.MatchSidesValid
                Case MatchSides.YesAlwaysSide, MatchSides.No
                    ans = question.Answers("Rectangle")
                    Select Case JoineryI.MatchSidesValid
                        Case MatchSides.YesAlwaysSide
                            ans = question.Answers("Match Side")
                    End Select
                    If Not IsNothing(ans) Then
                        question.CurrentAnswer = ans
                    End If
                Case MatchSides.YesOptional
                    If oGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then question.Visible = True
            End Select
        End If

        lIndx = 1
        ' Every numbered Applied question is hidden first, counting up from 1 until Questions.Item
        ' returns Nothing. The loop therefore stops at the first gap in the numbering.
        While Not oGlass.Questions.Item("Vertical Applied " & lIndx) Is Nothing
            oGlass.Questions.Item("Vertical Applied " & lIndx).Visible = False
            lIndx = lIndx + 1
        End While
        lIndx = 1
        While Not oGlass.Questions.Item("Horizontal Applied " & lIndx) Is Nothing
            oGlass.Questions.Item("Horizontal Applied " & lIndx).Visible = False
            lIndx = lIndx + 1
        End While
        lIndx = 1
        ' Then, only for a per-bar checkrail setup, one Applied question per bar is shown:
        ' horizontal ones follow Number High and vertical ones follow Number Wide, with indices
        ' from 1 to the count minus one. Example: a Number High of 3 shows Horizontal Applied 1
        ' and 2.
        While lIndx < CInt(oGlass.Questions.Item("Number High").CurrentFloatValue)
            question = oGlass.Questions.Item("Horizontal Applied " & lIndx)
            If Not IsNothing(question) Then
                question.Visible = False
                If JoineryI.HasCheckrail AndAlso JoineryI.CheckrailSetup = CheckRailSetups.SelectperBar Then
                    question.Visible = True
                End If
            End If
            lIndx = lIndx + 1
        End While
        lIndx = 1
        While lIndx < CInt(oGlass.Questions.Item("Number Wide").CurrentFloatValue)
            question = oGlass.Questions.Item("Vertical Applied " & lIndx)
            If Not IsNothing(question) Then
                question.Visible = False
                If JoineryI.HasCheckrail AndAlso JoineryI.CheckrailSetup = CheckRailSetups.SelectperBar Then
                    question.Visible = True
                End If
            End If
            lIndx = lIndx + 1
        End While

        question = oGlass.Questions.Item("Checkrail Orientation")
        If Not IsNothing(question) Then
            question.Visible = False
            ' Checkrail Orientation is shown only for checkrails that are not set per bar, and
            ' only when the division type is not "None".
            If JoineryI.HasCheckrail AndAlso JoineryI.CheckrailSetup <> CheckRailSetups.SelectperBar AndAlso oGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then question.Visible = True
        End If
        question = oGlass.Questions.Item("Checkrail Bar Number")
        If Not IsNothing(question) Then
            question.Visible = False
            ' Checkrail Bar Number follows the same rule, but is also hidden for diamond patterns.
            If JoineryI.HasCheckrail AndAlso JoineryI.PatternType <> PatternTypes.Diamond AndAlso JoineryI.CheckrailSetup <> CheckRailSetups.SelectperBar AndAlso oGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then question.Visible = True
        End If

        question = oGlass.Questions.Item("X Pattern Division Height")
        If Not IsNothing(question) Then
            question.Visible = False
            If JoineryI.XPatternValid AndAlso oGlass.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then question.Visible = True
        End If

        ' These helpers run after the rules above and can override what was set here.
        ' ValidateCurrentAnswers comes last, so it sees the final visibility and lock state.
        SetBringThroughVisibility(oGlass, bDOSame)
        SetSpecifyVisibility(oGlass)
        SetAnswerVisibility(oGlass)

        ValidateCurrentAnswers(oGlass)

        'reset global questions to false as we never show them.
        For Each question In Me.Questions
            ' Questions held on the pattern itself are hidden on every call, whatever the rules
            ' above set.
            question.Visible = False
        Next

        GetPatternJoineryType(oGlass)

    End Sub

#End Region

End Class
