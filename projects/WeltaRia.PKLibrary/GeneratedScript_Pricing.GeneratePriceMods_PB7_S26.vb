' Sets the base price of qualifying transom units by walking every window in turn and testing it
' against a chain of ten alternative condition groups. When any group matches, it looks up a
' width-based price. Each group pairs fixed checks on the window's shape and series ID with named
' custom conditions evaluated through CustomCondition; the first five groups also check the
' window's visible performance answer. The custom results are cached on the shared WindowInfo_PB7
' object through paired CF_ and CFNotSet_ members, so each condition is computed at most once per
' window here, however many groups ask for it. A matching window gets its "Base Price" set on the
' container at the same index in m_lUnitPriceMods, and the value is logged through
' AddPricingHistory; a window that matches no group is left untouched.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.Data.MiscDataList
Imports WeltaRia.PKLibrary.PriceTable
Imports System.Math


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    'pkcustom
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S26(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' m_lUnitPriceMods, lWinInfos and lGaInfos are all indexed by the same window position, so
        ' each must hold at least iWindowCount entries. With iWindowCount of zero the loop body
        ' never runs and nothing is priced.
        Dim fltRegion As Single
        Dim fltBasePrice As Single
        Dim iWindowIdx As Integer
        Dim iWindowsetIdx As Integer
        Dim iGrilleAppIdx As Integer
        ' Carries the outcome of the group being tested; True means a group matched, and that same
        ' True value is what stops every later group from being tried for this window.
        Dim bGoToNextGroup As Boolean
        ' Container for the window at iWindowIdx; it is handed to every custom condition as input
        ' and is also where the base price is written.
        Dim oPriceMod As PriceModContainer

        Dim oContainingWindowSet As WindowSetInfo_PB7
        Dim wInfo As WindowInfo_PB7
        Dim oGAInfo As GrilleAppInfo_PB7
        ' Holds the looked-up price before it is stored; it is only assigned when some group
        ' matches.
        Dim fltMod As Single
        oContainingWindowSet = Nothing
        iWindowIdx = 0
        ' Visits windows 0 through iWindowCount - 1 by index; the index is advanced by hand at the
        ' bottom of the body, so any early exit added inside must still increment it or the loop
        ' never ends.
        Do While iWindowIdx <= iWindowCount - 1
            ' Price mods are positional: entry iWindowIdx belongs to the window at the same index
            ' in lWinInfos.
            oPriceMod = m_lUnitPriceMods(iWindowIdx)

            wInfo = lWinInfos(iWindowIdx)
            oGAInfo = lGaInfos(iWindowIdx)
            'find the wind set that contains this window
            For iWindowsetIdx = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowsetIdx).windowSet.Windows.Contains(wInfo.oWindow) Then
                    oContainingWindowSet = lWsInfos(iWindowsetIdx)
                    Exit For
                End If
            Next
            ' Group 1 field test: a transom of series 37 whose performance question is visible and
            ' whose answer is none of the four hurricane-zone and impact-missile answers compared
            ' across these four lines. Every line repeats IsVisible, so a hidden performance
            ' question makes the test False whatever the answer. Example: the answer "Impact
            ' Missile D - Zone 4" passes the first two comparisons, fails the third, and leaves
            ' this group False.
            bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37 AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
            bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
            bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
            bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
            ' Custom conditions are consulted only after the cheaper field checks pass, so a
            ' window of another shape or series triggers no CustomCondition call in this group.
            If bGoToNextGroup Then
                ' Lazy cache: a True CFNotSet_ flag means the matching CF_ value has not been
                ' computed yet. Once it is filled, every later group in this method reuses the
                ' stored result instead of calling CustomCondition again.
                If wInfo.CFNotSet_IsCasementAwningTransom Then
                    ' The condition is evaluated by name against this window's container and the
                    ' price book ID. Clearing the flag straight after storing the result is what
                    ' makes the cache take effect; without it the condition would be re-evaluated
                    ' by each group.
                    wInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    wInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bGoToNextGroup = wInfo.CF_IsCasementAwningTransom
            End If
            If bGoToNextGroup Then
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass is an exclusion: the group goes on only when the cached condition is
                ' False.
                bGoToNextGroup = Not wInfo.CF_IsLooseGlass
            End If
            If bGoToNextGroup Then
                If wInfo.CFNotSet_IsStandardRoundTop Then
                    wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    wInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Group 1 matches only if the window is also a standard round top. Every one of
                ' the ten groups requires this condition and also requires that the window is not
                ' loose glass.
                bGoToNextGroup = wInfo.CF_IsStandardRoundTop
            End If
            ' Comparing the Boolean with 0 relies on Option Strict Off: False converts to 0 and
            ' True to -1. This block therefore runs only when no earlier group matched, and once
            ' any group leaves the flag True, all remaining groups are skipped.
            If bGoToNextGroup = 0 Then
                ' Group 2 repeats group 1's field test with the four answers in a different order.
                ' The result is the same, because every comparison is joined by AndAlso and each
                ' one must hold.
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37 AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                ' Group 2 drops the casement/awning requirement and instead requires a
                ' swinging-door transom, checked last after loose glass and round top.
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsSwingingDoorTransom Then
                        wInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Group 3 applies the same field test, then requires not loose glass, a sliding-door
            ' transom and a standard round top, in that order.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37 AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsSlidingDoorTransom Then
                        wInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsSlidingDoorTransom
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Group 4 applies the same field test, then requires not loose glass, a single-hung
            ' transom and a standard round top.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37 AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsSingleHungTransom Then
                        wInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsSingleHungTransom
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Group 5 checks double-hung transom first, so when that condition fails, loose glass
            ' and round top are not evaluated by this group. Across all groups, the order of
            ' checks affects only which conditions get computed and cached, never whether the
            ' group matches.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37 AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                bGoToNextGroup = bGoToNextGroup AndAlso wInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsDoubleHungTransom Then
                        wInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsDoubleHungTransom
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Groups 6 to 10 drop the performance-answer test and instead require IsLooseFrame. A
            ' window whose performance question is hidden, or answered with one of the four
            ' excluded values, can still qualify here. Example: a series-37 transom answered "High
            ' Velocity Hurricane Zone" that is a casement/awning transom, loose frame, not loose
            ' glass and a standard round top fails groups 1 to 5 at their field test and matches
            ' group 6.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsCasementAwningTransom Then
                        wInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsCasementAwningTransom
                End If
                ' A window that already failed the casement/awning check never reaches this point,
                ' so IsLooseFrame may stay uncomputed until a later group asks for it.
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsLooseFrame
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Group 7 is group 2 with loose frame added: loose frame, not loose glass, standard
            ' round top, then swinging-door transom.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsLooseFrame
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
                ' Because earlier groups may already have filled the loose-glass and round-top
                ' caches, reaching this check usually costs at most the one new swinging-door
                ' evaluation.
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsSwingingDoorTransom Then
                        wInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Group 8 requires loose frame, not loose glass and a sliding-door transom, and checks
            ' standard round top last.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsLooseFrame
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsSlidingDoorTransom Then
                        wInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsSlidingDoorTransom
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Group 9 requires loose frame, not loose glass, a single-hung transom and a standard
            ' round top.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsLooseFrame
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsSingleHungTransom Then
                        wInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsSingleHungTransom
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Group 10 checks double-hung transom first, then loose frame, not loose glass and
            ' round top. If this group also fails, the window gets no base price from this method.
            If bGoToNextGroup = 0 Then
                bGoToNextGroup = wInfo.iShape = WindowTypes.Transom AndAlso wInfo.iSeriesID = 37
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsDoubleHungTransom Then
                        wInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsDoubleHungTransom
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsLooseFrame
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bGoToNextGroup = Not wInfo.CF_IsLooseGlass
                End If
                If bGoToNextGroup Then
                    If wInfo.CFNotSet_IsStandardRoundTop Then
                        wInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        wInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bGoToNextGroup = wInfo.CF_IsStandardRoundTop
                End If
            End If
            ' The flag is True here only if some group matched; the price applied is the same
            ' whichever group it was.
            If bGoToNextGroup Then
                ' Looks up the price by the containing unit's width dimension in the named table,
                ' passing RoundFirst.NoAdj. Nothing from the matched group feeds into the lookup.
                fltMod = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.WidthDimension, False, RoundFirst.NoAdj, "WindquestTransomHalfCircleBasePrices NI-EP", 0)
                fltBasePrice = fltMod
                ' Stores the price under the "Base Price" key of this window's container,
                ' replacing any value already under that key in the same container.
                oPriceMod.SetPriceModValue("Base Price", fltMod)
                ' Logs the step for this window index, with the other index arguments at -1 and
                ' "=" as the operation. The price is passed both as the mod value and as the
                ' running base price, since the two are equal at this point.
                AddPricingHistory("Base Price", fltMod, iWindowIdx, -1, -1, -1, "=", 85748, fltBasePrice, False)
            End If
            ' Advances to the next window; each window's groups are evaluated independently, but
            ' its cached CF_ results stay on its WindowInfo_PB7 after the loop moves on.
            iWindowIdx = iWindowIdx + 1
        Loop

    End Sub
End Class
