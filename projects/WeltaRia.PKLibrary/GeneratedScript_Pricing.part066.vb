' Adds non-standard sizing price mods to each window. For every window it evaluates four fixed
' rule formulas, and when one passes it writes a value into that window's PriceModContainer and
' logs the step with AddPricingHistory. Formula 85902 sets "Non-Standard Size" from the custom
' value ReturnNonStandardSizeCharge; formulas 85908, 85909 and 85910 each set "Non-Standard
' Jambliner" from the same pricing-attribute lookup. Every formula is an OR of alternatives, each
' an AND chain of answer, visibility and custom-condition tests kept in the shared flag bCheck.
' Custom conditions are computed the first time they are needed and cached on the window's info
' object through its CFNotSet_ flags, so later tests and formulas for that window reuse them.
Imports WeltaRia.AVSAWrapping
Imports ZALDETIA.DataServices
Imports ZALDETIA.DataServices.ProductConfig
Imports WeltaRia
Imports WeltaRia.CADModels.CutSheet
Imports WeltaRia.CADModels
Imports WeltaRia.ApplicationServices
Imports ZALDETIA.DataServices.ProductConfig.DBModel

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
#Region "Script Methods"

    ''' <summary>
    ''' Walks window indexes 0 to iWindowCount - 1 and runs the four formulas in a fixed order for
    ''' each window. Results go only into the per-window containers and the pricing history; nothing
    ''' is returned. Moving a formula or a test changes which custom conditions are evaluated first
    ''' and cached, and which history entries appear in which order.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S62(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        'Formula 85902
        'RETURN ?ReturnNonStandardSizeCharge
        Dim sTempValue As String
        Dim sDebugString As String
        Dim stepName As String
        ' Holds the amount of the price mod being applied, as returned by CustomValue or
        ' DataAccess.LookupPricingAttr. Each formula that passes overwrites it, so it only matters
        ' right after the assignment that comes before SetPriceModValue.
        Dim dValue As Single
        Dim dValue_as_string As Single
        ' Set by the window-set scan to the first set that contains the current window. It is
        ' declared outside the window loop, so it keeps its last assignment when a later scan
        ' finds no match.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        Dim iMullPrice As Integer
        Dim iSashPrice As Integer
        ' Running result shared by every test in every formula. Each formula's first test assigns
        ' it outright in both branches, which discards the previous formula's outcome. Each later
        ' test keeps it True only when all earlier tests passed.
        Dim bCheck As Boolean
        'WindowLoop
        Dim pmc As PriceModContainer
        ' Info for the window being priced. The tests below read and write its CF_ cached
        ' condition values and its CFNotSet_ flags.
        Dim winInfo As WindowInfo_PB7
        ' One pass per window. The same index selects the container, the window info and the
        ' grille-app info, so m_lUnitPriceMods, lWinInfos and lGaInfos must each cover indexes 0
        ' through iWindowCount - 1 or an index error is raised. When iWindowCount is 0 the body
        ' never runs and nothing is written.
        For iWinNumInfo As Integer = 0 To iWindowCount - 1
            ' The container that receives this window's price mods. It is also passed into every
            ' CustomCondition and CustomValue call, so those rules are evaluated against this
            ' window's container and the current price book.
            pmc = m_lUnitPriceMods.Item(iWinNumInfo)
            winInfo = lWinInfos(iWinNumInfo)
            ' Grille-app info at the same index as the window, which requires lGaInfos to be at
            ' least as long as the window range.
            Dim gaInfo = lGaInfos(iWinNumInfo)
            'SubCalcs
            Dim iWinSetNumInfo As Integer
            ' Linear scan of the window sets in array order. The first set whose Windows
            ' collection contains winInfo.oWindow is kept, and Exit For stops the search, so a
            ' window listed in two sets maps to the lower-indexed one.
            For iWinSetNumInfo = 0 To iWindowsetCount - 1
                If lWsInfos(iWinSetNumInfo).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(iWinSetNumInfo)
                    Exit For
                End If
            Next
            ' Formula 85902, first alternative: custom sizing 3 with an even sash split whose
            ' question is visible. Three alternatives follow that differ only in the sizing value
            ' (3, then 4, then 2). Each runs only when the previous one left bCheck False, so the
            ' formula passes when any one of them passes.
            If winInfo.iCustomSizing = 3 AndAlso winInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(winInfo.D75_SashSplit) Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' Any nominal-size answer other than exactly "Oversized" passes, including an empty
            ' answer. The comparison is skipped when bCheck is already False because AndAlso
            ' short-circuits.
            If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck Then
                ' CFNotSet_IsLooseSash being True means the condition has not been evaluated for
                ' this window yet. CustomCondition is called once, its result is stored in
                ' CF_IsLooseSash and the flag is cleared. Every later IsLooseSash test for this
                ' window, in this or a later formula, then reads the stored value instead of
                ' calling again.
                If winInfo.CFNotSet_IsLooseSash Then
                    winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSash = False
                End If
                ' Loose sash must be True. The next four conditions are tested in order and only
                ' while bCheck stays True, so a False here means IsMagnum, IsOWClassic,
                ' IsSingleHung and IsVinyl are not evaluated for this alternative.
                bCheck = winInfo.CF_IsLooseSash
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsMagnum Then
                    winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsMagnum = False
                End If
                ' Negated test: a Magnum result of True rejects this alternative.
                bCheck = Not winInfo.CF_IsMagnum
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsOWClassic Then
                    winInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsOWClassic = False
                End If
                ' Also negated: the alternative continues only when IsOWClassic is False.
                bCheck = Not winInfo.CF_IsOWClassic
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                ' Single hung is required to be True, unlike the Magnum, OWClassic and vinyl tests
                ' around it, which must be False.
                bCheck = winInfo.CF_IsSingleHung
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                ' Last test of the chain. A non-vinyl unit completes the first alternative with
                ' bCheck True, which skips both fallback alternatives.
                bCheck = Not winInfo.CF_IsVinyl
            End If

            ' Second alternative, entered only when the first failed: the same tests with custom
            ' sizing 4. Conditions already computed by the first alternative come from the cache.
            ' Example: with iCustomSizing 4, the first alternative fails at its sizing test before
            ' any CustomCondition call, and this one runs its full chain.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    ' If the first alternative stopped before reaching a condition, this is where
                    ' that condition may be evaluated and cached for the first time.
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsOWClassic Then
                        winInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCheck = Not winInfo.CF_IsOWClassic
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsSingleHung Then
                        winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCheck = winInfo.CF_IsSingleHung
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bCheck = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Third and last alternative: custom sizing 2, with the same chain of answer and
            ' condition tests.
            If Not bCheck Then
                If winInfo.iCustomSizing = 2 AndAlso winInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    ' In this last alternative a False loose-sash result ends the size formula for
                    ' this window with no charge applied.
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsOWClassic Then
                        winInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCheck = Not winInfo.CF_IsOWClassic
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsSingleHung Then
                        winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCheck = winInfo.CF_IsSingleHung
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bCheck = Not winInfo.CF_IsVinyl
                End If
            End If
            ' bCheck now holds the OR of the three alternatives; when it is True the non-standard
            ' size charge is applied.
            If bCheck Then
                stepName = "Non-Standard Size"
                ' The charge comes from the custom value rule ReturnNonStandardSizeCharge,
                ' evaluated against this window's container and the current price book, not from a
                ' table lookup.
                dValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(pmc, m_iPriceBookID))
                dValue_as_string = dValue
                ' Stores the amount under the step name "Non-Standard Size" in this window's
                ' container.
                pmc.SetPriceModValue(stepName, dValue)
                ' Logs the step for this window index with formula number 85902 and "=". The three
                ' -1 arguments after the window index are passed the same way by every history
                ' call in this method.
                AddPricingHistory(stepName, dValue, iWinNumInfo, -1, -1, -1, "=", 85902, dValue_as_string, False)
            End If

            'Formula 85908
            Dim sLookupRCID As String
            ' These hold the inputs for DataAccess.LookupPricingAttr in the three jambliner
            ' formulas below. sAttributeValue is reset to String.Empty before each lookup.
            Dim sAttributeValue As String
            Dim sAttributeName As String
            ' Formula 85908, first alternative. It requires custom sizing 3, a visible standard
            ' bottom bevel, a visible even sash split, a size that is not oversized, and a visible
            ' jambliner answer other than "No Jambliner", followed by four custom conditions. Its
            ' first test assigns bCheck outright, so the size formula's result does not carry
            ' over.
            If winInfo.iCustomSizing = 3 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck AndAlso (winInfo.DV75_SashSplitAnswer = "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' The jambliner question must be visible and answered with anything except "No
            ' Jambliner". A hidden question fails even when its answer differs.
            If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck Then
                ' IsLooseGlass and IsLooseGrille are cached with the same not-set flag pattern
                ' used for the size formula's conditions.
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                ' In the first two alternatives, loose glass and loose grille must both be False.
                ' The height-based alternatives further down require both to be True instead.
                bCheck = Not winInfo.CF_IsLooseGlass
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsLooseGrille Then
                    winInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGrille = False
                End If
                bCheck = Not winInfo.CF_IsLooseGrille
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsMagnum Then
                    winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsMagnum = False
                End If
                bCheck = Not winInfo.CF_IsMagnum
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsSashKit Then
                    winInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsSashKit = False
                End If
                ' Sash kit must be True; together with IsMagnum being False this completes the
                ' alternative. IsMagnum may already be cached from the size formula, in which case
                ' no new call is made.
                bCheck = winInfo.CF_IsSashKit
            End If
            ' Second alternative: the same chain with custom sizing 4.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer = "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    ' Reuses the loose-glass value cached by the first alternative when that
                    ' alternative got this far.
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCheck = Not winInfo.CF_IsLooseGlass
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseGrille Then
                        winInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bCheck = Not winInfo.CF_IsLooseGrille
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsSashKit Then
                        winInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSashKit = False
                    End If
                    bCheck = winInfo.CF_IsSashKit
                End If
            End If
            ' Third alternative. It requires custom sizing 3 and a visible standard bevel, a
            ' visible frame height that matches none of thirteen listed values, a visible uneven
            ' sash split, a size that is not oversized, and a visible jambliner. Loose glass,
            ' loose grille and sash kit must then be True, with Magnum False.
            If Not bCheck Then
                If winInfo.iCustomSizing = 3 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Each height test also requires the height field to be visible, so a hidden
                ' height fails at the first of them. Example: a visible height of 60.0 passes all
                ' thirteen tests, while 62.0 fails at the 62 test and the remaining tests are
                ' skipped.
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 46.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 66.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 70.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 58.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 86.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 50.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 34.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 38.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 90.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 54.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 78.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 74.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 62.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Here the split must differ from "Even" and still be visible, which is the
                ' opposite of the first two alternatives.
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Positive in this alternative: loose glass must be True, and loose grille, tested
                ' next, must be True as well.
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCheck = winInfo.CF_IsLooseGlass
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseGrille Then
                        winInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGrille = False
                    End If
                    ' Loose grille must be True here, where the first two alternatives required it
                    ' to be False.
                    bCheck = winInfo.CF_IsLooseGrille
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
                ' Sash kit True ends the third alternative; Magnum is still rejected.
                If bCheck Then
                    If winInfo.CFNotSet_IsSashKit Then
                        winInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSashKit = False
                    End If
                    bCheck = winInfo.CF_IsSashKit
                End If
            End If
            ' Fourth alternative: the height-based chain for custom sizing 4. It excludes the same
            ' thirteen heights in a different order, which does not change the result because
            ' every test must pass.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 90.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 74.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 62.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 46.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 66.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 86.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 70.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 34.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 54.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 50.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 58.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 78.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 38.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Visible uneven split, as in the third alternative.
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Nominal size must again be anything except "Oversized".
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Loose glass, loose grille and sash kit must be True with Magnum False, matching
                ' the third alternative.
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCheck = winInfo.CF_IsLooseGlass
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseGrille Then
                        winInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bCheck = winInfo.CF_IsLooseGrille
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsSashKit Then
                        winInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSashKit = False
                    End If
                    bCheck = winInfo.CF_IsSashKit
                End If
            End If

            ' bCheck is True when any of the four alternatives passed; the jambliner amount is
            ' then looked up.
            If bCheck Then

                ' The record key for the lookup is the window's pricing-lookup answer, so windows
                ' with different answers can get different jambliner amounts from the same
                ' attribute.
                sLookupRCID = winInfo.QV16_Unit_PricingLookupAnswer
                sAttributeValue = String.Empty
                sAttributeName = "Non-std size DH Jambliner 2017"
                ' Looks up the attribute "Non-std size DH Jambliner 2017" for that key in the
                ' current price book. The "0" argument and the empty sAttributeValue are passed
                ' unchanged by all three jambliner formulas.
                dValue = DataAccess.LookupPricingAttr(sAttributeName, "0", sLookupRCID, sAttributeValue, m_iPriceBookID)
                dValue_as_string = dValue
                ' Writes under "Non-Standard Jambliner". Formulas 85909 and 85910 write the same
                ' name from the same lookup, so a window that passes more than one gets the same
                ' amount set again, plus one history entry per formula.
                pmc.SetPriceModValue("Non-Standard Jambliner", dValue)
                ' The history entry is tagged with formula 85908, which is what tells it apart
                ' from the later jambliner entries for the same window.
                AddPricingHistory("Non-Standard Jambliner", dValue, iWinNumInfo, -1, -1, -1, "=", 85908, dValue_as_string, False)
            End If

            'Formula 85909
            If winInfo.iCustomSizing = 3 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' Formula 85909, first alternative: custom sizing 3, a visible standard bevel, a
            ' visible uneven split, a size that is not oversized and a visible jambliner, then
            ' IsDoubleHung and IsLooseSash True and IsMagnum False. This formula has no
            ' frame-height tests.
            If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' The jambliner requirement appears in every alternative of all three jambliner
            ' formulas.
            If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' IsDoubleHung is cached on the window like the other conditions. It is tested first,
            ' so a window that is not double hung skips the loose-sash and Magnum tests.
            If bCheck Then
                If winInfo.CFNotSet_IsDoubleHung Then
                    winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHung = False
                End If
                bCheck = winInfo.CF_IsDoubleHung
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsLooseSash Then
                    winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSash = False
                End If
                ' IsLooseSash may already be cached from the size formula or from an earlier
                ' alternative.
                bCheck = winInfo.CF_IsLooseSash
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsMagnum Then
                    winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsMagnum = False
                End If
                bCheck = Not winInfo.CF_IsMagnum
            End If

            ' Second alternative: custom sizing 4 with the same tests.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsDoubleHung Then
                        winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bCheck = winInfo.CF_IsDoubleHung
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
            End If
            ' Third alternative: the same as the first, except that the bevel test has no
            ' visibility check. A hidden bevel question whose answer is "Standard Bevel" can
            ' therefore pass here.
            If Not bCheck Then
                If winInfo.iCustomSizing = 3 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsDoubleHung Then
                        winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bCheck = winInfo.CF_IsDoubleHung
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
            End If
            ' Fourth alternative: custom sizing 4, with the same bevel test that has no visibility
            ' check.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsDoubleHung Then
                        winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bCheck = winInfo.CF_IsDoubleHung
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
            End If
            ' Any passing alternative applies the same jambliner lookup and price mod name as
            ' formula 85908.
            If bCheck Then

                sLookupRCID = winInfo.QV16_Unit_PricingLookupAnswer
                sAttributeValue = String.Empty
                sAttributeName = "Non-std size DH Jambliner 2017"
                dValue = DataAccess.LookupPricingAttr(sAttributeName, "0", sLookupRCID, sAttributeValue, m_iPriceBookID)
                dValue_as_string = dValue
                pmc.SetPriceModValue("Non-Standard Jambliner", dValue)
                ' Logged with formula 85909 so the entry can be told apart from the other
                ' jambliner steps.
                AddPricingHistory("Non-Standard Jambliner", dValue, iWinNumInfo, -1, -1, -1, "=", 85909, dValue_as_string, False)
            End If

            'Formula 85910
            If winInfo.iCustomSizing = 3 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' Formula 85910, first alternative: custom sizing 3, a visible standard bevel and even
            ' split, a size that is not oversized and a visible jambliner, then loose sash True
            ' and Magnum False. A window that also meets 85908 with a sash kit and no loose glass
            ' or grille passes both formulas.
            If bCheck AndAlso (winInfo.DV75_SashSplitAnswer = "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                bCheck = True
            Else
                bCheck = False
            End If
            If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                bCheck = True
            Else
                bCheck = False
            End If
            ' Only two custom conditions decide this alternative. Both are read from the cache
            ' when earlier formulas or alternatives already evaluated them for this window.
            If bCheck Then
                If winInfo.CFNotSet_IsLooseSash Then
                    winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSash = False
                End If
                bCheck = winInfo.CF_IsLooseSash
            End If
            If bCheck Then
                If winInfo.CFNotSet_IsMagnum Then
                    winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsMagnum = False
                End If
                bCheck = Not winInfo.CF_IsMagnum
            End If

            ' Second alternative: custom sizing 4, same tests.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer = "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
            End If
            ' Third alternative: custom sizing 3 with the thirteen-height exclusion, a visible
            ' uneven split, a size that is not oversized and a visible jambliner, then loose sash
            ' True and Magnum False.
            If Not bCheck Then
                If winInfo.iCustomSizing = 3 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' As in formula 85908, each height test needs the height field to be visible. The
                ' listed heights appear in another order, which has no effect because all of them
                ' must pass.
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 66.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 78.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 34.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 58.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 62.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 70.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 46.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 74.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 90.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 38.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 50.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 86.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 54.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' The split must be visible and not "Even" here, the opposite of the first two
                ' alternatives.
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Unlike 85908's height alternatives, loose glass, loose grille and sash kit are
                ' not tested here; only loose sash and the absence of Magnum decide.
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
            End If
            ' Fourth alternative: the same height-based chain with custom sizing 4.
            If Not bCheck Then
                If winInfo.iCustomSizing = 4 AndAlso winInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(winInfo.D78_BottomBevel) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                ' Example: with sizing 4, a visible bevel and a visible height of 62.0, this first
                ' height test fails and every later test in the alternative is skipped. bCheck
                ' stays False, so 85910 applies no jambliner charge.
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 62.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 46.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 70.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 74.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 86.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 66.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 58.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 38.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 34.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 78.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 54.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 90.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV27_FrameHeightValue <> 50.0F) AndAlso IsVisible(winInfo.D27_FrameHeightFree) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.DV75_SashSplitAnswer <> "Even") AndAlso IsVisible(winInfo.D75_SashSplit) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck AndAlso (winInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso IsVisible(winInfo.Q37_HardwareAccessories_Jambliner) Then
                    bCheck = True
                Else
                    bCheck = False
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCheck = winInfo.CF_IsLooseSash
                End If
                If bCheck Then
                    If winInfo.CFNotSet_IsMagnum Then
                        winInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsMagnum = False
                    End If
                    bCheck = Not winInfo.CF_IsMagnum
                End If
            End If
            ' When any alternative passed, the same jambliner lookup and price mod name are used
            ' as in 85908 and 85909.
            If bCheck Then

                sLookupRCID = winInfo.QV16_Unit_PricingLookupAnswer
                sAttributeValue = String.Empty
                sAttributeName = "Non-std size DH Jambliner 2017"
                dValue = DataAccess.LookupPricingAttr(sAttributeName, "0", sLookupRCID, sAttributeValue, m_iPriceBookID)
                dValue_as_string = dValue
                pmc.SetPriceModValue("Non-Standard Jambliner", dValue)
                ' Logged with formula 85910. The loop then moves to the next index, where pmc,
                ' winInfo and gaInfo are read afresh for that window.
                AddPricingHistory("Non-Standard Jambliner", dValue, iWinNumInfo, -1, -1, -1, "=", 85910, dValue_as_string, False)
            End If

        Next


    End Sub
#End Region
End Class
