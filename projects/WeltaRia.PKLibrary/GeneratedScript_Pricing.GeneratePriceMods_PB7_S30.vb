' Sets a unit base price for each window that passes any of ten rule chains, each requiring a
' curtain-wall transom unit of series 37 with a visible performance question answered either
' "Impact Missile D - Zone 4" or "High Velocity Hurricane Zone", plus a set of custom conditions.
' The chains are joined by OR and tried in order: a chain runs only while bReturn is still False,
' and inside a chain each step runs only while the previous step held. Custom conditions are
' computed at most once per window through CFNotSet_/CF_ flag pairs on the window info, so later
' chains that repeat a test reuse the first result. When a chain matches, the price comes from a
' width-based dimensional lookup and is written both to the unit's price-mod container and to the
' pricing history.
Option Strict Off
Option Explicit On

Imports WeltaRia.Data
Imports System.Math
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks windows by index from 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and
    ''' lGaInfos must each hold at least iWindowCount entries in the same window order, and lWsInfos
    ''' at least iWindowsetCount entries; with an iWindowCount of zero the loop body never runs. A
    ''' window that matches no chain gets no price change and no history entry.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S30(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Set to Nothing once, before the loop, not per window: when no window set contains the
        ' current window, the search below leaves the value from an earlier window in place, or
        ' Nothing for the first window.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
		' Holds the current window's unit-level price mods; it is passed to every CustomCondition
		' call and is also the target of the final SetPriceModValue call.
		Dim unitPmc As NonCS_Pricing.PriceModContainer
        Dim winInfo As WindowInfo_PB7
        Dim winCount As Integer
        Dim wsCount As Integer
        Dim bReturn As Boolean
        Dim buUnitItemStringValue As String
        ' Filled from dValue just before the history entry is written, so previous and new values
        ' in that entry are always equal.
        Dim dPrevValue As Single
        Dim dValue As Single
        Dim gaInfo As GrilleAppInfo_PB7

        ' One full pass per window; bReturn is reassigned by the first chain on every iteration,
        ' so no match result carries over from the previous window.
        For winCount = 0 To iWindowCount - 1
            ' Index winCount must refer to the same window in m_lUnitPriceMods as in lWinInfos,
            ' because the price is written to this container while the rule tests read winInfo.
            unitPmc = m_lUnitPriceMods.Item(winCount)
            winInfo = lWinInfos(winCount)
            ' Read for each window but not consulted by any of the chains below.
            gaInfo = lGaInfos(winCount)
            ' Linear search for the first window set whose Windows collection contains this
            ' window; Exit For stops at the first match, so a window listed in two sets takes the
            ' earlier one.
            For wsCount = 0 To iWindowsetCount - 1
                If lWsInfos(wsCount).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(wsCount)
                    Exit For
                End If
            Next

            ' Chain 1 base test. AndAlso short-circuits left to right, so IsVisible is called only
            ' after shape, series 37 and the exact answer text all match; any difference in the
            ' answer string makes the whole chain False.
            bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
            If bReturn Then
                ' Cache pattern used for every custom condition: while the NotSet flag is True the
                ' condition is computed and stored in the matching CF_ field, then the flag is
                ' cleared so every later chain for this window reads the stored value.
                If winInfo.CFNotSet_IsCasementAwningTransom Then
                    ' CustomCondition is selected by the name string and receives the unit's price
                    ' mods together with m_iPriceBookID; its Boolean result is kept on winInfo.
                    winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                    ' Without clearing this flag every chain would call CustomCondition again for
                    ' the same test on the same window.
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Chain 1 needs a casement/awning transom; if this is False the loose-frame,
                ' loose-glass and round-top tests are not evaluated by this chain.
                bReturn = winInfo.CF_IsCasementAwningTransom
            End If
            If bReturn Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frame works as an exclusion: the chain continues only when IsLooseFrame is
                ' False.
                bReturn = Not winInfo.CF_IsLooseFrame
            End If
            If bReturn Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass is also an exclusion and needs a False result to continue.
                bReturn = Not winInfo.CF_IsLooseGlass
            End If
            If bReturn Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Last step of chain 1; a False here leaves bReturn False and lets chain 2 start.
                bReturn = winInfo.CF_IsStandardRoundTop
            End If
            ' Chain 2 repeats the Zone 4 base test, then needs no loose frame, no loose glass, a
            ' standard round top and a swinging-door transom; the three shared tests are already
            ' cached if chain 1 got past its casement test.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
                ' Swinging door is tested last in this chain, so it is computed only for windows
                ' that already passed the shared tests.
                If bReturn Then
                    If winInfo.CFNotSet_IsSwingingDoorTransom Then
                        winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bReturn = winInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Chain 3: Zone 4 base test, no loose frame or glass, a sliding-door transom, then a
            ' standard round top.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                ' Unlike chain 2, the transom test here precedes the round-top test; the order
                ' changes only which conditions get computed, not the chain's result.
                If bReturn Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bReturn = winInfo.CF_IsSlidingDoorTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chain 4: Zone 4 base test, no loose frame or glass, a single-hung transom, then a
            ' standard round top.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bReturn = winInfo.CF_IsSingleHungTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chain 5: Zone 4 base test, a double-hung transom, no loose frame or glass, then a
            ' standard round top.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    ' Here the transom test comes before the loose-frame test, unlike chains 2 to
                    ' 4, so a window that is not a double-hung transom skips the remaining steps
                    ' of this chain.
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bReturn = winInfo.CF_IsDoubleHungTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chains 6 to 10 repeat chains 1 to 5 with the answer "High Velocity Hurricane Zone".
            ' Example: a series-37 curtain-wall window with that answer, a double-hung transom
            ' with no loose frame or glass and a standard round top fails chains 1 to 5 at the
            ' answer text without any CustomCondition call; chain 6 computes casement (False),
            ' chain 7 computes loose frame, loose glass, round top and swinging door (False),
            ' chains 8 and 9 compute sliding and single hung (False), and chain 10 computes double
            ' hung (True) and reuses the three cached results, so bReturn ends True.
            If Not (bReturn) Then
                ' A window answering Zone 4 fails this base test at the string comparison, so
                ' chains 6 to 10 add no CustomCondition calls for it.
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsCasementAwningTransom Then
                        winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bReturn = winInfo.CF_IsCasementAwningTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chain 7: hurricane base test, no loose frame or glass, a standard round top, then a
            ' swinging-door transom.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsSwingingDoorTransom Then
                        winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bReturn = winInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Chain 8: hurricane base test, no loose frame or glass, a sliding-door transom, then
            ' a standard round top.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bReturn = winInfo.CF_IsSlidingDoorTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chain 9: hurricane base test, no loose frame or glass, a single-hung transom, then a
            ' standard round top.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bReturn = winInfo.CF_IsSingleHungTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chain 10, the last chance for this window: hurricane base test, a double-hung
            ' transom, no loose frame or glass, then a standard round top; if it fails, the window
            ' is left unpriced by this method.
            If Not (bReturn) Then
                bReturn = (winInfo.iShape = WindowTypes.CurtainWallTU) AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bReturn Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bReturn = winInfo.CF_IsDoubleHungTransom
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseFrame
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bReturn = Not winInfo.CF_IsLooseGlass
                End If
                If bReturn Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(unitPmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bReturn = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Reached only when some chain matched; the value set does not depend on which chain
            ' it was. DimensionalLookup is called on the containing unit with the RoundFirst.Width
            ' option against the named price table, its result is stored as this unit's "Base
            ' Price" item, and one history row is added for window index winCount with operator
            ' "=", the numeric id 85752, and previous and new values that match because dPrevValue
            ' is copied from dValue instead of being read from the container.
            If bReturn Then
                'Windquest Transom Segmented Head
                buUnitItemStringValue = "Base Price"
                'Get Unit Level Item's Current Value
                dValue = DimensionalLookup(unitPmc.ContainingUnit, Nothing, 1, False, WeltaRia.Data.RoundFirst.Width, "WindquestTransomSegHeadBasePrices IPD", 0)
                'Assign current value to previous value.
                dPrevValue = dValue
                'Set Unit Price Mod Value
                unitPmc.SetPriceModValue(buUnitItemStringValue, dValue)
                'PricingHistory
                AddPricingHistory(buUnitItemStringValue, dValue, winCount, -1, , -1, "=", 85752, dPrevValue, False)
            End If
        Next

    End Sub

End Class
