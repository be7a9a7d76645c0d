''' <summary>
''' Sets up and maintains the grille-pattern questions for each glass pane of a window. Initialize
''' gives every pane the result of cloning the pattern's question set, defaults approval questions
''' to "No", and hides the pattern's own template questions. QuestionChangeLogic rounds "Number of …
''' Lites" integer input and, when the edit comes from the first pane's question, copies the new
''' value to the same-named question on every pane. ApplyLayout calls Initialize if the first pane
''' has no questions, then uses SetVisibility to build per-pane display names and apply the
''' visibility, approval and "None" division rules, and finally locks the approved-by field.
''' </summary>
Public Class GP20
    Inherits clsGrillePattern


    ''' <summary>
    ''' Prepares the per-pane questions in order. ValidateCurrentAnswers runs last so that it sees
    ''' the "No" approval answers that SetCompanyDefaults has already chosen.
    ''' </summary>
    Public Overrides Sub Initialize()

        ' When there are no panes yet, the window is asked to draw first. The loops below work
        ' only on whatever Glass holds afterwards, so if it is still empty, nothing is set up.
        If Glass.Count <= 0 Then
            Window.DrawMe()
        End If

        Dim Gl As Glass
        Dim Q As Question

        'Assign a new set of Questions to each Glass
        For Each Gl In Glass
            ' Each pane receives the result of Questions.Clone. The defaults are then written into
            ' that pane's own collection, which is why SetCompanyDefaults follows the assignment.
            Gl.Questions = Questions.Clone
            SetCompanyDefaults(Gl)
        Next

        ' The template questions on the pattern are hidden. Only the per-pane questions, made
        ' visible in the next loop, are meant for display.
        For Each Q In Questions
            Q.Visible = False
        Next

        For Each Gl In Glass
            For Each Q In Gl.Questions
                ' Every pane question starts with a numeric value of 0 and is visible.
                ' ValidateCurrentAnswers then gives each choice question a visible current answer.
                Q.CurrentFloatValue = 0
                Q.Visible = True
            Next
            ValidateCurrentAnswers(Gl)
        Next

    End Sub

    ''' <summary>
    ''' Selects the answer named "No" on every question whose backend name contains "Approval", so a
    ''' new pane starts unapproved. A question with no "No" answer keeps its current answer. If
    ''' several answers are named "No", the last one wins.
    ''' </summary>
    Private Sub SetCompanyDefaults(ByVal OGlass As Glass)
        Dim oQuestion As Question
        Dim oAnswer As Answer

        For Each oQuestion In OGlass.Questions
            If oQuestion.BackendName.Contains("Approval") Then
                For Each oAnswer In oQuestion.Answers
                    Select Case oAnswer.BackendName
                        Case "No"
                            oQuestion.CurrentAnswer = oAnswer
                    End Select
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Normalizes an edited question and then synchronizes it across panes. The first block applies
    ''' only to Integer questions named "Number of … Lites" whose value is negative or fractional. A
    ''' fractional non-negative value is rounded by CInt, which rounds halves to even, so 2.5
    ''' becomes 2 and 3.5 becomes 4. A negative value falls back to the previous value, rounded, or
    ''' to 0 if that was negative too; for example, -3 with a previous value of 4 becomes 4.
    ''' </summary>
    Public Overrides Sub QuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)

        'Make sure Lites uses only positive whole numbers.
        'If the Current Value is not a positive whole number
        If changedquestion.BackendName.StartsWith("Number of ") And changedquestion.BackendName.EndsWith(" Lites") And changedquestion.QuestionType = QuestionTypes.Integer AndAlso (changedquestion.CurrentFloatValue < 0 Or changedquestion.CurrentFloatValue <> CInt(changedquestion.CurrentFloatValue)) Then
            'then if it is less that 0, Make it 0 Else make it the nearest whole positive number.
            If (changedquestion.CurrentFloatValue >= 0) Then
                'Make it the nearest whole positive number.
                changedquestion.CurrentFloatValue = CInt(changedquestion.CurrentFloatValue)
            Else
                If (origquestion.CurrentFloatValue >= 0) Then
                    'It can be an Integer Value.
                    changedquestion.CurrentFloatValue = CInt(origquestion.CurrentFloatValue)
                Else
                    'It Cannot be a Integer Value, So Make it zero.
                    changedquestion.CurrentFloatValue = 0
                End If
            End If
        End If
        ' This flag stays True only when the first pane's question under this name is the edited
        ' object itself. A mismatch on the first pane sets it to False, and a match on a later
        ' pane cannot restore it. With no panes it stays True, but the copy loop then has nothing
        ' to visit.
        Dim blnNotQuestions As Boolean = True
        Dim oGlass As Glass = Nothing
        For Each oGlass In Glass
            If oGlass.Questions(changedquestion.BackendName) Is changedquestion Then
                Exit For
            Else
                blnNotQuestions = False
            End If
        Next

        ' Copies the already-normalized value onto the same-named question of every pane,
        ' including the first. Panes that lack the question are skipped.
        If blnNotQuestions Then
            Dim oQuestion As Question = Nothing
            For Each oGlass In Glass
                oQuestion = oGlass.Questions(changedquestion.BackendName)
                If oQuestion Is Nothing Then
                    Continue For
                End If
                ' Question types other than the four listed are left unchanged.
                Select Case oQuestion.QuestionType
                    Case QuestionTypes.YesNo, QuestionTypes.MultipleChoice
                        ' The answer is looked up by backend name in the target question's own
                        ' Answers collection, rather than reusing the edited question's answer
                        ' object.
                        oQuestion.CurrentAnswer = oQuestion.Answers(changedquestion.CurrentAnswerBackendName)
                    Case QuestionTypes.Integer
                        oQuestion.CurrentFloatValue = changedquestion.CurrentFloatValue
                    Case QuestionTypes.FreeFormString
                        oQuestion.CurrentStringValue = changedquestion.CurrentStringValue
                End Select
            Next
        End If

    End Sub
    ''' <summary>
    ''' Refreshes every pane's layout. It returns at once when there are no panes. Initialize runs
    ''' when the first pane has no questions, because SetVisibility looks up questions by name on
    ''' each pane.
    ''' </summary>
    Public Overrides Sub ApplyLayout()
        Dim q As Question

        If Me.Glass.Count = 0 Then Exit Sub
        If Me.Glass(0).Questions.Count = 0 Then
            Me.Initialize()
        End If

        ' SetVisibility first makes every question visible and then re-applies the hiding rules,
        ' so running it repeatedly gives the same result for the same answers.
        SetVisibility()

        ' This must run after SetVisibility, whose last loop unlocks every question of a pane not
        ' set to "None". Each pane's copy is locked here.
        For Each oGl As Glass In Glass
            For Each q In oGl.Questions
                If q.BackendName = "Special Grid Pattern Approved By" Then
                    q.Locked = True
                End If
            Next
        Next
    End Sub
