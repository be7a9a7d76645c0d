' Applies ladder-style grille rules to a group of glass units, filling in defaults when the
' pattern starts and reacting to each answer change. InitializeForPattern picks first answers for
' unanswered choice questions, hides the "None" division option when the group is a single unit or
' uniform, and seeds bar spacing for certain ladder types. QuestionChangeLogicForPattern finds the
' glass that owns the changed question and applies per-question rules to it. It then refreshes
' specify and ladder settings, and only when the change came from the first glass, copies the
' value onto the other glasses. Group-wide settings such as AllDOsSame and the wide/high
' references are read from the first glass's joinery info.
Imports WeltaRia
Imports TormeVex

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

    Public RecallValidateSpecifyOptions As Boolean = False

#Region "Functions Above the Line."


    ''' <summary>
    ''' Narrows the base joinery lookup to the ladder type; TryCast yields Nothing rather than
    ''' throwing when the base returns some other joinery type.
    ''' </summary>
    Protected Function GetJoineryTypeForPatternLadder(ByVal SourceGlass As Glass) As JoineryInfoLadder

        Return TryCast(MyBase.GetJoineryTypeForPattern(SourceGlass), JoineryInfoLadder)
    End Function

    ''' <summary>
    ''' Same narrowing for standard properties: the result is Nothing if the base object is not a
    ''' StandardsPropertiesLadder.
    ''' </summary>
    Protected Function GetStandardPatternPropertiesLadder(ByVal SourceGlass As Glass) As StandardsPropertiesLadder

        Return TryCast(MyBase.GetStandardPatternProperties(SourceGlass), StandardsPropertiesLadder)
    End Function

#End Region 'Functions Above the Line

#Region "Initialize for Pattern"

    Public Overrides Sub InitializeForPattern()
        Dim SampleDO As Glass, tmpJI As JoineryInfoLadder
        Dim TargetQ As Question
        Dim TargetA As Answer
        MyBase.InitializeForPattern()
        ' With no glass the window is still redrawn before the early exit on the next line.
        If glass.Count <= 0 Then
            window.DrawMe()
        End If
        If glass.Count = 0 Then Exit Sub

        tmpJI = Nothing
        ' Group-level flags such as AllDOsSame are taken from the first glass only.
        If glass.Count > 0 Then tmpJI = Me.GetJoineryTypeForPatternLadder(glass(0))

        ' Gives every unanswered multiple-choice or drop-down question its first listed answer,
        ' marked as answered by the pattern, so later steps that read CurrentAnswer find a value;
        ' questions with no answers are left untouched.
        For Each SampleDO In glass
            For Each TargetQ In SampleDO.Questions
                If TargetQ.QuestionType = QuestionTypes.MultipleChoice Or TargetQ.QuestionType = QuestionTypes.DropDownList Then
                    If TargetQ.CurrentAnswer Is Nothing And TargetQ.Answers.Count > 0 Then
                        TargetQ.SetCurrentAnswerAndAnsweredBy(TargetQ.Answers(0), AnsweredBy.Pattern)
                    End If
                End If
            Next
        Next

        For Each SampleDO In glass
            ' A single glass or a uniform group cannot pick "None" as its division type, so that
            ' answer is hidden; groups of two or more that are not all the same show it.
            TargetA = SampleDO.Questions("Grille Division Type").Answers("None")
            If glass.Count = 1 Or tmpJI.AllDOsSame Then
                TargetA.Visible = False
            Else
                TargetA.Visible = True
            End If
        Next

        For Each SampleDO In glass
            ' Unlike the loop above, each glass is checked against its own joinery info here.
            tmpJI = Me.GetJoineryTypeForPatternLadder(SampleDO)
            ' Bar spacing is forced to the prairie/craftsman size for prairie divisions on
            ' top-only, bottom-only or New England ladders, and for every bottom-only ladder
            ' whatever its division type.
            If ((tmpJI.IsDivisionTypePrairie And (tmpJI.LadderType = LadderType.TopOnly Or tmpJI.LadderType = LadderType.BottomOnly Or tmpJI.LadderType = LadderType.NewEngland)) Or tmpJI.LadderType = LadderType.BottomOnly) Then
                SampleDO.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(tmpJI.Prairie_Craftsman_Size, AnsweredBy.Pattern)
            End If
        Next

    End Sub

