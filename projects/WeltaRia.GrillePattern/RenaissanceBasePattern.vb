' Drives the Renaissance grille patterns for a window made of one or more glass panes, each with
' its own question set. When a question changes, QuestionChangeLogicForPattern re-defaults spokes
' and, for changes made on the first pane, copies the division and size answers to the other
' panes. GrillePatternQuestionFiltering then decides for each pane which questions and answers are
' visible or locked, from its shape, its joinery info and its division type. ApplyGrillePattern
' validates specify options and draws the pattern only when a division type is chosen.
' ValidateConfigurationIsStandard and CalcNumLites both pass their values to a CalcNumLites
' overload that returns lite counts through output arguments, and store the results on the pane.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.ErrorHandling


''' The base pattern for all of the common functions within the
''' Renaissance patterns.
Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

    Public RecallValidateSpecifyOptions As Boolean = False
    Private blnFlankerPAOverwritten As Boolean

#Region " Patterns specific joinery and standard properties info class "

    ''' <summary>
    ''' Narrows the base joinery info to the Renaissance type. TryCast yields Nothing when the base
    ''' returns another type, so the callers in this class rely on the pattern supplying
    ''' JoineryInfoRenaissance.
    ''' </summary>
    Protected Function GetJoineryTypeForPatternRenaissance(ByVal SourceGlass As Glass) As JoineryInfoRenaissance
        Return TryCast(MyBase.GetJoineryTypeForPattern(SourceGlass), JoineryInfoRenaissance)
    End Function

    ''' <summary>
    ''' Narrows the base standard properties in the same way, and yields Nothing when the base
    ''' object is not StandardsPropertiesRenaissance.
    ''' </summary>
    Protected Function GetStandardPatternPropertiesRenaissance(ByVal SourceGlass As Glass) As StandardsPropertiesRenaissance
        Return TryCast(MyBase.GetStandardPatternProperties(SourceGlass), StandardsPropertiesRenaissance)
    End Function

#End Region


    Public Overrides Sub InitializeForPattern()


        MyBase.InitializeForPattern()

    End Sub

#Region " Init the Query model "

    ''' Question Change Logic functions for the main pattern
    Public Overrides Sub QuestionChangeLogicForPattern(ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)

        MyBase.QuestionChangeLogicForPattern(ChangedQuestion, OrigQuestion)

        Dim iAnsCnt As Integer
        Dim bCheckIfMD As Boolean
        Dim oGlass As Glass = Nothing
        ' The null check below skips the spoke defaulting when no owning pane is returned for
        ' ChangedQuestion.
        oGlass = FindQuestionOnGlass(ChangedQuestion, Me.glass)

        If Not oGlass Is Nothing AndAlso
            Not ChangedQuestion Is Nothing AndAlso
            Not OrigQuestion Is Nothing AndAlso
            ((ChangedQuestion.BackendName = "Number Wide") Or (ChangedQuestion.BackendName = "Number Of Radius Bars")) Then

            Dim patternConfig As String = oGlass.Questions("Pattern Configuration").CurrentStringValue
            ' Spokes are re-defaulted from Number Wide whenever Number Wide or Number Of Radius
            ' Bars changes, except for the listed configurations, which are left alone here. CType
            ' to Integer rounds half to even, so a Number Wide of 3.5 passes 4.
            Select Case patternConfig
                Case "Closed Hub", "Solid Hub", "Ladder", "Border", "Split Hub", "Ladder Prairie"

                Case Else
                    Call DefaultNumSpokes(oGlass, CType(oGlass.Questions("Number Wide").CurrentFloatValue, Integer))

            End Select


        End If

        bCheckIfMD = False
        iAnsCnt = 0
        Dim oTmpQuestion As Question = Nothing

        ' bCheckIfMD ends True only when ChangedQuestion is the same object as the matching
        ' question on Glass(0). Any earlier pane that does not hold it clears the flag, and the
        ' loop stops at the owner. With no panes the flag stays True, and if no pane owns the
        ' question it ends False. iAnsCnt ends as the owner's index.
        bCheckIfMD = True
        For Each oGlass In Me.Glass
            If oGlass.Questions(ChangedQuestion.BackendName) Is ChangedQuestion Then
                Exit For
            Else
                bCheckIfMD = False
            End If
            iAnsCnt = iAnsCnt + 1
        Next

        If bCheckIfMD Then

            Dim joineryInfo As JoineryInfoRenaissance

            ' Only these three answers propagate from the first pane to the others. The Bring
            ' Through questions are matched but get no action.
            Select Case ChangedQuestion.BackendName
                Case "Grille Division Type", "Number Wide", "Number High"

                    For Each oGlass In Me.Glass
                        joineryInfo = GetJoineryTypeForPatternRenaissance(oGlass)
                        ' bCheckIfMD is reused as a first-pass marker. It is still True for
                        ' Glass(0), the source pane, which is therefore skipped, and it is cleared
                        ' at the bottom of every pass so each later pane is processed.
                        If Not bCheckIfMD Then
                            oTmpQuestion = oGlass.Questions(ChangedQuestion.BackendName)
                            If Not IsNothing(oTmpQuestion) Then


                                ' Set Answer' if not globally assigned
                                Dim objAnswer As Answer = oTmpQuestion.Answers(ChangedQuestion.CurrentAnswer.BackendName)
                                ' The copied answer is matched by backend name. When a circle pane
                                ' follows a non-circle first pane, and the joinery is
                                ' NumberHighByRectangle with High_HorzDiv_At_Left, the Number High
                                ' answer name becomes the first pane's Number High plus one plus
                                ' its radius bar count. For example, Number High 2 with 3 radius
                                ' bars selects answer "6". If that answer does not exist, the
                                ' plain name match is kept.
                                If ChangedQuestion.BackendName = "Number High" And Not Me.glass(0).GlassShape = WindowTypes.Circle And oGlass.GlassShape = WindowTypes.Circle Then
                                    Dim circleAnswer As Answer = Nothing
                                    If joineryInfo.HorizontalDivisionReference = HorizontalDivisionReference.NumberHighByRectangle AndAlso joineryInfo.WideHighReference = WideHighReference.High_HorzDiv_At_Left Then
                                        circleAnswer = oTmpQuestion.Answers(CStr(CInt(ChangedQuestion.CurrentAnswer.BackendName) + 1 + CInt(Me.glass(0).Questions("Number Of Radius Bars").CurrentFloatValue)))
                                    End If

                                    If Not circleAnswer Is Nothing Then
                                        objAnswer = circleAnswer
                                    End If
                                End If
                                ' Unlocked panes take the answer when a match exists, then rerun
                                ' the change logic on their own question. If that rerun reaches
                                ' this override, the ownership test finds the question off
                                ' Glass(0), so it is not copied onward.
                                If Not oTmpQuestion.Locked Then
                                    If Not objAnswer Is Nothing Then
                                        oTmpQuestion.SetCurrentAnswerAndAnsweredBy(objAnswer, AnsweredBy.System)
                                    End If

                                    QuestionChangeLogic(oTmpQuestion, oTmpQuestion)

                                Else
                                    ' Locked panes accept only a Grille Division Type change to an
                                    ' answer other than "None". Locked Number Wide and Number High
                                    ' answers stay as they are.
                                    Select Case ChangedQuestion.BackendName
                                        Case "Grille Division Type"

                                            If ChangedQuestion.CurrentAnswer.BackendName <> "None" Then
                                                If Not objAnswer Is Nothing Then
                                                    oTmpQuestion.SetCurrentAnswerAndAnsweredBy(objAnswer, AnsweredBy.System)
                                                    QuestionChangeLogic(oTmpQuestion, oTmpQuestion)
                                                End If
                                            End If

                                    End Select
                                End If

                            End If
                        End If
                        bCheckIfMD = False

                    Next

                Case "Bring Vertical Bars Through", "Bring Horizontal Bars Through"


            End Select
        End If


    End Sub

