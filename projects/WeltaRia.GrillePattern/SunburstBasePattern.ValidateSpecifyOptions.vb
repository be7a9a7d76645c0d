' Recomputes the "Specify" question answers (bar positions, lite sizes and their Changed flags)
' for a sunburst grille on one glass after a question changes. It reads the shape and the joinery
' settings, may reset some of those settings for the pass, and measures the glass with GetDOWidth
' and GetDOHeight. It can then seed Prairie and hub-width defaults and build one Changed-flag
' array for verticals and one for horizontals. Depending on the Custom Specify Type answer, it
' turns the stored values into lite sizes, shares the leftover space evenly among the lites not
' flagged as changed, and writes sizes and flags back onto the questions. When every lite is
' flagged it clears the flags and runs itself again, guarded by RecallValidateSpecifyOptions.
' Every early exit jumps to RestoreGlobals, so the joinery values saved at the start are put back.
Imports WeltaRia
Imports WeltaRia.BasePatternLibrary
Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Specify Defaults"

    ''' <summary>
    ''' Callers pass the edited question as ChangedQuestion and its earlier state as OrigQuestion;
    ''' the code compares their BackendName, CurrentStringValue and CurrentFloatValue. The re-runs
    ''' further down pass Nothing for both. That switches off every branch that reacts to one
    ''' specific edit and leaves only the default-filling logic.
    ''' </summary>
    Public Overrides Sub ValidateSpecifyOptions(ByVal SourceGlass As Glass, ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
        'This sub does not set the key pattern values used on the ArcInfo given to the shop.
        'Those values (ending up in the BarHorizontalSet, BarVerticalSet, etc.) are validated in the PatternInputAndValidate sub in each pattern.

        Dim PD As Single = Nothing
        Dim np As Integer = Nothing
        Dim TotalBars As Integer = Nothing
        Dim TotalRadiusAndHorizingBars As Integer = Nothing
        Dim ReDrawOldMullions As Boolean = Nothing
        Dim OutsideToOutsideHeight As Single = Nothing
        ' VertChanged is a 1-based working array of sizes. It is used first for vertical lite
        ' widths and later reused for horizontal lite heights; index 0 is never read.
        Dim VertChanged() As Single = Nothing
        Dim HorizUntouched() As Boolean = Nothing
        ' VertChangedArray and HorizChangedArray hold, 1-based, the text of the "Vertical Changed
        ' n" and "Horizontal Changed n" questions. Any entry whose text contains "True" (including
        ' "Soft True") counts as a user-fixed value that the even fill must not touch.
        Dim VertChangedArray() As String = Nothing
        Dim HorizChangedArray() As String = Nothing
        Dim TotalHorizontalBeforeBind As Single = Nothing
        Dim VerticalInitialValueNumeric As Single = Nothing
        Dim TopOfHorizBarToTopOfDisplay As Single = Nothing
        Dim NumberRadiusSpecifiedVertical As Integer = Nothing
        Dim NumberOfVerticalBars As Integer = Nothing
        Dim z As Integer = Nothing
        Dim SpringOffset As Single = Nothing
        Dim k As Integer = Nothing
        Dim NumberOfHorizontalBars As Integer = Nothing
        Dim DOMullionLite As Integer = Nothing
        Dim TotalHorizAvailable As Single = Nothing
        Dim ChangedHorizValue As Boolean = Nothing
        Dim king As Integer = Nothing
        Dim prince As Integer = Nothing
        Dim HaveLowerRectUO As Boolean = Nothing
        Dim EnableSpecifySwap As Boolean = Nothing
        Dim FakeMullionLite As Single = Nothing
        Dim StartX_Direction As Integer = Nothing
        Dim wake As Integer = Nothing
        Dim wave As Integer = Nothing
        Dim wing As Integer = Nothing
        Dim LastSection As Integer = Nothing
        Dim SectionStart As Single = Nothing
        Dim SectionHeight As Single = Nothing
        Dim DirectionValue As String = Nothing
        Dim notknockedout As Boolean = Nothing
        Dim calstate As String = Nothing
        Dim VertAdd As Single = Nothing
        Dim OutsidetoOutsideArchedHeight As Single = Nothing
        Dim crosslitekind As String = Nothing
        Dim SetHubWidthDefaults As Boolean = Nothing
        Dim allVertChangedFalse As Boolean = Nothing
        Dim allHorizNOTtrue As Boolean = Nothing
        Dim GlassShape As WindowTypes = Nothing

        ' GetGlassShape fills GlassShape, and every shape-dependent branch below reads only that
        ' local.
        GetGlassShape(SourceGlass, GlassShape)
        Select Case GlassShape
            ' For these shapes, an edit to one vertical in a daylight or continuous mode is
            ' mirrored to the vertical at the opposite end, both in value and in its Changed flag.
            Case WindowTypes.Trapezoid, WindowTypes.Halfround, WindowTypes.HabtadAngle, WindowTypes.TrapezoidOctagon, _
                 WindowTypes.Arch, WindowTypes.DormerArch, WindowTypes.ThreeSideArch, WindowTypes.TrapezoidRound, _
                 WindowTypes.Ellipse, WindowTypes.SegmentaryOctagonal, WindowTypes.HabtadRound
                EnableSpecifySwap = True
            Case Else
                EnableSpecifySwap = False
        End Select
        HaveLowerRectUO = False
        Select Case GlassShape
            Case WindowTypes.HabtadAngle
                'arched top insert
            Case WindowTypes.CircleSegment, WindowTypes.HabtadRound
                ' Only CircleSegment and HabtadRound split the horizontals into two sections (k =
                ' 0 and k = 1 below). HorizChangedArray then grows by
                ' NumberRadiusSpecifiedVertical + 1 entries to cover the second section.
                HaveLowerRectUO = True
        End Select

        '++++++++++++++++++++++++
        ' Set up Specify options
        '++++++++++++++++++++++++

        Dim jii As JoineryInfoSunburst 'Global joinery info object
        ' jii is passed to GetDOWidth, GetDOHeight, GetNumberLitesWideHigh and
        ' SetSpringlineHorizontalChanged. Any change made to it here is therefore in effect for
        ' those calls until RestoreGlobals.
        jii = GetJoineryTypeForPatternSunburst(SourceGlass)

        ' These saved copies are the only record of the joinery values before this pass.
        ' RestoreGlobals writes them back when doneResettingGlobals is set.
        Dim OrigDivStartPoint As DivisionStartPointEnum = jii.DivisionStartPoint
        Dim OrigHeadOffset As Single = jii.LightSpeed_HeadOffset
        Dim OrigLeftOffset As Single = jii.LightSpeed_LeftOffset
        Dim OrigBottomOffset As Single = jii.LightSpeed_SillOffset
        Dim OrigRightOffset As Single = jii.LightSpeed_RightOffset
        Dim doneResettingGlobals As Boolean = False
        ' When this returns True, the division start point is forced to CenterLine and the four
        ' offsets to 0 (Nothing for a Single) for the whole pass. The flag makes sure they are
        ' restored on every exit that reaches RestoreGlobals.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(SourceGlass, jii) Then
            ' reset the globals, for those that dont use true dlo
            jii.DivisionStartPoint = DivisionStartPointEnum.CenterLine
            jii.LightSpeed_HeadOffset = Nothing
            jii.LightSpeed_LeftOffset = Nothing
            jii.LightSpeed_SillOffset = Nothing
            jii.LightSpeed_RightOffset = Nothing
            doneResettingGlobals = True
        End If

        Dim L1 As Single = Nothing
        Dim L2 As Single = Nothing
        Dim LO1 As Single = Nothing
        Dim LO2 As Single = Nothing
        ' These two calls are expected to fill L1, L2, LO1 and LO2. In the formulas below, L1 acts
        ' as the start coordinate and L2 as the width to be shared, so the far edge is L1 + L2.
        ' LO1 and LO2 play the same roles vertically.
        GetDOWidth(SourceGlass, window, L1, L2, jii)
        GetDOHeight(SourceGlass, window, LO1, LO2, jii)

        ' The heights are saved before the shape override just below changes LO2. The
        ' continuous-coordinate conversions for horizontals need the unmodified extent.
        OutsideToOutsideHeight = LO1

        OutsidetoOutsideArchedHeight = LO2

        Select Case GlassShape
            Case WindowTypes.HabtadAngle
            Case WindowTypes.CircleSegment, WindowTypes.HabtadRound
                ' For these two shapes, LO2 becomes the distance from LO1 down to the springline
                ' mark in glass terms. For example, mark 30, window.StartY 0, LO1 2,
                ' SpringlineBarOffset 0 and bar thickness 0.75 with WideHighReference 0 give 28 -
                ' 0.375 = 27.625.
                LO2 = window.Dimensions.FindByType(MeasurementTypes.MT020_A_TMK_PALLADIAN__SPRINGLINE_HEIGHT_MARK).Value + window.StartY - LO1
                LO2 += jii.SpringlineBarOffset
                If jii.WideHighReference = 0 Then
                    LO2 -= Grilleapp.BarThickness / 2
                End If
        End Select
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Let us try to set up Prairie Single Hub as defaults
        '----------------------------------------------------
        If jii.DivisionType = 2 Then
            PD = 0
        ElseIf jii.DivisionType = 1 Then
            PD = 0
        ElseIf jii.DivisionType = 0 Then
            PD = Grilleapp.BarThickness
        End If

        If VertChangedArray Is Nothing Or HorizChangedArray Is Nothing Then
            ReDim VertChangedArray(0)
            ReDim HorizChangedArray(0)
        End If

        ' GetNumberLitesWideHigh fills TotalBars (the vertical count used to size
        ' VertChangedArray) and NumberOfHorizontalBars.
        Call GetNumberLitesWideHigh(SourceGlass, TotalBars, NumberOfHorizontalBars, jii)
        ' Add 2 bars to the total for rectangle w/ 2 part pattern
        If Me.window.WindowType = WindowTypes.Rectangle Then
            ' A rectangle whose visible "Additional Rectangle Options" answer contains "Perim",
            ' and whose "Lower Rectangle Pattern" is "Yes", gets two more vertical entries.
            If SourceGlass.Questions("Additional Rectangle Options") IsNot Nothing Then
                If SourceGlass.Questions("Additional Rectangle Options").Visible _
                   AndAlso InStr(SourceGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 _
                   AndAlso SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    TotalBars = TotalBars + 2
                End If
            End If
        End If
        Select Case GlassShape
            Case WindowTypes.CircleSegment
                If jii.PatternTypeInfo = PatternType.Ladder Then
                    NumberRadiusSpecifiedVertical = 1
                Else
                    ' In Specify mode this counts the visible "Align Radius z with Vertical"
                    ' answers set to "Yes". Otherwise it takes "Number Of Radius Bars" directly,
                    ' reassigning the same value each pass. When TotalBars is 1 or less the loop
                    ' does not run and the count stays 0.
                    For z = 1 To TotalBars - 1
                        If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                            If SourceGlass.Questions("Align Radius " & z & " with Vertical").Visible Then
                                If SourceGlass.Questions("Align Radius " & z & " with Vertical").CurrentStringValue = "Yes" Then
                                    NumberRadiusSpecifiedVertical = NumberRadiusSpecifiedVertical + 1
                                End If
                            End If
                        Else
                            NumberRadiusSpecifiedVertical = SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                        End If
                    Next
                End If
                ' The aligned radius bars plus one are taken out of the horizontal count; for
                ' example, 6 horizontals with 2 aligned radius bars leave 3. The lower-rectangle
                ' sizing further down adds the same amount back.
                NumberOfHorizontalBars = NumberOfHorizontalBars - (NumberRadiusSpecifiedVertical + 1)
            Case WindowTypes.HabtadAngle
        End Select

        ' A Prairie pattern in "Typical" division mode has its hub, counts, radius and springline
        ' answers forced as formula-calculated. If any question or answer lookup throws, the Catch
        ' drops the rest of the block silently.
        If jii.PatternTypeInfo = PatternType.Prairie Then
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
                Try
                    SourceGlass.Questions("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Hub Type").Answers("Open Hub"), AnsweredBy.FormulaCalculated)

                    'number wide is either 2 or 3
                    If jii.WideHighReference = 0 Then
                        SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers("3"), AnsweredBy.FormulaCalculated)
                    Else
                        SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers("2"), AnsweredBy.FormulaCalculated)
                    End If
                    SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers("2"), AnsweredBy.FormulaCalculated)
                    SourceGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Of Radius Bars").Answers("1"), AnsweredBy.FormulaCalculated)
                    SourceGlass.Questions("Springline Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Springline Type").Answers("Ladder Bar"), AnsweredBy.FormulaCalculated)

                    Select Case GlassShape
                        Case WindowTypes.Ellipse 'mullions spokes from center of circle or arch
                        Case Else
                            SourceGlass.Questions("Number of Spokes").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number of Spokes").Answers("1"), AnsweredBy.FormulaCalculated)
                    End Select
                Catch
                End Try
            End If

            ' Here ChangedHorizValue means "re-seed the Prairie two-bar positions". It is set by
            ' an edit to "Horizontal Bars", or whenever the glass is not in a Specify division
            ' type and AlwaysUseCustomSpecify is off.
            ChangedHorizValue = False
            If Not IsNothing(ChangedQuestion) Then
                If ChangedQuestion.BackendName = "Horizontal Bars" Then
                    ChangedHorizValue = True
                End If
            End If

            'this routine sets up the horizontal values.
            If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") = 0 AndAlso jii.AlwaysUseCustomSpecify = False Then
                ChangedHorizValue = True
            End If

            If ChangedHorizValue Then

                ' SpringOffset defaults to the full glass height. A positive springline mark moves
                ' it to the mark less the glass's vertical offset inside the window, plus
                ' SpringlineBarOffset; for example, mark 40, glass StartY 5, window StartY 0 and
                ' offset 0.5 give 35.5.
                SpringOffset = SourceGlass.Height
                If Not IsNothing(window.Dimensions.FindByType(MeasurementTypes.MT020_A_TMK_PALLADIAN__SPRINGLINE_HEIGHT_MARK)) AndAlso window.Dimensions.FindByType(MeasurementTypes.MT020_A_TMK_PALLADIAN__SPRINGLINE_HEIGHT_MARK).Value > 0 Then
                    SpringOffset = window.Dimensions.FindByType(MeasurementTypes.MT020_A_TMK_PALLADIAN__SPRINGLINE_HEIGHT_MARK).Value - (SourceGlass.StartY - window.StartY)
                    SpringOffset += jii.SpringlineBarOffset
                End If

                ' get the specify ini values
                TotalHorizontalBeforeBind = SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue

                VerticalInitialValueNumeric = SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue

                ' Both daylight-opening answers are shifted into glass coordinates and moved half
                ' a bar inward. For example, DOStartY 6, StartY 5, an answer of 10 and PD 0.75
                ' give 1 + 10 + 0.375 = 11.375.
                TotalHorizontalBeforeBind = SourceGlass.DOStartY - SourceGlass.StartY + TotalHorizontalBeforeBind + (PD / 2)
                VerticalInitialValueNumeric = SourceGlass.DOStartX - SourceGlass.StartX + VerticalInitialValueNumeric + (PD / 2)

                ' set the default os coord origin to cl OSG

                Try
                    ' Outside Specify mode, the written positions are glass-based baseline
                    ' coordinates, so the type question is set to match before the values are
                    ' written.
                    If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") = 0 Then
                        SourceGlass.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Custom Specify Type").Answers("CL Coordinates from OS Glass (Baseline)"), AnsweredBy.FormulaCalculated)
                    End If
                    '-----------------
                    Select Case GlassShape
                        ' An ellipse gets two verticals placed symmetrically, at
                        ' VerticalInitialValueNumeric and at Width minus it (11.375 and 36.625 on
                        ' a 48 wide glass). Its two horizontals are placed at
                        ' TotalHorizontalBeforeBind and at SpringOffset minus it. Each value is
                        ' flagged "True" so later fills keep it.
                        Case WindowTypes.Ellipse
                            king = 1
                            SourceGlass.Questions("Vertical Specify " & king).SetCurrentFloatValueAndAnsweredBy(VerticalInitialValueNumeric, AnsweredBy.FormulaCalculated)
                            SourceGlass.Questions("Vertical Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                            king = king + 1
                            SourceGlass.Questions("Vertical Specify " & king).SetCurrentFloatValueAndAnsweredBy((SourceGlass.Width - VerticalInitialValueNumeric), AnsweredBy.FormulaCalculated)
                            SourceGlass.Questions("Vertical Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                            'add horizontal percent distance backinto same database
                            king = 1
                            SourceGlass.Questions("Horizontal Specify " & king).SetCurrentFloatValueAndAnsweredBy(TotalHorizontalBeforeBind, AnsweredBy.FormulaCalculated)
                            SourceGlass.Questions("Horizontal Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                            king = king + 1
                            SourceGlass.Questions("Horizontal Specify " & king).SetCurrentFloatValueAndAnsweredBy((SpringOffset - TotalHorizontalBeforeBind), AnsweredBy.FormulaCalculated)
                            SourceGlass.Questions("Horizontal Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                        Case Else
                            king = 1
                            SourceGlass.Questions("Vertical Specify " & king).SetCurrentFloatValueAndAnsweredBy(VerticalInitialValueNumeric, AnsweredBy.FormulaCalculated)
                            SourceGlass.Questions("Vertical Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)

                            'non-standard springline center for daylight type opening
                            If jii.SillSupport And TotalBars > 3 Then
                                king = king + 1
                                SourceGlass.Questions("Vertical Specify " & king).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Width / 2, AnsweredBy.FormulaCalculated)
                                SourceGlass.Questions("Vertical Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                            End If

                            king = king + 1
                            SourceGlass.Questions("Vertical Specify " & king).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Width - VerticalInitialValueNumeric, AnsweredBy.FormulaCalculated)
                            SourceGlass.Questions("Vertical Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)

                            If Not IsNothing(SourceGlass.Questions("Horizontal Bars")) Then
                                ' The "&" test runs first, so an answer naming both top and bottom
                                ' with "&" becomes "Both". Text matching none of the three words
                                ' leaves crosslitekind empty, and no horizontal is written.
                                crosslitekind = ""
                                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "&") > 0 Then
                                    crosslitekind = "Both"
                                ElseIf InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                                    crosslitekind = "Top"
                                ElseIf InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                                    crosslitekind = "Bottom"
                                End If

                                Select Case crosslitekind
                                    Case "Both"
                                        SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers("2"), AnsweredBy.FormulaCalculated)
                                        'same for both
                                        SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(TotalHorizontalBeforeBind, AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                                        ' In "Both", the second bar goes to the last horizontal
                                        ' slot (index NumberOfHorizontalBars) at the springline,
                                        ' not to slot 2.
                                        king = NumberOfHorizontalBars
                                        SourceGlass.Questions("Horizontal Specify " & king).SetCurrentFloatValueAndAnsweredBy(SpringOffset, AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Changed " & king).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                                    Case "Top" 'top takes precedence over other specify values
                                        ' "Top" uses a single horizontal row placed at the
                                        ' springline offset.
                                        SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers("1"), AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(SpringOffset, AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                                    Case "Bottom"
                                        ' "Bottom" writes the lower bar to slot 1 and the
                                        ' springline bar to slot 2, with two rows high.
                                        SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers("2"), AnsweredBy.FormulaCalculated)
                                        'same for both
                                        SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(TotalHorizontalBeforeBind, AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Specify 2").SetCurrentFloatValueAndAnsweredBy(SpringOffset, AnsweredBy.FormulaCalculated)
                                        SourceGlass.Questions("Horizontal Changed 2").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                                End Select
                            End If
                    End Select
                Catch
                End Try

            End If
        End If

        If jii.SpecifyHubWidth = SpecifyHubOptions.NoHubSpecify Then
            ' Request #45826
        Else
            Try
                ' Hub-width defaults are written unless the glass is in "Custom Specify" and one
                ' of three things holds: the edit was to a vertical specify, the type is not
                ' "Hub(s) Width", or a visible vertical is already flagged exactly "TRUE".
                If jii.SpecifyHubWidth = SpecifyHubOptions.Always Then 'included for #24129
                    SetHubWidthDefaults = True
                    If SourceGlass.Questions("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                        SetHubWidthDefaults = True
                        If ChangedQuestion IsNot Nothing AndAlso InStr(ChangedQuestion.BackendName, "Vertical Specify") > 0 Then
                            SetHubWidthDefaults = False
                        ElseIf SourceGlass.Questions("Custom Specify Type").CurrentStringValue <> "Hub(s) Width" Then
                            SetHubWidthDefaults = False
                        Else
                            prince = 1
                            ' The walk stops at the first missing Changed question or hidden
                            ' Vertical Specify. Because the test is an exact upper-case match on
                            ' "TRUE", a "Soft True" flag does not block the defaults.
                            While SourceGlass.Questions("Vertical Changed " & CInt(prince)) IsNot Nothing
                                If SourceGlass.Questions("Vertical Specify " & CInt(prince)).Visible = False Then
                                    Exit While
                                End If
                                If UCase(SourceGlass.Questions("Vertical Changed " & CInt(prince)).CurrentStringValue) = "TRUE" Then
                                    SetHubWidthDefaults = False
                                    Exit While
                                End If
                                prince = prince + 1
                            End While
                        End If
                    End If
                    If SetHubWidthDefaults Then
                        SourceGlass.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Custom Specify Type").Answers("Hub(s) Width"), AnsweredBy.FormulaCalculated)
                        ' Array.Sort orders jii.HubWidthSpecifyValues in place. The sorted order
                        ' stays on jii after this method returns, because RestoreGlobals does not
                        ' touch it.
                        Array.Sort(jii.HubWidthSpecifyValues)
                        king = 1
                        ' Only positive widths are written, packed into Vertical Specify 1, 2, …
                        ' with no gaps. For example, {0, 12, 6} sorts to {0, 6, 12} and writes 6
                        ' and 12 into slots 1 and 2. Each is flagged "Soft True", which counts as
                        ' changed but can be released when every lite is fixed.
                        For prince = 0 To UBound(jii.HubWidthSpecifyValues)
                            If jii.HubWidthSpecifyValues(prince) > 0 Then
                                SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(jii.HubWidthSpecifyValues(prince), AnsweredBy.FormulaCalculated)
                                SourceGlass.Questions("Vertical Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy("Soft True", AnsweredBy.FormulaCalculated)
                                king = king + 1
                            End If
                        Next
                    End If
                End If

            Catch
            End Try
        End If

        ' calstate, the Custom Specify Type answer, selects the conversion branch for both the
        ' vertical and the horizontal pass. It is read after the defaults above may have changed
        ' it.
        calstate = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
        DirectionValue = GetSpecifyDirection(SourceGlass)

        Select Case GlassShape
            ' For a half round in hub-width or outside-to-outside mode, the vertical count follows
            ' "Number Of Radius Bars" instead of GetNumberLitesWideHigh.
            Case WindowTypes.Halfround
                If calstate = "Hub(s) Width" Or calstate = "Outside to Outside" Then
                    TotalBars = SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                End If
        End Select

        ' A redraw is triggered only by switching between the two Daylight Opening answers, or by
        ' flipping the direction between "Top to Bottom" and "Bottom to Top". Any other change to
        ' these two questions leaves ReDrawOldMullions False.
        If ChangedQuestion IsNot Nothing AndAlso (ChangedQuestion.BackendName = "Custom Specify Type" Or ChangedQuestion.BackendName = "Custom Specify Direction") Then
            ReDrawOldMullions = False ' this is reset when other mull types are changed
            If ChangedQuestion.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" And OrigQuestion.CurrentStringValue = "Daylight Opening" Then
                ReDrawOldMullions = True
            ElseIf ChangedQuestion.CurrentStringValue = "Daylight Opening" And OrigQuestion.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" Then
                ReDrawOldMullions = True
            ElseIf ChangedQuestion.BackendName = "Custom Specify Direction" Then
                ' VB gives And priority over Or here, so this reads as (new Top-to-Bottom and old
                ' Bottom-to-Top) or (old Top-to-Bottom and new Bottom-to-Top).
                If InStr(ChangedQuestion.CurrentStringValue, "Top to Bottom") > 0 And InStr(OrigQuestion.CurrentStringValue, "Bottom to Top") > 0 Or InStr(OrigQuestion.CurrentStringValue, "Top to Bottom") > 0 And InStr(ChangedQuestion.CurrentStringValue, "Bottom to Top") > 0 Then
                    ReDrawOldMullions = True
                End If
            End If
            ' custom_specify_type has changed
            If ReDrawOldMullions Then
                'reinstate changes to the direction of the spec
                ReDim HorizUntouched(NumberOfHorizontalBars)
                ' The horizontal flags are copied into HorizUntouched before any is rewritten;
                ' writing in place would read flags already reversed. A missing question leaves
                ' its entry False.
                For king = 1 To NumberOfHorizontalBars
                    If Not IsNothing(SourceGlass.Questions("Horizontal Changed " & CInt(king))) Then
                        If SourceGlass.Questions("Horizontal Changed " & CInt(king)).CurrentStringValue = "True" Then
                            HorizUntouched(CInt(king)) = True
                        Else
                            HorizUntouched(CInt(king)) = False
                        End If
                    End If
                Next

                'flipped from hub value from initial old value
                For king = 1 To NumberOfHorizontalBars
                    ' Each flag is written from the opposite end, so with 3 rows slot 1 takes slot
                    ' 3's flag, slot 2 keeps its own, and slot 3 takes slot 1's. Flags then follow
                    ' their bars when the counting direction flips, before SetSpecifyValues resets
                    ' the values.
                    If Not IsNothing(SourceGlass.Questions("Horizontal Changed " & CInt(king))) Then
                        SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy(HorizUntouched(NumberOfHorizontalBars - (king - 1)).ToString, AnsweredBy.FormulaCalculated)
                    End If
                Next
                'finally set to default
                SetSpecifyValues(SourceGlass)
            End If
        End If

        '++++++++++++++++++++++++++++
        ' reset the Hub Values if need be
        '----------------------------
        ChangedHorizValue = False
        ' ChangedHorizValue is reused here to mean "ignore the stored vertical flags". That is the
        ' case outside Specify mode without AlwaysUseCustomSpecify (except Prairie), after a
        ' change of count, or after a hub switch between open and split, closed or solid when
        ' there is no lower rectangle pattern.
        If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") = 0 And jii.AlwaysUseCustomSpecify = False Then
            ChangedHorizValue = True
            If jii.PatternTypeInfo = PatternType.Prairie Then
                ChangedHorizValue = False
            End If
        ElseIf Not IsNothing(ChangedQuestion) Then
            Select Case ChangedQuestion.BackendName
                Case "Number Wide"
                    ChangedHorizValue = True
                Case "Number Of Radius Bars"
                    ChangedHorizValue = True
                Case "Hub Type"
                    If SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                        If ChangedQuestion.CurrentStringValue = "Open Hub" And (OrigQuestion.CurrentStringValue = "Split Hub" Or OrigQuestion.CurrentStringValue = "Closed Hub" Or OrigQuestion.CurrentStringValue = "Solid Hub") Then
                            ChangedHorizValue = True
                        ElseIf OrigQuestion.CurrentStringValue = "Open Hub" And (ChangedQuestion.CurrentStringValue = "Split Hub" Or ChangedQuestion.CurrentStringValue = "Closed Hub" Or ChangedQuestion.CurrentStringValue = "Solid Hub") Then
                            ChangedHorizValue = True
                        End If
                    End If
            End Select
        End If
        ' With hub widths always specified, the stored vertical flags are always kept, so the
        ' "Soft True" defaults written above survive.
        If jii.SpecifyHubWidth = SpecifyHubOptions.Always Then 'included for #24129
            ChangedHorizValue = False
        End If
        ' VertChangedArray is resized to TotalBars with all entries Nothing. If the flags are
        ' ignored they stay Nothing, which InStr treats as not containing "True", so every lite is
        ' free.
        ReDim VertChangedArray(TotalBars)
        If Not ChangedHorizValue Then
            For king = 1 To UBound(VertChangedArray)

                If Not IsNothing(SourceGlass.Questions("Vertical Changed " & CInt(king))) Then
                    VertChangedArray(king) = SourceGlass.Questions("Vertical Changed " & CInt(king)).CurrentStringValue
                    ' An empty flag becomes "False", and a missing question leaves Nothing; both
                    ' mean not fixed.
                    If Len(VertChangedArray(king)) = 0 Then VertChangedArray(king) = "False"
                End If
            Next
        End If
        ChangedHorizValue = False
        ' The third use of ChangedHorizValue means "clear all horizontal flags". It follows the
        ' same Specify-mode rule as above, or an edit to "Number High", a "Bring" question on the
        ' listed segmentary and dormer shapes, or a radius-count change on the listed shapes.
        If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") = 0 And jii.AlwaysUseCustomSpecify = False Then
            ChangedHorizValue = True
            If jii.PatternTypeInfo = PatternType.Prairie Then
                ChangedHorizValue = False
            End If
        ElseIf Not IsNothing(ChangedQuestion) Then
            Select Case ChangedQuestion.BackendName
                Case "Number High"
                    ChangedHorizValue = True
                Case Else
                    If InStr(ChangedQuestion.BackendName, "Bring") > 0 Then
                        Select Case GlassShape
                            ' The shapes listed in the second Case are matched so that a "Bring"
                            ' edit on them changes nothing.
                            Case WindowTypes.SegmentaryFrontCircleTop, WindowTypes.SegmentaryOCFrontCircleTop, WindowTypes.DormerHabtadRound
                                ChangedHorizValue = True
                            Case WindowTypes.HabtadAngle, WindowTypes.CircleSegment, WindowTypes.TrapezoidOctagon, WindowTypes.Octagon, WindowTypes.Arch, WindowTypes.DormerArch, WindowTypes.ThreeSideArch, WindowTypes.TrapezoidRound
                        End Select
                    ElseIf ChangedQuestion.BackendName = "Number Of Radius Bars" Then
                        Select Case GlassShape
                            ' For the first group, a radius-count change always resets the
                            ' horizontals. For the second group it does so only when "Lower
                            ' Rectangle Pattern" is "No".
                            Case WindowTypes.Halfround, WindowTypes.SegmentaryFrontCircleTop, WindowTypes.Arch, WindowTypes.SegmentaryOCFrontCircleTop, WindowTypes.DormerArch, WindowTypes.ThreeSideArch, WindowTypes.DormerHabtadRound, WindowTypes.Ellipse, WindowTypes.SegmentaryOctagonal
                                ChangedHorizValue = True

                            Case WindowTypes.HabtadAngle, WindowTypes.CircleSegment, WindowTypes.TrapezoidOctagon, WindowTypes.Octagon, WindowTypes.TrapezoidRound, WindowTypes.SegmentaryFrontCircleBottom, WindowTypes.HabtadRound
                                'added for crosslites
                                If SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                    ChangedHorizValue = True
                                End If
                        End Select

                    End If
            End Select


        End If

        If HaveLowerRectUO Then
            ' With a lower rectangle the array also covers the radius-aligned section. For
            ' example, 3 horizontals and 2 aligned radius bars give slots 1 to 6.
            ReDim HorizChangedArray(NumberOfHorizontalBars + NumberRadiusSpecifiedVertical + 1)
        Else
            ReDim HorizChangedArray(NumberOfHorizontalBars)
        End If

        If ChangedHorizValue Then

            ' The walk clears consecutive "Horizontal Changed n" questions and stops at the first
            ' missing one.
            king = 1
            While SourceGlass.Questions("Horizontal Changed " & CInt(king)) IsNot Nothing
                SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.FormulaCalculated)
                king = king + 1
            End While
        End If


        ' find the array for Changed Horizontal

        If ChangedQuestion IsNot Nothing AndAlso InStr(ChangedQuestion.BackendName, "Horizontal") > 0 Then
            ' Only the edited horizontal is flagged, and only if it moved by at least 0.000002.
            ' Re-entering the same value, or a float round-off, leaves the flag as it was.
            king = 1
            While Not IsNothing(SourceGlass.Questions("Horizontal Specify " & CInt(king)))
                If "Horizontal Specify " & CInt(king) = ChangedQuestion.BackendName Then
                    If Math.Abs(ChangedQuestion.CurrentFloatValue - OrigQuestion.CurrentFloatValue) >= 0.000002 Then
                        SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                    End If
                    Exit While
                End If
                king = king + 1
            End While
        End If
        ' SetSpringlineHorizontalChanged runs after the flags are final and before they are copied
        ' into HorizChangedArray, so whatever it writes is picked up by the copy.
        SetSpringlineHorizontalChanged(SourceGlass, jii)

        ' Missing questions leave their entries Nothing, which the fill loops treat as not fixed.
        For king = 1 To UBound(HorizChangedArray)
            If Not IsNothing(SourceGlass.Questions("Horizontal Changed " & CInt(king))) Then
                HorizChangedArray(king) = SourceGlass.Questions("Horizontal Changed " & CInt(king)).CurrentStringValue
            End If

        Next
        If Not (ChangedQuestion Is Nothing) Then
            If ChangedQuestion.BackendName = "Number Wide" Then
                Select Case GlassShape
                    Case WindowTypes.CircleSegment
                        ' On a circle segment, a "Number Wide" edit frees the last
                        ' NumberRadiusSpecifiedVertical + 1 horizontal slots. For example, with
                        ' UBound 6 and 2 aligned radius bars, slots 4 to 6 become "False".
                        For king = UBound(HorizChangedArray) - NumberRadiusSpecifiedVertical To UBound(HorizChangedArray)
                            HorizChangedArray(king) = "False"
                        Next
                End Select
            End If
        End If


        If Not ChangedQuestion Is Nothing Then
            If InStr(ChangedQuestion.BackendName, "Vertical") > 0 Then

                king = 1
                While SourceGlass.Questions("Vertical Specify " & CInt(king)) IsNot Nothing

                    ' The vertical edit is matched by rebuilding each "Vertical Specify n" name
                    ' and comparing it with BackendName, walking until the first missing question.
                    ' The same 0.000002 threshold as for horizontals applies.
                    If "Vertical Specify " & CInt(king) = ChangedQuestion.BackendName Then
                        If Math.Abs(ChangedQuestion.CurrentFloatValue - OrigQuestion.CurrentFloatValue) >= 0.000002 Then

                            VertChangedArray(king) = "True"
                            If Not EnableSpecifySwap Then Exit While
                            Select Case calstate
                                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                                    'get the previous value. Store in an array. When recalled mirror the storage array back into the originating array.
                                    VertChangedArray(UBound(VertChangedArray) - (king - 1)) = "True"
                                    ' The mirror slot is UBound - (king - 1); with 4 verticals, an
                                    ' edit to 1 also flags 4 and copies its value there. The
                                    ' middle entry of an odd count mirrors onto itself.
                                    SourceGlass.Questions("Vertical Specify " & (UBound(VertChangedArray) - (king - 1))).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & king).CurrentFloatValue, AnsweredBy.FormulaCalculated)
                            End Select
                            Exit While
                        End If
                    End If
                    king = king + 1
                End While
            End If
        End If

        If EnableSpecifySwap Then
            Select Case calstate
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                    ' The loop runs over all entries, so the second half is first overwritten from
                    ' the first half, and the first half is then copied back from those same
                    ' values. The first half's flags decide: {True, False, False, False} becomes
                    ' {True, False, False, True}.
                    For king = 1 To UBound(VertChangedArray)
                        VertChangedArray(UBound(VertChangedArray) - (king - 1)) = VertChangedArray(king)
                    Next
            End Select
        End If


        Select Case calstate
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                ' In these modes np, the lite count, equals TotalBars. Each stored vertical is
                ' read into VertChanged before any is rewritten.
                np = TotalBars
                ReDim VertChanged(np)
                For king = 1 To UBound(VertChanged)

                    Select Case calstate
                        Case "CL Coordinates from OS Glass (Continuous)"
                            ' A continuous coordinate is turned into a lite width. The first entry
                            ' is shifted by StartX - L1, interior entries lose PD/2 at each side,
                            ' and the last loses the margin beyond L1 + L2. For example, StartX 0,
                            ' Width 48, L1 1 and L2 46 give a far margin of 1.
                            VertChanged(king) = SourceGlass.Questions("Vertical Specify " & CInt(king)).CurrentFloatValue
                            If king = 1 Then
                                VertChanged(king) = VertChanged(king) + SourceGlass.StartX - L1
                            Else
                                VertChanged(king) = VertChanged(king) - PD / 2
                            End If
                            If king = UBound(VertChanged) Then
                                VertChanged(king) = VertChanged(king) - (SourceGlass.StartX + SourceGlass.Width - L1 - L2)
                            Else
                                VertChanged(king) = VertChanged(king) - PD / 2
                            End If

                        Case "CL Coordinates from OS Unit (Continuous)"
                            ' The same conversion as the glass-based case, but measured from the
                            ' window's StartX and far edge instead of the glass's.
                            VertChanged(king) = SourceGlass.Questions("Vertical Specify " & CInt(king)).CurrentFloatValue

                            If king = 1 Then
                                VertChanged(king) = window.StartX + VertChanged(king) - L1
                            Else
                                VertChanged(king) = VertChanged(king) - PD / 2
                            End If
                            If king = UBound(VertChanged) Then
                                VertChanged(king) = VertChanged(king)
                                VertChanged(king) = VertChanged(king) - (window.StartX + window.Width - L1 - L2)
                            Else
                                VertChanged(king) = VertChanged(king) - PD / 2
                            End If

                        Case Else
                            ' In daylight modes the stored value is already a lite width, so it is
                            ' taken unchanged whichever start point is set.
                            If jii.DivisionStartPoint = DivisionStartPointEnum.CenterLine Then
                                VertChanged(king) = SourceGlass.Questions("Vertical Specify " & CInt(king)).CurrentFloatValue
                            ElseIf jii.DivisionStartPoint = DivisionStartPointEnum.OutsideOpening Then
                                VertChanged(king) = SourceGlass.Questions("Vertical Specify " & CInt(king)).CurrentFloatValue
                            End If
                    End Select
                Next
                VertAdd = 0
                DOMullionLite = 0
                ' VertAdd sums the widths of fixed lites and DOMullionLite counts them. Only these
                ' are subtracted from the available width before the remainder is shared.
                For king = 1 To UBound(VertChangedArray)
                    'replaced in order to reference both horizontal and vertical changed arrays in one go.
                    If InStr(VertChangedArray(king), "True") > 0 Then
                        VertAdd = VertAdd + VertChanged(king)
                        ' With DivisionType 1, PD is 0, so in daylight modes the bar room is added
                        ' here instead: half a bar for an end lite and a full bar for an interior
                        ' one.
                        If jii.DivisionType = 1 And InStr(calstate, "Daylight") > 0 Then
                            If king = 1 Or king = UBound(VertChangedArray) Then
                                VertAdd = VertAdd + Grilleapp.BarThickness / 2
                            Else
                                VertAdd = VertAdd + Grilleapp.BarThickness
                            End If
                        End If
                        DOMullionLite = DOMullionLite + 1
                    End If
                Next

                ' When more than one lite exists and all of them are fixed, no lite is left to
                ' absorb the remainder. All vertical flags are then cleared to "False" and the
                ' pass is re-run.
                If DOMullionLite > 1 And DOMullionLite = np Then
                    ReDim VertChangedArray(np)
                    For king = 0 To UBound(VertChangedArray) - 1
                        SourceGlass.Questions("Vertical Changed " & (king + 1)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.FormulaCalculated)
                    Next

                    ' RecallValidateSpecifyOptions bounds the re-run. The first all-flagged pass
                    ' calls itself once with the same questions. A nested pass that again finds
                    ' all lites flagged calls once more with no questions, and that call does not
                    ' recurse. The flag is cleared on the way out, and GoTo RestoreGlobals skips the
                    ' rest of this pass but still puts back the saved joinery values.
                    If RecallValidateSpecifyOptions Then
                        If ChangedQuestion IsNot Nothing AndAlso OrigQuestion IsNot Nothing Then
                            ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)
                        End If
                    Else
                        RecallValidateSpecifyOptions = True
                        ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                    End If
                    RecallValidateSpecifyOptions = False
                    GoTo RestoreGlobals
                End If

                ' Worked fill: L2 46, PD 0.75, 4 lites with one fixed at 10 give 46 - 2.25 - 10 =
                ' 33.75, shared by 3 free lites as 11.25 each. With no fixed lite the stored
                ' values are left as they are.
                If DOMullionLite > 0 Then
                    'flipping Change--became an exception. Created problems with edge cases. Changed to reverse order from lower to upper value

                    VertAdd = L2 - PD * (np - 1) - VertAdd
                    DOMullionLite = np - DOMullionLite
                    FakeMullionLite = VertAdd / DOMullionLite

                    For king = 1 To UBound(VertChangedArray)
                        If InStr(VertChangedArray(king), "True") = 0 And UBound(VertChanged) >= king Then
                            VertChanged(king) = FakeMullionLite
                        End If

                        ' This reverses the earlier subtraction for every entry, fixed or filled,
                        ' so the values written back are continuous coordinates again.
                        Select Case calstate
                            Case "CL Coordinates from OS Glass (Continuous)"

                                If king = 1 Then
                                    VertChanged(king) = VertChanged(king) - SourceGlass.StartX + L1
                                Else
                                    VertChanged(king) = VertChanged(king) + PD / 2
                                End If
                                If king = UBound(VertChanged) Then
                                    VertChanged(king) = VertChanged(king) + (SourceGlass.StartX + SourceGlass.Width - L1 - L2)
                                Else
                                    VertChanged(king) = VertChanged(king) + PD / 2
                                End If

                            Case "CL Coordinates from OS Unit (Continuous)"
                                If king = 1 Then
                                    VertChanged(king) = VertChanged(king) - window.StartX + L1
                                Else
                                    VertChanged(king) = VertChanged(king) + PD / 2
                                End If
                                If king = UBound(VertChanged) Then
                                    VertChanged(king) = VertChanged(king) + (window.StartX + window.Width - L1 - L2)
                                Else
                                    VertChanged(king) = VertChanged(king) + PD / 2
                                End If

                            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                                If InStr(VertChangedArray(king), "True") = 0 And UBound(VertChanged) >= king Then
                                    ' For DivisionType 1, the bar room added to fixed lites is
                                    ' taken off each filled lite: half a bar at the ends, a full
                                    ' bar inside. An interior share of 11.25 with bar 0.75 becomes
                                    ' 10.5.
                                    If jii.DivisionType = 1 Then
                                        If king = 1 Or king = UBound(VertChangedArray) Then
                                            VertChanged(king) = VertChanged(king) - Grilleapp.BarThickness / 2
                                        Else
                                            VertChanged(king) = VertChanged(king) - Grilleapp.BarThickness
                                        End If
                                    End If
                                End If

                                If jii.DivisionStartPoint = DivisionStartPointEnum.CenterLine Then
                                    VertChanged(king) = VertChanged(king)
                                ElseIf jii.DivisionStartPoint = DivisionStartPointEnum.OutsideOpening Then
                                    VertChanged(king) = VertChanged(king)
                                End If
                        End Select
                    Next

                    ' Every entry is written back, including fixed ones, so they pass through the
                    ' same round trip of conversions.
                    For king = 1 To UBound(VertChanged)
                        SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(VertChanged(king), AnsweredBy.FormulaCalculated)
                    Next
                End If

            ' Baseline coordinates are re-spaced only when no vertical is fixed. Otherwise the
            ' stored positions are kept exactly as they are.
            Case "CL Coordinates from OS Glass (Baseline)"
                ' when the select indicates lining changing As DLO then must change the origin from CLOSG to CLDOSG
                ' when change type from DLO to DL then must change the origin from CLOSG to CLOSG
                allVertChangedFalse = True
                For king = 1 To UBound(VertChangedArray)
                    'replaced in order to reference both horizontal and vertical changed arrays in one go.
                    If InStr(VertChangedArray(king), "True") > 0 Then
                        allVertChangedFalse = False
                        Exit For
                    End If
                Next
                If allVertChangedFalse Then
                    'fractional case
                    If jii.WideHighReference = WideHighReference.Deleaded Then

                        ' Deleaded glass divides the width into TotalBars lites. For example, L2
                        ' 46 and PD 0.75 with 3 bars give (46 - 1.5) / 3 = 14.833.
                        FakeMullionLite = (L2 - PD * (TotalBars - 1)) / TotalBars
                        'intengral case
                    Else
                        If TotalBars <> SourceGlass.Questions("Number Wide").CurrentFloatValue Then
                            FakeMullionLite = (L2 - PD * (TotalBars - 1)) / TotalBars
                        Else

                            ' When the bar count equals "Number Wide", there is one more lite than
                            ' bars. For example, (46 - 2.25) / 4 = 10.9375.
                            FakeMullionLite = (L2 - PD * TotalBars) / (TotalBars + 1)

                        End If
                    End If
                    ' Positions run cumulatively: the first is lite + L1 + PD/2 relative to the
                    ' glass start, each interior one adds lite + PD, and the last adds the lite
                    ' plus the gap from L1 + L2 to the glass's far edge. With StartX 0, L1 1 and
                    ' lite 10.9375, slot 1 is 12.3125 and slot 2 is 24.0.
                    SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite - SourceGlass.StartX + L1 + PD / 2, AnsweredBy.FormulaCalculated)
                    For king = 2 To UBound(VertChangedArray)
                        If king = UBound(VertChangedArray) Then
                            SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite - (L1 + L2) + SourceGlass.StartX + SourceGlass.Width, AnsweredBy.FormulaCalculated)
                        Else
                            SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                        End If
                    Next

                End If
            Case "CL Coordinates from OS Unit"
                allVertChangedFalse = True
                For king = 1 To UBound(VertChangedArray)
                    'replaced in order to reference both horizontal and vertical changed arrays in one go.
                    If InStr(VertChangedArray(king), "True") > 0 Then
                        allVertChangedFalse = False
                        Exit For
                    End If
                Next
                If allVertChangedFalse Then
                    If jii.WideHighReference = WideHighReference.Deleaded Then

                        FakeMullionLite = (L2 - PD * (TotalBars - 1)) / TotalBars
                        'intengral case
                    Else
                        If TotalBars <> SourceGlass.Questions("Number Wide").CurrentFloatValue Then
                            FakeMullionLite = (L2 - PD * (TotalBars - 1)) / TotalBars
                        Else

                            FakeMullionLite = (L2 - PD * TotalBars) / (TotalBars + 1)

                        End If
                    End If
                    ' The same spacing as the glass-based case, but slot 1 is then shifted by the
                    ' window's StartX through the direct assignment below. The last slot still
                    ' uses the glass's far edge.
                    SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite + L1 + PD / 2, AnsweredBy.FormulaCalculated)
                    SourceGlass.Questions("Vertical Specify 1").CurrentFloatValue -= window.StartX
                    For king = 2 To UBound(VertChangedArray)
                        If king = UBound(VertChangedArray) Then
                            SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite - (L1 + L2) + SourceGlass.StartX + SourceGlass.Width, AnsweredBy.FormulaCalculated)
                        Else
                            SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                        End If
                    Next
                End If

            Case "Hub(s) Width", "Outside to Outside"
                ' The bar count is refreshed, and the second output goes into
                ' NumberOfVerticalBars, which is not used further. The loops below are still
                ' bounded by the VertChangedArray sized earlier, so a changed count does not
                ' resize them.
                Call GetNumberLitesWideHigh(SourceGlass, TotalBars, NumberOfVerticalBars, jii)

                allVertChangedFalse = True
                For king = 1 To UBound(VertChangedArray)
                    If InStr(VertChangedArray(king), "True") > 0 Then
                        allVertChangedFalse = False
                        Exit For
                    End If
                Next
                If allVertChangedFalse Then
                    ' Each lite here is an equal share of L2, and each vertical after the first
                    ' sits two lites and one bar further on; with lite 10 and PD 0.75 the step is
                    ' 20.75.
                    FakeMullionLite = (L2 - PD * (TotalBars - 1)) / TotalBars

                    Select Case GlassShape
                        Case WindowTypes.HabtadAngle

                            ' On a HabtadAngle, an even count starts two lites in (20.75 in the
                            ' example) and an odd count starts one lite in (10.75).
                            Select Case TotalBars Mod 2
                                Case 0
                                    'even
                                    SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite * 2 + PD, AnsweredBy.FormulaCalculated)
                                    For king = 2 To UBound(VertChangedArray)
                                        SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + (2 * FakeMullionLite) + PD, AnsweredBy.FormulaCalculated)
                                    Next
                                Case 1
                                    'Odd
                                    SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                                    For king = 2 To UBound(VertChangedArray)
                                        SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + (2 * FakeMullionLite) + PD, AnsweredBy.FormulaCalculated)
                                    Next


                            End Select
                        Case Else
                            ' An open hub starts one lite plus a bar from the edge. Other hubs
                            ' start two lites and two half-bars plus a bar in, which is 21.5 in
                            ' the example.
                            If SourceGlass.Questions("Hub Type").CurrentStringValue = "Open Hub" Then
                                SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                            Else
                                SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy((PD / 2) + FakeMullionLite + PD + FakeMullionLite + (PD / 2), AnsweredBy.FormulaCalculated)
                            End If
                            For king = 2 To UBound(VertChangedArray)
                                SourceGlass.Questions("Vertical Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Specify " & CInt(king - 1)).CurrentFloatValue + (2 * FakeMullionLite) + PD, AnsweredBy.FormulaCalculated)
                            Next
                    End Select
                End If


        End Select

        ' When a lower rectangle specify type is visible, its answer replaces calstate for the
        ' horizontal pass only. Horizontals can then use a different mode than the verticals just
        ' handled.
        If Not IsNothing(SourceGlass.Questions("Lower Rectangle Specify Type")) Then
            If SourceGlass.Questions("Lower Rectangle Specify Type").Visible And (calstate = "Hub(s) Width" Or calstate = "Outside to Outside") Then
                calstate = SourceGlass.Questions("Lower Rectangle Specify Type").CurrentAnswer.StringValue
            End If
        End If


        Select Case calstate
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                ' Rectangles leave the horizontal values untouched in these modes, though their
                ' flags are still written back after the Select.
                notknockedout = False
                If GlassShape <> WindowTypes.Rectangle Then
                    notknockedout = True
                End If

                If Not notknockedout Then
                    Exit Select
                End If
                'Alter the Array so that it reflects the splitridged mullions flag.
                If HaveLowerRectUO Then
                    ' The loop only checks for an entry exactly equal to "False". "Soft True",
                    ' "True" and Nothing entries all count as fixed. If none is "False", all
                    ' horizontal flags are cleared, the springline flag is reapplied and the pass
                    ' re-runs.
                    wake = 0
                    For king = 1 To UBound(HorizChangedArray)
                        If HorizChangedArray(king) = "False" Then
                            wake = wake + 1
                            Exit For
                        End If
                    Next
                    If wake = 0 Then
                        king = 1
                        While SourceGlass.Questions("Horizontal Changed " & CInt(king)) IsNot Nothing
                            SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.FormulaCalculated)
                            king = king + 1
                        End While
                        SetSpringlineHorizontalChanged(SourceGlass, jii)
                        If RecallValidateSpecifyOptions Then
                            If ChangedQuestion IsNot Nothing AndAlso OrigQuestion IsNot Nothing Then
                                ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)
                            End If
                        Else
                            RecallValidateSpecifyOptions = True
                            ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                        End If
                        RecallValidateSpecifyOptions = False
                        GoTo RestoreGlobals
                    End If
                End If
                '-------------------------------------------------------------------------------------------
                ' 3 change the lite vals according to horizontal lite mullions
                If HaveLowerRectUO Then
                    ' The row count matches the size of HorizChangedArray, so the direction
                    ' mapping below stays inside both arrays.
                    np = NumberOfHorizontalBars + (NumberRadiusSpecifiedVertical + 1)
                Else
                    np = NumberOfHorizontalBars
                End If

                ' A negative count is clamped so that ReDim gives a one-element array and the loop
                ' below does not run.
                If np < 0 Then
                    np = 0
                End If

                ReDim VertChanged(np)
                For king = 1 To UBound(VertChanged)
                    ' With "Bottom to Top" the slots are read in order; otherwise they are
                    ' reversed through UBound(HorizChangedArray) + 1 - king, so with 4 rows king 1
                    ' reads slot 4.
                    If InStr(DirectionValue, "Bottom to Top") > 0 Then
                        StartX_Direction = king
                    Else
                        StartX_Direction = UBound(HorizChangedArray) + 1 - king
                    End If
                    Select Case calstate

                        ' get the radial coardinates
                        Case "CL Coordinates from OS Glass (Continuous)"
                            ' The first processed row is shifted by StartY less
                            ' OutsideToOutsideHeight and half a bar. Interior rows lose a full
                            ' bar. The last row also loses the gap between the glass bottom and
                            ' the saved outside-to-outside extent.
                            If king = 1 Then
                                VertChanged(StartX_Direction) = (SourceGlass.StartY + SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue) - OutsideToOutsideHeight - (PD / 2)
                            ElseIf king = UBound(VertChanged) Then
                                ' "First" and "last" here depend on the order of king, not on the
                                ' slot index, so the direction choice above decides which end
                                ' takes which correction.
                                VertChanged(StartX_Direction) = SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue - (PD / 2)
                                VertChanged(StartX_Direction) = VertChanged(StartX_Direction) - (SourceGlass.StartY + SourceGlass.Height - OutsideToOutsideHeight - OutsidetoOutsideArchedHeight)
                            Else
                                VertChanged(StartX_Direction) = SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue - PD
                            End If
                        Case "CL Coordinates from OS Unit (Continuous)"
                            If king = 1 Then
                                VertChanged(StartX_Direction) = (window.StartY + SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue) - OutsideToOutsideHeight - (PD / 2)
                            ElseIf king = UBound(VertChanged) Then
                                VertChanged(StartX_Direction) = SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue - (PD / 2)
                                VertChanged(StartX_Direction) = VertChanged(StartX_Direction) - (window.StartY + window.Height - OutsideToOutsideHeight - OutsidetoOutsideArchedHeight)
                            Else
                                VertChanged(StartX_Direction) = SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue - PD
                            End If
                        Case Else
                            ' Daylight values are already lite heights and are taken unchanged.
                            If jii.DivisionStartPoint = DivisionStartPointEnum.CenterLine Then
                                VertChanged(StartX_Direction) = SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue
                            ElseIf jii.DivisionStartPoint = DivisionStartPointEnum.OutsideOpening Then
                                VertChanged(StartX_Direction) = SourceGlass.Questions("Horizontal Specify " & StartX_Direction).CurrentFloatValue
                            End If
                    End Select
                Next

                ' LastSection controls how many sections are processed: one for ordinary glass,
                ' two (upper and lower) when HaveLowerRectUO is set.
                If HaveLowerRectUO Then
                    LastSection = 1
                Else
                    LastSection = 0
                End If

                For k = 0 To LastSection

                    If HaveLowerRectUO Then
                        ' Section k = 0 always holds NumberOfHorizontalBars rows and uses the
                        ' springline-based LO2 with LO1 as its start. Which slots those are
                        ' depends on the direction.
                        If k = 0 Then

                            If InStr(DirectionValue, "Bottom to Top") > 0 Then
                                wave = 1
                                wing = (NumberOfHorizontalBars)
                            Else
                                wave = NumberRadiusSpecifiedVertical + 2
                                wing = UBound(VertChanged)
                            End If
                            SectionHeight = LO2
                            SectionStart = LO1
                        Else
                            'direction threw us for a loop here.
                            If InStr(DirectionValue, "Bottom to Top") > 0 Then
                                wave = (NumberOfHorizontalBars) + 1
                                wing = UBound(VertChanged)
                            Else
                                wave = 1
                                wing = NumberRadiusSpecifiedVertical + 1
                            End If

                            ' The second section starts half a bar below where the first section's
                            ' last row ended. Its height is the fresh LO2 less that start's
                            ' distance from LO1; for example, start 30.375, LO1 2 and LO2 50 give
                            ' 50 - 28.375 = 21.625.
                            GetDOHeight(SourceGlass, window, LO1, LO2, jii)
                            TopOfHorizBarToTopOfDisplay += PD / 2
                            LO2 -= TopOfHorizBarToTopOfDisplay - LO1

                            SectionStart = TopOfHorizBarToTopOfDisplay
                            SectionHeight = LO2
                        End If
                    Else
                        wave = 1
                        wing = UBound(VertChanged)

                        SectionHeight = LO2
                        SectionStart = LO1

                    End If
                    ' TotalRadiusAndHorizingBars is the number of rows in the current section,
                    ' from wave to wing inclusive.
                    TotalRadiusAndHorizingBars = wing - wave + 1
                    'carry through with old rectangle code as if not lower rectangle
                    TotalHorizAvailable = 0
                    DOMullionLite = 0
                    'For each changed horizontal value subtract it from the assumed available space
                    For king = wave To wing
                        ' Only fixed rows in this section are summed, with the same DivisionType 1
                        ' half-bar and full-bar allowance as the verticals. The bound check skips
                        ' slots beyond HorizChangedArray.
                        If king <= UBound(HorizChangedArray) Then
                            If InStr(HorizChangedArray(king), "True") > 0 Then
                                If jii.DivisionType = 1 And InStr(calstate, "Daylight") > 0 Then
                                    If king = 1 Or king = UBound(HorizChangedArray) Then
                                        TotalHorizAvailable = TotalHorizAvailable + Grilleapp.BarThickness / 2
                                    Else
                                        TotalHorizAvailable = TotalHorizAvailable + Grilleapp.BarThickness
                                    End If
                                End If
                                TotalHorizAvailable = TotalHorizAvailable + VertChanged(king)
                                DOMullionLite = DOMullionLite + 1
                            End If
                        End If
                    Next
                    ' if all changed then recalculate
                    If DOMullionLite > 1 And DOMullionLite = TotalRadiusAndHorizingBars Then
                        ' When every row in the section is fixed, "Soft True" rows are released
                        ' from the last to the first, and their share is taken out of the sum. In
                        ' CL modes with DivisionType 0, a bar (half at the ends) is first removed
                        ' from the row itself.
                        For king = wing To wave Step -1
                            If HorizChangedArray(king) = "Soft True" Then
                                HorizChangedArray(king) = "False"
                                If jii.DivisionType = 1 And InStr(calstate, "Daylight") > 0 Then
                                    If king = 1 Or king = UBound(HorizChangedArray) Then
                                        TotalHorizAvailable = TotalHorizAvailable - Grilleapp.BarThickness / 2
                                    Else
                                        TotalHorizAvailable = TotalHorizAvailable - Grilleapp.BarThickness
                                    End If
                                ElseIf jii.DivisionType = 0 And InStr(calstate, "CL Coord") > 0 Then
                                    If king = 1 Or king = UBound(HorizChangedArray) Then
                                        VertChanged(king) = VertChanged(king) - Grilleapp.BarThickness / 2
                                    Else
                                        VertChanged(king) = VertChanged(king) - Grilleapp.BarThickness
                                    End If
                                End If
                                TotalHorizAvailable = TotalHorizAvailable - VertChanged(king)
                                DOMullionLite = DOMullionLite - 1
                            End If
                        Next
                    End If

                    ' If the rows are still all fixed in the final section (the only one, or k =
                    ' 1), the section's flags are cleared, the row the user just edited is
                    ' re-flagged, and the pass re-runs. An all-fixed upper section of a
                    ' lower-rectangle glass goes on to the fill below instead.
                    If (DOMullionLite > 1 And DOMullionLite = TotalRadiusAndHorizingBars And k = 0 And Not HaveLowerRectUO) Or (DOMullionLite > 1 And DOMullionLite = TotalRadiusAndHorizingBars And k = 1) Then
                        For king = wave To wing
                            SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.FormulaCalculated)
                            If Not ChangedQuestion Is Nothing AndAlso ChangedQuestion.BackendName = "Horizontal Specify " & CStr(king) Then
                                SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.FormulaCalculated)
                            End If
                        Next
                        SetSpringlineHorizontalChanged(SourceGlass, jii)
                        ' This copy, unlike the two earlier ones, calls the nested re-run with
                        ' Nothing without first checking that a changed question was passed.
                        If RecallValidateSpecifyOptions Then
                            ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)
                        Else
                            RecallValidateSpecifyOptions = True
                            ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                        End If
                        RecallValidateSpecifyOptions = False
                        GoTo RestoreGlobals
                    End If

                    ' Worked fill: section height 27.625, PD 0.75, 3 rows with one fixed at 8 give
                    ' 27.625 - 1.5 - 8 = 18.125, shared by 2 free rows as 9.0625 each.
                    If DOMullionLite > 0 Then
                        TotalHorizAvailable = SectionHeight - (PD * (TotalRadiusAndHorizingBars - 1)) - TotalHorizAvailable
                        DOMullionLite = TotalRadiusAndHorizingBars - DOMullionLite
                        FakeMullionLite = TotalHorizAvailable / DOMullionLite

                        For king = wave To wing
                            StartX_Direction = king
                            ' Only entries not flagged as changed take the fill.
                            If InStr(HorizChangedArray(StartX_Direction), "True") = 0 And UBound(VertChanged) >= StartX_Direction Then
                                VertChanged(StartX_Direction) = FakeMullionLite
                            End If
                            ' In the upper section the running bottom edge is accumulated from the
                            ' lite height before any coordinate conversion. It starts at
                            ' SectionStart + first row + PD/2 and adds row + PD each step, giving
                            ' the lower section's start.
                            If HaveLowerRectUO And k = 0 Then
                                If king = wave Then
                                    TopOfHorizBarToTopOfDisplay = SectionStart + VertChanged(StartX_Direction) + (PD / 2)
                                Else
                                    TopOfHorizBarToTopOfDisplay = TopOfHorizBarToTopOfDisplay + (VertChanged(StartX_Direction) + PD)
                                End If
                            End If
                            Select Case calstate
                                ' get the radial coardinates
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    ' One end row is shifted back by StartY and the section start
                                    ' plus half a bar. The opposite end adds half a bar and the
                                    ' gap below the section. Interior rows add a full bar, undoing
                                    ' the earlier subtraction.
                                    If (king = 1 And InStr(DirectionValue, "Bottom to Top") > 0) Or (king = UBound(VertChanged) And InStr(DirectionValue, "Top to Bottom") > 0) Then
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction) - SourceGlass.StartY + SectionStart + (PD / 2)
                                    ElseIf (king = UBound(VertChanged) And InStr(DirectionValue, "Bottom to Top") > 0) Or (king = 1 And InStr(DirectionValue, "Top to Bottom") > 0) Then
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction) + (PD / 2) + (SourceGlass.StartY + SourceGlass.Height - SectionStart - SectionHeight)
                                    Else
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction) + PD
                                    End If
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    If (king = 1 And InStr(DirectionValue, "Bottom to Top") > 0) Or (king = UBound(VertChanged) And InStr(DirectionValue, "Top to Bottom") > 0) Then
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction) - window.StartY + SectionStart + (PD / 2)
                                    ElseIf (king = UBound(VertChanged) And InStr(DirectionValue, "Bottom to Top") > 0) Or (king = 1 And InStr(DirectionValue, "Top to Bottom") > 0) Then
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction) + (PD / 2) + (window.StartY + window.Height - SectionStart - SectionHeight)
                                    Else
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction) + PD
                                    End If
                                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                                    'True Daylight
                                    If jii.DivisionStartPoint = DivisionStartPointEnum.CenterLine Then
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction)
                                    ElseIf jii.DivisionStartPoint = DivisionStartPointEnum.OutsideOpening Then
                                        VertChanged(StartX_Direction) = VertChanged(StartX_Direction)
                                    End If
                            End Select
                        Next

                        ' Only this section's slots are written; the other section keeps its
                        ' stored values.
                        For king = wave To wing
                            SourceGlass.Questions("Horizontal Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(VertChanged(king), AnsweredBy.FormulaCalculated)
                        Next
                    ElseIf HaveLowerRectUO And k = 0 Then
                        For king = wave To wing
                            If king = wave Then
                                TopOfHorizBarToTopOfDisplay = SectionStart + VertChanged(king) + (PD / 2)
                            Else
                                TopOfHorizBarToTopOfDisplay = TopOfHorizBarToTopOfDisplay + (VertChanged(king) + PD)
                            End If
                        Next
                    End If
                Next


            ' Baseline horizontals are re-spaced only when no row is fixed, using the
            ' shape-adjusted LO2.
            Case "CL Coordinates from OS Glass (Baseline)"
                allHorizNOTtrue = True
                For king = 1 To UBound(HorizChangedArray)
                    If InStr(HorizChangedArray(king), "True") > 0 Then
                        allHorizNOTtrue = False
                        Exit For
                    End If
                Next
                If allHorizNOTtrue Then
                    ' all unselected now fill in each with values
                    FakeMullionLite = (LO2 - PD * (NumberOfHorizontalBars - 1)) / NumberOfHorizontalBars
                    ' For example, LO2 30, PD 0.75 and 3 rows give rows of 9.5. With StartY 0 and
                    ' LO1 2, slot 1 is 11.875 and slot 2 is 22.125. Unlike the verticals, the last
                    ' slot gets no far-edge correction, and the loop covers every slot in
                    ' HorizChangedArray.
                    SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite - SourceGlass.StartY + LO1 + PD / 2, AnsweredBy.FormulaCalculated)
                    For king = 2 To UBound(HorizChangedArray)
                        SourceGlass.Questions("Horizontal Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Horizontal Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                    Next
                End If
            ' The same spacing, but slot 1 is placed without the glass StartY and then shifted by
            ' the window's StartY.
            Case "CL Coordinates from OS Unit"
                allHorizNOTtrue = True
                For king = 1 To UBound(HorizChangedArray)
                    If InStr(HorizChangedArray(king), "True") > 0 Then
                        allHorizNOTtrue = False
                        Exit For
                    End If
                Next
                If allHorizNOTtrue Then
                    FakeMullionLite = (LO2 - PD * (NumberOfHorizontalBars - 1)) / NumberOfHorizontalBars
                    SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite + LO1 + PD / 2, AnsweredBy.FormulaCalculated)
                    SourceGlass.Questions("Horizontal Specify 1").CurrentFloatValue -= window.StartY
                    For king = 2 To UBound(HorizChangedArray)
                        SourceGlass.Questions("Horizontal Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Horizontal Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                    Next
                End If
            ' GetNumberLitesWideHigh is called again, so NumberOfHorizontalBars loses the
            ' circle-segment reduction made near the top before the even rows are computed.
            Case "Hub(s) Width", "Outside to Outside"
                GetNumberLitesWideHigh(SourceGlass, TotalBars, NumberOfHorizontalBars, jii)
                allHorizNOTtrue = True
                For king = 1 To UBound(HorizChangedArray)
                    If InStr(HorizChangedArray(king), "True") > 0 Then
                        allHorizNOTtrue = False
                        Exit For
                    End If
                Next
                If allHorizNOTtrue Then
                    FakeMullionLite = (LO2 - PD * (NumberOfHorizontalBars - 1)) / NumberOfHorizontalBars
                    SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(FakeMullionLite + LO1 + PD / 2, AnsweredBy.FormulaCalculated)
                    SourceGlass.Questions("Horizontal Specify 1").CurrentFloatValue -= window.StartY
                    For king = 2 To UBound(HorizChangedArray)
                        SourceGlass.Questions("Horizontal Specify " & CInt(king)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Horizontal Specify " & CInt(king - 1)).CurrentFloatValue + FakeMullionLite + PD, AnsweredBy.FormulaCalculated)
                    Next
                End If


        End Select
        '++++++++++++++++++++++++++
        ' now set the vertical change array accordingly
        '-------------------------
        For king = 1 To UBound(VertChangedArray)
            ' The vertical flags, after any reset, edit or mirroring, go back to their questions,
            ' so the next call starts from them. Slots without a question are skipped.
            If Not IsNothing(SourceGlass.Questions("Vertical Changed " & CInt(king))) Then
                SourceGlass.Questions("Vertical Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy(VertChangedArray(king), AnsweredBy.FormulaCalculated)
            End If
        Next


        ' The horizontal flags are written back the same way, including any "Soft True" rows
        ' released to "False" above.
        For king = 1 To UBound(HorizChangedArray)
            If Not IsNothing(SourceGlass.Questions("Horizontal Changed " & CInt(king))) Then
                SourceGlass.Questions("Horizontal Changed " & CInt(king)).SetCurrentStringValueAndAnsweredBy(HorizChangedArray(king).ToString, AnsweredBy.FormulaCalculated)

            End If
        Next
' Normal completion and every re-run exit land here. A nested run restores only the copies it
' saved itself, so the restore below, which runs after the nested call returns, is what puts back
' the values this pass saved.
RestoreGlobals:
        ' Crucial to the success of placing back into the original conditions
        If doneResettingGlobals Then
            ' against the new globals settings newly asserted in this function
            jii.DivisionStartPoint = OrigDivStartPoint
            jii.LightSpeed_HeadOffset = OrigHeadOffset
            jii.LightSpeed_LeftOffset = OrigLeftOffset
            jii.LightSpeed_SillOffset = OrigBottomOffset
            jii.LightSpeed_RightOffset = OrigRightOffset
        End If
    End Sub

#End Region
End Class
