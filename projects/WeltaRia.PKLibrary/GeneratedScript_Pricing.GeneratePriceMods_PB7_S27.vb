' Decides, window by window, whether a unit gets a width-based base price from a dimensional price
' table, and if so stores that price and logs it in the pricing history. For each window index the
' price-mod container, window info and grille info are read from parallel arrays at the same
' index, and the window set that holds the window is looked up. The decision is an OR of ten rule
' groups. Each group is an AND of fixed window fields and named custom conditions, and each custom
' condition's answer is cached on the window, so evaluating it again in a later group costs
' nothing.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports VB = Microsoft.VisualBasic
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

    ''' <summary>
    ''' Expects m_lUnitPriceMods, lWinInfos and lGaInfos to hold at least iWindowCount entries each,
    ''' matched by index, and lWsInfos to hold at least iWindowsetCount entries. A count of zero or
    ''' less skips the loop, so nothing is priced. Only windows that pass one rule group are
    ''' touched. Every other window keeps whatever Base Price it already had.
    ''' </summary>
    <JITInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S27(ByVal iWindowCount As Integer, _
                                          ByVal iMullCount As Integer, _
                                          ByVal iWindowsetCount As Integer, _
                                          ByVal oWrap As AVSAWrapping, _
                                          ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, _
                                          ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, _
                                          ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, _
                                          ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, _
                                          ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, _
                                          ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, _
                                          ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, _
                                          ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        ' Holds the price returned by the dimensional lookup. It is Single, so the table value is
        ' carried at single precision into the price mod and the history.
        Dim g_dMath As Single
        Dim origPrice As Single
        Dim ga As GrilleAppInfo_PB7
        Dim bCondition As Boolean
        Dim unitPriceMod As NonCS_Pricing.PriceModContainer
        Dim win As WindowInfo_PB7
        ' Set to Nothing once, before the loop rather than inside it. If no set contains the
        ' current window, winSet keeps the set found for an earlier window, or stays Nothing if
        ' none was found yet.
        Dim winSet As WindowSetInfo_PB7 = Nothing
        For idxA As Integer = 0 To iWindowCount - 1
            ' The price-mod container for the unit at this index. It is both the target of the
            ' Base Price and the context passed to every custom condition below.
            unitPriceMod = m_lUnitPriceMods(idxA)
            win = lWinInfos(idxA)
            ga = lGaInfos(idxA)
            ' Linear search over the window sets. Exit For keeps the first set whose Windows
            ' collection contains this window, so a window listed in two sets resolves to the
            ' lower index.
            For idxA_3925 As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(idxA_3925).windowSet.Windows.Contains(win.oWindow) Then
                    winSet = lWsInfos(idxA_3925)
                    Exit For
                End If
            Next

            ' Base test shared by every rule group. By De Morgan it is True only when the shape is
            ' 18, the series is 37, the performance answer equals the given text and the
            ' performance question is visible. Because of OrElse, IsVisible is called only when
            ' the first three checks already match.
            bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                              win.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" OrElse _
                              Not IsVisible(win.Q26_Performance_Performance))
            ' From here each step runs only while bCondition is still True, which makes the group
            ' an AND chain that stops at the first failure. Conditions after a failure are never
            ' evaluated for this group.
            If bCondition Then
                ' Lazy cache: the CFNotSet flag is True until CustomCondition has run once for
                ' this window. Clearing it keeps the stored CF value, so later groups in this
                ' window's evaluation reuse the answer instead of calling CustomCondition again.
                If win.CFNotSet_IsCasementAwningTransom Then
                    win.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                    win.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = win.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If win.CFNotSet_IsLooseFrame Then
                    win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrame = False
                End If
                ' The loose-frame and loose-glass conditions are negated. A window that reports
                ' either one fails this group.
                bCondition = Not win.CF_IsLooseFrame
            End If
            If bCondition Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not win.CF_IsLooseGlass
            End If
            If bCondition Then
                If win.CFNotSet_IsStandardRoundTop Then
                    win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                    win.CFNotSet_IsStandardRoundTop = False
                End If
                ' Group one: the first performance answer, a casement/awning transom, neither
                ' loose frame nor loose glass, and a standard round top.
                bCondition = win.CF_IsStandardRoundTop
            End If

            ' Each later group runs only if every earlier group left bCondition False, so the ten
            ' groups act as an OR. The first group that succeeds ends the search, and no further
            ' custom conditions are called.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
                ' Group two asks for the same answer, no loose frame or glass, a standard round
                ' top, and a swinging-door transom. Here the transom test comes last, after the
                ' round-top check.
                If bCondition Then
                    If win.CFNotSet_IsSwingingDoorTransom Then
                        win.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = win.CF_IsSwingingDoorTransom
                End If
            End If

            ' Group three matches group two except that it requires a sliding-door transom, which
            ' is tested before the round top.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsSlidingDoorTransom Then
                        win.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = win.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Group four has the same shape and requires a single-hung transom.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsSingleHungTransom Then
                        win.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = win.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Group five tests the double-hung transom first, so for a window that is not
            ' double-hung the loose-frame, loose-glass and round-top conditions are skipped here.
            ' Order affects only which conditions get evaluated and cached, not the AND result.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsDoubleHungTransom Then
                        win.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = win.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Groups six to ten repeat the five transom variants of groups one to five for the
            ' second performance answer. Together the ten groups accept either answer with one of
            ' five transom kinds, no loose frame, no loose glass and a standard round top.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsCasementAwningTransom Then
                        win.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = win.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Variant with the swinging-door transom for the second answer, mirroring the second
            ' group.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
                If bCondition Then
                    If win.CFNotSet_IsSwingingDoorTransom Then
                        win.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = win.CF_IsSwingingDoorTransom
                End If
            End If

            ' Variant with the sliding-door transom for the second answer, mirroring the third
            ' group.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsSlidingDoorTransom Then
                        win.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = win.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Variant with the single-hung transom for the second answer, mirroring the fourth
            ' group.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsSingleHungTransom Then
                        win.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = win.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Variant with the double-hung transom for the second answer, mirroring the fifth
            ' group. It is the last chance for this window.
            If Not bCondition Then
                bCondition = Not (win.iShape <> 18 OrElse win.iSeriesID <> 37 OrElse _
                                  win.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" OrElse _
                                  Not IsVisible(win.Q26_Performance_Performance))
                If bCondition Then
                    If win.CFNotSet_IsDoubleHungTransom Then
                        win.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = win.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not win.CF_IsLooseFrame
                End If
                If bCondition Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not win.CF_IsLooseGlass
                End If
                If bCondition Then
                    If win.CFNotSet_IsStandardRoundTop Then
                        win.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(unitPriceMod, m_iPriceBookID))
                        win.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = win.CF_IsStandardRoundTop
                End If
            End If

            ' Example: shape 18, series 37, the second answer, question visible, only single-hung
            ' and round-top true. Groups one to five fail on the answer text without calling
            ' CustomCondition. Group six computes casement as False. Group seven computes loose
            ' frame and loose glass, both False, then round top True and swinging False. Group
            ' eight reuses the cached values and computes sliding as False. Group nine finds
            ' single-hung True and the cached round top True, so bCondition is True and group ten
            ' is skipped.
            If bCondition Then
                ' Looks the price up by the unit's width in the named base-price table, using the
                ' wd dimension set and rounding the width first. The unit comes from the price-mod
                ' container, not from the window info.
                g_dMath = DimensionalLookup(unitPriceMod.ContainingUnit, Nothing, DimensionSets.wdDimensionSet, False, WeltaRia.Data.RoundFirst.Width, "WindquestTransomHalfCircleBasePrices IPD", 0)
                ' Taken from the value just looked up, so the history entry records the same
                ' figure as both the new and the original price.
                origPrice = g_dMath
                ' Stores the looked-up figure under "Base Price" in this unit's price-mod
                ' container. The key text must match the one given to AddPricingHistory on the
                ' next line.
                unitPriceMod.SetPriceModValue("Base Price", g_dMath)
                ' Logs the assignment with the "=" operator against window index idxA, followed by
                ' the fixed arguments shown, so the history shows Base Price being set to this
                ' value.
                Call AddPricingHistory("Base Price", g_dMath, idxA, -1, -1, -1, "=", 85749, origPrice, False)
            End If
        Next
    End Sub

End Class
