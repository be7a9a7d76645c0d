' Estimates the weight of one hung-window part, picked by a function-name string: the upper sash,
' the lower sash, or a single glass pane for the 4500-series case. Window-level answers are read
' once at the start: glass type, thickness, performance grade, model, hung type, pocket and triple
' glazing. Each case then reads the pane's own Glass answers from SubUnits(0) or SubUnits(1).
' Glass weight is either area in square feet times a factor chosen by area, temper, aspect ratio
' and tint, or the CalculateGlassWeight custom value for some series. Spacer and frame weight is a
' running sum of length-times-factor terms that differs by series, model and glazing. Several
' paths return 0 when either part is not positive; otherwise they return the total rounded up to a
' whole step.
Imports TormeVex
Imports WeltaRia.VSAPKLibrary

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
#Region "SASH WEIGHTS"

    ''' <summary>
    ''' Returns 0 for a function name that matches no Case, because the Single result keeps its
    ''' default value. Each sash case first requires the expected pane subunit to exist and carry
    ''' the expected name. If it does not, the case returns 0 before any pane answers are read.
    ''' </summary>
    Private Shared Function CalculateHungSashWeights(ByVal oWindow As Window, ByVal strFunctionName As String) As Single
        Dim strGlassName As String
        Dim strNeuGlassName As String
        Dim strSeriesName As String = oWindow.SeriesName.ToString
        ' Only the "Therma Plus" content of this window-level answer is used below, where it sets
        ' blnIsNeuModification in all three cases.
        Dim strGlassType As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Type")
        ' An "Other" answer is replaced by the Other Glass answer, so the Therma Plus test further
        ' down runs on that answer instead.
        If strGlassType = "Other" Then
            strGlassType = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Other Glass")
        End If
        ' Only the Majesta branches compare this value, and only with "Double Glazed" and "Triple
        ' Glazed". Any other answer leaves the Majesta spacer at 0, so that sash returns 0.
        Dim strGlassThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness")
        ' The grade chooses the factor table in the Latitude and Windquest branches. Latitude
        ' compares exact strings, while Windquest tests with StartsWith and Contains.
        Dim strPerformanceGrade As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        ' The model chooses the spacer formula. Forgent tests it with Contains "Glastra/Wood", and
        ' the Ultra, Heritage and Classic branch uses exact matches.
        Dim strUnitModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        ' The hung type drives the Latitude and Windquest lower-sash formulas. A unit that is
        ' neither double nor single hung leaves those area and spacer adjustments unset.
        Dim blnIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim blnIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim blnIsPocket As Boolean = CC_IsPocketWindow(oWindow)
        ' The product name backs up CC_IsDoubleHung in the Latitude lower-sash spacer test,
        ' through a Contains "Double Hung" check.
        Dim strProductName As String = CustomString("ReturnWindowProductName", , oWindow)
        ' Triple glazing gives the 4.89 factor only when none of the heavier tiers matched first.
        Dim blnTripleGlazed As Boolean = CC_IsTripleGlazed(oWindow)

        ' These accumulators are shared by every case and start at 0. A branch that never assigns
        ' one of them therefore falls through to a zero-return check.
        Dim sngGlassWeight As Single = 0
        Dim sngTopPanelSpacerWeight As Single = 0
        Dim sngBottomPanelSpacerWeight As Single = 0
        Dim sngGlassWidth As Single = 0
        Dim sngGlassHeight As Single = 0
        Dim sngGlassArea As Single = 0
        Dim strPaneGlassType As String = ""
        Dim strGlassTemper As String = ""
        Dim strGlassTemperMullion As String = ""

        ' Whole-window size feeds the Windquest and Forgent spacer terms and the Windquest
        ' lower-sash area. Pane size feeds the area tiers, the ratio and the Majesta spacers.
        Dim sngWidth As Single = oWindow.Width
        Dim sngHeight As Single = oWindow.Height

        ' Exactly one Case runs per call, chosen by an exact string match on the requested value.
        Select Case strFunctionName
            Case "Top Sash Weight"
                ' Upper sash: the first subunit must be the pane named "Upper Glass", or the call
                ' returns 0.
                If oWindow.SubUnits Is Nothing Then Return (0)
                If oWindow.SubUnits(0) Is Nothing Then Return (0)
                If oWindow.SubUnits(0).SubUnitName <> "Upper Glass" Then Return (0)

                sngGlassWidth = oWindow.SubUnits(0).Width
                sngGlassHeight = oWindow.SubUnits(0).Height
                ' Each side is rounded down to a whole step before multiplying, and dividing by
                ' 144 turns square inches into square feet. For example, a 30.6 by 40.9 pane
                ' counts as 30 by 40, which is 1200 / 144 = 8.333 sq ft.
                sngGlassArea = GeneralMath.Round(sngGlassWidth, 1, GeneralMath.RoundDirection.Down) * GeneralMath.Round(sngGlassHeight, 1, GeneralMath.RoundDirection.Down) / 144

                ' These answers come from the pane rather than the window, so the upper and lower
                ' panes can differ in temper, tint and pattern.
                strGlassTemper = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Tempered")
                strPaneGlassType = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Glass Type")
                strNeuGlassName = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Obscure / Opaque Glass")
                strGlassName = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Glass Pattern")

                Dim sngGlassRatio As Single

                ' The ratio is the long side over the short side, so for positive sides it is
                ' never below 1. A 30.6 by 40.9 pane gives 40.9 / 30.6 ≈ 1.34.
                sngGlassRatio = sngGlassWidth / sngGlassHeight
                If sngGlassHeight > sngGlassWidth Then
                    sngGlassRatio = sngGlassHeight / sngGlassWidth
                End If

                Dim blnIsNeuModification As Boolean = False
                ' Only the exact answer "Yes" counts as tempered; any other text, including an
                ' empty answer, is treated as untempered.
                Dim blnIsTempered As Boolean = (strGlassTemper = "Yes")
                Dim blnIsTintedGlass As Boolean = False
                Dim blnIsPattern62 As Boolean = False
                Dim blnIsSpandrel As Boolean = False

                If strNeuGlassName = "Spandrel (Opaque)" Then blnIsSpandrel = True
                If strGlassType.Contains("Therma Plus") Then blnIsNeuModification = True
                ' In every tier table that tests blnIsTintedGlass, a tinted pane type lifts the
                ' weight to at least the 3.26 factor.
                Select Case strPaneGlassType
                    Case "Bronze", "Grey", "1/4"" Solar Cool Bronze", "1/4"" Solar Cool Grey", "1/4"" Graylite 14", "Green"
                        blnIsTintedGlass = True
                    ' A Custom pane is scanned for visible Glass questions whose backend name
                    ' contains "Weight". The first such question must hold a positive value;
                    ' otherwise Exit Function returns 0 for the whole call. If no such question
                    ' exists, the calculation continues with the normal tiers.
                    Case "Custom"
                        For Each oQ As Question In oWindow.SubUnits(0).QuestionGroups("Glass").Questions.VisibleQuestions
                            If oQ.BackendName.Contains("Weight") Then
                                If oQ.CurrentFloatValue > 0 Then
                                    Exit For
                                End If
                                Exit Function
                            End If
                        Next
                End Select

                ' Pattern 62, the obscure pattern and the quarter-inch Solar Cool types all set
                ' the pattern flag. In the tier tables this flag has the same effect as tint.
                If strPaneGlassType = "Pattern 62" Or _
                strNeuGlassName = "Pattern (Obscure)" Or _
                strPaneGlassType = "1/4"" Solar Cool Bronze" Or _
                strPaneGlassType = "1/4"" Solar Cool Grey" Or _
                strPaneGlassType = "1/4"" Solar Cool Bronze" Then
                    blnIsPattern62 = True
                End If

                ' Latitude: the glass factor depends on area and temper, and the spacer on the
                ' performance grade, both based on the pane's size.
                If strSeriesName = "Latitude Series" Then
                    ' Laminated quarter-inch glass skips the tiers and uses one flat factor, so
                    ' 8.333 sq ft gives about 36.93.
                    If strPaneGlassType = "1/4"" Laminated" Then
                        sngGlassWeight = sngGlassArea * 4.432
                    ElseIf (sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio <= 2) _
                      Or ((sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio > 2)) _
                      Or (sngGlassArea > 30 And blnIsTempered) Then
                        ' Heaviest tier: more than 24 sq ft untempered, or more than 30 sq ft
                        ' tempered. Both ratio tests here share the same 24 limit, so for Latitude
                        ' the ratio does not change the tier.
                        sngGlassWeight = sngGlassArea * 5.85
                    ElseIf (sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio <= 2) _
                      Or ((sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio > 2)) _
                      Or (sngGlassArea > 22 And blnIsTempered) Then
                        ' Middle tier: more than 15 sq ft untempered, or more than 22 sq ft
                        ' tempered.
                        sngGlassWeight = sngGlassArea * 4.05
                    ElseIf (sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio <= 2) _
                      Or ((sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio > 2)) _
                      Or (blnIsTempered) _
                      Or (blnIsTintedGlass) _
                      Or (blnIsPattern62) _
                      Or (blnIsNeuModification) Then
                        ' A pane that is tempered, tinted, patterned or Therma Plus gets at least
                        ' this factor, as does an untempered pane over 10 sq ft. This holds even
                        ' when the pane is small.
                        sngGlassWeight = sngGlassArea * 3.26
                    ElseIf blnTripleGlazed = True Then
                        ' Reached only by small plain untempered panes. Triple glazing then uses a
                        ' factor heavier than the 3.26 tier.
                        sngGlassWeight = sngGlassArea * 4.89
                    Else
                        ' Lightest case: a plain 8.333 sq ft pane gives 8.333 × 2.44 ≈ 20.33.
                        sngGlassWeight = sngGlassArea * 2.44
                    End If

                    ' The spacer is built from pane perimeter terms. For a 30 by 40 pane, Standard
                    ' gives (74.5 × 0.056) + (29.5 × 0.02) = 4.172 + 0.59 = 4.762. Any grade other
                    ' than the three listed leaves the spacer at 0, so the final check returns 0.
                    If strPerformanceGrade = "Standard Performance" Then
                        sngTopPanelSpacerWeight = ((sngGlassWidth + sngGlassHeight + 4.5) * 0.056) + ((sngGlassWidth - 0.5) * 0.02)
                    ElseIf strPerformanceGrade = "High Performance" Or strPerformanceGrade = "High Performance - Not Rated" Then
                        sngTopPanelSpacerWeight = ((sngGlassWidth + sngGlassHeight + 4.5) * 0.059) + ((sngGlassHeight + 0.25) * 0.1264) + ((sngGlassWidth + 2.063) * 0.0496)
                    End If

                    ' Control continues past this assignment to the shared check after the series
                    ' branches, which returns 0 or the same sum rounded up.
                    CalculateHungSashWeights = sngGlassWeight + sngTopPanelSpacerWeight
                ElseIf strSeriesName = "Windquest Series" Then

                    ' Windquest recomputes the area by rounding each side down to 0.001 instead of
                    ' a whole step. A 30.6 by 40.9 pane then gives 1251.54 / 144 ≈ 8.691 sq ft
                    ' rather than 8.333.
                    sngGlassArea = GeneralMath.Round(sngGlassWidth, 0.001, GeneralMath.RoundDirection.Down) * GeneralMath.Round(sngGlassHeight, 0.001, GeneralMath.RoundDirection.Down) / 144

                    ' Impact and hurricane grades use one factor whatever the temper or size, and
                    ' the product is rounded to the nearest 0.01.
                    If strPerformanceGrade.StartsWith("Impact") Or strPerformanceGrade.Contains("Hurricane Zone") Then
                        sngGlassWeight = GeneralMath.Round((sngGlassArea * 5.24), 0.01, GeneralMath.RoundDirection.Nearest)
                    ElseIf strPerformanceGrade.Contains("High Performance") Then
                        If (sngGlassArea > 9 And Not blnIsTempered And sngGlassRatio <= 2) _
                        Or ((sngGlassArea > 8 And Not blnIsTempered And sngGlassRatio > 2)) _
                        Or (sngGlassArea > 30 And blnIsTempered) Then
                            ' High Performance limits are far lower than Latitude's, and here the
                            ' ratio matters. An untempered pane needs more than 9 sq ft when the
                            ' ratio is at most 2, but only more than 8 when it exceeds 2.
                            sngGlassWeight = sngGlassArea * 5.85
                        ElseIf (sngGlassArea > 5 And Not blnIsTempered And sngGlassRatio <= 2) _
                        Or ((sngGlassArea > 5 And Not blnIsTempered And sngGlassRatio > 2)) _
                        Or (sngGlassArea > 22 And blnIsTempered) Then
                            ' The middle tier starts above 5 sq ft untempered at either ratio, or
                            ' above 22 sq ft tempered.
                            sngGlassWeight = sngGlassArea * 4.05
                        ElseIf (sngGlassArea > 4 And Not blnIsTempered And sngGlassRatio <= 2) _
                        Or ((sngGlassArea > 3 And Not blnIsTempered And sngGlassRatio > 2)) _
                        Or (blnIsTempered) _
                        Or (blnIsTintedGlass) _
                        Or (blnIsPattern62) _
                        Or (blnIsNeuModification) _
                        Or (blnTripleGlazed) Then
                            ' This lowest High Performance tier also accepts triple glazing.
                            ' Untempered panes over 4 sq ft (ratio up to 2) or over 3 sq ft (ratio
                            ' above 2) land here, as does any tempered, tinted or patterned pane.
                            sngGlassWeight = sngGlassArea * 3.26
                        ElseIf blnTripleGlazed = True Then
                            sngGlassWeight = sngGlassArea * 4.89
                        Else
                            ' High Performance never takes the lightest (2.44) factor.
                            sngGlassWeight = sngGlassArea * 3.26
                        End If
                    Else
                        ' Other grades choose their limits by the calculated PG rating. A missing
                        ' Performance group, question or string value leaves the rating at 0,
                        ' which selects the most lenient table (rating 40 or below).
                        Dim sngCalculatedPG As Single = 0
                        If oWindow.QuestionGroups("Performance") IsNot Nothing Then
                            If oWindow.QuestionGroups("Performance").Questions("Current Calculated PG Rating") IsNot Nothing Then
                                If oWindow.QuestionGroups("Performance").Questions("Current Calculated PG Rating").CurrentStringValue IsNot Nothing Then
                                    ' The string check skips an unanswered question; when an
                                    ' answer exists, the numeric value is read through
                                    ' CurrentFloatValue.
                                    sngCalculatedPG = oWindow.QuestionGroups("Performance").Questions("Current Calculated PG Rating").CurrentFloatValue
                                End If
                            End If
                        End If

                        ' Above 50 uses the lowest area limits, above 40 up to 50 uses middle
                        ' limits, and otherwise the highest. For a 10 sq ft untempered plain pane
                        ' with ratio 1.3, this gives 4.05 above 50, 3.26 for above 40 up to 50,
                        ' and 2.44 (or 4.89 if triple glazed) at 40 or below.
                        If sngCalculatedPG > 40 Then
                            If sngCalculatedPG > 50 Then
                                If (sngGlassArea > 12 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 11 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 30 And blnIsTempered) Then
                                    ' Rating above 50: the heaviest factor starts at more than 12
                                    ' sq ft (ratio up to 2) or more than 11 sq ft (ratio above 2)
                                    ' untempered.
                                    sngGlassWeight = sngGlassArea * 5.85
                                ElseIf (sngGlassArea > 9 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 7 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 22 And blnIsTempered) Then
                                    sngGlassWeight = sngGlassArea * 4.05
                                ElseIf (sngGlassArea > 6 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 4 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (blnIsTempered) _
                                Or (blnIsTintedGlass) _
                                Or (blnIsPattern62) _
                                Or (blnIsNeuModification) Then
                                    sngGlassWeight = sngGlassArea * 3.26
                                ElseIf blnTripleGlazed = True Then
                                    sngGlassWeight = sngGlassArea * 4.89
                                Else
                                    sngGlassWeight = sngGlassArea * 2.44
                                End If

                            Else
                                If (sngGlassArea > 21 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 30 And blnIsTempered) Then
                                    ' Rating above 40 up to 50: the heaviest factor needs more
                                    ' than 21 sq ft (ratio up to 2) or more than 15 sq ft (ratio
                                    ' above 2) untempered, or more than 30 sq ft tempered.
                                    sngGlassWeight = sngGlassArea * 5.85
                                ElseIf (sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 22 And blnIsTempered) Then
                                    sngGlassWeight = sngGlassArea * 4.05
                                ElseIf (sngGlassArea > 9 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 6 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (blnIsTempered) _
                                Or (blnIsTintedGlass) _
                                Or (blnIsPattern62) _
                                Or (blnIsNeuModification) Then
                                    sngGlassWeight = sngGlassArea * 3.26
                                ElseIf blnTripleGlazed = True Then
                                    sngGlassWeight = sngGlassArea * 4.89
                                Else
                                    sngGlassWeight = sngGlassArea * 2.44
                                End If
                            End If
                        Else

                            ' Rating 40 or below: an 18 sq ft untempered pane with ratio 1.5 is
                            ' not over 24 but is over 16, so it weighs 18 × 4.05 = 72.9.
                            If (sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio <= 2) _
                            Or ((sngGlassArea > 20 And Not blnIsTempered And sngGlassRatio > 2)) _
                            Or (sngGlassArea > 30 And blnIsTempered) Then
                                sngGlassWeight = sngGlassArea * 5.85
                            ElseIf (sngGlassArea > 16 And Not blnIsTempered And sngGlassRatio <= 2) _
                            Or ((sngGlassArea > 13 And Not blnIsTempered And sngGlassRatio > 2)) _
                            Or (sngGlassArea > 22 And blnIsTempered) Then
                                sngGlassWeight = sngGlassArea * 4.05
                            ElseIf (sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio <= 2) _
                            Or ((sngGlassArea > 8 And Not blnIsTempered And sngGlassRatio > 2)) _
                            Or (blnIsTempered) _
                            Or (blnIsTintedGlass) _
                            Or (blnIsPattern62) _
                            Or (blnIsNeuModification) Then
                                sngGlassWeight = sngGlassArea * 3.26
                            ElseIf blnTripleGlazed = True Then
                                sngGlassWeight = sngGlassArea * 4.89
                            Else
                                sngGlassWeight = sngGlassArea * 2.44
                            End If
                        End If
                    End If

                    'Spaceweight
                    sngTopPanelSpacerWeight = (sngWidth - 3.799 + 0.25) * 1 * 0.024501666666666665
                    ' The Windquest spacer uses whole-window width and half the window height,
                    ' with each length times a fixed factor. Vertical terms count both sides by
                    ' multiplying by 2. For a width of 36, the first term is 32.451 × 0.0245017 ≈
                    ' 0.795.
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight / 2 - 0.75 + 0.25) * 2 * 0.024501666666666665)
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.799 + 0.25) * 1 * 0.0269475)
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.374) * 1 * 0.006491666666666667)
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight / 2 - 3.687) * 2 * 0.006491666666666667)
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.374) * 1 * 0.008554166666666667)
                    ' These last two terms use the full-height deduction 2.472 rather than half
                    ' the height, and the width term is doubled.
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 4.193) * 2 * 0.032298737)
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 2.472) / 2 * 2 * 0.032298737)

                    Dim sngLock As Single

                    'Lock Weight
                    sngLock = oWindow.Height / 2 * 0.069
                    ' The lock weight is half the window height times 0.069, which is 2.07 for a
                    ' height of 60, and it is added into the spacer total.
                    sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + sngLock

                    ' The Windquest upper sash returns here. It is not rounded and skips the zero
                    ' check used by the other upper-sash series.
                    Return sngGlassWeight + sngTopPanelSpacerWeight
                ElseIf strSeriesName = "Forgent Series" Then
                    'Glass Weight
                    sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(0))

                    'Top glass unit height
                    Dim oSashSplitDimension As Dimension = oWindow.Dimensions("Sash Split")
                    Dim oCustomSahsSplitDimension As Dimension = oWindow.Dimensions("Custom Sash Split")
                    ' The top glass unit height is half the window height for an "Even" split.
                    ' Otherwise it is the Upper glass subunit's Glass Height plus 2.5 + 0.25. With
                    ' no split answer it stays 0.
                    Dim sngTopGlassUnitHeight As Single
                    If oSashSplitDimension.CurrentAnswerBackendName IsNot Nothing Then
                        If oSashSplitDimension.CurrentAnswerBackendName.Contains("Even") = True Then
                            sngTopGlassUnitHeight = sngHeight / 2
                        Else
                            ' All Glass subunits are scanned, so if several names contain "Upper",
                            ' the last one found sets the height.
                            For Each oUnitDimension As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                                If oUnitDimension.SubUnitName.Contains("Upper") = True Then
                                    sngTopGlassUnitHeight = oUnitDimension.Dimensions("Glass Height").Value + 2.5 + 0.25
                                End If
                            Next
                        End If
                    End If

                    ' Every Forgent term divides a length by 12 before applying its factor. For a
                    ' width of 36, the first term is (36 - 3.5625 + 0.25) / 12 × 0.71 ≈ 1.934.
                    ' Glastra/Wood models finish with 0.051, 0.008 and 0.002 trim terms.
                    If strUnitModel.Contains("Glastra/Wood") Then
                        'Spaceweight
                        sngTopPanelSpacerWeight = (sngWidth - 3.5625 + 0.25) / 12 * 0.71
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.5625 + 0.25) / 12 * 0.71)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.5625) / 12 * 0.266)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 6.188) / 12 * 0.191)
                        ' This term and the other vertical terms use the top glass unit height and
                        ' count both sides, so the split answer above directly scales them.
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngTopGlassUnitHeight - 1.3125 + 0.25) / 12 * 2 * 0.71)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.051)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngTopGlassUnitHeight - 5.125) / 12 * 2 * 0.051)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.051)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.531) / 12 * 0.008)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngTopGlassUnitHeight - 3.875) / 12 * 2 * 0.008)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.531) / 12 * 0.002)
                    Else
                        'Spaceweight
                        sngTopPanelSpacerWeight = (sngWidth - 3.5625 + 0.25) / 12 * 0.71
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.5625 + 0.25) / 12 * 0.71)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 3.5625) / 12 * 0.266)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 6.188) / 12 * 0.191)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngTopGlassUnitHeight - 1.3125 + 0.25) / 12 * 2 * 0.71)
                        ' From here the non-Glastra formula uses three 0.097 terms, with a 3.5 -
                        ' 0.25 deduction on the unit height, in place of the Glastra trim terms.
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.097)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngTopGlassUnitHeight - 3.5 + 0.25) / 12 * 2 * 0.097)
                        sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.097)
                    End If
                ElseIf strSeriesName = "Ultra Series" Or strSeriesName = "Heritage Series" Or strSeriesName = "Classic Series" Then
                    'calculating the glass weight
                    sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(0))

                    ' The glass weight was already taken from the CalculateGlassWeight custom
                    ' value on the upper pane. The model now picks the spacer formula. A model
                    ' that matches none of the three listed branches and is not a pocket unit
                    ' leaves the spacer at 0, so the final check returns 0.
                    If strUnitModel = "XL Sterling" Or strUnitModel = "Sterling" Or blnIsPocket = True Then

                        'calculating the spacer weight
                        If strSeriesName = "Heritage Series" Then
                            ' Heritage Sterling-type spacer: a width term, a term for half the
                            ' height less 8.422 plus 4.5625, two constants and three small 0.00275
                            ' terms. For a width of 36, the first term is 32.719 × 0.113 ≈ 3.697.
                            sngTopPanelSpacerWeight = (sngWidth - 3.281) * 1 * 0.113
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 4.5625) * 0.044
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 0.123
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 1.721
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                        Else
                            ' Non-Heritage Sterling-type units use heavier 0.129 and 0.074 factors
                            ' and have no 1.721 constant.
                            sngTopPanelSpacerWeight = (sngWidth - 3.281) * 1 * 0.129
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 4.5625) * 0.074
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 0.123
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                        End If

                    ElseIf strUnitModel = "Traditional" Then
                        ' Traditional reads the same custom glass weight again, then adds a width
                        ' term, a height term and fixed constants.
                        sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(0))

                        If strSeriesName = "Heritage Series" Then
                            ' Heritage Traditional carries an extra 1.2005 constant on top of the
                            ' 1.221 that both variants add.
                            sngTopPanelSpacerWeight = (sngWidth - 2.969) * 0.061136
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 5.125) * 0.037869
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 1.221
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 1.2005
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                        Else
                            sngTopPanelSpacerWeight = (sngWidth - 2.969) * 0.068463
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 5.125) * 0.034226
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 1.221
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                            sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                        End If
                    ElseIf strUnitModel = "Majesta" Then
                        sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(0))
                        ' The Majesta spacer uses the pane's own width and height instead of the
                        ' window's. The formula is chosen by the glazing answer, and an unmatched
                        ' answer leaves the spacer at 0.
                        If strGlassThickness = "Double Glazed" Then
                            If strSeriesName = "Heritage Series" Then
                                sngTopPanelSpacerWeight = (sngGlassWidth + 3.21875) * 0.10975
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 3.25) * 0.10975)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.053798)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 0.601
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.008333)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.008333)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.01183)
                            Else
                                sngTopPanelSpacerWeight = (sngGlassWidth + 3.21875) * 0.11175
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 0.11782)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.07245)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 0.601
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.008333)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.008333)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.01183)
                            End If
                        ElseIf strGlassThickness = "Triple Glazed" Then
                            ' Triple glazing keeps the main Majesta terms but changes the last
                            ' three factors to 0.00275 and 0.00675.
                            If strSeriesName = "Heritage Series" Then
                                sngTopPanelSpacerWeight = (sngGlassWidth + 3.21875) * 0.10975
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 3.25) * 0.10975)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.053798)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 0.601
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.00275)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.00675)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.00275)
                            Else
                                sngTopPanelSpacerWeight = (sngGlassWidth + 3.21875) * 0.11175
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 0.11782)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.07245)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + 0.601
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.00275)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassHeight + 4.125) * 2 * 0.00675)
                                sngTopPanelSpacerWeight = sngTopPanelSpacerWeight + ((sngGlassWidth + 2.3125) * 1 * 0.00275)
                            End If
                        End If
                    End If
                End If

                ' Shared exit for the Latitude, Forgent and Ultra/Heritage/Classic upper sashes. A
                ' part that is not positive returns 0; otherwise the total is rounded up, so 20.33
                ' + 4.762 = 25.09 becomes 26.
                If sngGlassWeight <= 0 Or sngTopPanelSpacerWeight <= 0 Then
                    Return 0
                Else
                    Return GeneralMath.Round(sngGlassWeight + sngTopPanelSpacerWeight, 1, GeneralMath.RoundDirection.Up)
                End If
            ' Lower sash: follows the upper case but uses the second subunit, which must be named
            ' "Lower Glass".
            Case "Bottom Sash Weight"
                If oWindow.SubUnits Is Nothing Then Return (0)
                If oWindow.SubUnits(1) Is Nothing Then Return (0)
                If oWindow.SubUnits(1).SubUnitName <> "Lower Glass" Then Return (0)

                sngGlassWidth = oWindow.SubUnits(1).Width
                sngGlassHeight = oWindow.SubUnits(1).Height
                ' The area uses the same whole-step downward rounding of each side as the upper
                ' sash.
                sngGlassArea = GeneralMath.Round(sngGlassWidth, 1, GeneralMath.RoundDirection.Down) * GeneralMath.Round(sngGlassHeight, 1, GeneralMath.RoundDirection.Down) / 144
                strPaneGlassType = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Glass Type")
                strGlassTemper = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Tempered")
                ' In this case strNeuGlassName holds the Glass Pattern answer, while
                ' strGlassTemperMullion and strGlassName hold the Obscure / Opaque answer.
                strNeuGlassName = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Glass Pattern")
                strGlassTemperMullion = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Obscure / Opaque Glass")

                Dim blnIsTempered As Boolean = (strGlassTemper = "Yes")

                Dim sngGlassRatio As Single
                ' Here the ratio starts as width over height and is flipped to long over short
                ' only in the Latitude branch. Windquest uses it unflipped, so a tall pane gives a
                ' value below 1 and counts as ratio up to 2.
                sngGlassRatio = sngGlassWidth / sngGlassHeight
                Dim blnIsNeuModification As Boolean = False
                Dim blnIsTintedGlass As Boolean = False
                Dim blnIsPattern62 As Boolean = False

                strGlassName = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Obscure / Opaque Glass")
                If strGlassType.Contains("Therma Plus") Then blnIsNeuModification = True

                Dim blnIsSpandrel As Boolean = False
                ' The spandrel flag comes from the Obscure / Opaque answer. In Latitude and
                ' Windquest it later replaces the tiered glass weight when the pattern flag is
                ' off.
                If strGlassTemperMullion = "Spandrel (Opaque)" Then blnIsSpandrel = True

                Select Case strPaneGlassType
                    Case "Bronze", "Grey", "1/4"" Solar Cool Bronze", "1/4"" Solar Cool Grey", "1/4"" Graylite 14", "Green"
                        blnIsTintedGlass = True
                    Case "Custom"
                        ' This is the same Custom-pane weight check as the upper sash: a first
                        ' matching "Weight" question that is not positive ends the call with 0.
                        For Each oQ As Question In oWindow.SubUnits(1).QuestionGroups("Glass").Questions.VisibleQuestions
                            If oQ.BackendName.Contains("Weight") Then
                                If oQ.CurrentFloatValue > 0 Then
                                    Exit For
                                End If
                                Exit Function
                            End If
                        Next
                End Select

                ' Here the obscure-pattern test reads the Obscure / Opaque answer through
                ' strGlassName.
                If strPaneGlassType = "Pattern 62" Or _
                strGlassName = "Pattern (Obscure)" Or _
                strPaneGlassType = "1/4"" Solar Cool Bronze" Or _
                strPaneGlassType = "1/4"" Solar Cool Grey" Or _
                strPaneGlassType = "1/4"" Solar Cool Bronze" Then
                    blnIsPattern62 = True
                End If

                If strSeriesName = "Latitude Series" Then
                    ' Only Latitude turns the ratio into long side over short side before the
                    ' tiers.
                    If sngGlassHeight > sngGlassWidth Then
                        sngGlassRatio = sngGlassHeight / sngGlassWidth
                    End If

                    If strPaneGlassType = "1/4"" Laminated" Then
                        sngGlassWeight = sngGlassArea * 4.432
                    ElseIf (sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio <= 2) _
                    Or ((sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio > 2)) _
                    Or (sngGlassArea > 30 And blnIsTempered) Then
                        sngGlassWeight = sngGlassArea * 5.85
                    ElseIf (sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio <= 2) _
                    Or ((sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio > 2)) _
                    Or (sngGlassArea > 22 And blnIsTempered) Then
                        sngGlassWeight = sngGlassArea * 4.05
                    ElseIf (sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio <= 2) _
                    Or ((sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio > 2)) _
                    Or (blnIsTempered) _
                    Or (blnIsTintedGlass) _
                    Or (blnIsPattern62) _
                    Or (blnIsNeuModification) Then
                        sngGlassWeight = sngGlassArea * 3.26
                    ElseIf blnTripleGlazed = True Then
                        sngGlassWeight = sngGlassArea * 4.89
                    Else
                        sngGlassWeight = sngGlassArea * 2.44
                    End If


                    ' A patterned pane replaces the tiered weight with a pane-type part plus an
                    ' area-banded cartridge part. A 12 sq ft "Pattern 62" pane gives 12 × 1.58 +
                    ' 12 × 1.543 ≈ 37.48.
                    If blnIsPattern62 = True Then
                        Dim sngCartridgeWeight As Single = 0
                        Dim sngGlassTypecart As Single = 0
                        ' If no prefix matches, the type part stays 0 and only the cartridge part
                        ' counts.
                        If strNeuGlassName = "Pattern 62" Or strNeuGlassName.StartsWith("1/8""") Then
                            sngGlassTypecart = sngGlassArea * 1.58
                        ElseIf strNeuGlassName.StartsWith("5/32""") Then
                            sngGlassTypecart = sngGlassArea * 1.98
                        ElseIf strPaneGlassType.StartsWith("1/4""") Then
                            sngGlassTypecart = sngGlassArea * 2.9
                        End If

                        ' The cartridge bands use inclusive upper limits of 10, 16, 25 and 35 sq
                        ' ft, then a last band above 35.
                        If sngGlassArea <= 10 Then
                            sngCartridgeWeight = sngGlassArea * 1.089
                        ElseIf sngGlassArea <= 16 Then
                            sngCartridgeWeight = sngGlassArea * 1.543
                        ElseIf sngGlassArea <= 25 Then
                            sngCartridgeWeight = sngGlassArea * 1.997
                        ElseIf sngGlassArea <= 35 Then
                            sngCartridgeWeight = sngGlassArea * 2.386
                        Else
                            sngCartridgeWeight = sngGlassArea * 2.892
                        End If

                        sngGlassWeight = sngGlassTypecart + sngCartridgeWeight
                    ElseIf blnIsSpandrel = True Then
                        ' Spandrel has its own area bands and replaces the tier weight, so 20 sq
                        ' ft gives 20 × 4.931 = 98.62.
                        If sngGlassArea <= 10 Then
                            sngGlassWeight = sngGlassArea * 4.023
                        ElseIf sngGlassArea <= 16 Then
                            sngGlassWeight = sngGlassArea * 4.477
                        ElseIf sngGlassArea <= 25 Then
                            sngGlassWeight = sngGlassArea * 4.931
                        ElseIf sngGlassArea <= 35 Then
                            sngGlassWeight = sngGlassArea * 5.32
                        Else
                            sngGlassWeight = sngGlassArea * 5.826
                        End If
                    End If

                    ' The lower spacer depends on both grade and hung type. Double hung, or a
                    ' product name containing "Double Hung", uses the 0.056 or 0.059 perimeter
                    ' factor, while single hung uses the lighter 0.04 or 0.0416. Any other
                    ' combination leaves it at 0, so the check after the branches returns 0.
                    If strPerformanceGrade = "Standard Performance" And (blnIsDoubleHung = True Or strProductName.Contains("Double Hung")) Then
                        sngBottomPanelSpacerWeight = ((sngGlassWidth + sngGlassHeight + 4.5) * 0.056) + ((sngGlassWidth - 0.5) * 0.02)
                    ElseIf strPerformanceGrade = "Standard Performance" And blnIsSingleHung = True Then
                        sngBottomPanelSpacerWeight = ((sngGlassWidth + sngGlassHeight + 4.5) * 0.04) + ((sngGlassWidth - 0.5) * 0.02)
                    ElseIf (strPerformanceGrade = "High Performance" Or strPerformanceGrade = "High Performance - Not Rated") And (blnIsDoubleHung = True Or strProductName.Contains("Double Hung")) Then
                        sngBottomPanelSpacerWeight = ((sngGlassWidth + sngGlassHeight + 4.5) * 0.059) + ((sngGlassHeight + 0.25) * 0.1264) + ((sngGlassWidth + 2.063) * 0.0496)
                    ElseIf (strPerformanceGrade = "High Performance" Or strPerformanceGrade = "High Performance - Not Rated") And blnIsSingleHung = True Then
                        sngBottomPanelSpacerWeight = ((sngGlassWidth + sngGlassHeight + 4.5) * 0.0416) + ((sngGlassHeight + 0.25) * 0.1264) + ((sngGlassWidth + 2.063) * 0.0496)
                    End If
                    ' As in the upper case, this value continues to the shared check after the
                    ' series branches.
                    CalculateHungSashWeights = sngGlassWeight + sngBottomPanelSpacerWeight
                ElseIf strSeriesName = "Windquest Series" Then
                    ' The Windquest lower area comes from the whole-window size less fixed
                    ' deductions, over half the height. A 36 by 60 double hung gives 31.512 ×
                    ' 27.3305 / 144 ≈ 5.98 sq ft. A unit that is neither hung type keeps the pane
                    ' area.
                    If blnIsDoubleHung = True Then
                        sngGlassArea = (sngWidth - 4.488) * ((sngHeight - 5.339) / 2) / 144
                    ElseIf blnIsSingleHung = True Then
                        sngGlassArea = (sngWidth - 4.488) * ((sngHeight - 4.75) / 2) / 144
                    End If

                    ' Unlike the upper sash, the impact weight here is not rounded to 0.01.
                    If strPerformanceGrade.StartsWith("Impact") Or strPerformanceGrade.Contains("Hurricane Zone") Then
                        sngGlassWeight = sngGlassArea * 5.24
                    ElseIf strPerformanceGrade.Contains("High Performance") Then
                        If (sngGlassArea > 9 And Not blnIsTempered And sngGlassRatio <= 2) _
                        Or ((sngGlassArea > 8 And Not blnIsTempered And sngGlassRatio > 2)) _
                        Or (sngGlassArea > 30 And blnIsTempered) Then
                            ' These tier tables use the same limits as the upper sash's Windquest
                            ' tables, but apply them to this recomputed area and the unflipped
                            ' ratio.
                            sngGlassWeight = sngGlassArea * 5.85
                        ElseIf (sngGlassArea > 5 And Not blnIsTempered And sngGlassRatio <= 2) _
                        Or ((sngGlassArea > 5 And Not blnIsTempered And sngGlassRatio > 2)) _
                        Or (sngGlassArea > 22 And blnIsTempered) Then
                            sngGlassWeight = sngGlassArea * 4.05
                        ElseIf (sngGlassArea > 4 And Not blnIsTempered And sngGlassRatio <= 2) _
                        Or ((sngGlassArea > 3 And Not blnIsTempered And sngGlassRatio > 2)) _
                        Or (blnIsTempered) _
                        Or (blnIsTintedGlass) _
                        Or (blnIsPattern62) _
                        Or (blnIsNeuModification) _
                        Or (blnTripleGlazed) Then
                            sngGlassWeight = sngGlassArea * 3.26
                        ElseIf blnTripleGlazed = True Then
                            sngGlassWeight = sngGlassArea * 4.89
                        Else
                            ' High Performance never takes the lightest (2.44) factor.
                            sngGlassWeight = sngGlassArea * 3.26
                        End If
                    Else
                        ' The PG rating is read and defaulted exactly as for the upper sash.
                        Dim sngCalculatedPG As Single = 0
                        If oWindow.QuestionGroups("Performance") IsNot Nothing Then
                            If oWindow.QuestionGroups("Performance").Questions("Current Calculated PG Rating") IsNot Nothing Then
                                If oWindow.QuestionGroups("Performance").Questions("Current Calculated PG Rating").CurrentStringValue IsNot Nothing Then
                                    sngCalculatedPG = oWindow.QuestionGroups("Performance").Questions("Current Calculated PG Rating").CurrentFloatValue
                                End If
                            End If
                        End If

                        If sngCalculatedPG > 40 Then
                            If sngCalculatedPG > 50 Then
                                If (sngGlassArea > 12 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 11 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 30 And blnIsTempered) Then
                                    sngGlassWeight = sngGlassArea * 5.85
                                ElseIf (sngGlassArea > 9 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 7 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 22 And blnIsTempered) Then
                                    sngGlassWeight = sngGlassArea * 4.05
                                ElseIf (sngGlassArea > 6 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 4 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (blnIsTempered) _
                                Or (blnIsTintedGlass) _
                                Or (blnIsPattern62) _
                                Or (blnIsNeuModification) Then
                                    sngGlassWeight = sngGlassArea * 3.26
                                ElseIf blnTripleGlazed = True Then
                                    sngGlassWeight = sngGlassArea * 4.89
                                Else
                                    sngGlassWeight = sngGlassArea * 2.44
                                End If

                            Else
                                If (sngGlassArea > 21 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 30 And blnIsTempered) Then
                                    sngGlassWeight = sngGlassArea * 5.85
                                ElseIf (sngGlassArea > 15 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (sngGlassArea > 22 And blnIsTempered) Then
                                    sngGlassWeight = sngGlassArea * 4.05
                                ElseIf (sngGlassArea > 9 And Not blnIsTempered And sngGlassRatio <= 2) _
                                Or ((sngGlassArea > 6 And Not blnIsTempered And sngGlassRatio > 2)) _
                                Or (blnIsTempered) _
                                Or (blnIsTintedGlass) _
                                Or (blnIsPattern62) _
                                Or (blnIsNeuModification) Then
                                    sngGlassWeight = sngGlassArea * 3.26
                                ElseIf blnTripleGlazed = True Then
                                    sngGlassWeight = sngGlassArea * 4.89
                                Else
                                    sngGlassWeight = sngGlassArea * 2.44
                                End If
                            End If
                        Else
                            If (sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio <= 2) _
                            Or ((sngGlassArea > 20 And Not blnIsTempered And sngGlassRatio > 2)) _
                            Or (sngGlassArea > 30 And blnIsTempered) Then
                                sngGlassWeight = sngGlassArea * 5.85
                            ElseIf (sngGlassArea > 16 And Not blnIsTempered And sngGlassRatio <= 2) _
                            Or ((sngGlassArea > 13 And Not blnIsTempered And sngGlassRatio > 2)) _
                            Or (sngGlassArea > 22 And blnIsTempered) Then
                                sngGlassWeight = sngGlassArea * 4.05
                            ElseIf (sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio <= 2) _
                            Or ((sngGlassArea > 8 And Not blnIsTempered And sngGlassRatio > 2)) _
                            Or (blnIsTempered) _
                            Or (blnIsTintedGlass) _
                            Or (blnIsPattern62) _
                            Or (blnIsNeuModification) Then
                                sngGlassWeight = sngGlassArea * 3.26
                            ElseIf blnTripleGlazed = True Then
                                sngGlassWeight = sngGlassArea * 4.89
                            Else
                                sngGlassWeight = sngGlassArea * 2.44
                            End If
                        End If
                    End If

                    ' The pattern and spandrel overrides run after the tiers, so they replace
                    ' whatever tier weight was chosen above.
                    If blnIsPattern62 = True Then
                        Dim sngCartridgeWeight As Single = 0
                        Dim sngGlassTypecart As Single = 0
                        If strNeuGlassName = "Pattern 62" Or strNeuGlassName.StartsWith("1/8""") Then
                            sngGlassTypecart = sngGlassArea * 1.58
                        ElseIf strNeuGlassName.StartsWith("5/32""") Then
                            sngGlassTypecart = sngGlassArea * 1.98
                        ElseIf strNeuGlassName.StartsWith("1/4""") Then
                            sngGlassTypecart = sngGlassArea * 2.9
                        End If

                        If sngGlassArea <= 10 Then
                            sngCartridgeWeight = sngGlassArea * 1.089
                        ElseIf sngGlassArea <= 16 Then
                            sngCartridgeWeight = sngGlassArea * 1.543
                        ElseIf sngGlassArea <= 25 Then
                            sngCartridgeWeight = sngGlassArea * 1.997
                        ElseIf sngGlassArea <= 35 Then
                            sngCartridgeWeight = sngGlassArea * 2.386
                        Else
                            sngCartridgeWeight = sngGlassArea * 2.892
                        End If

                        sngGlassWeight = sngGlassTypecart + sngCartridgeWeight
                    ElseIf blnIsSpandrel = True Then
                        If sngGlassArea <= 10 Then
                            sngGlassWeight = sngGlassArea * 4.023
                        ElseIf sngGlassArea <= 16 Then
                            sngGlassWeight = sngGlassArea * 4.477
                        ElseIf sngGlassArea <= 25 Then
                            sngGlassWeight = sngGlassArea * 4.931
                        ElseIf sngGlassArea <= 35 Then
                            sngGlassWeight = sngGlassArea * 5.32
                        Else
                            sngGlassWeight = sngGlassArea * 5.826
                        End If
                    End If

                    'Space Weight
                    If blnIsDoubleHung = True Then
                        ' The double-hung spacer uses a 2.677 width deduction and two rail terms
                        ' at 3.071. The total is returned rounded up, and this path has no zero
                        ' check.
                        sngBottomPanelSpacerWeight = (sngWidth - 2.677) * 1 * 0.024501666666666665
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight / 2 - 0.75 + 0.25) * 2 * 0.024501666666666665)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 2.677 + 0.25) * 1 * 0.02883166666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 4.252) * 1 * 0.006491666666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight / 2 - 3.687) * 2 * 0.006491666666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 4.252) * 1 * 0.008554166666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.071) * 1 * 0.032298737)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.071) * 1 * 0.032689899)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 2.472) / 2 * 2 * 0.032298737)
                        Return GeneralMath.Round(sngGlassWeight + sngBottomPanelSpacerWeight, 1, GeneralMath.RoundDirection.Up)
                    ElseIf blnIsSingleHung = True Then
                        ' Single hung uses different height deductions (0.563, 3.413 and 2.188)
                        ' and also returns the total rounded up. A Windquest unit that is neither
                        ' hung type falls through to the shared check with a spacer of 0, which
                        ' returns 0.
                        sngBottomPanelSpacerWeight = (sngWidth - 2.677) * 0.024501666666666665
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight / 2 - 0.563 + 0.25) * 2 * 0.024501666666666665)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 2.677 + 0.25) * 0.02883166666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 4.252) * 0.006491666666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight / 2 - 3.413) * 2 * 0.006491666666666667)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 4.252) * 0.008554166666666667)
                        Dim sngSpacerForMoveableOnly As Single
                        sngSpacerForMoveableOnly = sngBottomPanelSpacerWeight
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.071) * 0.03229873741299204)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 2.188) / 2 * 2 * 0.03229873741299204)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.071) * 0.032689898592734155)
                        Return GeneralMath.Round(sngGlassWeight + sngBottomPanelSpacerWeight, 1, GeneralMath.RoundDirection.Up)
                    End If
                ElseIf strSeriesName = "Forgent Series" Then
                    'Glass Weight
                    sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(1))

                    Dim oSashSplitDimension As Dimension = oWindow.Dimensions("Sash Split")
                    Dim oCustomSahsSplitDimension As Dimension = oWindow.Dimensions("Custom Sash Split")
                    Dim sngBottomGlassUnitHeight As Single
                    ' The bottom unit height is half the window height for an "Even" split.
                    ' Otherwise it is the Lower subunit's Glass Height plus 2.531 + 0.25, with the
                    ' last match winning. No split answer leaves it at 0.
                    If oSashSplitDimension.CurrentAnswerBackendName IsNot Nothing Then
                        If oSashSplitDimension.CurrentAnswerBackendName.Contains("Even") = True Then
                            sngBottomGlassUnitHeight = sngHeight / 2
                        Else
                            For Each oUnitDimension As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                                If oUnitDimension.SubUnitName.Contains("Lower") = True Then
                                    sngBottomGlassUnitHeight = oUnitDimension.Dimensions("Glass Height").Value + 2.531 + 0.25
                                End If
                            Next
                        End If
                    End If

                    ' The Glastra/Wood lower sash uses 0.122 on the third term, adds a 0.02 width
                    ' term, and ends with two 0.008 width terms.
                    If strUnitModel.Contains("Glastra/Wood") Then
                        'Spaceweight
                        sngBottomPanelSpacerWeight = (sngWidth - 3.5625 + 0.25) / 12 * 0.71
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.5625 + 0.25) / 12 * 0.71)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.5625) / 12 * 0.122)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 6.188) / 12 * 0.191)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.5625) / 12 * 0.02)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngBottomGlassUnitHeight - 1.3125 + 0.25) / 12 * 2 * 0.71)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.051)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngBottomGlassUnitHeight - 5.125) / 12 * 2 * 0.051)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.051)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.531) / 12 * 0.008)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngBottomGlassUnitHeight - 3.875) / 12 * 2 * 0.008)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.531) / 12 * 0.008)
                    Else
                        'Spaceweight
                        sngBottomPanelSpacerWeight = (sngWidth - 3.5625 + 0.25) / 12 * 0.71
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.5625 + 0.25) / 12 * 0.71)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 3.5625) / 12 * 0.266)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 6.188) / 12 * 0.191)
                        ' The vertical terms use the bottom unit height counted for both sides, so
                        ' the split answer above scales them directly.
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngBottomGlassUnitHeight - 1.3125 + 0.25) / 12 * 2 * 0.71)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.097)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngBottomGlassUnitHeight - 3.5 + 0.25) / 12 * 2 * 0.097)
                        sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.75) / 12 * 0.097)
                    End If
                ElseIf strSeriesName = "Ultra Series" Or strSeriesName = "Heritage Series" Or strSeriesName = "Classic Series" Then
                    ' Sterling, XL Sterling and pocket units take the custom glass weight from the
                    ' lower pane. A model that matches none of the branches leaves both parts at
                    ' 0.
                    If strUnitModel = "XL Sterling" Or strUnitModel = "Sterling" Or blnIsPocket = True Then
                        sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(1))

                        ' The lower pane height is read only by the XL Sterling terms.
                        Dim sngLowerGlassUnitHeight As Single = sngGlassHeight
                        ' A pocket unit takes this branch even when its model is XL Sterling,
                        ' because this test runs first.
                        If strUnitModel = "Sterling" Or blnIsPocket = True Then
                            'Spaceweight
                            If strSeriesName = "Heritage Series" Then
                                sngBottomPanelSpacerWeight = (sngWidth - 3.281) * 1 * 0.115
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 3.6875) * 2 * 0.044
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                ' Every Sterling-type lower spacer ends with the same 0.306
                                ' constant.
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.306
                            Else
                                sngBottomPanelSpacerWeight = (sngWidth - 3.281) * 1 * 0.135
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 3.6875) * 2 * 0.074
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.306
                            End If
                        ElseIf strUnitModel = "XL Sterling" Then
                            If strSeriesName = "Heritage Series" Then
                                sngBottomPanelSpacerWeight = (sngWidth - 3.281) * 1 * 0.115
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 3.6875) * 2 * 0.044
                                ' XL Sterling adds the lower glass unit height twice at 0.018, so
                                ' a height of 27 adds 0.972. Heritage also adds a 2.16 constant.
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + sngLowerGlassUnitHeight * 2 * 0.018
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 2.16
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.306
                            Else
                                sngBottomPanelSpacerWeight = (sngWidth - 3.281) * 1 * 0.135
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 3.6875) * 2 * 0.074
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + sngLowerGlassUnitHeight * 2 * 0.018
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.306
                            End If
                        End If
                    ElseIf strUnitModel = "Traditional" Then
                        sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(1))
                        'Spaceweight
                        If strSeriesName = "Heritage Series" Then
                            ' The Heritage Traditional lower spacer uses lighter width and height
                            ' factors than the non-Heritage formula and adds both the 1.221 and
                            ' 1.2005 constants.
                            sngBottomPanelSpacerWeight = (sngWidth - 2.969) * 0.080333
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 5.125) * 0.02066
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 1.221
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 1.2005
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                        Else
                            sngBottomPanelSpacerWeight = (sngWidth - 2.969) * 0.08766
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 + 5.125) * 0.027986
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 1.221
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngHeight - 8.422) / 2 * 2 * 0.00275)
                            sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngWidth - 5.5) * 1 * 0.00275)
                        End If
                    ElseIf strUnitModel = "Majesta" Then
                        sngGlassWeight = CustomValue("CalculateGlassWeight", , oWindow.SubUnits(1))
                        ' The Majesta lower spacer also uses pane dimensions, and a glazing answer
                        ' other than the two listed leaves it at 0.
                        If strGlassThickness = "Double Glazed" Then
                            'Spaceweight
                            If strSeriesName = "Heritage Series" Then
                                sngBottomPanelSpacerWeight = (sngGlassWidth + 3.25) * 0.09041
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 0.1446)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassHeight + 4.609375) * 2 * 0.05)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.601
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.008333)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassHeight + 0.265625) * 2 * 0.008333)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.008333)
                            Else
                                sngBottomPanelSpacerWeight = (sngGlassWidth + 3.25) * 0.09041
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 0.168333)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 2 * 0.06)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.601
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.008333)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassHeight + 0.265625) * 2 * 0.008333)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.008333)
                            End If
                        ElseIf strGlassThickness = "Triple Glazed" Then
                            'Spaceweight
                            If strSeriesName = "Heritage Series" Then
                                sngBottomPanelSpacerWeight = (sngGlassWidth + 3.25) * 0.09041
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 0.1446)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassHeight + 4.609375) * 2 * 0.05)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.601
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassHeight + 0.265625) * 2 * 0.00675)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.00275)
                            Else
                                sngBottomPanelSpacerWeight = (sngGlassWidth + 3.25) * 0.0716
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 0.168333)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 3.21875) * 2 * 0.06983)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + 0.601
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.00275)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassHeight + 0.265625) * 2 * 0.00675)
                                sngBottomPanelSpacerWeight = sngBottomPanelSpacerWeight + ((sngGlassWidth + 0.265625) * 1 * 0.00275)
                            End If
                        End If
                    End If

                    ' This series group has its own exit. Majesta rounds down and other models
                    ' round up. The non-Majesta value is assigned here and then returned, rounded
                    ' the same way, by the check below.
                    If sngGlassWeight <= 0 Or sngBottomPanelSpacerWeight <= 0 Then
                        Return 0
                    Else
                        If strUnitModel = "Majesta" Then
                            Return GeneralMath.Round(sngGlassWeight + sngBottomPanelSpacerWeight, 1, GeneralMath.RoundDirection.Down)
                        Else
                            CalculateHungSashWeights = GeneralMath.Round(sngGlassWeight + sngBottomPanelSpacerWeight, 1, GeneralMath.RoundDirection.Up)
                        End If
                    End If
                End If

                ' Shared exit for the Latitude and Forgent lower sashes and for a Windquest unit
                ' that is neither hung type: it returns 0 if either part is not positive,
                ' otherwise the total rounded up.
                If sngGlassWeight <= 0 Or sngBottomPanelSpacerWeight <= 0 Then
                    Return 0
                Else
                    Return GeneralMath.Round(sngGlassWeight + sngBottomPanelSpacerWeight, 1, GeneralMath.RoundDirection.Up)
                End If
            ' Single-pane weight: glass only, with no spacer, no rounding of the sides, no Custom
            ' check and no triple-glazed tier.
            Case "Glass Weight 4500 Series"
                If oWindow.SubUnits Is Nothing Then Return (0)
                If oWindow.SubUnits(0) Is Nothing Then Return (0)
                ' The first subunit must be named exactly "Glass", otherwise the call returns 0.
                If oWindow.SubUnits(0).SubUnitName <> "Glass" Then Return (0)
                sngGlassWidth = oWindow.SubUnits(0).Width
                sngGlassHeight = oWindow.SubUnits(0).Height
                ' The area is not rounded, so 30.6 by 40.9 gives 8.691 sq ft.
                sngGlassArea = sngGlassWidth * sngGlassHeight / 144

                strPaneGlassType = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Glass Type")
                strGlassTemper = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Tempered")
                Dim sngGlassRatio As Single

                sngGlassRatio = sngGlassWidth / sngGlassHeight
                If sngGlassHeight > sngGlassWidth Then
                    sngGlassRatio = sngGlassHeight / sngGlassWidth
                End If

                Dim blnIsNeuModification As Boolean = False
                Dim blnIsTempered As Boolean = (strGlassTemper = "Yes")
                Dim blnIsTintedGlass As Boolean = False
                Dim blnIsPattern62 As Boolean = False
                strNeuGlassName = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Obscure / Opaque Glass")
                If strGlassType.Contains("Therma Plus") Then blnIsNeuModification = True
                Select Case strPaneGlassType
                    Case "Bronze", "Grey", "1/4"" Solar Cool Bronze", "1/4"" Solar Cool Grey", "1/4"" Graylite 14", "Green"
                        blnIsTintedGlass = True
                End Select

                ' Here only Pattern 62 or the obscure pattern sets the pattern flag.
                If strPaneGlassType = "Pattern 62" Or _
                strNeuGlassName = "Pattern (Obscure)" Then
                    blnIsPattern62 = True
                End If

                ' These are the same limits as the Windquest table for ratings of 40 or below. An
                ' 8.691 sq ft untempered plain pane with ratio 1.34 misses every tier and weighs
                ' 8.691 × 2.44 ≈ 21.21.
                If sngGlassArea > 24 And Not blnIsTempered And sngGlassRatio <= 2 _
                Or ((sngGlassArea > 20 And Not blnIsTempered And sngGlassRatio > 2)) _
                Or (sngGlassArea > 30 And blnIsTempered) Then
                    sngGlassWeight = sngGlassArea * 5.85
                ElseIf sngGlassArea > 16 And Not blnIsTempered And sngGlassRatio <= 2 _
                    Or ((sngGlassArea > 13 And Not blnIsTempered And sngGlassRatio > 2)) _
                    Or (sngGlassArea > 22 And blnIsTempered) Then
                    sngGlassWeight = sngGlassArea * 4.05
                ElseIf sngGlassArea > 10 And Not blnIsTempered And sngGlassRatio <= 2 _
                    Or ((sngGlassArea > 8 And Not blnIsTempered And sngGlassRatio > 2)) _
                    Or (blnIsTempered) _
                    Or (blnIsTintedGlass) _
                    Or (blnIsPattern62) _
                    Or (blnIsNeuModification) Then
                    sngGlassWeight = sngGlassArea * 3.26
                Else
                    sngGlassWeight = sngGlassArea * 2.44
                End If
                ' The weight is returned as it is, with no zero check and no rounding.
                Return sngGlassWeight

        End Select

    End Function


#End Region

End Class
