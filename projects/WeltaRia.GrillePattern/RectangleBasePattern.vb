' Drives the grille questions for rectangle-style patterns on a window's glass panes, on top of
' the shared pattern library. QuestionChangeLogicForPattern runs after the base handling. It finds
' the pane whose question changed, corrects bar counts, refreshes the specify options, and copies
' answers from the first pane to the other panes. GrillePatternQuestionFiltering runs per pane and
' sets which questions and answers are visible, locked or forced, based on the joinery info and
' the current division type. Every override calls its base version first. All of them read the
' inherited glass collection, so pane order matters: index 0 is treated as the window-level pane.
Imports System.Math
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.PatternLibrary
Imports System.Runtime.InteropServices.Marshal
Imports WeltaRia.GrillePatternHelperFunctions
Imports WeltaRia.BasePatternHelperFunctions
Imports TormeVex
Imports ZALDETIA.Framework

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary
    ''' <summary>
    ''' Starts False on construction; nothing else in this class reads or writes it.
    ''' </summary>
    Public RecallValidateSpecifyOptions As Boolean

    ''' <summary>
    ''' Protected because the class is MustInherit and only concrete pattern subclasses construct
    ''' it.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        Me.RecallValidateSpecifyOptions = False
    End Sub


    ''' <summary>
    ''' TryCast yields Nothing rather than throwing when the base returns joinery info of another
    ''' type, so callers get Nothing for non-rectangle joinery.
    ''' </summary>
    Protected Function GetJoineryTypeForPatternRectangle(ByVal SourceGlass As Glass) As JoineryInfoRectangle

        GetJoineryTypeForPatternRectangle = TryCast(MyBase.GetJoineryTypeForPattern(SourceGlass), JoineryInfoRectangle)
    End Function

    ''' <summary>
    ''' Same TryCast narrowing as above: a non-rectangle standards object comes back as Nothing.
    ''' </summary>
    Protected Function GetStandardPatternPropertiesRectangle(ByVal SourceGlass As Glass) As StandardsPropertiesRectangle

        GetStandardPatternPropertiesRectangle = TryCast(MyBase.GetStandardPatternProperties(SourceGlass), StandardsPropertiesRectangle)

    End Function


    Public Overloads Overrides Sub InitializeForPattern()

        MyBase.InitializeForPattern()

    End Sub

    ''' <summary>
    ''' Reacts to one answered question: bar-count correction, specify refresh, then answer
    ''' propagation to the other panes.
    ''' </summary>
    Public Overrides Sub QuestionChangeLogicForPattern(ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
        Dim lngCount As Integer
        Dim glsTemp As New Glass

        MyBase.QuestionChangeLogicForPattern(ChangedQuestion, OrigQuestion)

        Dim jntypeAll As JoineryInfoRectangle
        Dim bolAllDOsSame As Boolean
        Dim blnQuestionAtGlobalLevel As Boolean

        ' Window-wide settings such as AllDOsSame, PatternType and WideHighReference are always
        ' read from the first pane, whichever pane changed.
        jntypeAll = Me.GetJoineryTypeForPatternRectangle(glass(0))
        blnQuestionAtGlobalLevel = True
        ' Finds the pane that owns ChangedQuestion by reference identity. When found, glsTemp is
        ' that pane and lngCount is its index. The flag stays True only if that pane is index 0.
        ' Example: a change on the third pane fails the test on panes 0 and 1, so the flag becomes
        ' False and lngCount ends at 2.
        For Each glsTemp In glass
            If glsTemp.Questions(ChangedQuestion.BackendName) Is ChangedQuestion Then
                Exit For
            Else
                blnQuestionAtGlobalLevel = False
            End If
            lngCount += 1
        Next

        Dim qGrid As Question
        Dim qAnswer As Question
        'Special logic for any other questions
        Select Case UCase(ChangedQuestion.BackendName)
            Case UCase("Grille Division Type")
                qAnswer = glsTemp.Questions("Grille Division Type")
                'set current standard to glass that changed
                If InStr(qAnswer.CurrentAnswer.BackendName, "Typical") > 0 Then
                    SetStandardNum(lngCount)
                End If

                Select Case UCase(qAnswer.CurrentStringValue)
                    Case UCase("Typical"), UCase("Custom")
                    Case UCase("None")

                    Case Else
                End Select
            Case UCase("Bring Horizontal Bars Through"), UCase("Bring Vertical Bars Through")
            Case UCase("Number Wide"), UCase("Number High")
                ' The zero-bar guard applies only to these four pattern types.
                If (jntypeAll.PatternType = RectangleBasePattern.PatternTypes.Rectangle Or _
                    jntypeAll.PatternType = RectangleBasePattern.PatternTypes.Cross Or _
                jntypeAll.PatternType = RectangleBasePattern.PatternTypes.PrairieSDH Or _
                jntypeAll.PatternType = RectangleBasePattern.PatternTypes.PerimeterSDH) Then
                    Dim lngCheck As Integer
                    ' lngCheck is the count treated as no bars for this reference. Example:
                    ' reference 0 gives lngCheck 1, so both counts at 1 trigger the correction and
                    ' the other question gets Answers(2). Any other reference gives lngCheck 0 and
                    ' Answers(1).
                    If jntypeAll.WideHighReference = 0 Then
                        lngCheck = 1
                    Else
                        lngCheck = 0
                    End If

                    If glsTemp.Questions("Number Wide").CurrentFloatValue = lngCheck And _
                    glsTemp.Questions("Number High").CurrentFloatValue = lngCheck Then 'these questions are setting the bar number to 0 which is incorrect
                        'need to change tha actual bar number with out causing a recusive error since this is already the changed question
                        If ChangedQuestion.BackendName = "Number Wide" Then
                            glsTemp.Questions("Number High").SetCurrentAnswerAndAnsweredBy(glsTemp.Questions("Number High").Answers(lngCheck + 1), AnsweredBy.System)
                        Else
                            glsTemp.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(glsTemp.Questions("Number Wide").Answers(lngCheck + 1), AnsweredBy.System)
                        End If
                    End If

                End If
        End Select

        ' Both specify helpers run after a division-type or custom-specify change, visibility
        ' before values.
        If ChangedQuestion.BackendName = "Grille Division Type" Or ChangedQuestion.BackendName = "Custom Specify Type" Then
            SetSpecifyVisibility(glsTemp)
            SetSpecifyValues(glsTemp)
        End If
        ' A specify question whose value moved by no more than 0.00001 counts as unchanged and
        ' gets the plain validation. A real change, or any other question, passes both the new and
        ' original question so the validation can compare them.
        If (InStr(ChangedQuestion.BackendName, "Horizontal Specify ") > 0 Or InStr(ChangedQuestion.BackendName, "Vertical Specify ") > 0) _
        AndAlso Abs(ChangedQuestion.CurrentFloatValue - OrigQuestion.CurrentFloatValue) <= 0.00001 Then
            Call ValidateSpecifyOptions(glsTemp)
        Else

            ValidateSpecifyOptions(glsTemp, ChangedQuestion, OrigQuestion)

        End If


        'Handle linking for linked questions
        'get global joinery type
        If blnQuestionAtGlobalLevel Then ' if window level then update all questions
            bolAllDOsSame = jntypeAll.AllDOsSame
            ' When all panes must match, every answer type is copied: list answers by backend
            ' name, numbers and text by value.
            If bolAllDOsSame Then
                For Each glsTemp In glass
                    ' The flag is still True on the first pass, so the first pane, which holds the
                    ' original change, is skipped. It is cleared at the end of each pass so every
                    ' later pane is updated.
                    If Not blnQuestionAtGlobalLevel Then
                        qGrid = glsTemp.Questions(ChangedQuestion.BackendName)
                        'hard link all questions for now.
                        Select Case qGrid.QuestionType
                            Case QuestionTypes.CustomList, QuestionTypes.StandardList
                                qGrid.SetCurrentAnswerAndAnsweredBy(qGrid.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.System)
                            Case QuestionTypes.Number
                                qGrid.SetCurrentFloatValueAndAnsweredBy(ChangedQuestion.CurrentFloatValue, AnsweredBy.System)
                            Case QuestionTypes.Text
                                qGrid.SetCurrentStringValueAndAnsweredBy(ChangedQuestion.CurrentStringValue, AnsweredBy.System)
                        End Select
                        ' Each copied question gets its own full change handling, bracketed by the
                        ' two ReorderGlass calls when the joinery asks for reordering.
                        If jntypeAll.ReorderGlass Then ReorderGlass(True)

                        Call QuestionChangeLogic(qGrid, qGrid)
                        If jntypeAll.ReorderGlass Then ReorderGlass()
                    End If
                    blnQuestionAtGlobalLevel = False ''''<<----- i think this is so the origenal changed question gets change with out being overriten b/c it would set the values above in qgrid if this was out side the loop
                Next
            ElseIf Not bolAllDOsSame Then
                Select Case ChangedQuestion.BackendName
                    Case "Grille Division Type", "Number Wide", "Number High", "Horizontal Bar Type", "Vertical Bar Type"
                        If Not ChangedQuestion.CurrentStringValue = "None" Then
                            For Each glsTemp In glass
                                If Not blnQuestionAtGlobalLevel Then
                                    qGrid = glsTemp.Questions(ChangedQuestion.BackendName)
                                    ' Locked questions on other panes keep their answer, except
                                    ' Grille Division Type, which is overwritten even when locked.
                                    If Not qGrid.Locked Then
                                        qGrid.SetCurrentAnswerAndAnsweredBy(qGrid.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.System)
                                    ElseIf ChangedQuestion.BackendName = "Grille Division Type" Then
                                        qGrid.SetCurrentAnswerAndAnsweredBy(qGrid.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.System)
                                    End If
                                End If
                                blnQuestionAtGlobalLevel = False
                            Next
                        End If
                    Case "Bring Vertical Bars Through"



                    Case "Bring Horizontal Bars Through"


                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes visibility, locks and forced answers for one pane; each later step reads answers
    ''' set by the earlier ones.
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        Dim qQuesT As Question
        Dim ansTemp As Answer
        Dim intGlassNum As Integer
        Dim intIndex As Integer
        Dim sngArray() As Double
        Dim bolAllDOsSame As Boolean
        Dim bolNoneVisible As Boolean
        Dim Jinfo As JoineryInfoRectangle
        Dim lngNumberofGlass As Integer

        MyBase.GrillePatternQuestionFiltering(SourceGlass)

        Jinfo = GetJoineryTypeForPatternRectangle(SourceGlass)

        ReDim sngArray(1)

        'Set visibility of "None" option in Horizontal and Vertical bar questions if it's the last glass
        bolAllDOsSame = Jinfo.AllDOsSame
        lngNumberofGlass = glass.Count
        intGlassNum = 1
        If glass.Count > 0 Then Jinfo = Me.GetJoineryTypeForPatternRectangle(SourceGlass)
        ' Matches panes by start position within 0.0625 rather than by reference. If none matches,
        ' the loop leaves intGlassNum at glass.Count.
        For intGlassNum = 0 To glass.Count - 1
            If (Math.Abs(glass.Item(intGlassNum).StartX - SourceGlass.StartX) < 0.0625 And _
            Math.Abs(glass.Item(intGlassNum).StartY - SourceGlass.StartY) < 0.0625) Then
                Exit For
            End If
        Next
        'check for standard glass
        If intGlassNum <= window.glass.Count - 1 Then
            Dim std As StandardsPropertiesRectangle
            std = GetStandardPatternPropertiesRectangle(SourceGlass)
            If Not std Is Nothing Then
                If std.IsCurrentAnswerTypical Then
                    If InStr(SourceGlass.Questions("Grille Division Type").CurrentAnswer.BackendName, "Typical") > 0 Then
                        SetStandardNum(intGlassNum)
                    End If
                End If
            End If
        End If

        ' None is offered only with more than one pane whose answers are independent, and never on
        ' a single pane.
        If glass.Count > 1 Then
            If bolAllDOsSame Then
                bolNoneVisible = False
            Else
                bolNoneVisible = True
                ' The last pane may pick None only if some pane before it has a division other
                ' than None. Example: with three panes where the first two are None, None is
                ' hidden on the third, so at least one pane keeps a grille. These checks use exact
                ' position equality, unlike the 0.0625 tolerance above.
                If SourceGlass.StartX = glass.Item(glass.Count - 1).StartX And SourceGlass.StartY = glass.Item(glass.Count - 1).StartY Then
                    bolNoneVisible = False
                    For intIndex = 0 To glass.Count - 1
                        If SourceGlass.StartX = glass.Item(intIndex).StartX And SourceGlass.StartY = glass.Item(intIndex).StartY Then
                            Exit For
                        ElseIf glass.Item(intIndex).Questions("Grille Division Type").CurrentStringValue <> "None" Then
                            bolNoneVisible = True
                            Exit For
                        End If
                    Next
                End If
            End If
            SourceGlass.Questions("Grille Division Type").Answers("None").Visible = bolNoneVisible
        Else
            SourceGlass.Questions("Grille Division Type").Answers("None").Visible = False
        End If

        'if data is null then set toa default value here
        If Not SourceGlass.Questions("Grille Division Type").Answers("None").Visible AndAlso SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
            For Each ansTemp In SourceGlass.Questions("Grille Division Type").Answers
                If ansTemp.Visible Then
                    SourceGlass.Questions("Grille Division Type").SetCurrentAnswerAndAnsweredBy(ansTemp, AnsweredBy.System)
                    Exit For
                End If
            Next
        End If

        'Lock question depending on which Grid Division Type is selected
        Select Case SourceGlass.Questions("Grille Division Type").CurrentStringValue
            ' Typical locks every question except the division type and anything with Bring in its
            ' name (case-insensitive), whose locking the base pattern handles.
            Case "Typical"
                For Each qQuesT In SourceGlass.Questions
                    'restrict locked
                    If InStr(qQuesT.BackendName, "Bring", CompareMethod.Text) > 0 Then
                        'do nothing some special filtering in basepattern
                    ElseIf qQuesT.BackendName <> "Grille Division Type" Then
                        qQuesT.Locked = True
                    Else
                        qQuesT.Locked = False
                    End If
                Next
            Case "None"
                For Each qQuesT In SourceGlass.Questions
                    ' With no division, every visible question except the division type is locked.
                    If qQuesT.BackendName <> "Grille Division Type" And qQuesT.Visible Then
                        qQuesT.Locked = True
                        If Jinfo.LockMultiDLODivisionType Then
                            qQuesT.Locked = True
                        End If
                    End If
                Next
                'Set number wide and number high default values
                If Jinfo.WideHighReference = 1 Or Jinfo.PatternType = RectangleBasePattern.PatternTypes.Diamond Then
                    SourceGlass.Questions("Number Wide").Answers(0).Visible = True
                    SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers(0), AnsweredBy.System)
                    SourceGlass.Questions("Number High").Answers(0).Visible = True
                    SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers(0), AnsweredBy.System)
                Else
                    ' no grill 
                    SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers(1), AnsweredBy.System)
                    SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers(1), AnsweredBy.System)
                End If
                SourceGlass.Questions("Number Wide").Visible = False
                SourceGlass.Questions("Number High").Visible = False
            Case Else
                ' Division answers that are not literally Typical but have Typical in their
                ' backend name lock like Typical, but only on visible questions. Hidden questions,
                ' and all questions for other answers, are unlocked.
                If InStr(SourceGlass.Questions("Grille Division Type").CurrentAnswer.BackendName, "Typical") > 0 Then
                    For Each qQuesT In SourceGlass.Questions
                        If qQuesT.Visible Then
                            If InStr(qQuesT.BackendName, "Bring", CompareMethod.Text) > 0 Then
                                'do nothing basepattern function handles this
                            ElseIf qQuesT.BackendName <> "Grille Division Type" Then
                                qQuesT.Locked = True
                            Else
                                qQuesT.Locked = False
                            End If
                        Else
                            qQuesT.Locked = False
                        End If
                    Next
                Else
                    For Each qQuesT In SourceGlass.Questions
                        qQuesT.Locked = False
                    Next
                End If
        End Select
        ' Custom Specify is offered only if the joinery allows it and both bar types are plain
        ' Rectangle or Unanswered. A missing bar-type question, or one with no current answer,
        ' does not block it.
        If Jinfo.CustomSpecifyValid Then
            Dim booValid As Boolean = Jinfo.CustomSpecifyValid
            Dim q As Question

            'must have normal divider
            q = SourceGlass.Questions("Vertical Bar Type")
            If Not q Is Nothing AndAlso Not q.CurrentAnswer Is Nothing Then
                Select Case q.CurrentAnswer.BackendName
                    Case "Rectangle", "Unanswered"
                        'do nothing 
                    Case Else
                        booValid = False
                End Select
            End If
            q = SourceGlass.Questions("Horizontal Bar Type")
            If Not q Is Nothing AndAlso Not q.CurrentAnswer Is Nothing Then
                Select Case q.CurrentAnswer.BackendName
                    Case "Rectangle", "Unanswered"
                        'do nothing 
                    Case Else
                        booValid = False
                End Select
            End If

            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = booValid
        Else
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
        End If

        ' Filter Questions
        qQuesT = SourceGlass.Questions("Grille Bar Spacing")
        If Not qQuesT Is Nothing Then
            If Jinfo.PatternType = RectangleBasePattern.PatternTypes.Cross Then
                ' For Cross patterns, spacing is shown when there is a division and either the
                ' panes are independent or this is the first pane. It is locked under Typical.
                If (Not bolAllDOsSame Or (bolAllDOsSame And SourceGlass Is glass(0))) And Not SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                    qQuesT.Visible = True
                Else
                    qQuesT.Visible = False
                End If
                If SourceGlass.Questions("Grille Division Type").CurrentStringValue = "Typical" Then
                    qQuesT.Locked = True
                End If
                If Not SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                    ' Cross patterns always use the count keyed 2 in both directions, unless the
                    ' division is None, and both count questions are locked and hidden.
                    SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers("2"), AnsweredBy.System)
                    SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers("2"), AnsweredBy.System)
                End If
                SourceGlass.Questions("Number Wide").Locked = True
                SourceGlass.Questions("Number Wide").Visible = False
                SourceGlass.Questions("Number High").Locked = True
                SourceGlass.Questions("Number High").Visible = False
            Else
                qQuesT.Visible = False
            End If
        End If

        qQuesT = SourceGlass.Questions("Horizontal Bar Type")
        If Not IsNothing(qQuesT) Then
            ' Hidden by default. The No and Always settings force Rectangle, Match Head or Match
            ' Sill without asking. Only YesOptional shows the question, and only when there is a
            ' division.
            qQuesT.Visible = False
            Select Case Jinfo.MatchHeadSillValid
                Case MatchHeadSill.No, MatchHeadSill.YesAlwaysHead, MatchHeadSill.YesAlwaysSill
                    ansTemp = qQuesT.Answers("Rectangle")
                    If Jinfo.MatchHeadSillValid = MatchHeadSill.YesAlwaysHead Then
                        ansTemp = qQuesT.Answers("Match Head")
                    ElseIf Jinfo.MatchHeadSillValid = MatchHeadSill.YesAlwaysSill Then
                        ansTemp = qQuesT.Answers("Match Sill")
                    End If
                    If Not IsNothing(ansTemp) Then
                        qQuesT.SetCurrentAnswerAndAnsweredBy(ansTemp, AnsweredBy.System)
                    End If
                Case MatchHeadSill.YesOptional
                    If Not SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                        qQuesT.Visible = True
                    End If
                Case Else
                    'do nothing
            End Select
        End If

        qQuesT = SourceGlass.Questions("Vertical Bar Type")
        If Not IsNothing(qQuesT) Then
            ' Same scheme for the sides: No forces Rectangle, YesAlwaysSide forces Match Side, and
            ' YesOptional shows the question when there is a division.
            qQuesT.Visible = False
            Select Case Jinfo.MatchSidesValid
                Case MatchSides.YesAlwaysSide, MatchSides.No
                    ansTemp = qQuesT.Answers("Rectangle")
                    If Jinfo.MatchSidesValid = MatchSides.YesAlwaysSide Then
                        ansTemp = qQuesT.Answers("Match Side")
                    End If
                    If Not IsNothing(ansTemp) Then
                        qQuesT.SetCurrentAnswerAndAnsweredBy(ansTemp, AnsweredBy.System)
                    End If
                Case MatchSides.YesOptional
                    If Not SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then 'has to be not none to consider this match sides
                        qQuesT.Visible = True
                    End If
                Case Else
                    'do nothing
            End Select
        End If

        ' First hides every numbered Applied question that exists, counting up from 1 until a name
        ' is missing.
        intGlassNum = 1
        Do While Not SourceGlass.Questions("Vertical Applied " & intGlassNum) Is Nothing
            SourceGlass.Questions("Vertical Applied " & intGlassNum).Visible = False
            intGlassNum += 1
        Loop

        intGlassNum = 1
        Do While Not SourceGlass.Questions("Horizontal Applied " & intGlassNum) Is Nothing
            SourceGlass.Questions("Horizontal Applied " & intGlassNum).Visible = False
            intGlassNum += 1
        Loop

        intGlassNum = 1
        ' Then considers only indexes below the current count. Example: Number High 3 covers
        ' Horizontal Applied 1 and 2. These are shown only for a checkrail set up per bar.
        Do While intGlassNum < CInt(SourceGlass.Questions("Number High").CurrentFloatValue)
            qQuesT = SourceGlass.Questions("Horizontal Applied " & intGlassNum)
            If Not IsNothing(qQuesT) Then
                qQuesT.Visible = False
                If Jinfo.HasCheckrail AndAlso Jinfo.CheckrailSetup = CheckRailSetups.SelectperBar Then
                    qQuesT.Visible = True ' do not let divider type change to none
                End If
            End If
            intGlassNum += 1
        Loop

        ' Vertical Glass

        intGlassNum = 1
        Do While intGlassNum < CInt(SourceGlass.Questions("Number Wide").CurrentFloatValue)
            qQuesT = SourceGlass.Questions("Vertical Applied " & intGlassNum)
            If Not IsNothing(qQuesT) Then
                qQuesT.Visible = False
                If Jinfo.HasCheckrail AndAlso Jinfo.CheckrailSetup = CheckRailSetups.SelectperBar Then
                    qQuesT.Visible = True  ' do not let divider type change to none
                End If
            End If
            intGlassNum += 1
        Loop

        qQuesT = SourceGlass.Questions("Checkrail Orientation")
        If Not IsNothing(qQuesT) Then
            qQuesT.Visible = False
            ' The single checkrail orientation and bar-number questions serve only the setups that
            ' are not per bar, and only when there is a division. The bar number is also excluded
            ' for Diamond.
            If Jinfo.HasCheckrail AndAlso Jinfo.CheckrailSetup <> CheckRailSetups.SelectperBar _
            AndAlso SourceGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                qQuesT.Visible = True
            End If
        End If

        qQuesT = SourceGlass.Questions("Checkrail Bar Number")
        If Not IsNothing(qQuesT) Then
            qQuesT.Visible = False
            If Jinfo.HasCheckrail AndAlso Jinfo.PatternType <> RectangleBasePattern.PatternTypes.Diamond _
            AndAlso Jinfo.CheckrailSetup <> CheckRailSetups.SelectperBar _
            AndAlso SourceGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                qQuesT.Visible = True
            End If
        End If

        qQuesT = SourceGlass.Questions("X Pattern Division Height")

        If Not IsNothing(qQuesT) Then
            qQuesT.Visible = False
            ' Shown only if the joinery allows an X pattern and the pane has a division.
            If Jinfo.XPatternValid AndAlso SourceGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                qQuesT.Visible = True
            End If
        End If

        ' The helpers run after the local rules. Answer validation comes last, so it sees the
        ' final visibility.
        SetBringThroughVisibility(SourceGlass, bolAllDOsSame)

        SetSpecifyVisibility(SourceGlass)

        SetAnswerVisibility(SourceGlass)

        ValidateCurrentAnswers(SourceGlass)


        ' Hides every question in the pattern's own Questions collection, as opposed to the
        ' pane's, after each pane is filtered.
        For Each qQuesT In Questions
            qQuesT.Visible = False
        Next
    End Sub

    Public Overloads Overrides Sub ApplyLayoutForPattern()

        MyBase.ApplyLayoutForPattern()

    End Sub

    ''' <summary>
    ''' The rectangle geometry is applied only after the base step, and only when a grille
    ''' application exists, at least one pane exists, and its display name is not None.
    ''' </summary>
    Public Overrides Sub ApplyGrillePattern(ByVal SourceGlass As Glass)
        Dim bolInvokeRealPattern As Boolean

        MyBase.ApplyGrillePattern(SourceGlass)
        'if grill pattern and not none of pattern value
        bolInvokeRealPattern = False
        If Not Grilleapp Is Nothing And glass.Count > 0 AndAlso _
        Grilleapp.DisplayName <> "None" Then
            bolInvokeRealPattern = True
        End If
        If bolInvokeRealPattern Then
            Call ApplyRectanglePattern(SourceGlass)
        End If
    End Sub

    ''' <summary>
    ''' Factory for the joinery type; GetJoineryTypeForPatternRectangle expects the base to hand
    ''' back an object of this class.
    ''' </summary>
    Public Overrides Function GetJoineryTypeClassForPattern() As BasePatternLibrary.JoineryInfo
        Dim j As RectangleBasePattern.JoineryInfoRectangle
        j = New RectangleBasePattern.JoineryInfoRectangle
        j.PatternJoineryType = BasePatternTypes.Rectangle
        Return j
    End Function

    ''' <summary>
    ''' Builds a fresh rectangle standards object bound to the given pane on each call.
    ''' </summary>
    Public Overrides Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As Glass) As BasePatternLibrary.StandardsProperties
        Return New StandardsPropertiesRectangle(SourceGlass)
    End Function

End Class