#End Region 'Initialize for Pattern

#Region "QuestionChangeLogicForPattern"


    '*******************************************************
    '* QuestionChangeLogicForPattern Event Handler Start...
    Public Overrides Sub QuestionChangeLogicForPattern(ByVal changedquestion As WeltaRia.Question, ByVal origquestion As WeltaRia.Question)

        MyBase.QuestionChangeLogicForPattern(changedquestion, origquestion)
        Dim AllSame As Boolean
        Dim SourceStandard As Glass = Nothing, SampleDO As Glass = Nothing
        Dim tmpQ As Question
        Dim tmpJI As JoineryInfoLadder
        Dim GlassCount As Integer, FirstGlass As Boolean
        If Me.glass.Count = 0 Then Exit Sub
        GlassCount = 0

        If glass.Count > 0 Then
            tmpJI = Me.GetJoineryTypeForPatternLadder(glass(0))
        Else
            tmpJI = Nothing
        End If
        ' Finds the owning glass by reference: the loop stops on the glass whose question of the
        ' same backend name is the changed object, leaving SampleDO on that glass, GlassCount at
        ' its index and FirstGlass True only for index 0. Example: a change on the third glass
        ' gives GlassCount 2 and FirstGlass False.
        FirstGlass = True
        For Each SampleDO In glass
            If SampleDO.Questions(changedquestion.BackendName) Is changedquestion Then
                Exit For
            End If
            FirstGlass = False
            GlassCount += 1
        Next

        ' Case labels are compared upper-cased, so backend names match here regardless of case,
        ' while the checks after this Select compare exact strings.
        Select Case UCase(changedquestion.BackendName)

            Case UCase("Grille Division Type")
                '*******************************************************

                If InStr(changedquestion.CurrentStringValue, "Typical", CompareMethod.Text) > 0 Then
                    'this is a selection of a Pattern
                    If glass.Count > GlassCount Then
                        ' A value containing "Typical" in any case selects a standard pattern for
                        ' the glass at the owning index; the bounds and Nothing checks guard that
                        ' index.
                        If Not IsNothing(glass(GlassCount)) Then SetStandardNum(GlassCount)
                    End If
                ElseIf UCase(changedquestion.CurrentStringValue) <> UCase("None") Then
                    ' Turning the division on from "None" seeds bars on all four sides (top &
                    ' bottom, left & right); switching between two non-None types keeps the
                    ' existing bars.
                    If origquestion.CurrentStringValue = "None" Then
                        SampleDO.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SampleDO.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Pattern)
                        SampleDO.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SampleDO.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.Pattern)
                    End If
                End If

            Case UCase("Bring Horizontal Bars Through")
                '******************************************************
                If changedquestion.CurrentStringValue = "Yes" Then
                    'It gets molested if 2nd DO is selected. No intervention is needed before Alpha.
                    '/*****************************************
                    If FirstGlass <> True Then
                        Dim tmpQuestGlass0 As Question, tmpQuestGroupDO As Question
                        ' For a later glass bringing horizontal bars through, bar spacing is
                        ' copied from the window's first glass so the two share a spacing; a zero
                        ' or negative spacing there is not copied.
                        tmpQuestGroupDO = SampleDO.Questions("Grille Bar Spacing")
                        If Not window.glass.Count = 0 Then
                            tmpQuestGlass0 = window.glass(0).Questions("Grille Bar Spacing")
                            If Not IsNothing(tmpQuestGroupDO) And Not IsNothing(tmpQuestGlass0) Then
                                If tmpQuestGlass0.CurrentFloatValue > 0 Then tmpQuestGroupDO.SetCurrentFloatValueAndAnsweredBy(tmpQuestGlass0.CurrentFloatValue, AnsweredBy.Pattern)
                            End If
                        End If
                    End If
                    '/*****************************************
                End If

            Case UCase("Corner DLO")
                SetCornerDLO(SampleDO)

            Case UCase("Bring Vertical Bars Through")

            Case UCase("Number Wide"), UCase("Number High")
                '******************************************************

                Dim W As Integer, H As Integer
                ' The baseline count is 1 when the count is referenced Inside and 0 otherwise,
                ' read from the first glass's joinery info.
                If tmpJI.NumberWideReference = BasePatternLibrary.WideHighReference.Inside Then
                    W = 1
                Else
                    W = 0
                End If
                If tmpJI.NumberHighReference = BasePatternLibrary.WideHighReference.Inside Then
                    H = 1
                Else
                    H = 0
                End If
                ' The two counts may not both rest at their baseline: the question that was not
                ' changed is raised to baseline plus one. Example: both references Inside, Number
                ' High already 1, Number Wide changed to 1, so Number High is set to answer "2".
                If SampleDO.Questions("Number Wide").CurrentFloatValue = W And SampleDO.Questions("Number High").CurrentFloatValue = H Then
                    If changedquestion.BackendName = "Number Wide" Then
                        SampleDO.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SampleDO.Questions("Number High").Answers(CStr(H + 1)), AnsweredBy.Pattern)
                    Else
                        SampleDO.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SampleDO.Questions("Number Wide").Answers(CStr(W + 1)), AnsweredBy.Pattern)
                    End If
                End If
        End Select

        ' And binds tighter than Or, so this runs when the division type becomes "Custom Specify"
        ' or when Custom Specify Type itself changes; visibility is set before values.
        If changedquestion.BackendName = "Grille Division Type" And changedquestion.CurrentStringValue = "Custom Specify" Or changedquestion.BackendName = "Custom Specify Type" Then
            'new 5/9/2005 split this out to its own method now the Custom specify 
            'changes presumably are being made by the doors during the open and clos
            SetSpecifyVisibility(SampleDO)

            SetSpecifyValues(SampleDO)

        End If
        'Change made to Value check box also fires this event which in turns fires process2ndaryinteraction which in turns fires the validatespecifyoption.
        'Following code is to prevent validate specify for value entry.
        '/*****************************************
        If (InStr(changedquestion.BackendName, "Horizontal Specify ") > 0 Or InStr(changedquestion.BackendName, "Vertical Specify ") > 0) AndAlso Math.Abs(changedquestion.CurrentFloatValue - origquestion.CurrentFloatValue) <= 0.00001 Then 'This condition is hit when the value checkbox is checked.
            ValidateSpecifyOptions(SampleDO)
        Else
            ' Any other change passes both the changed and the original question, so validation
            ' can compare the new value against the old one.
            ValidateSpecifyOptions(SampleDO, changedquestion, origquestion)
        End If
        ' end of code to prevent validate specify for value entry.
        '/*****************************************
        SetLadderCount(SampleDO)

        ' For craftsman-middle ladders that are not prairie and are top-only, New England or
        ' bottom-only, Number High follows Ladder Count at twice its value; e.g. a Ladder Count of
        ' 3 selects answer "6".
        If tmpJI.CraftsmanMiddle = True AndAlso Not tmpJI.IsDivisionTypePrairie And (tmpJI.LadderType = LadderType.TopOnly Or tmpJI.LadderType = LadderType.NewEngland Or tmpJI.LadderType = LadderType.BottomOnly) AndAlso Not IsNothing(changedquestion) Then
            Select Case changedquestion.BackendName

                Case "Ladder Count"
                    Dim TargetQ As Question
                    TargetQ = SampleDO.Questions("Number High")
                    If Not IsNothing(TargetQ) Then TargetQ.SetCurrentAnswerAndAnsweredBy(TargetQ.Answers(CStr(changedquestion.CurrentFloatValue * 2)), AnsweredBy.Pattern)
            End Select
        End If

        ' Propagation to the rest of the group starts only from a change on the first glass;
        ' FirstGlass is then reused as a skip-first flag, cleared after the first pass of each
        ' loop below.
        If FirstGlass Then
            Dim tmpGroupDO As Question
            AllSame = tmpJI.AllDOsSame

            ' In a uniform group every other glass receives the same value by question type, with
            ' choice answers matched by backend name; Locked is not consulted here and other
            ' question types are left as they are.
            If AllSame Then
                For Each SampleDO In glass
                    If FirstGlass <> True Then ' for every other DO in the Group(Just leave the first one alone)
                        tmpGroupDO = SampleDO.Questions(changedquestion.BackendName)
                        Select Case changedquestion.QuestionType
                            Case QuestionTypes.MultipleChoice, QuestionTypes.DropDownList
                                tmpGroupDO.SetCurrentAnswerAndAnsweredBy(tmpGroupDO.Answers(changedquestion.CurrentAnswer.BackendName), AnsweredBy.Pattern)
                            Case QuestionTypes.FloatingPoint
                                tmpGroupDO.SetCurrentFloatValueAndAnsweredBy(changedquestion.CurrentFloatValue, AnsweredBy.Pattern)
                            Case QuestionTypes.StringType
                                tmpGroupDO.SetCurrentStringValueAndAnsweredBy(changedquestion.CurrentStringValue, AnsweredBy.Pattern)
                            Case Else
                        End Select
                    End If
                    FirstGlass = False
                Next
            Else 'not all same
                ' In a mixed group only the listed questions spread, each only to unlocked
                ' glasses, and a "None" division or count is not pushed.
                Select Case changedquestion.BackendName

                    Case "Grille Division Type", "Number Wide", "Number High", "Lower Number Wide", "Lower Number High"

                        If changedquestion.CurrentStringValue = "None" Then

                        Else
                            For Each SampleDO In glass
                                If FirstGlass <> True Then
                                    tmpGroupDO = SampleDO.Questions(changedquestion.BackendName)
                                    If Not tmpGroupDO.Locked Then

                                        ' A glass going from "None" to a division gets the default
                                        ' four-sided bars before its division answer is set, as in
                                        ' the single-glass case above.
                                        If tmpGroupDO.BackendName = "Grille Division Type" AndAlso Not (changedquestion.CurrentStringValue = "None") And tmpGroupDO.CurrentStringValue = "None" Then
                                            'new 3/10/2005 on last DO to get Divisiontype not None
                                            SampleDO.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SampleDO.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.Pattern)
                                            SampleDO.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SampleDO.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.Pattern)
                                        End If

                                        tmpGroupDO.SetCurrentAnswerAndAnsweredBy(tmpGroupDO.Answers(changedquestion.CurrentAnswer.BackendName), AnsweredBy.Pattern)

                                    End If
                                End If
                                FirstGlass = False
                            Next
                        End If

                    Case "Bring Horizontal Bars Through", "Bring Vertical Bars Through"

                    Case "Corner DLO"
                        For Each SampleDO In glass
                            If FirstGlass <> True Then
                                tmpGroupDO = SampleDO.Questions(changedquestion.BackendName)
                                If Not tmpGroupDO.Locked Then
                                    ' Corner DLO copies the string value to each unlocked glass
                                    ' and reapplies SetCornerDLO to that glass.
                                    tmpGroupDO.SetCurrentStringValueAndAnsweredBy(changedquestion.CurrentStringValue, AnsweredBy.Pattern)
                                    SetCornerDLO(SampleDO)
                                End If
                            End If
                            FirstGlass = False
                        Next

                    Case "Grille Bar Spacing", "Checkrail Spacing"
                        For Each SampleDO In glass
                            If FirstGlass <> True Then
                                tmpGroupDO = SampleDO.Questions(changedquestion.BackendName)
                                ' Spacings are copied to every other glass when positive, without
                                ' a Locked check.
                                If changedquestion.CurrentFloatValue > 0 Then tmpGroupDO.SetCurrentFloatValueAndAnsweredBy(changedquestion.CurrentFloatValue, AnsweredBy.Pattern)
                            End If
                            FirstGlass = False
                        Next


                End Select
            End If '/*****
        End If
    End Sub

#End Region 'QuestionChangeLogicForPattern
End Class
