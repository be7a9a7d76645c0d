' Sets the "Base Price" price modifier of each window unit from a dimensional lookup table. It
' does so when the unit's shape, series, sizing mode, visible performance answer and a chain of
' named custom conditions satisfy one of three rule groups. The first two groups cover octagons
' and share one table; the third covers arches and uses another. Each group is an OR of
' alternatives, and each alternative is an AND of checks, all folded through one running flag,
' bCondition. Custom-condition results are cached in winInfo behind CFNotSet flags, so within a
' unit each named condition is computed at most once and later rules reuse it. Every applied price
' is also written to the pricing history under its own rule number.
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports ZALDETIA.ContractInterface
Imports WeltaRia.Data
Imports WeltaRia.DXFLayer
Imports ZALDETIA.ServiceInterface
Imports ZALDETIA.BusinessLayer
Imports ZALDETIA.DataLayer
Imports ZALDETIA.DataServices
Imports WeltaRia
Imports WeltaRia.WinEnsulate

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Void Methods "

    ''' <summary>
    ''' Walks unit indexes 0 to iWindowCount - 1 and pairs each index with the same slot in
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos, so each of those must hold at least iWindowCount
    ''' entries. A count of zero prices nothing. lWsInfos must hold at least iWindowsetCount entries
    ''' for the window-set search. Units that match no rule are left exactly as they were.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S21(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Result of the most recent table lookup. All three rules reuse it, and it is overwritten
        ' only when a rule actually applies.
        Dim d As Single
        ' Holds the value handed to AddPricingHistory as the formula result. Every rule here
        ' assigns it straight from d, so it always equals the price just set.
        Dim dFormula1397 As Single
        Dim ga As GrilleAppInfo_PB7
        Dim bCondition As Boolean
        ' Price-mod container of the current unit. It is the target of SetPriceModValue and also
        ' the context wrapped into every CustomCondition call, so each condition is judged against
        ' the unit being priced together with m_iPriceBookID.
        Dim pm As PriceModContainer
        Dim winInfo As WindowInfo_PB7
        ' Window set that holds the current unit, filled by the search at the top of each
        ' iteration.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        Dim iWin As Int32
        Dim iWs As Int32
        For iWin = 0 To iWindowCount - 1
            ' The index iWin ties together the price container, the window info and the grille
            ' info of one unit. The same index is later passed to AddPricingHistory to identify
            ' the unit.
            pm = m_lUnitPriceMods(iWin)
            winInfo = lWinInfos(iWin)
            ga = lGaInfos(iWin)
            ' find windowset containing this unit
            For iWs = 0 To iWindowsetCount - 1
                ' Sets are scanned in order and the loop stops at the first set whose Windows
                ' collection contains this unit's window object. If a window appeared in two sets,
                ' the earlier one wins.
                If lWsInfos(iWs).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(iWs)
                    Exit For
                End If
            Next iWs
            ' First octagon rule, alternative one of four. AndAlso short-circuits, so IsVisible on
            ' the performance question runs only after shape Octagon, series 37, iCustomSizing 1
            ' and the exact answer text have all matched. The four alternatives of this rule
            ' differ only in the answer text they accept.
            bCondition = ( _
            winInfo.iShape = WindowTypes.Octagon AndAlso _
            winInfo.iSeriesID = 37 AndAlso _
            winInfo.iCustomSizing = 1 AndAlso _
            winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
            IsVisible(winInfo.Q26_Performance_Performance))
            ' The custom-condition checks chain on bCondition. Each one runs only if every earlier
            ' check in this alternative passed, so a unit that fails a plain field comparison
            ' causes no CustomCondition call at all.
            If bCondition Then
                ' Lazy cache. CustomCondition is invoked only while the CFNotSet flag is still
                ' true. The result is stored first and the flag is cleared after, so every later
                ' check of the same name, in this alternative or any following rule, reads the
                ' stored CF value instead of calling again.
                If (winInfo.CFNotSet_IsCasementAwningTransom) Then
                    winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' This condition must be true to continue, whereas the loose-frame and loose-glass
                ' conditions below must be false.
                bCondition = winInfo.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If (winInfo.CFNotSet_IsLooseFrame) Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Negated, so a unit reported as a loose frame is excluded from this alternative.
                bCondition = Not winInfo.CF_IsLooseFrame
            End If
            ' Last check of alternative one. If it passes, bCondition stays True and all three
            ' following alternatives are skipped by their Not bCondition guards.
            If bCondition Then
                If (winInfo.CFNotSet_IsLooseGlass) Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not winInfo.CF_IsLooseGlass
            End If
            ' OR step. The next alternative is tried only when the previous one failed at any
            ' point. It re-tests the same shape, series and sizing, but accepts the Zone 4 answer
            ' that carries the Not Rated suffix.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Octagon AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.iCustomSizing = 1 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                ' Worked case: a unit answering "Impact Missile D - Zone 4 - Not Rated" fails
                ' alternative one at the text comparison, before any custom condition is reached.
                ' IsCasementAwningTransom is therefore first computed here, and its flag is
                ' cleared for the rest of this unit.
                If bCondition Then
                    If (winInfo.CFNotSet_IsCasementAwningTransom) Then
                        winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = winInfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
            End If
            ' Third alternative: the same checks, but for the High Velocity Hurricane Zone answer.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Octagon AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.iCustomSizing = 1 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                ' Any of the three custom conditions already computed by an earlier alternative
                ' comes from the cache here, so repeating the checks costs only flag reads.
                If bCondition Then
                    If (winInfo.CFNotSet_IsCasementAwningTransom) Then
                        winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = winInfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
            End If
            ' Fourth and last alternative, for the High Velocity Hurricane Zone answer with the
            ' Not Rated suffix. If this also fails, bCondition is False and the octagon lookup
            ' below is skipped.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Octagon AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.iCustomSizing = 1 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsCasementAwningTransom) Then
                        winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = winInfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
            End If
            ' bCondition is True here only when one of the four alternatives passed every one of
            ' its checks.
            If bCondition Then
                ' do rounding
                d = Me.DimensionalLookup(pm.ContainingUnit, DirectCast(Nothing, Glass), DimensionSets.LengthWidth, False, RoundFirst.Width, "WindquestTransomOctagonBasePrice IPD", 0)
                ' Assigned straight from the lookup, so the history entry records the looked-up
                ' value unchanged as its formula result.
                dFormula1397 = d
                ' Writes the looked-up value to this unit's Base Price modifier. The second
                ' octagon rule below uses the same table and may call this again for the same
                ' unit.
                pm.SetPriceModValue("Base Price", d)
                ' Logs the assignment against this unit's index with rule number 85741. The other
                ' two rules log 85742 and 85743, so the history shows which rule produced a price.
                Me.AddPricingHistory("Base Price", d, iWin, -1.0F, SubUnitTypes.None, -1.0F, "=", 85741, dFormula1397, False)
            End If
            ' Second octagon rule. It has the same four answer alternatives and the same lookup
            ' table as the first, but it requires IsSingleHungTransom instead of
            ' IsCasementAwningTransom. bCondition is overwritten here, so the first rule's outcome
            ' does not affect this one, apart from custom-condition values it already cached.
            bCondition = ( _
            winInfo.iShape = WindowTypes.Octagon AndAlso _
            winInfo.iSeriesID = 37 AndAlso _
            winInfo.iCustomSizing = 1 AndAlso _
            winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
            IsVisible(winInfo.Q26_Performance_Performance))
            ' Here the exclusions are tested first and the transom condition last, the reverse of
            ' the first rule's order.
            If bCondition Then
                ' Worked case: an octagon that reached the loose-frame step in the first rule
                ' already has IsLooseFrame cached, so this block only reads it and makes no new
                ' call.
                If (winInfo.CFNotSet_IsLooseFrame) Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = Not winInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If (winInfo.CFNotSet_IsLooseGlass) Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not winInfo.CF_IsLooseGlass
            End If
            ' Reached only after both exclusions pass, so in this rule IsSingleHungTransom is
            ' never computed for a loose-frame or loose-glass unit.
            If bCondition Then
                ' This is the only condition this rule may compute that the first octagon rule
                ' never asks for.
                If (winInfo.CFNotSet_IsSingleHungTransom) Then
                    winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bCondition = winInfo.CF_IsSingleHungTransom
            End If
            ' Second alternative of this rule, for the Zone 4 answer with the Not Rated suffix.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Octagon AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.iCustomSizing = 1 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSingleHungTransom) Then
                        winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
            End If
            ' Third alternative, for the High Velocity Hurricane Zone answer.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Octagon AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.iCustomSizing = 1 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSingleHungTransom) Then
                        winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
            End If
            ' Last alternative of the second octagon rule. Failing it leaves bCondition False and
            ' skips the lookup below.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Octagon AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.iCustomSizing = 1 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSingleHungTransom) Then
                        winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
            End If
            ' If both octagon rules match the same unit, this second SetPriceModValue call for
            ' Base Price comes after the first, and both assignments appear in the history.
            If bCondition Then
                ' do rounding
                d = Me.DimensionalLookup(pm.ContainingUnit, DirectCast(Nothing, Glass), DimensionSets.LengthWidth, False, RoundFirst.Width, "WindquestTransomOctagonBasePrice IPD", 0)
                dFormula1397 = d
                pm.SetPriceModValue("Base Price", d)
                ' Same call as the first rule apart from rule number 85742.
                Me.AddPricingHistory("Base Price", d, iWin, -1.0F, SubUnitTypes.None, -1.0F, "=", 85742, dFormula1397, False)
            End If
            ' Third rule, for arches in series 37. Unlike the octagon rules, it does not test
            ' iCustomSizing and accepts only two answers, "Impact Missile D - Zone 4" and "High
            ' Velocity Hurricane Zone", with no Not Rated variants. Each answer is paired with
            ' five transom conditions, giving ten alternatives in all.
            bCondition = ( _
            winInfo.iShape = WindowTypes.Arch AndAlso _
            winInfo.iSeriesID = 37 AndAlso _
            winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
            IsVisible(winInfo.Q26_Performance_Performance))
            ' For an arch, both octagon rules stopped at the shape test, so the first
            ' CustomCondition call for this unit can happen in this block.
            If bCondition Then
                If (winInfo.CFNotSet_IsCasementAwningTransom) Then
                    winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = winInfo.CF_IsCasementAwningTransom
            End If
            ' Check order varies between the arch alternatives. Because every check must pass, the
            ' order changes only which custom conditions get computed before a failing check ends
            ' the chain.
            If bCondition Then
                If (winInfo.CFNotSet_IsLooseFrame) Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = Not winInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If (winInfo.CFNotSet_IsLooseGlass) Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not winInfo.CF_IsLooseGlass
            End If
            ' Every arch alternative requires IsStandardRoundTop, on top of one transom condition
            ' and the two exclusions.
            If bCondition Then
                ' Computed only for units that reached this step. The octagon rules never ask for
                ' it.
                If (winInfo.CFNotSet_IsStandardRoundTop) Then
                    winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = winInfo.CF_IsStandardRoundTop
            End If
            ' Zone 4 alternative for swinging-door transoms. The shape, series, answer and
            ' visibility checks are repeated because each alternative is self-contained.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                ' Here the round-top check runs before the transom check, the opposite of the
                ' sliding-door alternative that follows.
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
                ' IsSwingingDoorTransom is needed only by the arch rule, in this alternative and
                ' its High Velocity counterpart.
                If bCondition Then
                    If (winInfo.CFNotSet_IsSwingingDoorTransom) Then
                        winInfo.CF_IsSwingingDoorTransom = Me.CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Zone 4 alternative for sliding-door transoms.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                ' The transom check comes before the round-top check in this alternative.
                If bCondition Then
                    If (winInfo.CFNotSet_IsSlidingDoorTransom) Then
                        winInfo.CF_IsSlidingDoorTransom = Me.CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Zone 4 alternative for single-hung transoms. For an arch, the octagon rules never
            ' got past the shape test, so IsSingleHungTransom is first computed here or in the
            ' later High Velocity alternative.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSingleHungTransom) Then
                        winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Zone 4 alternative for double-hung transoms, the last one for that answer.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                ' Unlike the swinging-door, sliding-door and single-hung alternatives, this one
                ' tests its transom condition before the exclusions, as the casement alternative
                ' does.
                If bCondition Then
                    If (winInfo.CFNotSet_IsDoubleHungTransom) Then
                        winInfo.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' From here the same five transom alternatives repeat for the High Velocity Hurricane
            ' Zone answer, in the same order as the Zone 4 ones.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                ' Worked case: an arch answering High Velocity Hurricane Zone fails all five Zone
                ' 4 alternatives at the answer comparison. Its first CustomCondition call
                ' therefore happens here, for IsCasementAwningTransom, and every later alternative
                ' reads the cached results.
                If bCondition Then
                    If (winInfo.CFNotSet_IsCasementAwningTransom) Then
                        winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = winInfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' High Velocity alternative for swinging-door transoms.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSwingingDoorTransom) Then
                        winInfo.CF_IsSwingingDoorTransom = Me.CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' High Velocity alternative for sliding-door transoms.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSlidingDoorTransom) Then
                        winInfo.CF_IsSlidingDoorTransom = Me.CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' High Velocity alternative for single-hung transoms.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsSingleHungTransom) Then
                        winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Last arch alternative, for double-hung transoms. If it fails, bCondition is False
            ' and the quarter-circle lookup below is skipped.
            If Not bCondition Then
                bCondition = ( _
                winInfo.iShape = WindowTypes.Arch AndAlso _
                winInfo.iSeriesID = 37 AndAlso _
                winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso _
                IsVisible(winInfo.Q26_Performance_Performance))
                If bCondition Then
                    If (winInfo.CFNotSet_IsDoubleHungTransom) Then
                        winInfo.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsLooseGlass) Then
                        winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If (winInfo.CFNotSet_IsStandardRoundTop) Then
                        winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Arch units that matched are priced from a different table than the octagons, with
            ' the same lookup arguments otherwise.
            If bCondition Then
                ' do rounding
                d = Me.DimensionalLookup(pm.ContainingUnit, DirectCast(Nothing, Glass), DimensionSets.LengthWidth, False, RoundFirst.Width, "WindquestTransomQuarterCircleBasePrices IPD", 0)
                dFormula1397 = d
                ' Writes this unit's Base Price modifier. A unit cannot match both this rule and
                ' an octagon rule, because the shape tests exclude each other.
                pm.SetPriceModValue("Base Price", d)
                ' Rule number 85743 marks an arch price in the history. The loop then continues
                ' with the next unit index.
                Me.AddPricingHistory("Base Price", d, iWin, -1.0F, SubUnitTypes.None, -1.0F, "=", 85743, dFormula1397, False)
            End If
        Next iWin
    End Sub

#End Region ' Void Methods

End Class