#Region "Private Methods"
    ''' <summary>
    ''' Recomputes each pane's display names, visibility and a few defaulted values. It then
    ''' enforces the "None" division-type rule across panes and locks or unlocks questions to match.
    ''' This takes three passes over the panes, and the locking pass relies on the division types
    ''' the second pass may have changed.
    ''' </summary>
    Private Sub SetVisibility()
        Dim Gl As Glass
        Dim intSectionCount As Integer
        Dim sngSectionLowX(1), sngSectionLowY(1) As Double
        intSectionCount = Me.Glass.Count
        Dim intIndex As Integer = 1
        Dim oAns As Answer
        Dim oQuestion As Question

        For Each Gl In Glass
            ' The pane's position label, such as "Lower" or "Left", prefixes every display name.
            ' An empty or missing label adds neither a prefix nor the trailing space.
            Dim strDescription As String = GetGlassDescription(Gl, Me.Window.glass, Me.Window)
            If Len(strDescription) > 0 Then strDescription &= " "

            For Each oQuestion In Gl.Questions
                oQuestion.Visible = True
                ' Visibility is reset to True here on every call. The rules below therefore only
                ' need to hide questions, and a hidden state from an earlier call never lingers.
                oQuestion.DisplayName = strDescription & oQuestion.BackendName
                Dim visible As Boolean = True
                If visible Then

                    Select Case oQuestion.BackendName
                        'ADD CUSTOM NAMES HERE
                        'Add more cases for each unique name change

                        Case "Number of Rectangle Lites", "Number of Radius Lites", "Number of Radius Bars", "Number of Gothic Lites", "Number of Spider Lites"
                            ' The generic lite counts are hidden. The lettered A–F counts below
                            ' stay visible with a shape suffix added, for example "Lower Number of
                            ' A Lites (Rectangular)".
                            oQuestion.Visible = False

                        Case "Number of A Lites"
                            oQuestion.DisplayName &= " (Rectangular)"

                        Case "Number of B Lites"
                            oQuestion.DisplayName &= " (Colonial)"

                        Case "Number of C Lites"
                            oQuestion.DisplayName &= " (Radius)"

                        Case "Number of D Lites"
                            oQuestion.DisplayName &= " (Gothic)"

                        Case "Number of E Lites"
                            oQuestion.DisplayName &= " (Spider)"

                        Case "Number of F Lites"
                            oQuestion.DisplayName &= " (Oval / Bell Top)"

                        Case "Grille Division Type"
                            ' Only the display text of the "Custom" answer changes; its backend
                            ' name stays the same.
                            If oQuestion.Answers("Custom") IsNot Nothing Then
                                oQuestion.Answers("Custom").DisplayName = "Custom (Per Drawing)"
                            End If


                    End Select
                Else

                    Select Case oQuestion.BackendName
                        Case "Number of A Lites", "Number of B Lites", "Number of C Lites", "Number of D Lites", "Number of E Lites", "Number of F Lites", "Number of Diamond Polygon Lites", "Number of Diamond Radius Lites"
                            oQuestion.Visible = False
                            If (oQuestion.CurrentFloatValue <> 0) Then oQuestion.CurrentFloatValue = 0
                    End Select

                End If

                '--Hide Approval questions if user is not a superadmin--
                Dim Approver As Boolean = LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "IsUserAuthorized_InternalOptions", UserObject)
                ' Authorization comes from the library call just above, which is made once for
                ' each question of each pane. Users who are not authorized never see the approval
                ' question itself.
                If Not Approver Then
                    Select Case oQuestion.BackendName
                        Case "Special Grid Pattern Approval"
                            oQuestion.Visible = False
                    End Select
                End If

                '---Hide hidden approval questions---
                Select Case oQuestion.BackendName
                    ' These approval detail fields are hidden unconditionally first. The approver
                    ' block below can show them again, which is why it comes after this Select.
                    Case "Special Grid Pattern Approved By", "Special Grid Pattern Approval Comments"
                        oQuestion.Visible = False
                    Case "Special Grid Pattern Vendor"
                        oQuestion.Visible = False
                    Case "Special Grid Pattern Quote# from Vendor"
                        oQuestion.Visible = False
                    Case "Additional Special Grid Pattern List"
                        oQuestion.Visible = False
                    Case "Special Grid Pattern Drawing #"
                        oQuestion.Visible = False
                    Case "Special Pattern Milenix Vendor Quote Lead Time Days"
                        oQuestion.Visible = False
                End Select

                '--Show Approval Comments and change "APPROVED BY" sections when appropriate--
                If Approver Then
                    ' Branches on the pane's own approval answer, which starts as "No" from
                    ' SetCompanyDefaults. "Yes" shows the detail fields and fills an empty
                    ' approved-by value with the UserTimeStamp result. "No" clears the approved-by
                    ' value. Both branches run for every question of the pane, so the clearing
                    ' repeats, but the stamp is written only while the value is empty.
                    Select Case Gl.Questions("Special Grid Pattern Approval").CurrentAnswerBackendName
                        Case "Yes"
                            Select Case oQuestion.BackendName
                                Case "Special Grid Pattern Approval Comments", "Special Grid Pattern Vendor", "Special Grid Pattern Quote# from Vendor", "Additional Special Grid Pattern List", "Special Grid Pattern Drawing #", "Special Pattern Milenix Vendor Quote Lead Time Days"
                                    oQuestion.Visible = True
                                Case "Special Grid Pattern Approved By"
                                    Dim str As String = Gl.Questions("Special Grid Pattern Approved By").CurrentStringValue
                                    oQuestion.Visible = True
                                    ' An existing stamp is kept, so running the layout again does
                                    ' not overwrite it.
                                    If str = "" Then Gl.Questions("Special Grid Pattern Approved By").CurrentStringValue = LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "UserTimeStamp", LibraryObject)
                            End Select
                        Case "No"
                            Gl.Questions("Special Grid Pattern Approved By").CurrentStringValue = ""
                    End Select
                End If

                ' An empty list value is set to "$0.00" on every layout pass, for every user.
                If oQuestion.BackendName = "Additional Special Grid Pattern List" AndAlso oQuestion.CurrentStringValue = "" Then
                    oQuestion.CurrentStringValue = "$0.00"
                End If
            Next
            strDescription = Nothing

            intIndex = intIndex + 1

        Next

        '////////--Handle Grille Division Type Answers--/////////
        For Each Gl In Me.Glass
            ' Only a pane at the same StartX and StartY as the last pane is tested. Scanning from
            ' index 0, the check stops at the first pane at that position and allows "None" only
            ' if an earlier pane has a type other than "None". For example, with two panes, if
            ' pane 0 is "None", pane 1's "None" is hidden; if pane 0 is "Custom", it stays
            ' visible. Every other pane may choose "None".
            If Me.Glass.Count > 1 Then
                Dim blnVisibility As Boolean = True
                If Gl.StartX = Me.Glass(Me.Glass.Count - 1).StartX And Gl.StartY = Me.Glass(Me.Glass.Count - 1).StartY Then
                    blnVisibility = False
                    For i As Integer = 0 To Me.Glass.Count - 1
                        If Gl.StartX = Me.Glass(i).StartX And Gl.StartY = Me.Glass(i).StartY Then
                            Exit For
                        ElseIf Me.Glass(i).Questions("Grille Division Type").CurrentStringValue = "None" Then
                            Continue For
                        Else
                            blnVisibility = True
                            Exit For
                        End If
                    Next
                End If
                Gl.Questions("Grille Division Type").Answers("None").Visible = blnVisibility
            Else
                'Enforces 'Multiple Division' type patterns on a single glass window
                Gl.Questions("Grille Division Type").Answers("None").Visible = False
            End If
            ' When "None" is hidden but currently chosen, the first visible answer in list order
            ' replaces it. If no answer is visible, the value stays "None". Panes are processed in
            ' list order, so the scan above sees the earlier panes' values after this correction.
            If Gl.Questions("Grille Division Type").Answers("None").Visible = False Then
                'Enforce that this answer cannot be selected.
                If Gl.Questions("Grille Division Type").CurrentStringValue = "None" Then
                    For Each oAns In Gl.Questions("Grille Division Type").Answers
                        If oAns.Visible Then
                            Gl.Questions("Grille Division Type").CurrentAnswer = oAns
                            Exit For
                        End If
                    Next
                End If
            End If

        Next

        ' Runs after the division types are settled. A pane still on "None" has each of its other
        ' visible questions locked and hidden, and any Integer "Number of" question among them is
        ' reset to 0. Questions already hidden by the first pass are not touched here.
        For Each Gl In Me.Glass
            Select Case Gl.Questions("Grille Division Type").CurrentStringValue
                Case "None"
                    'Lock ALL OTHER FIELDS
                    For Each oQuestion In Gl.Questions
                        If oQuestion.BackendName <> "Grille Division Type" And oQuestion.Visible = True Then
                            oQuestion.Locked = True
                            oQuestion.Visible = False
                            If oQuestion.BackendName.StartsWith("Number of") Then
                                If oQuestion.QuestionType = QuestionTypes.Integer Then
                                    oQuestion.CurrentFloatValue = 0
                                End If
                            End If
                        End If
                    Next

                ' Unlocks every question, "Special Grid Pattern Approved By" included, which
                ' ApplyLayout then locks again on every pane.
                Case Else
                    For Each oQuestion In Gl.Questions
                        oQuestion.Locked = False
                    Next
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Makes sure each YesNo or MultipleChoice question on the pane points at a visible answer. If
    ''' there is no current answer, or the current one is hidden, the first visible answer is taken.
    ''' The current answer is matched by backend name, so if no answer carries that name, or none is
    ''' visible, the question is left unchanged. Other question types are skipped.
    ''' </summary>
    Private Sub ValidateCurrentAnswers(ByVal OGlass As Glass)
        Dim Q As Question
        Dim A As Answer

        For Each Q In OGlass.Questions
            Select Case Q.QuestionType
                Case QuestionTypes.YesNo, QuestionTypes.MultipleChoice
                    If Q.CurrentAnswer Is Nothing Then
                        For Each A In Q.Answers
                            If A.Visible Then
                                Q.CurrentAnswer = A
                                Exit For
                            End If
                        Next
                    Else
                        'Check that our current answer is still visible.
                        'If not then assign the first visible answer in the list
                        For Each A In Q.Answers
                            If A.BackendName = Q.CurrentAnswer.BackendName Then
                                If Not A.Visible Then
                                    For Each tempAnswer As Answer In Q.Answers
                                        If tempAnswer.Visible Then
                                            Q.CurrentAnswer = tempAnswer
                                            Exit For
                                        End If
                                    Next
                                End If
                                Exit For
                            End If
                        Next
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Builds a position label for a pane from the window's full pane list, matching panes by
    ''' reference through GlassCompare. The labelling depends on the list's size: no label for one
    ''' pane, a geometric test for two, a partly geometric test for three, list order alone for
    ''' four, and a 1-based number for five or more. It returns Nothing when no case assigns a
    ''' label.
    ''' </summary>
    Private Function GetGlassDescription(ByVal oglass As Glass, ByVal FullGlassList As GlassList, ByVal oWindow As AWindow) As String

        Dim intIndex As Integer = 1

        'This loop gets the index of the Gl for the display counter
        For Each group As Glass In FullGlassList
            If GlassCompare(oglass, group) Then
                Exit For
            End If
            intIndex += 1
        Next

        '1. Get the name based on configuration
        Dim str As String = Nothing
        Select Case FullGlassList.Count
            Case 1
                'Do Nothing
            Case 2
                ' A pane counts as lower when its DOStartY plus half its DOHeight is still below
                ' the other pane's DOStartY. For example, pane 0 at 0 with height 40 has a
                ' midpoint of 20, which is less than pane 1's start of 45, so pane 0 is "Lower"
                ' and pane 1 is "Upper". The horizontal tests are tried only when neither vertical
                ' test holds, and if no test holds, no label is set.
                If ((FullGlassList(0).DOStartY + (FullGlassList(0).DOHeight / 2)) < FullGlassList(1).DOStartY) Then
                    'DLO 0 Is on the Lower part.
                    'DLO 1 Is on the Upper part.
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        str = "Lower"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        str = "Upper"
                    End If
                ElseIf ((FullGlassList(1).DOStartY + (FullGlassList(1).DOHeight / 2)) < FullGlassList(0).DOStartY) Then
                    'DLO 1 Is on the Lower part.
                    'DLO 0 Is on the Upper part.
                    If GlassCompare(oglass, FullGlassList(1)) Then
                        str = "Lower"
                    ElseIf GlassCompare(oglass, FullGlassList(0)) Then
                        str = "Upper"
                    End If
                ElseIf ((FullGlassList(0).DOStartX + (FullGlassList(0).DOWidth / 2)) < FullGlassList(1).DOStartX) Then
                    'DLO 0 Is on the Left part.
                    'DLO 1 Is on the Right part.
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        str = "Left"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        str = "Right"
                    End If
                ElseIf ((FullGlassList(1).DOStartX + (FullGlassList(1).DOWidth / 2)) < FullGlassList(0).DOStartX) Then
                    'DLO 1 Is on the Left part.
                    'DLO 0 Is on the Right part.
                    If GlassCompare(oglass, FullGlassList(1)) Then
                        str = "Left"
                    ElseIf GlassCompare(oglass, FullGlassList(0)) Then
                        str = "Right"
                    End If
                End If
            Case 3
                ' Only the first two panes are tested to choose an orientation. The labels then
                ' follow list position, with index 0 as Lower or Left and index 2 as Upper or
                ' Right. A vertical result, or no result at all, gives the Lower/Center/Upper
                ' labels.
                Dim blnLeft As Boolean = False
                'True means Left/Right
                If (FullGlassList(0).DOStartY + (FullGlassList(0).DOHeight / 2)) < FullGlassList(1).DOStartY Then
                    'DLO 0 Is on the Lower part.
                ElseIf (FullGlassList(1).DOStartY + (FullGlassList(1).DOHeight / 2)) < FullGlassList(0).DOStartY Then
                    'DLO 1 Is on the Lower part.
                ElseIf (FullGlassList(0).DOStartX + (FullGlassList(0).DOWidth / 2)) < FullGlassList(1).DOStartX Then
                    'DLO 0 Is on the Left part.
                    blnLeft = True
                ElseIf (FullGlassList(1).DOStartX + (FullGlassList(1).DOWidth / 2)) < FullGlassList(0).DOStartX Then
                    'DLO 1 Is on the Left part.
                    blnLeft = True
                End If

                If blnLeft Then
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        str = "Left"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        str = "Center"
                    ElseIf GlassCompare(oglass, FullGlassList(2)) Then
                        str = "Right"
                    End If
                Else 'Bottom, Center, Top
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        str = "Lower"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        str = "Center"
                    ElseIf GlassCompare(oglass, FullGlassList(2)) Then
                        str = "Upper"
                    End If
                End If
            ' Four panes are labelled by list index alone, with no geometric test.
            Case 4 'Left, Center Left, Center Right, Right
                If GlassCompare(oglass, FullGlassList(0)) Then
                    str = "Left"
                ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                    str = "Left Center"
                ElseIf GlassCompare(oglass, FullGlassList(2)) Then
                    str = "Right Center"
                ElseIf GlassCompare(oglass, FullGlassList(3)) Then
                    str = "Right"
                End If
            Case Else '5+
                ' Five or more panes get their 1-based list position, so the third pane gives "DLO
                ' 3".
                str = "DLO " & CStr(intIndex)

        End Select
        Return str
    End Function

    Private Function GlassCompare(ByVal Glass1 As Glass, ByVal Glass2 As Glass) As Boolean
        Dim output As Boolean = False
        ' Panes are equal only when both variables refer to the same object, so two panes with
        ' identical coordinates still compare as different.
        If Glass1 Is Glass2 Then output = True
        Return output
    End Function
#End Region
End Class
