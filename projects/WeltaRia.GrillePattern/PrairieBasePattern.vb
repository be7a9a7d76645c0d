' Adds Prairie-specific grille logic on top of the shared pattern library, reacting when one
' glass's question changes. QuestionChangeLogicForPattern first runs the base logic, then finds
' the glass that owns the changed question and reads its Prairie joinery standards through the
' typed helpers. Depending on the question and those standards, it updates related questions on
' that glass, copies the answer to the other glasses in this window, and then to the glasses of
' every window after this one in grilleEngine.Windows. Answers written here are marked as answered
' by the pattern library.
Imports System.Windows.Forms
Imports ZALDETIA.ZALDETIAException
Imports WeltaRia
Imports WeltaRia.GrillePattern.ApplicationExtensions
Imports WeltaRia.GrillePattern.BasePatternLibrary

Imports System.math



Imports WeltaRia.GrillePattern.Patterns

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' TryCast yields Nothing when the base joinery info is not the Prairie type, so callers that
    ''' dereference the result rely on Prairie patterns always getting JoineryInfoPrairie.
    ''' </summary>
    Protected Function GetJoineryTypeForPatternPrairie(ByVal SourceGlass As Glass) As JoineryInfoPrairie
        Return TryCast(MyBase.GetJoineryTypeForPattern(SourceGlass), JoineryInfoPrairie)
    End Function

    ''' <summary>
    ''' Same typed wrapper as above for the standard pattern properties; a non-Prairie result comes
    ''' back as Nothing rather than throwing.
    ''' </summary>
    Protected Function GetStandardPatternPropertiesPrairie(ByVal SourceGlass As Glass) As StandardsPropertiesPrairie
        Return TryCast(MyBase.GetStandardPatternProperties(SourceGlass), StandardsPropertiesPrairie)
    End Function


    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()
    End Sub

    ''' <summary>
    ''' Runs the base logic before any Prairie rule, so the answers set here take precedence over
    ''' whatever the base logic wrote for the same questions.
    ''' </summary>
    Public Overrides Sub QuestionChangeLogicForPattern(ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
        MyBase.QuestionChangeLogicForPattern(ChangedQuestion, OrigQuestion)

        Dim nQuestionsChanged As Int32
        Dim bAllQuestionsAreTheSame As Boolean

        Dim g As Glass = Nothing
        Dim MyStandards As JoineryInfoPrairie = Nothing

        ' Matches by reference: the glass whose question of the same BackendName is the very
        ' ChangedQuestion object is the owner, and its standards drive the rest of the method.
        If glass.Count > 0 Then
            For Each g In glass
                If ChangedQuestion Is g.Questions(ChangedQuestion.BackendName) Then
                    MyStandards = GetJoineryTypeForPatternPrairie(g)
                    Exit For
                End If
            Next
        End If
        ' When no glass owns the question, the first glass's standards are used instead.
        If MyStandards Is Nothing Then MyStandards = GetJoineryTypeForPatternPrairie(glass(0))

        ' The flag stays True only when the owning glass is the first in the collection, and
        ' nQuestionsChanged counts the glasses before it. After Exit For, g is left on the owning
        ' glass, and every later g reference uses that glass.
        bAllQuestionsAreTheSame = True

        For Each g In glass
            If ChangedQuestion Is g.Questions(ChangedQuestion.BackendName) Then
                Exit For
            Else
                bAllQuestionsAreTheSame = False
                nQuestionsChanged = nQuestionsChanged + 1
            End If
        Next

        Dim Q As Question
        Dim w As Window
        Dim MyStds As JoineryInfoPrairie


        ' Names are upper-cased on both sides, so this Select ignores case, unlike the exact-case
        ' comparisons further down.
        Select Case UCase$(ChangedQuestion.BackendName)
            Case UCase$("Grille Division Type")
                ' InStr with CompareMethod.Text matches "Typical" anywhere in the answer
                ' regardless of case, e.g. "typical 2x2".
                If InStr(ChangedQuestion.CurrentStringValue, "Typical", CompareMethod.Text) > 0 Then
                    SetStandardNum(g)
                ElseIf UCase$(ChangedQuestion.CurrentStringValue) = UCase$("None") Then

                End If

            Case UCase$("Horizontal Bar Daylight Opening")

                ' With the unanswered workflow allowed, a negative vertical value is left as it
                ' is. Otherwise the vertical daylight opening on the same glass follows the
                ' horizontal one.
                If MyStandards.AllowUnansweredWorkflow AndAlso g.Questions("Vertical Bar Daylight Opening").CurrentFloatValue < 0 Then
                    'no change necessary in this mode for ISD
                Else
                    g.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(ChangedQuestion.CurrentFloatValue, AnsweredBy.PatternLibrary)
                End If


            Case UCase$("Bring Horizontal Bars Through"), UCase$("Bring Vertical Bars Through")

                If ChangedQuestion.CurrentStringValue = "No" Then

                End If

        End Select
        ' Maps the standards' start and end points to a Custom Specify Type answer. Only the three
        ' listed pairs set it; any other combination leaves the answer unchanged.
        If ChangedQuestion.BackendName = "Grille Division Type" And ChangedQuestion.CurrentStringValue = "Custom" Then
            Select Case MyStandards.DivisionStartPoint
                Case BasePatternLibrary.DivisionStartPointEnum.END_OF_STRAIGHTLINE
                    Select Case MyStandards.DivisionEndPoint
                        Case DivisionType.DaylightOpening

                            g.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(g.Questions("Custom Specify Type").Answers("Daylight Opening"), AnsweredBy.PatternLibrary)

                    End Select
                Case BasePatternLibrary.DivisionStartPointEnum.OS_UNIT
                    Select Case MyStandards.DivisionEndPoint
                        Case DivisionType.Layout
                            g.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(g.Questions("Custom Specify Type").Answers("CL Coordinates from Glass"), AnsweredBy.PatternLibrary)

                    End Select

                Case BasePatternLibrary.DivisionStartPointEnum.CENTERLINE
                    Select Case MyStandards.DivisionEndPoint
                        Case DivisionType.Layout
                            g.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(g.Questions("Custom Specify Type").Answers("CL Coordinates from OS Unit"), AnsweredBy.PatternLibrary)

                    End Select
            End Select

        End If
        ' Propagation to sibling glasses happens only when the change came from the first glass,
        ' so edits on later glasses stay local.
        If bAllQuestionsAreTheSame Then
            If MyStandards.AllDOsSame Then

                ' The flag is still True on the first pass, so the first glass (the owner) is
                ' skipped; it is cleared at the end of each pass so every later glass gets the
                ' copied value.
                For Each gl As Glass In glass
                    If bAllQuestionsAreTheSame = False Then
                        Q = gl.Questions(ChangedQuestion.BackendName)
                        Select Case Q.QuestionType
                            Case QuestionTypes.Integer, QuestionTypes.IntegerDropDown
                                Q.SetCurrentAnswerAndAnsweredBy(Q.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.PatternLibrary)
                            Case QuestionTypes.Float
                                Q.SetCurrentFloatValueAndAnsweredBy(ChangedQuestion.CurrentFloatValue, AnsweredBy.PatternLibrary)
                            Case QuestionTypes.SimpleString
                                Q.SetCurrentStringValueAndAnsweredBy(ChangedQuestion.CurrentStringValue, AnsweredBy.PatternLibrary)
                        End Select
                        ' Passing Q as both arguments means that, if this call reaches this method
                        ' again, the final ChangedQuestion IsNot OrigQuestion block is skipped.
                        ' Because Q's glass is not first, propagation is skipped too, which stops
                        ' the copying from recursing.
                        If MyStandards.ReorderGlass Then ReorderGlass(True)
                        QuestionChangeLogic(Q, Q)
                        If MyStandards.ReorderGlass Then ReorderGlass()
                    End If

                    bAllQuestionsAreTheSame = False
                Next

            Else


                ' Without AllDOsSame, only the division type is copied to the other glasses.
                ' Integer answers of "None" are not copied, while float and string questions
                ' always are.
                Select Case ChangedQuestion.BackendName
                    Case "Grille Division Type"
                        For Each g In glass
                            If bAllQuestionsAreTheSame = False Then
                                Q = g.Questions(ChangedQuestion.BackendName)
                                If Q.QuestionType = QuestionTypes.Integer Or Q.QuestionType = QuestionTypes.IntegerDropDown Then
                                    If ChangedQuestion.CurrentStringValue <> "None" Then
                                        Q.SetCurrentAnswerAndAnsweredBy(Q.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.PatternLibrary)
                                    End If
                                ElseIf Q.QuestionType = QuestionTypes.Float Then
                                    Q.SetCurrentFloatValueAndAnsweredBy(ChangedQuestion.CurrentFloatValue, AnsweredBy.PatternLibrary)
                                Else
                                    Q.SetCurrentStringValueAndAnsweredBy(ChangedQuestion.CurrentStringValue, AnsweredBy.PatternLibrary)
                                End If
                            End If

                            bAllQuestionsAreTheSame = False
                        Next

                End Select


            End If

        End If

        ' This block is skipped when both arguments are the same object, as in the recursive
        ' QuestionChangeLogic(Q, Q) calls above.
        If ChangedQuestion IsNot OrigQuestion Then


            Select Case ChangedQuestion.BackendName
                Case "Horizontal Bar Daylight Opening", "Vertical Bar Daylight Opening", "Grille Bar Spacing"
                    For Each gl As Glass In glass

                        ' The owner is recognised by matching StartX and StartY rather than by
                        ' reference, so another glass at the same start point would also be
                        ' skipped.
                        If gl.StartX = g.StartX And gl.StartY = g.StartY Then
                            'this glass was changed; don't change again
                        Else
                            Q = gl.Questions(ChangedQuestion.BackendName)
                            Q.SetCurrentFloatValueAndAnsweredBy(ChangedQuestion.CurrentFloatValue, AnsweredBy.PatternLibrary)
                            'note:  cannot change this for the glass changed by the user...the question is not enabled in the method above
                            Select Case ChangedQuestion.BackendName
                                Case "Horizontal Bar Daylight Opening"
                                    gl.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(ChangedQuestion.CurrentFloatValue, AnsweredBy.PatternLibrary)
                            End Select
                        End If

                        MyStds = Nothing
                        MyStds = GetJoineryTypeForPatternPrairie(g)
                        ' The cap comes from the owner's standards and is applied to every glass,
                        ' the owner included. For example, with MaxDaylightOpening 10 a vertical
                        ' opening of 12 becomes 10, while a cap of 0 or less turns clamping off.
                        If MyStds.MaxDaylightOpening > 0 Then
                            'theoreticaly this is set to green, indicating it's a build-out.  However, you can't add additional options over the normal maximums...
                            If gl.Questions("Vertical Bar Daylight Opening").CurrentFloatValue > MyStds.MaxDaylightOpening Then gl.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(MyStds.MaxDaylightOpening, AnsweredBy.PatternLibrary)
                            If gl.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue > MyStds.MaxDaylightOpening Then gl.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(MyStds.MaxDaylightOpening, AnsweredBy.PatternLibrary)
                        End If

                    Next

                    ' Windows are walked in engine order, and only glasses in windows after this
                    ' one are updated. For windows A, B (this one) and C, only C changes.
                    If ChangedQuestion.Visible Then
                        Dim bOpenLights As Boolean = False
                        Dim bFoundOurWindow As Boolean = False
                        For Each w In grilleEngine.Windows
                            If w Is window Then bFoundOurWindow = True
                            If bOpenLights Then
                                For Each gl As Glass In w.glass
                                    ' Each value is taken from the owning glass g and written only
                                    ' where the target glass has that question. The vertical
                                    ' opening is copied only when that glass's Bring Vertical Bars
                                    ' Through answer is exactly "No".
                                    If gl.Questions("Horizontal Bar Daylight Opening") IsNot Nothing Then gl.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(g.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue, AnsweredBy.PatternLibrary)
                                    If gl.Questions("Vertical Bar Daylight Opening") IsNot Nothing Then
                                        If Not IsNothing(gl.Questions("Bring Vertical Bars Through")) AndAlso gl.Questions("Bring Vertical Bars Through").CurrentStringValue = "No" Then
                                            gl.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(g.Questions("Vertical Bar Daylight Opening").CurrentFloatValue, AnsweredBy.PatternLibrary)
                                        End If
                                    End If
                                    If gl.Questions("Grille Bar Spacing") IsNot Nothing Then gl.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(g.Questions("Grille Bar Spacing").CurrentFloatValue, AnsweredBy.PatternLibrary)

                                Next
                            End If
                            ' bOpenLights is set after the window has been processed, so this
                            ' window's own glasses are never rewritten by this loop.
                            If bFoundOurWindow Then bOpenLights = True
                        Next
                    End If

            End Select
        End If

    End Sub



End Class
