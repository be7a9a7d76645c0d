' Decides, for one glass pane, which Sunburst grille questions and answers are visible, locked or
' answered by the system, after the base class has run its own filtering. It takes the pane's
' effective shape from GetGlassShape and the pattern's joinery settings from
' GetJoineryTypeForPatternSunburst. It then works through the questions in a fixed order: division
' type, rectangle and lower-rectangle options, Number Wide/High, radius bars, spokes, springline
' and hub type, solid hub size, radius bar type, scallops, alignment bars, and prairie or ladder
' settings. Later steps read answers and visibility set by earlier ones, so reordering them
' changes the result. When the division type is None, the other grille questions are hidden
' instead, though the prairie/ladder block still runs afterwards.
Imports TormeVex
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.BasePatternSupportRoutines
Imports WeltaRia.GrillePatternGlobalFunctions
Imports WeltaRia.GrillePatternHelperFunctions
Imports WeltaRia.MembershipModuleLoader

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary


#Region " Question Filtering "


    ''' <summary>
    ''' Handles Question Visibility and Answer Visibilty, and Answer Enable/Disable of Grille-related questions
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        ' The base filtering runs first, so every visibility and lock set below overrides whatever
        ' the base class decided for the same question.
        MyBase.GrillePatternQuestionFiltering(SourceGlass)
        ' This is the effective shape reported by GetGlassShape. It can differ from
        ' SourceGlass.GlassShape, which later tests read separately: a physical Rectangle pane can
        ' report a non-rectangular shape.
        Dim SourceGlassShape As WindowTypes
        Dim SourceGlassDivision As FacingTypes
        Dim MainGlass As Boolean
        Dim ShowNoneAnswer As Boolean
        Dim Info As JoineryInfoSunburst
        Dim Answer As Answer
        ' Starts False and is only set True by the spoke-count rules further down. Any shape those
        ' rules do not list therefore never offers Split Hub.
        Dim SplitHubValid As Boolean
        ' Stays False unless the shape matches one of the cases below. False means the shape has
        ' no Sunburst layout, and the division type gets forced to None.
        Dim ClearQues As Boolean
        Dim Index As Integer
        ' Filled by GetCompanyMaximums before any of them is read. Only MaxRadiusBar drives the
        ' radius bar filtering below.
        Dim ZeroMax, MaxWide, MaxRadiusBar As Integer

        Dim WideVal As Single
        Dim HighVal As Single
        Dim q As Question

        'remove the none answer from the grille division type unless we are in a multi glass pattern
        GetGlassShape(SourceGlass, SourceGlassShape, SourceGlassDivision)

        'remove the "None" Answer if the shape does allow a non-grille pattern
        Select Case SourceGlassShape
            ' Every arm sets the same flag. The grouping into several arms does not change the
            ' result: any shape named here is treated as able to carry the pattern, and any other
            ' shape, including FrameOnly, falls through with ClearQues still False.
            Case WindowTypes.Rectangle
                ClearQues = True
            Case WindowTypes.QuarterRoundLeft, WindowTypes.QuarterRoundRight, WindowTypes.CenterLancet, WindowTypes.AdjCenterLancet
                ClearQues = True
            Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.TransomFanLeft
                ClearQues = True
            Case WindowTypes.DoubleEndLancet, WindowTypes.Trapezoid
                ClearQues = True
            Case WindowTypes.TransomFanRight, WindowTypes.RightEnglishGothicUpper
                ClearQues = True
            Case WindowTypes.TransomHalfRound, WindowTypes.Transom
                ClearQues = True
            Case WindowTypes.OutEndLancetLeft, WindowTypes.ThreeSided
                ClearQues = True
            Case WindowTypes.Parallelogram, WindowTypes.OutEndLancetRight
                ClearQues = True
            Case WindowTypes.Bullet, WindowTypes.Oval
                ClearQues = True
        End Select

        ' For a shape with no Sunburst layout, the None answer is made visible, chosen by the
        ' system and locked in, so the user cannot pick a grille division.
        If ClearQues = False Then
            Dim RemoveQuestion As Question
            Dim FirstAnswer As Answer

            RemoveQuestion = SourceGlass.Questions.ItemByName("Grille Division Type")
            FirstAnswer = RemoveQuestion.Answers.Item("None")
            FirstAnswer.Visible = True

            ' The answer is recorded as system-chosen and not user-chosen, and the lock on the
            ' next line keeps it from being changed in the UI.
            RemoveQuestion.SetCurrentAnswerAndAnsweredBy(FirstAnswer, AnsweredBy.System)
            RemoveQuestion.Locked = True
        End If

        ' A single-pane window always counts as the main pane. With two or more panes, only the
        ' pane that is the very first object in the glass collection does. The test compares
        ' references, not positions.
        MainGlass = True
        If glass.Count >= 2 Then
            If SourceGlass Is glass.Item(0) Then
                MainGlass = True
            Else
                MainGlass = False
            End If
        End If

        ' The None answer is offered only in a multi-pane window. The last pane (matched by
        ' StartX/StartY) always gets it. Any other pane gets it only if some pane earlier in the
        ' collection already has a real division, so the first panes cannot all be set to None.
        If glass.Count > 1 Then
            ShowNoneAnswer = True
            If SourceGlass.StartX = glass.Item(glass.Count - 1).StartX And SourceGlass.StartY = glass.Item(glass.Count - 1).StartY Then
            Else
                ShowNoneAnswer = False
                ' The walk stops at the first pane that shares this pane's start point, so only
                ' the panes in front of it count. Example: three panes where pane 0 is None and
                ' this is pane 1: pane 0 does not trigger, the loop stops at pane 1, and None
                ' stays hidden.
                For Index = 0 To glass.Count - 1
                    If SourceGlass.StartX = glass.Item(Index).StartX And SourceGlass.StartY = glass.Item(Index).StartY Then
                        Exit For
                    Else
                        If glass.Item(Index).Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then
                            ShowNoneAnswer = True
                            Exit For
                        End If
                    End If
                Next
            End If
            ' These assignments run after the forced-None step above. In a single-pane window with
            ' an unsupported shape, None stays the current answer but ends up hidden.
            SourceGlass.Questions.Item("Grille Division Type").Answers.Item("None").Visible = ShowNoneAnswer
        Else
            SourceGlass.Questions.Item("Grille Division Type").Answers.Item("None").Visible = False
        End If

        'Get Solid Hub.. Info
        Info = GetJoineryTypeForPatternSunburst(SourceGlass)
        ' The division type question is always shown, even when it was locked to None above.
        SourceGlass.Questions.Item("Grille Division Type").Visible = True

        ' The empty arms keep the joinery setting as read. Any shape they do not name, such as
        ' Rectangle, TransomHalfRound or Oval, loses the Custom Specify option whatever the
        ' joinery info allowed.
        Select Case SourceGlassShape
            Case WindowTypes.QuarterRoundLeft, WindowTypes.QuarterRoundRight, WindowTypes.CenterLancet, WindowTypes.AdjCenterLancet, WindowTypes.TransomFanLeft, WindowTypes.DoubleEndLancet, WindowTypes.TransomFanRight, WindowTypes.Trapezoid, WindowTypes.Transom
            Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper
            Case WindowTypes.ThreeSided, WindowTypes.Parallelogram
            Case WindowTypes.Bullet
            Case WindowTypes.OutEndLancetLeft, WindowTypes.OutEndLancetRight
            Case Else
                Info.CustomSpecifyValid = False
        End Select

        ' Custom Specify visibility follows the possibly overridden flag, so it can be shown only
        ' for the shapes the select above left alone.
        If Info.CustomSpecifyValid Then
            SourceGlass.Questions.Item("Grille Division Type").Answers.Item("Custom Specify").Visible = True
        Else
            SourceGlass.Questions.Item("Grille Division Type").Answers.Item("Custom Specify").Visible = False
        End If

        ' A "Typical" division locks every other question. The division type itself is locked only
        ' on a non-main pane, and only when Info.LockMultiDLODivisionType is set. Any other
        ' division unlocks everything, except a division type locked to None for an unsupported shape.
        If InStr(SourceGlass.Questions.ItemByName("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            For Each Que As Question In SourceGlass.Questions
                ' Case-insensitive match on the backend name, so every question except the
                ' division type itself gets locked under a Typical division.
                If UCase(Que.BackendName) <> UCase("Grille Division Type") Then
                    Que.Locked = True
                Else
                    ' The division type stays editable on the main pane even under Typical. On
                    ' other panes it is locked only when the joinery setting asks for it.
                    If Not MainGlass Then
                        If Info.LockMultiDLODivisionType Then
                            Que.Locked = True
                        End If
                    End If
                End If
            Next
        Else
            For Each Que As Question In SourceGlass.Questions
                ' Clears locks left by a previous Typical pass, including any lock set on Number
                ' Of Radius Bars or the solid hub size.
                Que.Locked = False
            Next
            ' Puts back the None lock for unsupported shapes, which the unlock loop just removed.
            If ClearQues = False Then
                SourceGlass.Questions.ItemByName("Grille Division Type").Locked = True
            End If
        End If

        ' Case-insensitive test. Everything up to the matching Else applies only to panes that
        ' actually carry a grille division.
        If UCase(SourceGlass.Questions.ItemByName("Grille Division Type").CurrentStringValue) <> "NONE" Then 'this Q is filtered
            If Not SourceGlass.Questions.ItemByName("Rectangle Shape Type") Is Nothing Then
                ' Applies to a physical rectangle, or to a frame-only pane inside a rectangle
                ' window. Any other pane hides Rectangle Shape Type.
                If SourceGlass.GlassShape = WindowTypes.Rectangle _
                Or (SourceGlass.GlassShape = WindowTypes.FrameOnly And window.WindowType = WindowTypes.Rectangle) Then
                    ' When the joinery does not allow a rectangle to be laid out as a sunburst,
                    ' the choice is hidden and forced to Rectangle.
                    If Not Info.RectangleAppliedasSunburst Then
                        SourceGlass.Questions.ItemByName("Rectangle Shape Type").Visible = False
                        SourceGlass.Questions.ItemByName("Rectangle Shape Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Rectangle Shape Type").Answers.ItemByName("Rectangle"), AnsweredBy.System)
                    Else
                        ' Starts from no visible answers and adds back only what applies.
                        ' Rectangle is offered only when the window has more than one pane;
                        ' Symmetrical is always offered.
                        SourceGlass.Questions.ItemByName("Rectangle Shape Type").Answers.HideAllAnswers()
                        If window.glass.Count <> 1 Then
                            SourceGlass.Questions.ItemByName("Rectangle Shape Type").Answers.ItemByName("Rectangle").Visible = True
                        End If
                        SourceGlass.Questions.ItemByName("Rectangle Shape Type").Answers.ItemByName("Symmetrical").Visible = True
                        Try
                        Catch
                        End Try

                        ' The question is shown only while at least one answer is visible, and
                        ' ValidateCurrentAnswer then runs against this filtered answer set.
                        If SourceGlass.Questions.ItemByName("Rectangle Shape Type").VisibleAnswerCount >= 1 Then
                            SourceGlass.Questions.ItemByName("Rectangle Shape Type").Visible = True
                        Else
                            SourceGlass.Questions.ItemByName("Rectangle Shape Type").Visible = False
                        End If
                        ValidateCurrentAnswer(SourceGlass.Questions.ItemByName("Rectangle Shape Type"))
                        ' The shape is read again after validation may have changed the Rectangle
                        ' Shape Type answer, so the shape-based branches below see the updated
                        ' effective shape.
                        GetGlassShape(SourceGlass, SourceGlassShape, SourceGlassDivision)
                    End If
                Else
                    SourceGlass.Questions.ItemByName("Rectangle Shape Type").Visible = False
                End If
            End If

            'Do Additional Rectangle Options Question
            If Not SourceGlass.Questions.ItemByName("Additional Rectangle Options") Is Nothing Then
                ' Hidden by default. It is shown only when the physical pane is a rectangle, or a
                ' frame-only pane in a rectangle window, but its effective shape is something
                ' other than Rectangle.
                SourceGlass.Questions.ItemByName("Additional Rectangle Options").Visible = False
                If SourceGlass.GlassShape = WindowTypes.Rectangle _
               Or (SourceGlass.GlassShape = WindowTypes.FrameOnly And window.WindowType = WindowTypes.Rectangle) Then
                    'for rectangle or frame only with < complex > glass added as rectangle

                    'reconfigureaddititonal questions based on currentanswers
                    If SourceGlassShape <> WindowTypes.Rectangle Then
                        SourceGlass.Questions.ItemByName("Additional Rectangle Options").Visible = True
                    End If
                End If
            End If

            'Do Lower rectangle Pattern
            SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = False
            ' A physical rectangle laid out as another shape offers a lower rectangle only when it
            ' is Symmetrical. Every other case is decided by the effective shape in the select
            ' below.
            If SourceGlass.GlassShape = WindowTypes.Rectangle And Not SourceGlassShape = WindowTypes.Rectangle Then
                'for rectangle
                If Not SourceGlass.Questions.ItemByName("Rectangle Shape Type") Is Nothing Then
                    If SourceGlass.Questions.ItemByName("Rectangle Shape Type").CurrentStringValue = "Symmetrical" Then
                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = True
                        ' Activate the Lower Rectangle Pattern Yes/No Question
                    End If
                End If
            Else
                'For all other glass shapes
                Select Case SourceGlassShape
                    ' These shapes always offer the lower rectangle choice.
                    Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper, WindowTypes.Transom
                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = True
                    Case WindowTypes.CenterLancet, WindowTypes.AdjCenterLancet ' Center Frame or Adjacent Lancet
                        ' Center and adjacent lancets offer it only when the joinery allows it.
                        ' Otherwise the question keeps the hidden state set above, and its current
                        ' answer is left unchanged.
                        If Info.LowerRectangleYes_NoValid Then
                            If SourceGlassShape = WindowTypes.CenterLancet Then
                                SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = True
                            Else
                                SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = True
                                ' An adjacent lancet keeps the choice only if the pane starts
                                ' above the frame's short side. Example: window StartY 0 and short
                                ' side 20. A pane at StartY 10 keeps it; a pane at StartY 25 has
                                ' No forced, locked and hidden.
                                If Not (SourceGlass.StartY < window.StartY + window.Dimensions.Item("Frame Short Side").Value) Then
                                    SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Answers.ItemByName("No"), AnsweredBy.System)
                                    SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Locked = True
                                    SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = False
                                End If
                            End If
                        End If
                    ' Outer end lancets always offer the choice.
                    Case WindowTypes.OutEndLancetLeft, WindowTypes.OutEndLancetRight
                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = True
                    ' A pane whose effective shape is Rectangle is wholly a rectangle grid. Yes is
                    ' forced while hidden, which makes the rectangle-grid questions below behave
                    ' as if the lower pattern were on.
                    Case WindowTypes.Rectangle
                        'For Existing Glass.. SetInVis

                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = False
                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Answers.ItemByName("Yes"), AnsweredBy.System)
                    ' Any other shape gets No forced and hidden, which turns off the Number
                    ' High/Wide logic that depends on a Yes.
                    Case Else
                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible = False
                        SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Answers.ItemByName("No"), AnsweredBy.System)
                End Select
            End If

            Select Case SourceGlassShape
                ' For these shapes the grid counts are hidden only when the lower rectangle is
                ' visibly set to No. A hidden question's answer is ignored, so an effective
                ' Rectangle, with Yes forced, shows them.
                Case WindowTypes.Rectangle, WindowTypes.CenterLancet, WindowTypes.AdjCenterLancet, WindowTypes.OutEndLancetLeft, WindowTypes.OutEndLancetRight
                    If UCase(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue) = UCase("No") And SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible Then
                        SourceGlass.Questions.ItemByName("Number High").Visible = False
                        SourceGlass.Questions.ItemByName("Number Wide").Visible = False
                    Else
                        SourceGlass.Questions.ItemByName("Number High").Visible = True
                        SourceGlass.Questions.ItemByName("Number Wide").Visible = True
                    End If
                ' For these shapes the grid counts follow the answer even when the question is
                ' hidden.
                Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper, WindowTypes.Transom
                    If UCase(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue) = UCase("No") Then
                        SourceGlass.Questions.ItemByName("Number High").Visible = False
                        SourceGlass.Questions.ItemByName("Number Wide").Visible = False
                    Else
                        SourceGlass.Questions.ItemByName("Number High").Visible = True
                        SourceGlass.Questions.ItemByName("Number Wide").Visible = True
                    End If
                ' No other shape has a rectangular grid, so both counts are hidden.
                Case Else
                    SourceGlass.Questions.ItemByName("Number High").Visible = False
                    SourceGlass.Questions.ItemByName("Number Wide").Visible = False
            End Select

            ' Unlocking happens only for a visible Yes. This matters after a Typical division has
            ' locked every question.
            If UCase(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue) = UCase("yes") And SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible Then
                If Info.UnlockLowerPattern Then

                    ' Number Wide is unlocked only when there are no radius bars, and only if the
                    ' joinery does not pin it.
                    If SourceGlass.Questions.ItemByName("Number Of Radius Bars").CurrentFloatValue = 0 Then
                        If Info.UnlockLowerPatternSettings.LockNumberWide = False Then
                            SourceGlass.Questions.ItemByName("Number Wide").Locked = False
                        End If
                    End If

                    ' Number High does not depend on the radius bar count, only on its own lock
                    ' setting.
                    If Info.UnlockLowerPatternSettings.LockNumberHigh = False Then
                        SourceGlass.Questions.ItemByName("Number High").Locked = False
                    End If

                End If
            End If

            'get the company set or the Gloabl Max/Mins
            GetCompanyMaximums(SourceGlass, ZeroMax, MaxWide, MaxRadiusBar)

            'Get the filtering for the Number Of Radius Bars
            Select Case SourceGlassShape
                ' Each radius-bar arm first shows the question and then hides it again if the
                ' company maximum is zero. A maximum of 0 therefore means radius bars are never
                ' offered.
                Case WindowTypes.Bullet, WindowTypes.QuarterRoundLeft, WindowTypes.QuarterRoundRight, WindowTypes.ThreeSided, WindowTypes.DoubleEndLancet, WindowTypes.Trapezoid
                    SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = True
                    If MaxRadiusBar = 0 Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False
                    End If
                Case WindowTypes.TransomFanLeft, WindowTypes.TransomFanRight, WindowTypes.Parallelogram
                    SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = True
                    If MaxRadiusBar = 0 Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False
                    End If
                ' The center lancet also derives a row count from Number Wide, but only when the
                ' lower rectangle is on, or its question is hidden.
                Case WindowTypes.CenterLancet

                    SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = True
                    If MaxRadiusBar = 0 Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False
                    End If

                    If UCase(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue) = UCase("No") And SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible Then
                    Else
                        ' Under Visiblecount, Number Wide counts visible openings as they are.
                        ' Otherwise one is added.
                        If Info.WideHighReference = WideHighReference.Visiblecount Then
                            WideVal = SourceGlass.Questions.ItemByName("Number Wide").CurrentFloatValue
                        Else
                            WideVal = SourceGlass.Questions.ItemByName("Number Wide").CurrentFloatValue + 1
                        End If

                        ' This test spots an even WideVal, since CInt of a whole quotient returns
                        ' it unchanged. Example: Number Wide 4 under Visiblecount gives WideVal 4
                        ' and HighVal 1. Under the other mode it gives WideVal 5 and HighVal 2.
                        If WideVal / 2 = CInt(WideVal / 2) Then
                            HighVal = WideVal / 2 - 1
                        Else
                            HighVal = (WideVal - 1) / 2
                        End If

                        ' HighVal is capped at the company maximum. A negative maximum is treated
                        ' as no cap.
                        If MaxRadiusBar < HighVal And MaxRadiusBar >= 0 Then

                            HighVal = MaxRadiusBar
                        End If
                    End If


                    ' With Custom Specify the center lancet's radius bar count is locked, whatever
                    ' the lower rectangle answer.
                    If SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").Locked = True
                    End If
                ' Same visibility rule as the center lancet. WideVal is computed here but not
                ' turned into a row count.
                Case WindowTypes.AdjCenterLancet, WindowTypes.OutEndLancetLeft, WindowTypes.OutEndLancetRight
                    SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = True
                    If MaxRadiusBar = 0 Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False
                    End If

                    If UCase(SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue) = UCase("No") And SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible Then
                    Else

                        If Info.WideHighReference = WideHighReference.Visiblecount Then
                            WideVal = SourceGlass.Questions.ItemByName("Number Wide").CurrentFloatValue
                        Else
                            WideVal = SourceGlass.Questions.ItemByName("Number Wide").CurrentFloatValue + 1
                        End If
                    End If
                    ' For these shapes Custom Specify locks the radius bar count only while the
                    ' lower rectangle answer is exactly "Yes".
                    If SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                        If SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                            SourceGlass.Questions.ItemByName("Number Of Radius Bars").Locked = True
                        End If
                    End If

                Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper
                    SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = True
                    If MaxRadiusBar = 0 Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False
                    End If
                    ' Clamps an answer above the company maximum down to the answer named by the
                    ' maximum's value. Example: 4 bars with a maximum of 2 becomes the "2" answer.
                    ' A negative maximum skips the clamp.
                    If SourceGlass.Questions.ItemByName("Number Of Radius Bars").CurrentFloatValue > MaxRadiusBar And MaxRadiusBar >= 0 Then
                        SourceGlass.Questions.ItemByName("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Number Of Radius Bars").Answers.ItemByName(MaxRadiusBar), AnsweredBy.System)
                    End If

                ' Shapes with no radius layout, including Rectangle and Oval, never show the
                ' radius bar count.
                Case Else
                    'Not Valid
                    SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False
            End Select

            'now define the Number of Spokes 

            Select Case SourceGlassShape
                ' Every shape that can carry a sunburst shows the spoke count. Anything else, such
                ' as an effective Rectangle, hides it, and that also decides Hub Type visibility
                ' below.
                Case WindowTypes.QuarterRoundLeft, WindowTypes.QuarterRoundRight, WindowTypes.CenterLancet, WindowTypes.AdjCenterLancet
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.TransomFanRight, WindowTypes.RightEnglishGothicUpper
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.TransomFanLeft
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.DoubleEndLancet, WindowTypes.Trapezoid
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.TransomHalfRound, WindowTypes.Transom
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.ThreeSided
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.OutEndLancetLeft
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.Parallelogram, WindowTypes.OutEndLancetRight
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case WindowTypes.Bullet, WindowTypes.Oval
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = True
                Case Else
                    SourceGlass.Questions.ItemByName("Number of Spokes").Visible = False
            End Select


            'Add Question Visibility based on Grille Division Type.
            Q = SourceGlass.Questions.ItemByName("Springline Type")

            ' The question is optional on the pane. When present it starts hidden and is shown
            ' only on a physical center lancet whose joinery enables springline types.
            If Not IsNothing(Q) Then
                Q.Visible = False
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.CenterLancet
                        If Info.SprLineTypesVisible = True Then
                            Q.Visible = True
                        End If

                End Select

            End If

            'Add Question Visibility based on Grille Division Type.
            Q = SourceGlass.Questions.ItemByName("Hub Type")

            ' Hub Type is offered only where spokes are. Q stays the Hub Type question through the
            ' Else at the end of this block.
            If SourceGlass.Questions.ItemByName("Number of Spokes").Visible Then
                Q.Visible = True

                ' Closed Hub is kept in Answer so it can be re-shown as a fallback further down.
                Answer = Q.Answers.ItemByName("Closed Hub")

                ' With no radius bars (zero or hidden), the hub choice narrows to Closed Hub and
                ' optionally Solid Hub. The Solid Hub existence check picks between this filtered
                ' list and a plain forced Closed Hub.
                If SourceGlass.Questions.ItemByName("Number Of Radius Bars").CurrentFloatValue = 0 Or SourceGlass.Questions.ItemByName("Number Of Radius Bars").Visible = False Then
                    If Not Q.Answers.ItemByName("Solid Hub") Is Nothing Then
                        Q.HideAllAnswers()
                        ' Unanswered is shown only where the joinery allows an unanswered
                        ' workflow.
                        Q.Answers.ItemByName("Unanswered").Visible = Info.AllowUnansweredWorkflow
                        Answer.Visible = True
                        ' A visible Ladder Bar springline rules out a closed hub.
                        If Not IsNothing(SourceGlass.Questions.ItemByName("Springline Type")) AndAlso SourceGlass.Questions.ItemByName("Springline Type").Visible Then
                            If SourceGlass.Questions.ItemByName("Springline Type").CurrentStringValue = "Ladder Bar" Then
                                Answer.Visible = False
                            End If
                        End If


                        If Info.SolidhubSettings.SolidHubValid Then
                            Q.Answers.ItemByName("Solid Hub").Visible = True
                        End If
                        ' A visible Ladder Bar springline also rules out a solid hub, overriding
                        ' the joinery flag just applied.
                        If Not IsNothing(SourceGlass.Questions.ItemByName("Springline Type")) AndAlso SourceGlass.Questions.ItemByName("Springline Type").Visible Then
                            If SourceGlass.Questions.ItemByName("Springline Type").CurrentStringValue = "Ladder Bar" Then
                                Q.Answers.ItemByName("Solid Hub").Visible = False
                            End If
                        End If

                        ' If Solid Hub is not on offer, the question is hidden and locked with
                        ' Closed Hub visible. Closed Hub is made visible even when Ladder Bar hid
                        ' it a moment earlier.
                        If Q.Answers.ItemByName("Solid Hub").Visible = False Then
                            Q.Visible = False
                            Answer.Visible = True
                            Q.Locked = True
                        End If
                    Else
                        'This is the old school way of doing this
                        Q.Visible = False
                        Answer.Visible = True
                        Q.Locked = True
                    End If
                Else
                    ' With radius bars present, the full answer list is restored and then trimmed
                    ' by the unanswered filter, joinery flags and springline.
                    Q.ShowAllAnswers()

                    FilterUnanswered(SourceGlass, Q)

                    'Management request bug #6140
                    If Info.SolidhubSettings.SolidHubValid = False Then
                        Q.Answers.ItemByName("Solid Hub").Visible = False
                    End If

                    If Not IsNothing(Q.Answers.ItemByName("Open Hub 2")) Then 'Bug
                        Q.Answers.ItemByName("Open Hub 2").Visible = Info.OpenHub2Valid
                    End If

                    'Hub Type does not offer solid or closed hubs with the Ladder Bar option in Spr Line.
                    If Not IsNothing(SourceGlass.Questions.Item("Springline Type")) Then 'added due to newly added springline for trapezoid,pbs,transomfan right/left
                        ' Ladder Bar removes both the solid and the closed hub. What is left is
                        ' open-style hubs and anything else the list holds.
                        If SourceGlass.Questions.ItemByName("Springline Type").Visible Then
                            If SourceGlass.Questions.ItemByName("Springline Type").CurrentStringValue = "Ladder Bar" Then
                                Q.Answers.ItemByName("Solid Hub").Visible = False
                                Q.Answers.ItemByName("Closed Hub").Visible = False
                            End If
                        End If
                    End If

                    '15703: after 3rd selection of 'yes' and 'custom specify' option is selected (no substrength is given here) and if customer moves the slider to bring through to arch, the Hub type becomes locked to closed. 
                    If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Typical") = 0 Then
                        Q.Locked = False
                    End If

                    ' Moves the current answer off anything just hidden, before the Split Hub
                    ' rules below read it.
                    ValidateCurrentAnswer(Q)

                End If

                ' Split Hub needs at least one radius bar. The rules below then depend on the
                ' spoke count for each shape.
                If SourceGlass.Questions.ItemByName("Number Of Radius Bars").CurrentFloatValue = 0 Then
                    SplitHubValid = False
                Else
                    Select Case SourceGlassShape
                        Case WindowTypes.QuarterRoundLeft, WindowTypes.TransomFanLeft, WindowTypes.TransomFanRight
                            ' True for odd spoke counts above 1. Example: 5 spokes gives (5-1)/2 =
                            ' 2, a whole number, so it passes. 4 spokes gives 1.5, which CInt
                            ' rounds to 2, so it fails.
                            If (SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2 = CInt((SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2) And SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue > 1 Then
                                SplitHubValid = True
                            Else
                                SplitHubValid = False
                            End If
                        Case WindowTypes.QuarterRoundRight, WindowTypes.AdjCenterLancet, WindowTypes.OutEndLancetLeft, WindowTypes.ThreeSided, WindowTypes.Parallelogram, WindowTypes.OutEndLancetRight
                            ' These shapes accept only exactly 3 or 5 spokes.
                            If SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue = 3 Or SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue = 5 Then
                                SplitHubValid = True
                            Else
                                SplitHubValid = False
                            End If
                        Case WindowTypes.CenterLancet
                            ' With a visibly disabled lower rectangle, the odd-spoke rule alone
                            ' decides.
                            If SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").CurrentStringValue = "No" And SourceGlass.Questions.ItemByName("Lower Rectangle Pattern").Visible Then
                                If (SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2 = CInt((SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2) And SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue > 1 Then
                                    SplitHubValid = True
                                Else
                                    SplitHubValid = False
                                End If
                            Else
                                ' With the lower rectangle in use, the spoke count must be odd and
                                ' the effective width even. Example: 5 spokes and Number Wide 3
                                ' under BasedonVisible gives WideVal 4, which is even, so Split
                                ' Hub is allowed.
                                If (SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2 = CInt((SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2) And SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue > 1 Then
                                    WideVal = SourceGlass.Questions.ItemByName("Number Wide").CurrentFloatValue
                                    HighVal = SourceGlass.Questions.ItemByName("Number High").CurrentFloatValue
                                    If Info.WideHighReference = WideHighReference.BasedonVisible Then
                                        WideVal += 1
                                    End If

                                    If WideVal / 2 = CInt(WideVal / 2) Then
                                        SplitHubValid = True
                                    Else
                                        SplitHubValid = False
                                    End If
                                Else
                                    SplitHubValid = False
                                End If
                            End If

                            ' A visible Ladder Bar springline cancels Split Hub for the center
                            ' lancet whatever the counts.
                            If Not IsNothing(SourceGlass.Questions.Item("Springline Type")) Then
                                If SourceGlass.Questions.ItemByName("Springline Type").Visible Then
                                    If SourceGlass.Questions.ItemByName("Springline Type").CurrentStringValue = "Ladder Bar" Then
                                        SplitHubValid = False
                                    End If
                                End If
                            End If
                        ' Only 8 spokes enables it. Any other count leaves the flag at its initial
                        ' False.
                        Case WindowTypes.DoubleEndLancet, WindowTypes.Trapezoid
                            Select Case SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue
                                Case 8
                                    SplitHubValid = True
                            End Select
                        Case WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper
                            If (SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2 = CInt((SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue - 1) / 2) And SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue > 1 Then
                                SplitHubValid = True
                            Else
                                SplitHubValid = False
                            End If
                    End Select
                End If

                ' Split Hub visibility follows the flag. This runs in both hub branches above, so
                ' it can re-show Split Hub after the narrowed list hid it.
                Answer = Q.Answers.ItemByName("Split Hub")
                Answer.Visible = SplitHubValid

                ' A Split Hub answer that is no longer valid is replaced with Open Hub by the
                ' system.
                If Q.CurrentAnswer Is Answer And Not SplitHubValid Then
                    Q.SetCurrentAnswerAndAnsweredBy(Q.Answers.ItemByName("Open Hub"), AnsweredBy.System)
                End If

                If Not SourceGlass.Questions.ItemByName("Hub Type").Answers.ItemByName("Small Open Hub") Is Nothing Then
                    ' Small Open Hub is offered only when the joinery defines a positive hub
                    ' radius.
                    If Info.SmallOpenHubSettings.HubRadius > 0 Then
                        SourceGlass.Questions.ItemByName("Hub Type").Answers.ItemByName("Small Open Hub").Visible = True
                    Else
                        SourceGlass.Questions.ItemByName("Hub Type").Answers.ItemByName("Small Open Hub").Visible = False
                    End If
                End If

                ' Final check that the chosen hub is still among the visible answers after the
                ' Split Hub and Small Open Hub changes.
                ValidateCurrentAnswer(SourceGlass.Questions.ItemByName("Hub Type"))
            Else
                ' Without spokes there is no hub choice, so Closed Hub is forced and the question
                ' hidden.
                Q.SetCurrentAnswerAndAnsweredBy(Q.Answers.ItemByName("Closed Hub"), AnsweredBy.System)
                Q.Visible = False
            End If

            ' The width and height questions are handled only when both exist on the pane.
            If SourceGlass.Questions.ItemByName("Solid Hub Specify Width") Is Nothing = False And SourceGlass.Questions.ItemByName("Solid Hub Specify Height") Is Nothing = False Then
                Dim HubFromDLO As Boolean

                ' Only shapes listed below size a solid hub from the daylight opening. Rectangle
                ' and Oval, for example, never show the specify fields.
                HubFromDLO = False
                Select Case SourceGlassShape
                    Case WindowTypes.QuarterRoundLeft, WindowTypes.TransomFanLeft, WindowTypes.TransomFanRight, WindowTypes.TransomHalfRound
                        HubFromDLO = True
                    Case WindowTypes.QuarterRoundRight, WindowTypes.ThreeSided, WindowTypes.Parallelogram
                        HubFromDLO = True
                    Case WindowTypes.CenterLancet, WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper, WindowTypes.Transom
                        HubFromDLO = True
                    Case WindowTypes.AdjCenterLancet, WindowTypes.OutEndLancetLeft, WindowTypes.OutEndLancetRight
                        HubFromDLO = True
                    Case WindowTypes.Bullet, WindowTypes.DoubleEndLancet, WindowTypes.Trapezoid
                        HubFromDLO = True
                End Select

                ' The fields appear only for a Custom Specify division with a hub answer
                ' containing "Solid", and only when the joinery allows custom solid hub sizes.
                If Info.SolidhubSettings.CustomSpecifySolidHubValid And HubFromDLO Then
                    If SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" And InStr(SourceGlass.Questions.Item("Hub Type").CurrentStringValue, "Solid") > 0 Then
                        Dim HubWidth, HubHieght As Single

                        ' A hidden width field means the fields are being shown for the first
                        ' time, so both are seeded with the standard hub size. Values already
                        ' entered are left alone.
                        If SourceGlass.Questions.ItemByName("Solid Hub Specify Width").Visible = False Then
                            GetStandardSpecifyHubWidthHeight(SourceGlass, Info, HubWidth, HubHieght)
                            SourceGlass.Questions.ItemByName("Solid Hub Specify Width").SetCurrentFloatValueAndAnsweredBy(HubWidth, AnsweredBy.System)
                            SourceGlass.Questions.ItemByName("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(HubHieght, AnsweredBy.System)
                        End If

                        Select Case SourceGlassShape
                            Case WindowTypes.QuarterRoundLeft, WindowTypes.TransomFanLeft, WindowTypes.TransomFanRight, WindowTypes.TransomHalfRound
                                ' Fan and half-round shapes keep the hub height at no more than
                                ' half its width. Example: width 10 and height 6 becomes height 5.
                                If SourceGlass.Questions.ItemByName("Solid Hub Specify Height").CurrentFloatValue > SourceGlass.Questions.ItemByName("Solid Hub Specify Width").CurrentFloatValue / 2 Then
                                    SourceGlass.Questions.ItemByName("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.ItemByName("Solid Hub Specify Width").CurrentFloatValue / 2, AnsweredBy.System)
                                End If
                            Case WindowTypes.QuarterRoundRight, WindowTypes.ThreeSided, WindowTypes.Parallelogram
                            Case WindowTypes.CenterLancet, WindowTypes.LeftEnglishGothicUpper, WindowTypes.RightEnglishGothicUpper, WindowTypes.Transom
                            Case WindowTypes.AdjCenterLancet, WindowTypes.OutEndLancetLeft, WindowTypes.OutEndLancetRight
                            ' These shapes use a hub as tall as it is wide, so the height is
                            ' locked and copied from the width. The empty arms above leave the
                            ' entered values as they are.
                            Case WindowTypes.Bullet, WindowTypes.DoubleEndLancet, WindowTypes.Trapezoid
                                SourceGlass.Questions.ItemByName("Solid Hub Specify Height").Locked = True
                                SourceGlass.Questions.ItemByName("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.ItemByName("Solid Hub Specify Width").CurrentFloatValue, AnsweredBy.System)
                        End Select
                        SourceGlass.Questions.ItemByName("Solid Hub Specify Width").Visible = True
                        SourceGlass.Questions.ItemByName("Solid Hub Specify Height").Visible = True
                    Else
                        SourceGlass.Questions.ItemByName("Solid Hub Specify Width").Visible = False
                        SourceGlass.Questions.ItemByName("Solid Hub Specify Height").Visible = False
                    End If
                Else
                    SourceGlass.Questions.ItemByName("Solid Hub Specify Width").Visible = False
                    SourceGlass.Questions.ItemByName("Solid Hub Specify Height").Visible = False
                End If
            End If
        Else
            'we are not adding a Grille pattern so don't let them have them
            For Each Question As Question In SourceGlass.Questions
                ' A None division hides every other question on the pane. Only the division type
                ' stays visible, so the user can pick a pattern.
                If Question.BackendName <> "Grille Division Type" Then
                    Question.Visible = False
                End If
            Next
        End If

        ' A hidden Number Wide is reset to a default by position in its answer list: index 1 under
        ' Visiblecount, index 0 otherwise.
        If SourceGlass.Questions.Item("Number Wide").Visible = False Then
            If Info.WideHighReference = WideHighReference.Visiblecount Then
                SourceGlass.Questions.ItemByName("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Number Wide").Answers.Item(1), AnsweredBy.System)
            Else
                SourceGlass.Questions.ItemByName("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Number Wide").Answers.Item(0), AnsweredBy.System)
            End If
        End If

        ' A hidden Number High is reset to the answer at index 1 under either reference mode.
        If SourceGlass.Questions.Item("Number High").Visible = False Then
            If Info.WideHighReference = WideHighReference.Visiblecount Then
                SourceGlass.Questions.ItemByName("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Number High").Answers.Item(1), AnsweredBy.System)
            Else
                SourceGlass.Questions.ItemByName("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Number High").Answers.Item(1), AnsweredBy.System)
            End If
        End If

        ' Answer filtering runs here before the radius bar count is validated, and again near the
        ' end after later steps have changed visibility.
        SetAnswerVisibility(SourceGlass)

        ' Makes sure the radius bar answer is still valid after the clamps, locks and answer
        ' filtering above.
        ValidateCurrentAnswer(SourceGlass.Questions.ItemByName("Number Of Radius Bars"))


        Q = SourceGlass.Questions.ItemByName("Radius Bar Type")

        ' Radius Bar Type starts hidden. It is offered only for these right-side shapes with
        ' elliptical bars enabled, and only when there are radius bars or a solid hub.
        If Not IsNothing(Q) Then
            Q.Visible = False
            If Info.EllipticalBarValid Then
                Select Case SourceGlassShape
                    Case WindowTypes.TransomFanRight, WindowTypes.RightEnglishGothicUpper, WindowTypes.Parallelogram, WindowTypes.OutEndLancetRight, WindowTypes.Trapezoid
                        If SourceGlass.Questions.ItemByName("Number Of Radius Bars").CurrentFloatValue > 0 Or InStr(SourceGlass.Questions.ItemByName("Hub Type").CurrentStringValue, "Solid") > 0 Then
                            Q.Visible = True
                        End If
                End Select
            End If

        End If

        Q = SourceGlass.Questions.ItemByName("Distance to Scallop")

        If Not IsNothing(Q) Then
            ' Shown only for scallop patterns. The default below is still filled in for any
            ' pattern type.
            If Info.PatternTypeInfo = PatternType.Scallops Then
                Q.Visible = True
            Else
                Q.Visible = False
            End If
            ' A zero or negative distance gets the joinery's standard scallop distance, unless
            ' unanswered workflows are allowed, in which case it stays empty.
            If Q.CurrentFloatValue <= 0 Then
                'Management Request.
                If Info.AllowUnansweredWorkflow = False Then
                    Q.SetCurrentFloatValueAndAnsweredBy(Info.ScallopJoinery.ScallopDistFromDLO, AnsweredBy.System)
                End If
            End If
        End If

        Q = SourceGlass.Questions.ItemByName("Scallop Configuration")

        If Not IsNothing(Q) Then
            Q.Visible = False
            If Info.PatternTypeInfo = PatternType.Scallops Then
                ' Scallop Configuration only exists for scallop patterns on a physical bullet pane
                ' with scallop configuration enabled. Every other case leaves it hidden.
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.Bullet
                        If Info.ScallopConfigValid Then
                            ' By default only Normal is visible and the question stays hidden.
                            ' With exactly 8 spokes the question is shown with its full filtered
                            ' answer list.
                            Q.HideAllAnswers()
                            Q.Answers.ItemByName("Normal").Visible = True
                            Select Case SourceGlass.Questions.ItemByName("Number of Spokes").CurrentFloatValue
                                Case 8
                                    Q.Visible = True
                                    Q.ShowAllAnswers()
                                    FilterUnanswered(SourceGlass, Q)
                            End Select
                            ValidateCurrentAnswer(Q)
                        End If
                End Select
            End If
        End If

        ' The alignment questions depend on how many radius rows Number Wide produces. When Number
        ' Wide is hidden, every question with "Align" in its backend name is hidden.
        Q = SourceGlass.Questions.ItemByName("Number Wide")
        If Q.Visible Then
            If Info.WideHighReference = WideHighReference.Visiblecount Then
                WideVal = Q.CurrentFloatValue
            Else
                WideVal = Q.CurrentFloatValue + 1
            End If

            ' The test reads the window's type, not the pane's. For quarter windows every opening
            ' after the first gets a row. Example: WideVal 4 gives HighVal 3 there, but 1
            ' elsewhere.
            If InStr(window.WindowType.ToString(), "Quarter") > 0 Then
                HighVal = WideVal - 1
            Else
                If WideVal / 2 = CInt(WideVal / 2) Then
                    HighVal = WideVal / 2 - 1
                Else
                    HighVal = (WideVal - 1) / 2
                End If
            End If

            ' Example: WideVal 2 outside a quarter window gives HighVal 0. Neither test passes, so
            ' all align questions are hidden.
            If HighVal >= 1 Or WideVal > 2 Then
                'Only Show Align Radius Square Bars Question if we are more then 1 wide

                Q = SourceGlass.Questions.ItemByName("Align Radius Bars with All Verticals")
                ' A question that is being newly shown starts at Yes. An answer already shown is
                ' left as the user set it.
                If Not Q.Visible Then
                    Q.SetCurrentAnswerAndAnsweredBy(Q.Answers.ItemByName("Yes"), AnsweredBy.System)
                End If
                Q.Visible = True

                ' Answering No opens per-bar questions named "Align Radius N with Vertical". N
                ' counts from 1 and the loop stops at the first number with no such question.
                If Q.CurrentStringValue = "No" Then
                    Dim AlignRadiusBarVariable As Int32 = 1
                    ' Show all the Align Radius Square Bar Question based on "Number Wide"
                    While Not SourceGlass.Questions.Item("Align Radius " & AlignRadiusBarVariable & " with Vertical") Is Nothing
                        ' Bars up to HighVal are shown, each defaulting to Yes when first
                        ' revealed. Higher-numbered questions are hidden. Example: HighVal 2 shows
                        ' bars 1 and 2 only.
                        If AlignRadiusBarVariable <= HighVal Then
                            Q = SourceGlass.Questions.Item("Align Radius " & AlignRadiusBarVariable & " with Vertical")
                            If Not Q.Visible Then
                                Q.SetCurrentAnswerAndAnsweredBy(Q.Answers.ItemByName("Yes"), AnsweredBy.System)
                            End If
                            SourceGlass.Questions.Item("Align Radius " & AlignRadiusBarVariable & " with Vertical").Visible = True
                        Else
                            SourceGlass.Questions.Item("Align Radius " & AlignRadiusBarVariable & " with Vertical").Visible = False
                        End If
                        AlignRadiusBarVariable = AlignRadiusBarVariable + 1
                    End While
                Else
                    ' With Yes, the per-bar questions are all hidden, but their answers are kept.
                    Dim AlignRadiusBarVariable As Int32 = 1
                    ' Hide all the Align Radius Square bar Question
                    While Not SourceGlass.Questions.Item("Align Radius " & AlignRadiusBarVariable & " with Vertical") Is Nothing
                        Q = SourceGlass.Questions.Item("Align Radius " & AlignRadiusBarVariable & " with Vertical")
                        Q.Visible = False
                        AlignRadiusBarVariable = AlignRadiusBarVariable + 1
                    End While
                End If
            Else
                ' This loop reuses Q as its iteration variable, so Q no longer names Number Wide
                ' afterwards.
                For Each Q In SourceGlass.Questions
                    If InStr(Q.BackendName, "Align") > 0 Then
                        Q.Visible = False
                    End If
                Next

            End If
        Else
            For Each Q In SourceGlass.Questions
                If InStr(Q.BackendName, "Align") > 0 Then
                    Q.Visible = False
                End If
            Next

        End If


        Q = SourceGlass.Questions.ItemByName("Solid Hub Radius")

        ' Solid Hub Radius appears only with multi-radius solid hubs enabled, and only while a
        ' visible hub answer contains "Solid".
        If Not IsNothing(Q) Then
            Q.Visible = False
            If Info.SolidhubSettings.MultiRadiusValid Then
                If InStr(SourceGlass.Questions.Item("Hub Type").CurrentStringValue, "Solid") > 0 And SourceGlass.Questions.Item("Hub Type").Visible Then
                    Q.Visible = True
                End If
            End If

        End If

        'Handles prairie and ladder pattern
        If Info.PatternTypeInfo = PatternType.Prairie Or Info.PatternTypeInfo = PatternType.Ladder Then
            ' This block runs whatever the division type. For prairie and ladder patterns it can
            ' re-show questions that the None branch hid.
            Select Case SourceGlassShape
                ' A trapezoid gets neither horizontal bars nor radius bars in these patterns.
                ' Every other shape shows horizontal bars, spokes and rows.
                Case WindowTypes.Trapezoid
                    Q = SourceGlass.Questions.ItemByName("Horizontal Bars")
                    If Not IsNothing(Q) Then
                        Q.Visible = False
                    End If
                    Q = SourceGlass.Questions.ItemByName("Number Of Radius Bars")
                    If Not IsNothing(Q) Then
                        Q.Visible = False
                    End If
                Case Else
                    Q = SourceGlass.Questions.ItemByName("Horizontal Bars")
                    If Not IsNothing(Q) Then
                        Q.Visible = True
                    End If
                    Q = SourceGlass.Questions.ItemByName("Number of Spokes")
                    If Not IsNothing(Q) Then
                        Q.Visible = True
                    End If
                    Q = SourceGlass.Questions.ItemByName("Number High")
                    If Not IsNothing(Q) Then
                        Q.Visible = True
                    End If

            End Select
            ' Prairie and ladder patterns never use the lower rectangle or a hub, so both are
            ' hidden after any earlier step showed them.
            Q = SourceGlass.Questions.ItemByName("Lower Rectangle Pattern")
            If Not IsNothing(Q) Then
                Q.Visible = False
            End If

            Q = SourceGlass.Questions.ItemByName("Number Wide")
            If Not IsNothing(Q) Then
            End If

            Q = SourceGlass.Questions.ItemByName("Hub Type")
            If Not IsNothing(Q) Then
                Q.Visible = False
            End If
            If Info.PatternTypeInfo = PatternType.Prairie Then
                Dim MinPrairieSize As Single
                ' Both daylight openings are raised to the joinery minimum before the default
                ' below is applied. Example: minimum 2 and both openings 0 gives both 2.
                MinPrairieSize = Info.PrairieConfig.MinPrairieSize
                If SourceGlass.Questions.ItemByName("Vertical Bar Daylight Opening").CurrentFloatValue < MinPrairieSize Then
                    SourceGlass.Questions.ItemByName("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(MinPrairieSize, AnsweredBy.System)
                End If

                If SourceGlass.Questions.ItemByName("Horizontal Bar Daylight Opening").CurrentFloatValue < MinPrairieSize Then
                    SourceGlass.Questions.ItemByName("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(MinPrairieSize, AnsweredBy.System)
                End If
                ' Prairie patterns show the daylight opening size questions.
                SetDOSizeVisibility(True)

            Else
                ' A ladder pattern always uses the Ladder Bar springline, chosen by the system.
                SourceGlass.Questions.ItemByName("Springline Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.ItemByName("Springline Type").Answers.ItemByName("Ladder Bar"), AnsweredBy.System)
            End If
        Else
            ' Horizontal bars exist only in prairie and ladder patterns.
            Q = SourceGlass.Questions.ItemByName("Horizontal Bars")
            If Not IsNothing(Q) Then
                Q.Visible = False
            End If
        End If

        ' A zero opening takes the standard prairie size. Because the minimum was applied first,
        ' this fills a value only when the minimum is not above 0. Example: minimum 0, size 3 and
        ' opening 0 gives 3.
        If Info.PatternTypeInfo = PatternType.Prairie Then
            If Info.PrairieConfig.PrairieSize > 0 Then
                If Not IsNothing(SourceGlass.Questions.Item("Horizontal Bar Daylight Opening")) AndAlso SourceGlass.Questions.ItemByName("Horizontal Bar Daylight Opening").CurrentFloatValue = 0 Then
                    SourceGlass.Questions.ItemByName("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(Info.PrairieConfig.PrairieSize, AnsweredBy.System)
                End If
                If Not IsNothing(SourceGlass.Questions.Item("Vertical Bar Daylight Opening")) AndAlso SourceGlass.Questions.ItemByName("Vertical Bar Daylight Opening").CurrentFloatValue = 0 Then
                    SourceGlass.Questions.ItemByName("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(Info.PrairieConfig.PrairieSize, AnsweredBy.System)
                End If
            End If
        End If

        ' These shared helpers run only after every question-level decision above, so they see the
        ' final answers.
        SetSpecifyVisibility(SourceGlass)

        ' The second answer-visibility pass covers questions changed since the first pass, such as
        ' scallops, alignment and prairie settings.
        SetAnswerVisibility(SourceGlass)

        ' Bring-through visibility is decided last, after all hub and answer settings are in
        ' place.
        SetBringThroughVisibility(SourceGlass)

        ' Runs after every other step. Each question in the class's own Questions collection ends
        ' hidden, whatever the steps above set for it.
        For Each q In Questions
            q.Visible = False
        Next

    End Sub


#End Region


End Class
