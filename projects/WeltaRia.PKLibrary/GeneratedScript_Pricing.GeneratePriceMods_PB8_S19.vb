' Sets a base price on the price-mod container of every window in the wrap, walking the windows in
' index order. For each window it finds the window set that holds it, then tests two groups of
' series-37 rules: one prices from a table with width rounding, the other from a table with height
' rounding. Each rule's yes/no custom conditions are cached on the WindowInfo_PB8 through paired
' CF_ and CFNotSet_ fields, so every later rule reuses a condition's first answer.
' m_lUnitPriceMods, lWinInfos and lGaInfos are parallel arrays indexed by window, and each must
' hold at least iWindowCount entries.
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing : Inherits NonCS_Pricing

#Region "Generated Code"

#Region "Very Large Prodlines"
    'These are representative of the generated code placed into the subs below so that the Object Browser 
    'displays the proper headings for the Subs.  This region should not contain any actual code that is
    'to be run.
#Region "Given Product Line"

#Region "Condition Methods"

    'Used for the price modifiers of a Given product line containing a lot of price mods.	
#Region "GeneratePriceMods_PBn_Sxxx"  'This sub is part of a group of subs that generally take the form of a line 
    '                              'with a format similar to PriceBookNumber-Series.

#End Region 'GeneratePriceMods_PBn_Sxxx Section

    'Version of Pricebook-Series specific GeneratePriceMods_SeriesHere functions for VBA pricing accellerator.
#End Region 'Condition Methods Section

#End Region 'Given Product Line Section

#End Region 'Very Large Prodlines Section

#Region "Pricing Book Helper subs, etc. (to be referred to as WrapProcessing Engine)"
    'These subroutines are common to all pricing books.

#End Region 'Wrap Processing Engine Section

#End Region 'Generated Code Section

#Region "Pricing Book Specific Pricing Functions (WrapProcessing, etc.)"

#Region "Generated Code"

#Region "Very Large Prodlines"

#Region "Given Product Line"

#Region "Condition Methods"

    'Used for the price modifiers of a Given product line containing a lot of price mods.	
