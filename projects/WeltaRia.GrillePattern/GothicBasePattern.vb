' Turns a glass's window geometry, joinery settings and question answers into Gothic grille layout
' values, and controls which grille questions and answers the user can see or change.
' CalculateApplyLayoutProperties collects window, glass and joinery values into an
' ApplyLayoutPropertiesGothic object, moves coordinates into window-relative space, and then calls
' CalculateInsideRadius to set TempSide for the glass shape. GrillePatternQuestionFiltering sets
' the visibility, locking and default answers of questions from the glass shape, the joinery flags
' and the other glasses in the window. ApplyGrillePattern runs the specify helpers and then
' ApplyGothicPattern. The methods share the inherited window, glass and Grilleapp state.
Imports System.Math
Imports WeltaRia.BasePatternLibrary
Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary
    Public RecallValidateSpecifyOptions As Boolean = False
#Region "Drawing Section"

    ' Gothic Base Patterns are patterns that all use the same drawing code.
    ' Purposely, a Class for each Gothic Base Pattern was not created.
    Private Function CalculateApplyLayoutProperties(ByVal oGlass As Glass) As ApplyLayoutPropertiesGothic
        '——————————————————————————————————————————————————————
        'Purpose: Creates local variables to make code more 
        '  readable for the drawing
        '
        'Inputs: oGlass: the glass to calculate the apply layout 
        '   properties on
        '
        'Outputs: Returns the apply layout properties nested class
        '
        'Modification history:
        '
        '  Date      Reason
        '  06/23/04  Change Ubound to specify coordinates
        '            to reflect grille bar center-lines
        '  04/13/21  Added Logic for Vertical Bars Aligned
        Dim JoineryI As JoineryInfoGothic = Nothing
        Dim j As Integer = 0

        ' TryCast gives Nothing when the base joinery is not a JoineryInfoGothic, and every
        ' JoineryI read below depends on getting a real instance.
        JoineryI = GetJoineryTypeForPatternGothic(oGlass)

        Dim ApplyProperties As New ApplyLayoutPropertiesGothic
        With ApplyProperties
            .WindowHeight = window.Height
            .WindowWidth = window.Width
            .BarThickness = Grilleapp.BarThickness
            ' SprBarThickness starts equal to the grille bar thickness.
            .SprBarThickness = .BarThickness
            ' Segments defaults to DOSegments and is replaced by GlassSegments only when the
            ' joinery divides from the glass segment divisions.
            .Segments = oGlass.DOSegments

            If JoineryI.DivisionStartPoint = DivisionStartPointEnum.GlassSegmentDivisions Then
                .Segments = oGlass.GlassSegments
            End If

            ' GlassShape must be set here because CalculateInsideRadius chooses its case from it
            ' after the With block.
            GetGlassShape(oGlass, .GlassShape, .GlassFacing)
            .HeightO = JoineryI.LightSpeedHeightOffset
            .WidthO = JoineryI.LightSpeedWidthOffset
            ' Absolute glass coordinates become window-relative. For example, DOStartX 12 in a
            ' window with StartX 2 gives 10, and DOEndX is then 10 plus DOWidth.
            .DOStartX = oGlass.DOStartX - window.StartX
            .DOStartY = oGlass.DOStartY - window.StartY
            .DOEndX = .DOStartX + oGlass.DOWidth
            .DOEndY = .DOStartY + oGlass.DOHeight

            ' GetDOWidth and GetDOHeight return absolute division starts, which the next two lines
            ' shift into window-relative space.
            GetDOWidth(oGlass, window, .DivStartX, .DivWidth, JoineryI)
            GetDOHeight(oGlass, window, .DivStartY, .DivHeight, JoineryI)

            .DivStartX = .DivStartX - window.StartX
            .DivStartY = .DivStartY - window.StartY

            ' TempStartY adds window.StartY back, so it stays absolute while DivStartY is
            ' relative. For example, an absolute division start of 5 with window StartY 2 gives
            ' DivStartY 3 and TempStartY 5.
            .TempStartY = .DivStartY + window.StartY
            .TempHeight = .DivHeight

            ' With CustomNoDivision the dividing bars get zero thickness, so they take no width in
            ' the layout. Every other division type uses the full bar thickness.
            If JoineryI.DivisionType = DivisionType.CustomNoDivision Then
                .DivBarThickness = 0
            Else
                .DivBarThickness = .BarThickness
            End If
            .RPO = GetRPO()
            ' CType from a floating value to Integer rounds to nearest with ties to even, so 2.5
            ' becomes 2 and 3.5 becomes 4.
            .NumWide = CType(oGlass.Questions.Item("Number Wide").CurrentFloatValue, Integer)
            .NumHigh = CType(oGlass.Questions.Item("Number High").CurrentFloatValue, Integer)
            ' With AddOneWideReference one extra column is counted, so an answer of 3 wide gives
            ' NumWide 4.
            If JoineryI.WideHighReference = WideHighReference.AddOneWideReference Then .NumWide += 1

            ' The lower rectangle question may be absent, and then NumHigh keeps its answer. An
            ' answer of "No" sets NumHigh to 0 whatever Number High says.
            If Not IsNothing(oGlass.Questions("Lower Rectangle Pattern")) Then
                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                    .NumHigh = 0
                End If
            End If
            ' And evaluates both operands, so the glass must have this question. The flag is set
            ' only when the answer is "Yes" and the question is visible.
            If oGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And _
                oGlass.Questions("Bring Horizontal Bars Through").Visible Then
                .BHorzThrough = True
            Else
                .BHorzThrough = False
            End If
            ' In Quarter2RotUVS and Quarter3RotUVS windows, bringing horizontal bars through also
            ' brings vertical bars through, whatever the vertical question says. Otherwise the
            ' vertical question must read "Yes" or "Custom Aligned" and be visible.
            If (window.WindowType = WindowTypes.Quarter2RotUVS Or window.WindowType = WindowTypes.Quarter3RotUVS) And .BHorzThrough Then
                .BVertThrough = True
            ElseIf (oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") And _
                oGlass.Questions("Bring Vertical Bars Through").Visible Then
                .BVertThrough = True
            Else
                .BVertThrough = False
            End If

            ' InStr does a binary, case-sensitive substring test, so any division type whose text
            ' contains "Specify" loads the specify coordinates.
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                GetSpecifyCoordinates(oGlass, .SpecifyXLocs, .SpecifyYLocs)
                ' Either coordinate array can come back as Nothing, and then it is skipped. Each
                ' entry present is shifted into window-relative space, the same as the DO and
                ' division starts.
                If .SpecifyXLocs Is Nothing = False Then
                    For j = 0 To UBound(.SpecifyXLocs)
                        .SpecifyXLocs(j) = .SpecifyXLocs(j) - window.StartX
                    Next
                End If
                If .SpecifyYLocs Is Nothing = False Then
                    For j = 0 To UBound(.SpecifyYLocs)
                        .SpecifyYLocs(j) = .SpecifyYLocs(j) - window.StartY
                    Next
                End If
            End If

            .TempEndY = .TempStartY + .TempHeight

        End With
        ' This runs after the With block so that GlassShape and RPO are already filled in.
        CalculateInsideRadius(oGlass, ApplyProperties)

        Return ApplyProperties

    End Function

    ''' <summary>
    ''' Sets TempSide from the glass shape. For CornerGothic, StartY 10, Height 40, Width 20 and
    ''' window StartY 0 give 10 + (40 - 10) - 0 = 40. For CornerGothicRotated, window Height 50,
    ''' Width 30 and RPO 2 give 22. Shapes with no assignment keep their current TempSide.
    ''' </summary>
    Public Sub CalculateInsideRadius(ByVal oGlass As Glass, ByVal ApplyProperties As ApplyLayoutPropertiesGothic)
        '——————————————————————————————————————————————————————
        'Purpose: Get current inside radius
        '
        With Me
            Select Case ApplyProperties.GlassShape
                Case WindowTypes.CornerGothic
                    ApplyProperties.TempSide = oGlass.StartY + (oGlass.Height - (oGlass.Width / 2)) - .window.StartY
                Case WindowTypes.CornerGothicRotated
                    ApplyProperties.TempSide = (.window.Height - .window.Width) + ApplyProperties.RPO
                Case WindowTypes.Dormer
                ' DormerRotated and GothicRotated take the window's LowerRectWidth only when Lower
                ' Rectangle Pattern is "Yes". TriangleRotated always takes it, so that measurement
                ' must exist for triangles.
                Case WindowTypes.DormerRotated
                    If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        ApplyProperties.TempSide = .window.Dimensions.FindByType(MeasurementTypes.LowerRectWidth).Value
                    End If
                Case WindowTypes.GothicRotated
                    If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        ApplyProperties.TempSide = .window.Dimensions.FindByType(MeasurementTypes.LowerRectWidth).Value
                    End If
                Case WindowTypes.TriangleRotated
                    ApplyProperties.TempSide = .window.Dimensions.FindByType(MeasurementTypes.LowerRectWidth).Value
                Case Else
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Narrows the base joinery with TryCast, so the result is Nothing rather than an exception
    ''' when the type does not match.
    ''' </summary>
    Protected Function GetJoineryTypeForPatternGothic(ByVal SourceGlass As Glass) As JoineryInfoGothic
        '——————————————————————————————————————————————————————
        'Purpose: Returns the joinery information as the Gothic joinery class
        '
        'Inputs: SourceGlass
        '
        'Outputs: JoineryInfo 
        '
        Return TryCast(MyBase.GetJoineryTypeForPattern(SourceGlass), JoineryInfoGothic)
    End Function
    ''' <summary>
    ''' Like the joinery getter, this yields Nothing when the base standards object is not a
    ''' StandardsPropertiesGothic.
    ''' </summary>
    Protected Function GetStandardPatternPropertiesGothic(ByVal SourceGlass As Glass) As StandardsPropertiesGothic
        Return TryCast(MyBase.GetStandardPatternProperties(SourceGlass), StandardsPropertiesGothic)
    End Function

#End Region
#Region "Parent Overrides"
    ''' <summary>
    ''' Adds no Gothic-specific defaults and only forwards to the base.
    ''' </summary>
    Public Overrides Sub InitializeForPattern()
        '——————————————————————————————————————————————————————
        'Purpose: Set any default settings that depend on any settings from 
        '         other patterns (and therefore must be used instead of a default in
        '         the Pattern Setup).

        MyBase.InitializeForPattern()

    End Sub

    ''' <summary>
    ''' Question change handling is left entirely to the base class.
    ''' </summary>
    Public Overrides Sub QuestionChangeLogicForPattern(ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
        '——————————————————————————————————————————————————————
        'Purpose: Handles question logic
        '
        'Inputs: ChangedQuestion

        MyBase.QuestionChangeLogicForPattern(ChangedQuestion, OrigQuestion)

    End Sub
    ''' <summary>
    ''' Order matters here. The base filtering runs first, then the shape check, the division type
    ''' answers, Typical locking, the lower rectangle and number questions, the rectangle options
    ''' and the defaults for hidden number questions. The three visibility helpers and a final
    ''' validation of every question run last.
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        '——————————————————————————————————————————————————————
        'Modification history:
        '
        ' Date      Reason
        ' 07/01/04  (FB10632) Hide "None" when it is not the only division option
        ' 1/14/08   (FB 1312) Further refine code to check number of grille segments to turn off "None" option
        MyBase.GrillePatternQuestionFiltering(SourceGlass)

        Dim ofacing As FacingTypes
        Dim oGlassShape As WindowTypes
        GetGlassShape(SourceGlass, oGlassShape, ofacing)

        Dim ans As Answer
        Dim qGrille As Question

        Dim bValid As Boolean
        ' Only the shapes assigned True are valid. The explicit False list and Case Else give the
        ' same result, so any shape not listed gets no Gothic divisions.
        Select Case oGlassShape
            Case WindowTypes.Rectangle
                bValid = True
            Case WindowTypes.ArchCorner, WindowTypes.CornerGothic
                bValid = True
            Case WindowTypes.ArchRadiusTop, WindowTypes.TriangleRotated
                bValid = True
            Case WindowTypes.Dormer, WindowTypes.DormerRadiusTop
                bValid = True
            ' These two rotated shapes are valid and keep their division options.
            Case WindowTypes.Quarter2RotUVS, WindowTypes.CornerGothicRotated
                bValid = True
            Case WindowTypes.DormerRotated, WindowTypes.Quarter3RotUVS
                bValid = True
            Case WindowTypes.Circle, WindowTypes.CircleArch, WindowTypes.ArchCircleRotated, WindowTypes.EyebrowArch, WindowTypes.EyebrowArchRotated, _
                WindowTypes.Marriage, WindowTypes.MarriageRotated, WindowTypes.TriangleTopArch, WindowTypes.TriangleTopRadius, WindowTypes.TriangleTopRadiusRotated, _
                WindowTypes.GothicRotated, WindowTypes.CircleFPDRotated, WindowTypes.SquareUnveiled, WindowTypes.TriangleUnveiled
                bValid = False
            Case Else
                bValid = False
        End Select

        ' For a shape that is not valid, division type is forced to a visible "None" as a default
        ' answer and then locked, so the user cannot pick another division.
        If bValid = False Then
            qGrille = SourceGlass.Questions("Grille Division Type")
            ans = qGrille.Answers("None")
            ans.Visible = True
            qGrille.SetCurrentAnswerAndAnsweredBy(ans, AnsweredBy.DefaultValue)
            qGrille.Locked = True
        End If

        If bValid = True Then
            Dim JoineryI As JoineryInfoGothic
            Dim ShowSpecify As Boolean

            JoineryI = GetJoineryTypeForPatternGothic(SourceGlass)
            SourceGlass.Questions("Grille Division Type").Visible = True

            ' This switch uses the window type, not the glass shape. DormerRadiusTop and the first
            ' group keep their CustomSpecifyValid value, and any other window type clears it.
            Select Case window.WindowType
                Case WindowTypes.Rectangle, WindowTypes.ArchCorner, WindowTypes.CornerGothic, WindowTypes.Dormer, _
                    WindowTypes.ArchRadiusTop, WindowTypes.TriangleRotated

                    'No change to value

                Case WindowTypes.DormerRadiusTop

                Case Else
                    'No GothicRatio for other WindowTypes
                    JoineryI.CustomSpecifyValid = False

            End Select

            ' The Custom Specify answer is visible only while the joinery allows custom specify.
            If JoineryI.CustomSpecifyValid = True Then
                SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = True
            Else
                SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            End If

            '(FB 1312)
            'If the window contains two or more segments with the same location, one of the segments
            '  must be grouted.

            If glass.Count > 1 Then
                ' Despite its name, ShowSpecify controls the "None" answer. With several glasses,
                ' "None" shows unless this glass starts at the same point as the last glass. In
                ' that case it shows only if a glass before the first one at this point has a
                ' division other than "None". For example, with glasses A and B at one spot and
                ' this glass being B, the loop stops at A and hides "None". A single glass never
                ' sees "None".
                ShowSpecify = True
                If SourceGlass.StartX = glass(glass.Count - 1).StartX And _
                    SourceGlass.StartY = glass(glass.Count - 1).StartY Then
                    ShowSpecify = False
                    For i As Integer = 0 To glass.Count - 1
                        If SourceGlass.StartX = glass(i).StartX And _
                        SourceGlass.StartY = glass(i).StartY Then
                            Exit For
                        Else
                            If glass(i).Questions("Grille Division Type").CurrentStringValue <> "None" Then
                                ShowSpecify = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                SourceGlass.Questions("Grille Division Type").Answers("None").Visible = ShowSpecify
            Else
                SourceGlass.Questions("Grille Division Type").Answers("None").Visible = False
            End If

            ' The division type is checked again after its answer visibility changes and before
            ' its current answer is read for the Typical test.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Grille Division Type"))
            'Issue 7555: Lock the other grille options if the current answer contains "Typical"
            If Not SourceGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing AndAlso _
                InStr(SourceGlass.Questions("Grille Division Type").CurrentAnswer.BackendName, "Typical") > 0 Then

                ' A current answer whose backend name contains "Typical" locks every other
                ' question. Any other answer unlocks them. Both name comparisons ignore case
                ' through UCase.
                For Each qinput As Question In SourceGlass.Questions
                    If UCase(qinput.BackendName) <> UCase("Grille Division Type") Then
                        qinput.Locked = True
                    End If
                Next
            Else
                For Each qinput As Question In SourceGlass.Questions
                    If UCase(qinput.BackendName) <> UCase("Grille Division Type") Then
                        qinput.Locked = False
                    End If
                Next
            End If
            ' Any division except "None", in any letter case, sets up the lower rectangle and
            ' number questions. "None" goes to the Else branch, which hides every other question.
            If UCase(SourceGlass.Questions("Grille Division Type").CurrentStringValue) <> "NONE" Then

                Select Case oGlassShape
                    ' For these shapes the lower rectangle question is shown. When the joinery
                    ' does not allow a Yes/No choice, a valid phantom springline bar hides only
                    ' the "No" answer, and otherwise the whole question is hidden.
                    Case WindowTypes.Dormer, WindowTypes.DormerRotated, WindowTypes.GothicRotated, WindowTypes.TriangleRotated
                        SourceGlass.Questions("Lower Rectangle Pattern").Visible = True
                        If JoineryI.LowerRectangleYes_NoValid = False Then
                            If JoineryI.PhantomSpringlineBarValid = True Then
                                SourceGlass.Questions("Lower Rectangle Pattern").Answers("No").Visible = False
                            Else
                                SourceGlass.Questions("Lower Rectangle Pattern").Visible = False
                            End If
                        End If

                    ' CornerGothic shows the lower rectangle question only when one of the two
                    ' joinery flags allows it, and then applies the same hiding rule as the shapes
                    ' above.
                    Case WindowTypes.CornerGothic

                        'Corner And phantom springline values for override
                        If JoineryI.LowerRectangleYes_NoValid = True Or JoineryI.PhantomSpringlineBarValid = True Then
                            SourceGlass.Questions("Lower Rectangle Pattern").Visible = True
                        End If
                        If JoineryI.LowerRectangleYes_NoValid = False Then
                            If JoineryI.PhantomSpringlineBarValid = True Then
                                SourceGlass.Questions("Lower Rectangle Pattern").Answers("No").Visible = False
                            Else
                                SourceGlass.Questions("Lower Rectangle Pattern").Visible = False
                            End If
                        End If

                    ' Every other shape hides the lower rectangle question and defaults it to
                    ' "No". Rectangle is overridden to "Yes" further down.
                    Case Else
                        SourceGlass.Questions("Lower Rectangle Pattern").Visible = False
                        SourceGlass.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy( _
                               SourceGlass.Questions("Lower Rectangle Pattern").Answers("No"), AnsweredBy.DefaultValue)

                End Select

                ' Shapes not listed keep their earlier number question visibility. For
                ' CornerGothicRotated, the Case Else above already set "No", so Number High is
                ' hidden.
                Select Case oGlassShape
                    Case WindowTypes.ArchCorner, WindowTypes.DormerRadiusTop, WindowTypes.ArchRadiusTop
                        'Corner joinery always has Corner Radius supporting two lower straight segments
                        'It will always be 1.
                        SourceGlass.Questions("Number Wide").Visible = True
                        SourceGlass.Questions("Number High").Visible = False
                    Case WindowTypes.CornerGothic, WindowTypes.CornerGothicRotated, WindowTypes.DormerRotated, WindowTypes.TriangleRotated
                        If UCase(SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue) = UCase("No") Then
                            SourceGlass.Questions("Number High").Visible = False
                            SourceGlass.Questions("Number Wide").Visible = True
                        Else
                            SourceGlass.Questions("Number High").Visible = True
                            SourceGlass.Questions("Number Wide").Visible = True
                        End If
                    ' This overrides the "No" default set above with "Yes", so a rectangle shows
                    ' both number questions.
                    Case WindowTypes.Rectangle
                        SourceGlass.Questions("Lower Rectangle Pattern").Visible = False
                        SourceGlass.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Lower Rectangle Pattern").Answers("Yes"), AnsweredBy.DefaultValue)
                        SourceGlass.Questions("Number High").Visible = True
                        SourceGlass.Questions("Number Wide").Visible = True
                    Case WindowTypes.Dormer, WindowTypes.GothicRotated
                        If UCase(SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue) = UCase("No") Then
                            SourceGlass.Questions("Number High").Visible = False
                            SourceGlass.Questions("Number Wide").Visible = True
                        Else
                            SourceGlass.Questions("Number High").Visible = True
                            SourceGlass.Questions("Number Wide").Visible = True
                        End If
                End Select

                ' Rectangle Shape Type is handled only when present, and only for rectangle glass
                ' or transom division glass in a rectangle window. Otherwise it is hidden.
                If Not SourceGlass.Questions("Rectangle Shape Type") Is Nothing Then
                    If SourceGlass.GlassShape = WindowTypes.Rectangle Or _
                        (SourceGlass.GlassShape = WindowTypes.TransomDivision And window.WindowType = WindowTypes.Rectangle) Then
                        '(FB 1552, 1326) Added condition for transom type in rectangles 
                        If JoineryI.RectangleAppliedAsSunburst = False Then
                            SourceGlass.Questions("Rectangle Shape Type").Visible = False
                            SourceGlass.Questions("Rectangle Shape Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Rectangle Shape Type").Answers("Rectangle"), AnsweredBy.DefaultValue)
                        Else
                            ' For a sunburst rectangle, "Symmetrical" is always offered and
                            ' "Rectangle" only when the window has more than one glass. The
                            ' question shows only with more than one visible answer, so a
                            ' single-glass window hides it.
                            SourceGlass.Questions("Rectangle Shape Type").Answers.HideAllAnswers()
                            'If we have more than one glass in the Window
                            If Not window.glass.Count = 1 Then
                                SourceGlass.Questions("Rectangle Shape Type").Answers("Rectangle").Visible = True
                            End If
                            SourceGlass.Questions("Rectangle Shape Type").Answers("Symmetrical").Visible = True

                            Try
                            Catch
                            End Try
                            If SourceGlass.Questions("Rectangle Shape Type").VisibleAnswerCount > 1 Then
                                SourceGlass.Questions("Rectangle Shape Type").Visible = True
                            Else
                                SourceGlass.Questions("Rectangle Shape Type").Visible = False
                            End If

                            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Rectangle Shape Type"))

                        End If
                    Else
                        SourceGlass.Questions("Rectangle Shape Type").Visible = False
                    End If
                End If

                ' This question starts hidden. For rectangle or transom glass it is shown only
                ' when the shape from GetGlassShape is not Rectangle.
                If Not SourceGlass.Questions("Additional Rectangle Options") Is Nothing Then

                    SourceGlass.Questions("Additional Rectangle Options").Visible = False
                    If SourceGlass.GlassShape = WindowTypes.Rectangle Or _
                        (SourceGlass.GlassShape = WindowTypes.TransomDivision And window.WindowType = WindowTypes.Rectangle) Then
                        If Not oGlassShape = WindowTypes.Rectangle Then SourceGlass.Questions("Additional Rectangle Options").Visible = True
                    End If
                End If

                ' Number High is unlocked only when the lower rectangle answer is "Yes", the
                ' question is visible and the joinery allows it. Otherwise its lock state from the
                ' Typical step stays.
                If UCase(SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue) = "YES" And SourceGlass.Questions("Lower Rectangle Pattern").Visible Then
                    If JoineryI.UnlockLowerPattern = True Then
                        SourceGlass.Questions("Number High").Locked = False
                    End If
                End If

            Else
                ' With "None", every question except the division type is hidden.
                For Each qinput As Question In SourceGlass.Questions
                    If Not qinput.BackendName = "Grille Division Type" Then
                        qinput.Visible = False
                    End If
                Next
            End If

            ' A hidden Number Wide defaults to the answer at index 1. A hidden Number High has its
            ' answer at index 0 made visible and then set as the default.
            If SourceGlass.Questions("Number Wide").Visible = False Then
                SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers(1), AnsweredBy.DefaultValue)

            End If

            qGrille = SourceGlass.Questions("Number High")
            If Not IsNothing(qGrille) Then
                If SourceGlass.Questions("Number High").Visible = False Then
                    SourceGlass.Questions("Number High").Answers(0).Visible = True
                    SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers(0), AnsweredBy.DefaultValue)
                End If
                GrillePatternHelperFunctions.ValidateCurrentAnswer(qGrille)
            End If

        End If

        ' These helpers run for valid and invalid shapes alike. Every question is then validated
        ' last, so answers changed by the helpers are checked again.
        SetSpecifyVisibility(SourceGlass)
        SetAnswerVisibility(SourceGlass)
        SetBringThroughVisibility(SourceGlass)

        For Each qinput As Question In SourceGlass.Questions
            GrillePatternHelperFunctions.ValidateCurrentAnswer(qinput)
        Next

    End Sub

    ''' <summary>
    ''' Adds nothing to the base layout step.
    ''' </summary>
    Public Overrides Sub ApplyLayoutForPattern()
        MyBase.ApplyLayoutForPattern()

    End Sub


    ''' <summary>
    ''' Runs the base step, then specify visibility, then specify validation. Gothic drawing runs
    ''' only when the division type question exists and its value is not exactly "None".
    ''' </summary>
    Public Overrides Sub ApplyGrillePattern(ByVal SourceGlass As Glass)
        '——————————————————————————————————————————————————————
        'Inputs:SourceGlass
        MyBase.ApplyGrillePattern(SourceGlass)

        SetSpecifyVisibility(SourceGlass)

        ValidateSpecifyOptions(SourceGlass)

        Dim qGrille As Question

        qGrille = SourceGlass.Questions("Grille Division Type")
        If Not qGrille Is Nothing Then
            If Not qGrille.CurrentStringValue = "None" Then
                Me.ApplyGothicPattern(SourceGlass)
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Adjusts the joinery the base just produced. CType throws InvalidCastException if the object
    ''' is not a JoineryInfoGothic. The object is changed in place through the reference that is
    ''' passed in.
    ''' </summary>
    Public Overrides Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)
        '——————————————————————————————————————————————————————
        'Inputs: SourceGlass,
        '        SourceWindow 
        '
        'Modification history:
        '
        ' Date      Reason
        ' 12/05/10  (FB 7532) Changed code to allow modification of curve type for specify below the springline.
        MyBase.AfterSetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        Dim JoineryI1 As JoineryInfoGothic = CType(JoineryI, JoineryInfoGothic)

        '(FB 7532) Allow generated specify to be modified if user changes curve type for specify below the springline.
        'Translate custom specify values to lower rectangle pattern
        If Not SourceGlass.Questions("Lower Rectangle Specify Type") Is Nothing Then
            Dim qLowerSpecifyType As Question = SourceGlass.Questions("Lower Rectangle Specify Type")
            Dim objAnswer As Answer
            'Issue 5147: Save custom specify option visibility into lower rectangle specify
            For Each objAnswer In SourceGlass.Questions("Custom Specify Type").Answers
                If Not qLowerSpecifyType.Answers(objAnswer.BackendName) Is Nothing Then
                    qLowerSpecifyType.Answers(objAnswer.BackendName).DisplayName = objAnswer.DisplayName
                    qLowerSpecifyType.Answers(objAnswer.BackendName).Visible = objAnswer.Visible
                End If
            Next
        End If

        ' CornerGothicValid is cleared for every glass shape except Dormer and DormerRotated,
        ' which keep their value.
        Select Case SourceGlass.GlassShape
            Case WindowTypes.Dormer, WindowTypes.DormerRotated
            Case Else
                JoineryI1.CornerGothicValid = False
        End Select

        ' A ratio of zero or below, such as 0 or -2, becomes 1. Positive ratios are left as they
        ' are.
        If JoineryI1.GothicDivisionRatio <= 0 Then JoineryI1.GothicDivisionRatio = 1
        JoineryI1.InteriorGrilles.BarThickness = Grilleapp.BarThickness

    End Sub

    ''' <summary>
    ''' Each call returns a new JoineryInfoGothic tagged with the GothicBase pattern joinery type.
    ''' </summary>
    Public Overrides Function GetJoineryTypeClassForPattern() As JoineryInfo
        'Inputs: none
        '
        'Outputs: JoineryInfoGothic
        Dim JI As New JoineryInfoGothic
        JI.PatternJoineryType = BasePatternTypes.GothicBase
        Return JI

    End Function

End Class