#End Region

#Region " Per Window Grille Pattern Question filtering "

    ''' Overrides which set the visiblity and locking of questions on each glass once a pattern is selected.
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal oGlass As Glass)

        MyBase.GrillePatternQuestionFiltering(oGlass)

        Dim oAnswer As Answer
        Dim oQuestion As Question
        Dim fNumLites As Single
        Dim iTotalGlass As Integer = Me.Glass.Count
        Dim bfirstGlass As Boolean
        Dim joineryInfo As JoineryInfoRenaissance

        Dim iFirstXGlass As Integer = 1
        joineryInfo = GetJoineryTypeForPatternRenaissance(oGlass)

        ' bfirstGlass is True for a single-pane window or for Glass(0). It later decides whether a
        ' Typical division type may stay editable.
        bfirstGlass = True
        If Me.Glass.Count >= 2 Then
            If oGlass Is Me.Glass(0) Then
                bfirstGlass = True
            Else
                bfirstGlass = False

            End If
        End If

        ' On a single-pane window the "None" division answer is hidden. With several panes it is
        ' visible, except on a pane at the same start position as the last pane. There it shows
        ' only if some pane scanned before the first pane at that position already has a division
        ' type other than "None".
        If Me.Glass.Count > 1 Then
            Dim bValid As Boolean = True
            If Me.Glass(Me.Glass.Count - 1).StartX = oGlass.StartX And Me.Glass(Me.Glass.Count - 1).StartY = oGlass.StartY Then
                bValid = False
                For i As Integer = 0 To Me.Glass.Count - 1
                    If Me.Glass(i).StartX = oGlass.StartX And Me.Glass(i).StartY = oGlass.StartY Then
                        Exit For
                    End If
                    If Me.Glass(i).Questions("Grille Division Type").CurrentStringValue <> "None" Then
                        bValid = True
                        Exit For
                    End If

                Next
            End If

            oGlass.Questions("Grille Division Type").Answers("None").Visible = bValid

        Else
            oGlass.Questions("Grille Division Type").Answers("None").Visible = False
        End If

        Dim enumWindowType As WindowTypes
        ' A pane with no shape of its own (WindowTypes.Null) takes the window's type.
        If oGlass.GlassShape = WindowTypes.Null Then
            enumWindowType = Me.window.WindowType
        Else
            enumWindowType = oGlass.GlassShape
        End If

        Dim bIsCircleSegOrDia As Boolean
        Select Case enumWindowType
            Case WindowTypes.Circle, WindowTypes.Dia, WindowTypes.Seg
                bIsCircleSegOrDia = True
            Case Else
                bIsCircleSegOrDia = False
        End Select

        ' Shapes other than Circle, Dia and Seg are forced to the "None" division type and locked,
        ' overriding the visibility set above. The later unlock loop skips the division type, so
        ' this lock survives.
        If Not bIsCircleSegOrDia Then
            oQuestion = oGlass.Questions("Grille Division Type")
            oAnswer = oQuestion.Answers("None")
            oAnswer.Visible = True
            oQuestion.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.System)
            oQuestion.Locked = True
        End If

        oGlass.Questions("Grille Division Type").Visible = True


        If joineryInfo.CustomSpecifyValid Then
            oGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = True
        Else
            oGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
        End If

        ' Before executing the question validation messages determine what the current answer is
        ' for "Grille Division Type" and verify that answer is visible.
        ValidateCurrentAnswer(oGlass.Questions("Grille Division Type"))

        ' InStr matches "Typical" anywhere in the answer text. When the joinery sets
        ' LockMultiDLODivisionType, panes after the first also get the division type locked, which
        ' leaves it editable only on the first pane.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            ' If a typical division type is selected then all questions must be locked except for the division type
            For Each oQuestion In oGlass.Questions
                If Not UCase(oQuestion.BackendName) = UCase("Grille Division Type") Then
                    oQuestion.Locked = True
                ElseIf Not bfirstGlass AndAlso joineryInfo.LockMultiDLODivisionType Then
                    oQuestion.Locked = True
                End If
            Next
        Else
            ' If it is not a typical division type then unlock those questions needed so that any
            ' custom divisions can be applied.
            For Each oQuestion In oGlass.Questions
                If Not UCase(oQuestion.BackendName) = UCase("Grille Division Type") Then
                    oQuestion.Locked = False
                End If
            Next
        End If

        ' UCase makes this test case-insensitive, unlike the exact "None" test in
        ' ApplyGrillePattern. All the visibility rules in this branch apply only when a division
        ' is chosen.
        If UCase(oGlass.Questions("Grille Division Type").CurrentStringValue) <> "NONE" Then
            joineryInfo = GetJoineryTypeForPatternRenaissance(oGlass)
            fNumLites = oGlass.Questions("Number High").CurrentFloatValue
            If joineryInfo.WideHighReference = WideHighReference.High_HorzDiv_At_Center Then
                fNumLites += 1
            End If


            ' Circle panes hide Pattern Configuration. Other shapes show it and offer Solid Hub
            ' only when the joinery's SolidHubSettings allow it.
            Select Case enumWindowType
                Case WindowTypes.Circle
                    oGlass.Questions("Pattern Configuration").Visible = False
                Case Else
                    oGlass.Questions("Pattern Configuration").Visible = True
                    oGlass.Questions("Pattern Configuration").Answers("Solid Hub").Visible = joineryInfo.SolidHubSettings.SolidHubValid
            End Select


            oGlass.Questions("Number Wide").Visible = True
            oGlass.Questions("Number High").Visible = True

            ' This runs after the Typical lock loop, so the joinery can reopen Number High even on
            ' a Typical pane.
            If joineryInfo.UnlockLowerPattern Then
                oGlass.Questions("Number High").Locked = False
            End If

            Dim patternConfig As String = oGlass.Questions("Pattern Configuration").CurrentStringValue
            Select Case patternConfig
                Case "Closed Hub", "Solid Hub", "Split Hub"

                    Select Case enumWindowType
                        Case WindowTypes.Circle

                        Case Else
                            Dim NumHorDivs As Single
                            NumHorDivs = 0
                            Select Case joineryInfo.HorizontalDivisionReference
                                Case HorizontalDivisionReference.NumberHigh_At_Center
                                    NumHorDivs = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 1
                                Case HorizontalDivisionReference.NumberHigh_At_Side
                                    NumHorDivs = 0
                                Case HorizontalDivisionReference.NumberHighByRectangle
                                    NumHorDivs = 0
                            End Select

                            If joineryInfo.WideHighReference = WideHighReference.High_HorzDiv_At_Center And NumHorDivs > 0 Then
                                NumHorDivs -= 1
                            End If


                    End Select
            End Select

            oGlass.Questions("Number Of Radius Bars").Visible = True

            ' For hub configurations the radius bar count is derived from Number Wide and then
            ' locked. Seg uses Number Wide minus one at High_HorzDiv_At_Left and Number Wide
            ' itself otherwise, so Number Wide 4 gives 3 or 4. Other shapes use Number Wide/2 - 1
            ' at left and (Number Wide+1)/2 - 1 otherwise, with CInt rounding halves to even. So
            ' Number Wide 5 gives 2 either way, and Number Wide 4 gives 1 or 2.
            Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                Case "Closed Hub", "Solid Hub", "Split Hub"
                    Select Case enumWindowType
                        Case WindowTypes.Seg
                            If joineryInfo.WideHighReference = WideHighReference.High_HorzDiv_At_Left Then
                                iFirstXGlass = CInt(oGlass.Questions("Number Wide").CurrentFloatValue - 1)
                            Else
                                iFirstXGlass = CInt(oGlass.Questions("Number Wide").CurrentFloatValue + 1 - 1)

                            End If
                            'set the radial bar to true

                            oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Of Radius Bars").Answers(CStr(iFirstXGlass)), AnsweredBy.System)
                            oGlass.Questions("Number Of Radius Bars").Locked = True

                        ' Circle panes also pass through this halving branch before their radius
                        ' bar question is hidden below.
                        Case Else
                            If joineryInfo.WideHighReference = WideHighReference.High_HorzDiv_At_Left Then
                                iFirstXGlass = CInt(oGlass.Questions("Number Wide").CurrentFloatValue / 2 - 1)
                            Else
                                iFirstXGlass = CInt(((oGlass.Questions("Number Wide").CurrentFloatValue + 1) / 2 - 1))

                            End If
                            'set the radial bar to true
                            oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Of Radius Bars").Answers(CStr(iFirstXGlass)), AnsweredBy.System)
                            oGlass.Questions("Number Of Radius Bars").Locked = True


                    End Select
            End Select


            Select Case enumWindowType
                Case WindowTypes.Circle
                    oGlass.Questions("Number Of Radius Bars").Visible = False
            End Select

            ' Spokes are hidden on circles. On other shapes the spoke count of "1" is offered only
            ' for Seg.
            Select Case enumWindowType
                Case WindowTypes.Circle
                    oGlass.Questions("Number of Spokes").Visible = False
                Case Else
                    oQuestion = oGlass.Questions("Number of Spokes")
                    If Not IsNothing(oQuestion) Then
                        oQuestion.Visible = True
                        oAnswer = oQuestion.Answers("1")
                        If Not IsNothing(oAnswer) Then
                            Select Case enumWindowType
                                Case WindowTypes.Seg
                                    oAnswer.Visible = True
                                Case WindowTypes.Dia
                                    oAnswer.Visible = False
                                Case Else
                                    oAnswer.Visible = False
                            End Select
                        End If
                    End If

            End Select

            ' Grille Bar Spacing is shown only for the Ladder Prairie configuration.
            Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                Case "Ladder Prairie"
                    oGlass.Questions("Grille Bar Spacing").Visible = True
                Case Else
                    oGlass.Questions("Grille Bar Spacing").Visible = False
            End Select

        Else
            ' With no division, every pane question except the division type is hidden. Any lock
            ' states set above are left unchanged.
            For Each oQuestion In oGlass.Questions
                If Not oQuestion.BackendName = "Grille Division Type" Then
                    oQuestion.Visible = False
                End If
            Next
        End If

        ' These helper passes run after all the rules above, so their settings win where they
        ' overlap. SetBringThroughVisibility runs both before and after SetSpecifyVisibility.
        Call SetAnswerVisibility(oGlass)
        Call SetBringThroughVisibility(oGlass)
        Call SetSpecifyVisibility(oGlass)
        Call SetBringThroughVisibility(oGlass)

        ' Hide all of the questions on the pattern.
        For Each oQuestion In Me.Questions
            ' Pattern-level questions in Me.Questions are hidden on every pass, so only per-pane
            ' questions remain visible.
            oQuestion.Visible = False
        Next oQuestion

    End Sub

#End Region

#Region " Apply the pattern "

    ''' Override which visualy applies the Renaissanc pattern to the glass.
    Public Overrides Sub ApplyLayoutForPattern()

        MyBase.ApplyLayoutForPattern()


        For Each oGlass As Glass In Me.Glass
        Next oGlass

    End Sub

    ''' Function which applies the Renaissanc pattern to the glass.
    Public Overrides Sub ApplyGrillePattern(ByVal SourceGlass As Glass)

        MyBase.ApplyGrillePattern(SourceGlass)

        Dim jp As JoineryInfoRenaissance

        jp = GetJoineryTypeForPatternRenaissance(SourceGlass)

        ' Validate the specify answers.
        ValidateSpecifyOptions(SourceGlass)

        ' If the user has selected a grille division pattern.
        If SourceGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then

            ' Drawing happens only when the division type is not exactly "None". Specify options
            ' are still validated even when nothing is drawn.
            ApplyRenaissancePattern(SourceGlass)

        End If

    End Sub

#End Region

#Region " Validate Standard Configuration "

    ''' Function which reads the grille pattern properties for this pattern and applies them to the Standard Number Wide, Standard Number High,
    ''' Standard Number of Radius Bars, and the Standard Number of Lites fields on the glass.
    Public Overrides Sub ValidateConfigurationIsStandard(ByVal SourceGlass As Glass)

        MyBase.ValidateConfigurationIsStandard(SourceGlass)

        Dim oQuestion As Question = Nothing
        Dim oStdProps As StandardsPropertiesRenaissance = Nothing

        ' Each Standard question below is optional and is skipped when absent from the pane.
        oStdProps = GetStandardPatternPropertiesRenaissance(SourceGlass)

        ' Set the value of the "Standard Number Wide"
        oQuestion = SourceGlass.Questions("Standard Number Wide")
        If Not oQuestion Is Nothing Then
            oQuestion.SetCurrentFloatValueAndAnsweredBy(oStdProps.NumberWide, AnsweredBy.System)
        End If

        ' Set the value of the "Standard Number High"
        oQuestion = SourceGlass.Questions("Standard Number High")
        If Not oQuestion Is Nothing Then
            oQuestion.SetCurrentFloatValueAndAnsweredBy(oStdProps.NumberHigh, AnsweredBy.System)
        End If

        ' Set the value of the "Standard Number of Radius Bars"
        oQuestion = SourceGlass.Questions("Standard Number of Radius Bars")
        If Not oQuestion Is Nothing Then
            ' The clamp writes into oStdProps itself. The Standard Number of Lites count below
            ' therefore sees the clamped value only when the Standard Number of Radius Bars
            ' question exists. For example, NumRadius 0 becomes 1 there but stays 0 otherwise.
            If oStdProps.NumRadius < 1 Then oStdProps.NumRadius = 1
            oQuestion.SetCurrentFloatValueAndAnsweredBy(oStdProps.NumRadius, AnsweredBy.System)
        End If

        ' Set the value of the "Standard Number of Spokes"
        oQuestion = SourceGlass.Questions("Standard Number of Spokes")
        If Not oQuestion Is Nothing Then
            oQuestion.SetCurrentFloatValueAndAnsweredBy(oStdProps.NumSpokes, AnsweredBy.System)
        End If

        ' Set the value of the "Standard Number of Lites"
        oQuestion = SourceGlass.Questions("Standard Number of Lites")
        If Not oQuestion Is Nothing Then
            Dim iNumLites As Integer
            Dim iNumRadLites As Integer
            Dim iNumRectLites As Integer
            ' The overload returns total, rectangle and radius lite counts through its last three
            ' arguments. Only the total is stored here.
            CalcNumLites(SourceGlass, oStdProps.NumberWide, oStdProps.NumberHigh, _
                oStdProps.NumRadius, oStdProps.NumSpokes, oStdProps.PatternConfig, iNumLites, iNumRectLites, iNumRadLites)
            oQuestion.SetCurrentFloatValueAndAnsweredBy(iNumLites, AnsweredBy.System)
        End If

    End Sub

#End Region

#Region " Calculate Number Of Lites "

    ''' Function which calculates the number of lites using the parameters passed in.
    Public Overrides Sub CalcNumLites(ByVal oGlass As Glass)

        ' A missing question leaves its value at 0. Radius bars are rounded by CInt when read, and
        ' the others by Convert.ToInt32, half to even, in the overload call.
        Dim iNumRadiusBars As Single
        Dim iNumWide As Single
        Dim iNumHighSimple As Single
        Dim iNumSpokes As Single

        Dim enumPatternConfig As RenaissanceBasePattern.PatternConfiguration = RenaissanceBasePattern.PatternConfiguration.Standard

        Dim joineryInfo As JoineryInfoRenaissance
        joineryInfo = GetJoineryTypeForPatternRenaissance(oGlass)

        Dim oQuestion As Question
        Dim iNumRadLites As Integer
        Dim iNumRectLites As Integer
        Dim iNumLites As Integer

        ' Nothing is computed unless the pane has a Number of Lites question.
        If Not oGlass.Questions("Number of Lites") Is Nothing Then

            joineryInfo = GetJoineryTypeForPatternRenaissance(oGlass)

            If Not IsNothing(oGlass.Questions("Number Of Radius Bars")) Then iNumRadiusBars = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)

            If Not IsNothing(oGlass.Questions("Number Wide")) Then iNumWide = oGlass.Questions("Number Wide").CurrentFloatValue

            If Not IsNothing(oGlass.Questions("Number High")) Then iNumHighSimple = oGlass.Questions("Number High").CurrentFloatValue

            If Not IsNothing(oGlass.Questions("Number of Spokes")) Then iNumSpokes = oGlass.Questions("Number of Spokes").CurrentFloatValue

            ' Configuration text that matches no case leaves the Standard default.
            Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue()
                Case "Standard"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.Standard
                Case "Verticals End at Horizontal"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.VerticalsEndAtHorizontal
                Case "Border"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.Border
                Case "Ladder"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.Ladder
                Case "Ladder Prairie"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.Ladder_Prairie
                Case "Closed Hub"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.ClosedHub
                Case "Solid Hub"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.SolidHub
                Case "Split Hub"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.SplitHub
                Case "Top Horizontal Ladder"
                    enumPatternConfig = RenaissanceBasePattern.PatternConfiguration.TopHorzLadder
            End Select
            CalcNumLites(oGlass, Convert.ToInt32(iNumWide), Convert.ToInt32(iNumHighSimple), _
                Convert.ToInt32(iNumRadiusBars), Convert.ToInt32(iNumSpokes), enumPatternConfig, _
                iNumLites, iNumRectLites, iNumRadLites)

            ' The three counts are stored, hidden and locked, so they act as derived outputs
            ' rather than user inputs.
            oQuestion = oGlass.Questions("Number of Lites")
            If Not IsNothing(oQuestion) Then
                oQuestion.SetCurrentFloatValueAndAnsweredBy(iNumLites, AnsweredBy.System)
                oQuestion.Visible = False
                oQuestion.Locked = True
            End If

            oQuestion = oGlass.Questions("Number of Radius Lites")
            If Not IsNothing(oQuestion) Then
                oQuestion.SetCurrentFloatValueAndAnsweredBy(iNumRadLites, AnsweredBy.System)
                oQuestion.Visible = False
                oQuestion.Locked = True
            End If

            oQuestion = oGlass.Questions("Number of Rectangle Lites")
            If Not IsNothing(oQuestion) Then
                oQuestion.SetCurrentFloatValueAndAnsweredBy(iNumRectLites, AnsweredBy.System)
                oQuestion.Visible = False
                oQuestion.Locked = True
            End If
            ' In DebugMode the three counts are shown. The Try swallows the error raised when the
            ' radius or rectangle question is absent.
            If DebugMode Then
                Try
                    oGlass.Questions("Number of Lites").Visible = True
                    oGlass.Questions("Number of Radius Lites").Visible = True
                    oGlass.Questions("Number of Rectangle Lites").Visible = True
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' If the current answer for the prairie type pattern has changed, validate it.
    ''' </summary>
    ''' <param name="oGlass"></param>
    ''' <param name="oQuestion"></param>
    ''' <remarks></remarks>
    Private Sub validateGrilleType(ByVal oGlass As WeltaRia.Glass, ByVal oQuestion As WeltaRia.Question)

        If oQuestion.Locked = True Then
            ' No need to evaluate locked questions
            Exit Sub
        End If
        ' Trim strips surrounding spaces before the match, unlike the untrimmed comparisons in
        ' QuestionChangeLogicForPattern.
        Dim patternConfig As String = oGlass.Questions("Pattern Configuration").CurrentStringValue.Trim

        Dim CurrentGrilleTypeAnswer As WeltaRia.Answer
        CurrentGrilleTypeAnswer = oGlass.Questions("Grille Division Type").CurrentAnswer


        ' Only a Grille Division Type answer whose Name is not "None" re-defaults spokes. This
        ' happens only for Closed Hub, Solid Hub and Ladder Prairie, three configurations that
        ' QuestionChangeLogicForPattern excludes from its own re-defaulting. Number Wide is
        ' rounded by CInt.
        If oQuestion.BackendName = "Grille Division Type" Then
            If oQuestion.CurrentAnswer.Name <> "None" Then
                Select Case patternConfig
                    Case "Closed Hub", "Solid Hub", "Ladder Prairie"

                        Dim iNumWide As Integer = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                        Call DefaultNumSpokes(oGlass, iNumWide)
                End Select

            End If
        End If

    End Sub

#End Region

End Class
