''' <summary>
''' Builds on BasePatternLibrary by letting each base routine run first and then applying local
''' changes, so the local values win. After base question filtering it relabels the division-type
''' answers and the bar-alignment questions and locks the lite-count questions; after base joinery
''' setup it overrides the bar rounding tolerance and, when the grille app's GAI is 5, adds an
''' interior surround. Shared helpers give two-stage rounding, a pass-through to a custom-condition
''' library call, and overloads that find a question from a window, a wrapping or the grille app and
''' return its validated back-end answer name. The remaining overrides do nothing, and
''' GetJoineryTypeClassForPattern returns Nothing.
''' </summary>
Public MustInherit Class PatternLibrary
    Inherits BasePatternLibrary

    Public Overrides Sub GrillePatternQuestionFilteringBase(SourceGlass As [Glass])
        MyBase.GrillePatternQuestionFilteringBase(SourceGlass)
        RenameQA(SourceGlass)
    End Sub

    ''' <summary>
    ''' Every lookup is checked for Nothing, so a glass that lacks any of these questions or answers
    ''' is skipped and not treated as an error.
    ''' </summary>
    Private Sub RenameQA(oG As [Glass])
        Dim oAnswer As Answer
        Dim oQuestion As Question

        Dim strTag As String
        strTag = "Debug Only: "
        oQuestion = Nothing

        oQuestion = oG.Questions("Grille Division Type")
        If Not oQuestion Is Nothing Then
            oAnswer = oQuestion.Answers("Typical")
            If Not oAnswer Is Nothing Then
                oAnswer.DisplayName = "Standard Default Division"
                ' The "Standard" label is written first and replaced only when the current grille
                ' pattern's display name contains "Colonial"; the String.Contains test is
                ' case-sensitive.
                If Not window.Grillepattern Is Nothing Then
                    If window.Grillepattern.DisplayName.Contains("Colonial") Then
                        oAnswer.DisplayName = "Traditional Default Division"
                    End If
                End If
            End If
            oAnswer = oQuestion.Answers("Typical 1")
            If Not oAnswer Is Nothing Then
                oAnswer.DisplayName = "Modern Default Division"
            End If
            oAnswer = oQuestion.Answers("Custom")
            If Not oAnswer Is Nothing Then
                oAnswer.DisplayName = "Specify Division"
            End If
            oAnswer = oQuestion.Answers("Custom Specify")
            If Not oAnswer Is Nothing Then
                oAnswer.DisplayName = "Specify Division & Bar Placement"
            End If
        End If

        oQuestion = oG.Questions("Bring Horizontal Bars Through")
        If Not oQuestion Is Nothing Then oQuestion.DisplayName = "Align Horizontal Bars"
        oQuestion = oG.Questions("Bring Vertical Bars Through")
        If Not oQuestion Is Nothing Then oQuestion.DisplayName = "Align Vertical Bars"

        ' The tag is prepended only when it is not already in the name, so repeated filtering
        ' passes do not stack the prefix; each of the four lite-count questions gets the same tag,
        ' soft lock and hard common lock.
        oQuestion = oG.Questions("Number of Lites") ' it is a hidden question
        If Not oQuestion Is Nothing Then
            If Not oQuestion.DisplayName.Contains(strTag) Then oQuestion.DisplayName = strTag & oQuestion.DisplayName
            oQuestion.Locked = True
            oQuestion.CommonLocked = CommonLock.Hard ' it is a hidden question
        End If
        oQuestion = oG.Questions("Number of Rectangle Lites") ' it is a hidden question
        If Not oQuestion Is Nothing Then
            If Not oQuestion.DisplayName.Contains(strTag) Then oQuestion.DisplayName = strTag & oQuestion.DisplayName
            oQuestion.Locked = True
            oQuestion.CommonLocked = CommonLock.Hard ' it is a hidden question
        End If
        oQuestion = oG.Questions("Number of Radius Lites") ' it is a hidden question
        If Not oQuestion Is Nothing Then
            If Not oQuestion.DisplayName.Contains(strTag) Then oQuestion.DisplayName = strTag & oQuestion.DisplayName
            oQuestion.Locked = True
            oQuestion.CommonLocked = CommonLock.Hard ' it is a hidden question
        End If
        oQuestion = oG.Questions("Number of Spider Lites") ' it is a hidden question
        If Not oQuestion Is Nothing Then
            If Not oQuestion.DisplayName.Contains(strTag) Then oQuestion.DisplayName = strTag & oQuestion.DisplayName
            oQuestion.Locked = True
            oQuestion.CommonLocked = CommonLock.Hard ' it is a hidden question
        End If
    End Sub

    Public Overrides Sub SetJoineryTypeForPattern(SourceWindow As AWindow, SourceGlass As [Glass], ByRef JoineryI As JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        ' Evaluates to 0.0125 and replaces whatever tolerance the base call set.
        JoineryI.RoundBarLocationsTolerance = 100000.0F / 8000000.0F

        If (Grilleapp.GAI = 5) Then
            ' All six surround offsets and widths copy the head offset, so changing that one
            ' literal moves every side together.
            With JoineryI.InteriorGrilles.SurroundSettings
                .HasSurround = True
                .SurroundHeadOffsetfromDLO = 0.34375F
                .SurroundSideOffsetfromDLO = .SurroundHeadOffsetfromDLO
                .SurroundSillOffsetfromDLO = .SurroundHeadOffsetfromDLO
                .SurroundHeadWidth = .SurroundHeadOffsetfromDLO
                .SurroundSideWidth = .SurroundHeadOffsetfromDLO
                .SurroundSillWidth = .SurroundHeadOffsetfromDLO
            End With
            ' The LightSpeed offsets are read after the With block, so they pick up the surround
            ' head offset just assigned.
            JoineryI.LightSpeedHeightOffset = JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO
            JoineryI.LightSpeedWidthOffset = JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO
        End If
    End Sub

    ''' <summary>
    ''' Snaps Number to a 0.00001 grid first, then to the nearest multiple of RoundTolerance. For
    ''' example, 2.3 with tolerance 0.5 gives 2.3 / 0.5 = 4.6, which rounds to 5, so the result is
    ''' 2.5. Math.Round uses banker's rounding by default, so 2.25 gives 4.5, which rounds to 4, and
    ''' the result is 2.0.
    ''' </summary>
    Public Shared Function RoundNearest(Number As Single, RoundTolerance As Single) As Single
        'Example
        'rounds given number to nearest 5 
        'And is designed to avoid problems is division by a number <1
        'ideally if tolerance is <1 then Number must be devided by tolerance to avoid problems with the following divisions

        ' High Resoloution Rounding
        Dim tolerance As Double = 0.00001

        Dim inter As Double
        inter = Math.Round((Number / tolerance)) * tolerance
        Dim numberRounded As Single
        ' The division is done in Double, so a RoundTolerance of zero does not throw; the result
        ' becomes NaN.
        numberRounded = CSng(Math.Round(inter / RoundTolerance) * RoundTolerance)
        Return numberRounded
    End Function

    Public Shared Function CallCustomConditionLibrary(FunctionName As String, oWindow As Window) As Boolean
        ' The library call returns an Object, and the assignment converts it to Boolean; the
        ' window is passed along with the function name in the argument array.
        CallCustomConditionLibrary = oWindow.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", New Object() {FunctionName, oWindow})
    End Function


    ''' <summary>
    ''' Returns "" when the window or the group is missing; a missing question within the group is
    ''' handed on as Nothing, and the Question overload then returns "".
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(oW As AWindow, strQG As String, strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oW Is Nothing Then
            Dim oQG As QuestionGroup
            Dim oQ As Question

            oQG = oW.QuestionGroups(strQG)
            If Not oQG Is Nothing Then
                oQ = oQG.Questions(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup path as the window overload, but starting from the wrapping's question groups.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(oWrap As VSAWrapping, strQG As String, strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oWrap Is Nothing Then
            Dim oQG As QuestionGroup
            Dim oQ As Question

            oQG = oWrap.QuestionGroups(strQG)
            If Not oQG Is Nothing Then
                oQ = oQG.Questions(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The grille app's questions are searched directly, with no group, and an empty collection
    ''' short-circuits to "".
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(oGrilleApp As AGrilleApp, strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oGrilleApp Is Nothing Then
            If oGrilleApp.Questions.Count > 0 Then
                Dim oQ As Question
                oQ = oGrilleApp.Questions(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    Public Shared Function GetQuestionCurrentBackEndValue(oQ As Question, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oQ Is Nothing Then
            ' Ensure that the current answer is validated
            ' The value is set based on the current answer
            ' This routine may not be running on the same iteration that
            ' the QuestionFiltering loop set the Current answer
            ' We need to force a validation to return back to us the correct
            ' back end value
            ValidateCurrentAnswer(oQ)

            ' strStringValue is assigned before the visibility test, so the ByRef output holds the
            ' back-end name even when the function returns "" for a hidden question.
            strStringValue = oQ.CurrentAnswerBackendName
            If bCheckVisiblity Then
                ' A question counts as visible when it is visible itself or when its common logic
                ' value is Yes; either condition is enough.
                If oQ.Visible = True Or oQ.CommonLogicValue = CommonLogicValues.Yes Then
                    Return strStringValue
                End If
            Else
                Return strStringValue
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' With no Return statement, this override yields Nothing to callers.
    ''' </summary>
    Public Overrides Function GetJoineryTypeClassForPattern() As JoineryInfo
    End Function

    Public Overrides Function GetStandardsPropertiesClassForPattern(SourceGlass As [Glass]) As StandardsProperties

    End Function

    Public Overrides Sub SetSpecifyValues(SourceGlass As [Glass])
    End Sub

    Public Overrides Sub SetSpecifyVisibility(SourceGlass As [Glass])
    End Sub

    Public Overrides Sub ValidateSpecifyOptions(SourceGlass As [Glass], ChangedQuestion As Question, OrigQuestion As Question)
    End Sub
End Class