#Region "GeneratePriceMods_PBn_Sxxx"  'This sub is part of a group of subs that generally take the form of a line 
    '                              'with a format similar to PriceBookNumber-Series.

    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S19(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Sets the base price of each window unit in price book 8, series 19. For series 37
        ' windows it tries two groups of rules in turn. The first group prices from the
        ' "IxvenexStudioBasePrices IP" table and the second from "IxvenexStudioBasePrices
        ' NI-EP". Within a group, each rule is a chain of AND tests held in bCondition, and
        ' the group fires if any one rule passes. A window that matches no rule keeps whatever
        ' base price it already had.
        Dim sngPrice, sngLookup As Single
        ' Filled from lGaInfos for every window so it stays aligned with the same index, but none
        ' of the rules below read it.
        Dim oGaInfo As GrilleAppInfo_PB8
        ' Running result shared by every rule. Within a rule each step runs only while it is still
        ' True, and each later rule in a group is guarded by "If Not bCondition". So after a
        ' group, True means exactly one rule passed and no later rule in that group was tried.
        Dim bCondition As Boolean
        ' Per-window container that receives the base price. It is also handed to every
        ' CustomCondition call, so a condition can inspect the unit being priced.
        Dim oPriceMod As PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        ' Set to Nothing only once, before the window loop. The search below assigns it only when
        ' a matching window set is found.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
        ' iWindow indexes the three parallel arrays and is also passed to AddPricingHistory, so
        ' the history entry refers to the same unit as the price mod.
        Dim iWindow, iWindowset As Integer

        ' With iWindowCount of zero the loop body never runs and no base price is written. A count
        ' larger than any of the parallel arrays would index past its end.
        For iWindow = 0 To iWindowCount - 1
            ' The container, window info and grille info are all taken from the same index, so the
            ' arrays must be built in the same window order.
            oPriceMod = m_lUnitPriceMods(iWindow)
            oWinInfo = lWinInfos(iWindow)
            oGaInfo = lGaInfos(iWindow)
            ' Linear search over the window sets. Exit For makes the first set whose Windows
            ' collection contains this window the one kept. If iWindowsetCount is zero, nothing is
            ' assigned.
            For iWindowset = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowset).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWindowset)
                    Exit For
                End If
            Next

            ' Group 1, rule 1: series 37, the exact performance answer "Impact Missile D - Zone 4
            ' - Not Rated", and a visible performance question. The answer string must match
            ' exactly, so any other wording fails this rule and every other rule in this group.
            bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If bCondition Then
                ' Lazy cache: CFNotSet_ is True until CustomCondition has been asked once for this
                ' window. After that the stored CF_ value is reused by every later rule, in both
                ' groups. A condition is evaluated only when a rule actually reaches it.
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                ' The pass/fail value comes from the cache field, not the call, so the same line
                ' works whether the condition was just computed or was computed by an earlier
                ' rule.
                bCondition = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Negated test: rule 1 fails when the window is a loose frame. All six group 1
                ' rules carry this negation, which is what keeps group 1 apart from group 2 rules
                ' 4 to 6.
                bCondition = Not oWinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Negated like the loose-frame test: a loose-glass window fails here.
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                ' An oversized window fails this rule. Each group 1 rule repeats the same negated
                ' test.
                bCondition = Not oWinInfo.CF_IsOversized
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' Last step of rule 1. The standard-vinyl condition closes every rule in both
                ' groups, so a window without it is never given a base price by this method.
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            ' Rule 2 runs only if rule 1 failed. The performance test is repeated because a False
            ' here may come from any step of rule 1, not just the first.
            If Not bCondition Then
                ' Same answer as rule 1, but rule 2 asks for a single-hung studio instead of
                ' casement/awning/picture, and it asks that after the three negated checks.
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                ' Worked case: series 37, "Impact Missile D - Zone 4 - Not Rated", visible, not
                ' casement/awning/picture, single-hung, not loose frame, glass or oversized, and
                ' standard vinyl. Rule 1 stops at the casement step; rule 2 passes here and at the
                ' vinyl step, so rule 3 is skipped.
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSingleHungStudio Then
                        oWinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsSingleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rule 3 has the same answer as rules 1 and 2, and asks for a double-hung studio
            ' first, before the negated checks.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsDoubleHungStudio Then
                        oWinInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    ' If the double-hung condition was not already cached, this is where it is
                    ' first computed for the window.
                    bCondition = oWinInfo.CF_IsDoubleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rules 4 to 6 repeat rules 1 to 3 with the answer "High Velocity Hurricane Zone - Not
            ' Rated". A window can reach them only when its answer differs from the one tested in
            ' rules 1 to 3.
            If Not bCondition Then
                ' When the answer is the Impact Missile one, this test fails at once and no custom
                ' condition is called here.
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                        oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementAwningPicture
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rule 5 mirrors rule 2, the single-hung case, for the hurricane-zone answer.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                ' Single-hung is again checked after the loose-frame, loose-glass and oversized
                ' tests, matching the order used in rule 2.
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSingleHungStudio Then
                        oWinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsSingleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rule 6 mirrors rule 3, the double-hung case, for the hurricane-zone answer. It is
            ' the last chance for group 1.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsDoubleHungStudio Then
                        oWinInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsDoubleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                ' For a window that reached this far, the standard-vinyl value is read from the
                ' cache filled by an earlier rule whenever that rule got to its final step.
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Group 1 passed, so the base price comes from the "IP" table. This lookup uses
            ' RoundFirst.Width, while the group 2 lookup uses RoundFirst.Height.
            If bCondition Then
                ' The last argument and the Nothing second argument are the same in both lookups.
                ' Only the rounding choice and the table name differ.
                sngLookup = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Width, "IxvenexStudioBasePrices IP", 0)
                ' The same looked-up value is used as the price mod value and as the price passed
                ' to the history entry.
                sngPrice = sngLookup
                ' Overwrites any earlier "Base Price" on this container. When no rule passes, this
                ' call is skipped and the earlier value stays.
                oPriceMod.SetPriceModValue("Base Price", sngLookup)
                ' 87948 is the value this call passes for group 1. The group 2 call passes 87949,
                ' so the two history entries differ only in that number and in the looked-up
                ' value.
                AddPricingHistory("Base Price", sngLookup, iWindow, -1, SubUnitTypes.NotApplicable, -1, "=", 87948, sngPrice, False)
            End If

            ' Group 2 starts by overwriting bCondition, regardless of group 1. Rules 1 to 3 of
            ' group 2 need an answer outside the four listed values, and group 1 needs one of two
            ' of them. Rules 4 to 6 need a loose frame, and group 1 rejects that. Since each
            ' cached condition has a single value per window, at most one of the two lookups runs
            ' for a window.
            bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            ' Each line ANDs in one more "answer is not X" test, so the result is True only if the
            ' answer differs from all four strings and the question is visible.
            bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            ' Group 2, rule 1: casement/awning/picture. Unlike group 1, the loose-frame condition
            ' is not tested in rules 1 to 3 of this group.
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bCondition = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                ' A loose-glass window fails here; the cached value may already have been set by
                ' group 1.
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                ' Oversized windows fail rule 1 of group 2, as in every other rule in both groups.
                bCondition = Not oWinInfo.CF_IsOversized
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' Ends rule 1 of group 2. Its True result skips rules 2 to 6 through their "If Not
                ' bCondition" guards.
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            ' Rule 2 of group 2 repeats the four exclusions in a different order. The combined
            ' result is the same, since every test is ANDed.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    ' Double-hung is checked first in this rule, as in group 1's double-hung
                    ' rules.
                    If oWinInfo.CFNotSet_IsDoubleHungStudio Then
                        oWinInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsDoubleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rule 3 of group 2: the single-hung case, with the same four-answer exclusion and
            ' visibility requirement as rules 1 and 2.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                ' Single-hung comes after the loose-glass and oversized checks, the same ordering
                ' used by the single-hung rules of group 1.
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSingleHungStudio Then
                        oWinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsSingleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rules 4 to 6 of group 2 test only the series. They do not check the performance
            ' answer or visibility, so a series-37 window whose performance question is hidden can
            ' still be priced here, but only through these three rules.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                        oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementAwningPicture
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' Not negated: these three rules need a loose frame, the opposite of every
                    ' group 1 rule.
                    bCondition = oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    ' Loose glass still disqualifies the window, even when the frame is loose.
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rule 5 of group 2: double-hung with a loose frame, tried only when rule 4 of group 2
            ' failed.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37
                If bCondition Then
                    If oWinInfo.CFNotSet_IsDoubleHungStudio Then
                        oWinInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsDoubleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' Reads the loose-frame value cached by whichever earlier rule first computed
                    ' it, or computes it now.
                    bCondition = oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Rule 6 of group 2: single-hung with a loose frame. This is the final rule, so a
            ' False here means this method sets no base price for the window.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 37
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not oWinInfo.CF_IsOversized
                End If
                ' Single-hung is again placed after the three frame, glass and size checks.
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSingleHungStudio Then
                        oWinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCondition = oWinInfo.CF_IsSingleHungStudio
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' A group 2 rule passed, so the base price comes from the "NI-EP" table, with height
            ' rounding instead of the width rounding used for group 1.
            If bCondition Then
                sngLookup = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Height, "IxvenexStudioBasePrices NI-EP", 0)
                sngPrice = sngLookup
                ' Writes the same "Base Price" key that group 1 uses. Because the groups exclude
                ' each other, at most one of the two writes happens per window.
                oPriceMod.SetPriceModValue("Base Price", sngLookup)
                ' Same history call as group 1 except for 87949, so each history entry records
                ' which group set the value.
                AddPricingHistory("Base Price", sngLookup, iWindow, -1, SubUnitTypes.NotApplicable, -1, "=", 87949, sngPrice, False)
            End If
        Next
    End Sub

#End Region 'GeneratePriceMods_PBn_Sxxx Section

#End Region 'Condition Methods Section

#End Region 'Given Product Line Section

#End Region 'Very Large Prodlines Section

#End Region 'Generated Code Section

#End Region 'Pricing Book Specific Pricing Functions (WrapProcessing, etc.) Section

#Region "Auto Generated Functions (if any)"

#End Region 'Auto Generated Functions Section

End Class
