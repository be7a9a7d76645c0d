' Sets a "Base Price" price modifier for each window to a width-based table lookup when the window
' passes any one of ten ordered rules, and leaves the window alone otherwise. For each window
' index the method pairs the price-mod container from m_lUnitPriceMods with the matching
' WindowInfo_PB7 entry, then tries the rules in turn until one holds. Every rule opens with the
' same property check (shape 12, series 37, one of two performance answers, question visible) and
' then chains named custom conditions. The answers to those conditions are cached on the window
' info through CF_ and CFNotSet_ field pairs, so CustomCondition is asked each named condition at
' most once per window. A matching window gets its looked-up price written to the container and
' logged through AddPricingHistory.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports WeltaRia.PKLibrary.Information
Imports WeltaRia.DataAccessInterface.Information
Imports WeltaRia.Data
Imports WeltaRia.DataStructures
Imports WeltaRia.Interface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Walks window indexes 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must
    ''' each hold at least that many entries, and lWsInfos must hold at least iWindowsetCount; a
    ''' window count of zero or less does nothing. Taken together, the ten rules amount to this: the
    ''' base check passes, IsLooseFrame and IsLooseGlass are both False, IsStandardRoundTop is True,
    ''' and at least one of five transom conditions is True.
    ''' </summary>
    <WeltaRia.JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S24(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        ' Both prices are read only in the final block, right after being assigned for the current
        ' window, so a value left from an earlier window never reaches a price mod.
        Dim fPrice As Single
        Dim fUnitPrice As Single

        Dim g As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' Initialized once, outside the window loop. When no set contains the current window, the
        ' search below leaves wset holding the set found for an earlier window, or Nothing if none
        ' was found yet.
        Dim wset As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing
        Dim bTempValue As Boolean
        Dim j As NonCS_Pricing.PriceModContainer
        Dim w3 As GeneratedScript_Pricing.WindowInfo_PB7
        For k0 As Integer = 0 To iWindowCount - 1
            ' j receives the price and is also passed into every CustomPricingConditionParam, so
            ' each named condition is judged against this window's container and the current
            ' m_iPriceBookID.
            j = m_lUnitPriceMods(k0)
            w3 = lWinInfos(k0)
            g = lGaInfos(k0)

            ' Linear search over the first iWindowsetCount sets. Exit For keeps the first set
            ' whose Windows collection contains w3.oWindow, so if a window appears in two sets,
            ' the lower index wins.
            For k3 As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(k3).windowSet.Windows.Contains(w3.oWindow) Then
                    wset = lWsInfos(k3)
                    Exit For
                End If
            Next
            ' Rule 1 of 10 (Zone 4 answer, casement/awning transom). AndAlso short-circuits, so
            ' IsVisible runs only when shape, series and answer already match. Each later step of
            ' the rule runs only while bTempValue is still True, so one failed step skips the rest
            ' of this rule.
            bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
            If bTempValue Then
                ' Lazy cache used for every named condition. The CFNotSet_ flag starts set; the
                ' first request calls CustomCondition and stores the answer in the CF_ field, and
                ' clearing the flag makes every later rule for this window reuse that answer. A
                ' condition that no rule reaches is never called, so the order of steps decides
                ' which calls happen, though not the outcome.
                If w3.CFNotSet_IsCasementAwningTransom Then
                    w3.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                    w3.CFNotSet_IsCasementAwningTransom = False
                End If
                bTempValue = w3.CF_IsCasementAwningTransom
            End If
            If bTempValue Then
                If w3.CFNotSet_IsLooseFrame Then
                    w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                    w3.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frame, and next loose glass, are negated: a True answer ends the rule.
                bTempValue = Not (w3.CF_IsLooseFrame)
            End If
            If bTempValue Then
                If w3.CFNotSet_IsLooseGlass Then
                    w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                    w3.CFNotSet_IsLooseGlass = False
                End If
                bTempValue = Not (w3.CF_IsLooseGlass)
            End If
            If bTempValue Then
                If w3.CFNotSet_IsStandardRoundTop Then
                    w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                    w3.CFNotSet_IsStandardRoundTop = False
                End If
                bTempValue = w3.CF_IsStandardRoundTop
            End If
            ' Each following block runs only when every earlier rule failed, so the blocks form an
            ' ordered OR. Once a rule succeeds, bTempValue stays True through all the remaining If
            ' Not checks and falls straight through to the pricing step.
            If Not (bTempValue) Then
                ' Rules 2 to 5 repeat the Zone 4 base check and differ only in which transom
                ' condition they need and where it sits in the chain. The base check is recomputed
                ' because rule 1's custom steps overwrote bTempValue.
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
                ' Rule 2 requires IsSwingingDoorTransom. It is asked last, after the loose-frame,
                ' loose-glass and round-top answers are already cached.
                If bTempValue Then
                    If w3.CFNotSet_IsSwingingDoorTransom Then
                        w3.CF_IsSwingingDoorTransom = Me.CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bTempValue = w3.CF_IsSwingingDoorTransom
                End If
            End If
            If Not (bTempValue) Then
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                ' Rule 3 asks IsSlidingDoorTransom before IsStandardRoundTop. Because answers are
                ' cached, this order changes only which CustomCondition calls are made, not the
                ' rule's result.
                If bTempValue Then
                    If w3.CFNotSet_IsSlidingDoorTransom Then
                        w3.CF_IsSlidingDoorTransom = Me.CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bTempValue = w3.CF_IsSlidingDoorTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            If Not (bTempValue) Then
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                ' Rule 4 requires IsSingleHungTransom.
                If bTempValue Then
                    If w3.CFNotSet_IsSingleHungTransom Then
                        w3.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsSingleHungTransom = False
                    End If
                    bTempValue = w3.CF_IsSingleHungTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            If Not (bTempValue) Then
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                ' Rule 5 puts IsDoubleHungTransom first. A Zone 4 window that rules 2 to 4 already
                ' stopped at loose frame or loose glass still triggers this call before failing
                ' again on the cached loose answers.
                If bTempValue Then
                    If w3.CFNotSet_IsDoubleHungTransom Then
                        w3.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bTempValue = w3.CF_IsDoubleHungTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            If Not (bTempValue) Then
                ' Rules 6 to 10 mirror rules 1 to 5 step for step, with "High Velocity Hurricane
                ' Zone" in place of the Zone 4 answer. A window matching neither answer string
                ' fails all ten rules at the base check without a single CustomCondition call.
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsCasementAwningTransom Then
                        w3.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bTempValue = w3.CF_IsCasementAwningTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            If Not (bTempValue) Then
                ' Rule 7 mirrors rule 2, ending on IsSwingingDoorTransom.
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsSwingingDoorTransom Then
                        w3.CF_IsSwingingDoorTransom = Me.CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bTempValue = w3.CF_IsSwingingDoorTransom
                End If
            End If
            If Not (bTempValue) Then
                ' Rule 8 mirrors rule 3, requiring IsSlidingDoorTransom.
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsSlidingDoorTransom Then
                        w3.CF_IsSlidingDoorTransom = Me.CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bTempValue = w3.CF_IsSlidingDoorTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            If Not (bTempValue) Then
                ' Worked example: a visible window with shape 12, series 37 and the hurricane
                ' answer, where loose frame and loose glass are False and round top and single
                ' hung are True. Rules 1 to 5 fail on the answer with no calls. Rule 6 asks
                ' casement (False). Rule 7 asks loose frame, loose glass, round top and swinging
                ' (False). Rule 8 reuses the first three and asks sliding (False). Here the cached
                ' answers are reused, single hung is True, and the window is priced.
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsSingleHungTransom Then
                        w3.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsSingleHungTransom = False
                    End If
                    bTempValue = w3.CF_IsSingleHungTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            If Not (bTempValue) Then
                ' Rule 10 is the last chance. If it fails, bTempValue ends False and this window
                ' gets no price from this method.
                bTempValue = w3.iShape = 12 AndAlso w3.iSeriesID = 37 AndAlso w3.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(w3.Q26_Performance_Performance)
                If bTempValue Then
                    If w3.CFNotSet_IsDoubleHungTransom Then
                        w3.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bTempValue = w3.CF_IsDoubleHungTransom
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseFrame Then
                        w3.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseFrame = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseFrame)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsLooseGlass Then
                        w3.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsLooseGlass = False
                    End If
                    bTempValue = Not (w3.CF_IsLooseGlass)
                End If
                If bTempValue Then
                    If w3.CFNotSet_IsStandardRoundTop Then
                        w3.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(j, m_iPriceBookID))
                        w3.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempValue = w3.CF_IsStandardRoundTop
                End If
            End If
            ' bTempValue is True here exactly when one of the ten rules matched. Otherwise, this
            ' method leaves the window's price mod and pricing history untouched.
            If bTempValue Then
                ' The amount depends only on the width of j.ContainingUnit through the named
                ' table. Which rule matched has no effect on the price.
                fPrice = Me.DimensionalLookup(j.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Yes, "WindquestTransomHalfCircleBasePrices IPD", 0)
                fUnitPrice = fPrice
                ' fUnitPrice equals fPrice here, so the history entry records the same amount as
                ' both the price and the unit price.
                j.SetPriceModValue("Base Price", fPrice)
                ' The history entry is tied to window index k0, with -1 for the three other index
                ' arguments, the "=" operator text, and the fixed number 85746 passed unchanged.
                Me.AddPricingHistory("Base Price", fPrice, k0, -1, -1, -1, "=", 85746, fUnitPrice, False)
            End If
        Next 'window
    End Sub
End Class
