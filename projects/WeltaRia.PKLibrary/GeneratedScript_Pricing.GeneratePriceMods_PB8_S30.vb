' Sets a "Base Price" modifier on each window's price-mod container when the window passes a fixed
' set of rules, and records each price it sets in the pricing history. The single method walks the
' windows by index, pairing the j-th window info with the j-th entry of the inherited
' m_lUnitPriceMods list. For each window it tries ten alternative rule blocks in order until one
' holds. Each block combines plain property tests with custom conditions whose answers are cached
' on the window info object, so a condition computed in one block is reused by every later block
' instead of being asked again. When a block holds, the price comes from a dimensional lookup on
' the window's containing unit.
Imports WeltaRia.Data.PricingStoredProcHelper
Imports WeltaRia.Data.RoundFirst
Imports WeltaRia


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Handles windows 0 to iWindowCount - 1 and writes a price only for windows that match; a
    ''' window that matches no block keeps whatever its container already held. Callers must keep
    ''' lWinInfos, lGaInfos and m_lUnitPriceMods aligned by index, each with at least iWindowCount
    ''' entries, and lWsInfos with at least iWindowsetCount entries, or the indexing throws. A
    ''' window count of zero runs no iterations and changes nothing.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S30( _
                      ByVal iWindowCount As Integer, _
                      ByVal iMullCount As Integer, _
                      ByVal iWindowsetCount As Integer, _
                      ByVal oWrap As WeltaRia.AVSAWrapping, _
                      ByVal wrapProps As WrapInfo_PB8, _
                      ByVal lWsInfos() As WindowSetInfo_PB8, _
                      ByVal lMullInfos() As MullInfo_PB8, _
                      ByVal lWinInfos() As WindowInfo_PB8, _
                      ByVal lGaInfos() As GrilleAppInfo_PB8, _
                      ByVal lGlassInfos()() As GlassInfo_PB8, _
                      ByVal lSlabInfos()() As SlabInfo_PB8, _
                      ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8 _
                      )

        ' base receives the looked-up price for the current window; baseX is a copy of it, and
        ' both are handed to the history entry.
        Dim base As Single
        Dim baseX As Single
        Dim iPB1 As WindquestTransomSegHeadBasePrices_PB1
        Dim lPB1 As Generic.List(Of WindquestTransomSegHeadBasePrices_PB1)
        Dim lGroupPB1 As Generic.List(Of WindquestTransomSegHeadBasePrices_PB1)
        Dim iPB2 As TransomSegHeadCoverPricing_PB2
        Dim lPB2 As Generic.List(Of TransomSegHeadCoverPricing_PB2)
        Dim lGroupPB2 As Generic.List(Of TransomSegHeadCoverPricing_PB2)
        Dim iPB3 As TransomSegHeadJambCoverPricing_PB3
        Dim lPB3 As Generic.List(Of TransomSegHeadJambCoverPricing_PB3)
        Dim lGroupPB3 As Generic.List(Of TransomSegHeadJambCoverPricing_PB3)
        Dim iPB4 As CLTAccessoryPricing_PB4
        Dim lPB4 As Generic.List(Of CLTAccessoryPricing_PB4)
        Dim lGroupPB4 As Generic.List(Of CLTAccessoryPricing_PB4)
        Dim iPB5 As TransomSegRectPricing_PB5
        Dim lPB5 As Generic.List(Of TransomSegRectPricing_PB5)
        Dim lGroupPB5 As Generic.List(Of TransomSegRectPricing_PB5)
        Dim iPB6 As Model135SegHeadJambBasePrices_PB6
        Dim lPB6 As Generic.List(Of Model135SegHeadJambBasePrices_PB6)
        Dim lGroupPB6 As Generic.List(Of Model135SegHeadJambBasePrices_PB6)
        Dim iPB7 As TransomCornerBraceBasePrices_PB7
        Dim lPB7 As Generic.List(Of TransomCornerBraceBasePrices_PB7)
        Dim lGroupPB7 As Generic.List(Of TransomCornerBraceBasePrices_PB7)
        ' Starts as Nothing and is not reset for each window, so if no window set contains the
        ' current window, it keeps the set found for an earlier window, or Nothing for the first
        ' one.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim mullInfo As MullInfo_PB8
        Dim winInfo As WindowInfo_PB8
        Dim slabListInfo() As SlabInfo_PB8
        Dim slabInfo As SlabInfo_PB8
        Dim oGlassInfo As GlassInfo_PB8
        Dim gaInfo As GrilleAppInfo_PB8
        Dim pm As NonCS_Pricing.PriceModContainer
        ' Carries the outcome of the rule blocks. Each block first recomputes it from the shape,
        ' series, answer and visibility tests, then narrows it through custom conditions; the last
        ' block that runs decides whether the price is written.
        Dim bUseWindowRules As Boolean

        'Base Price on Transom Seg Head
        For j As Integer = 0 To iWindowCount - 1
            ' The CType needs m_lUnitPriceMods to really be a List(Of PriceModContainer) at run
            ' time, or it throws InvalidCastException. Index j ties the container to the j-th
            ' window, so the two collections must share the same order.
            pm = CType(m_lUnitPriceMods, Generic.List(Of NonCS_Pricing.PriceModContainer))(j)
            winInfo = lWinInfos(j)
            gaInfo = lGaInfos(j)
            ' Linear search over the window sets. The first set whose Windows list holds this
            ' window wins, and Exit For stops the search there, so a window that belongs to two
            ' sets takes the one with the lower index.
            For k As Integer = 0 To iWindowsetCount - 1
                ' ArrayList.Contains compares with Equals, which is reference identity unless the
                ' window type overrides it, so winInfo.oWindow must be the same object that sits
                ' in the set's list. The cast throws if Windows is not an ArrayList.
                If CType(lWsInfos(k).windowSet.Windows, System.Collections.ArrayList).Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(k)
                    Exit For
                End If
            Next

            ' Block 1 of 10. Every block begins with the same four tests joined by AndAlso:
            ' casement/awning single shape, series 37, a performance answer, and visibility of the
            ' performance question. AndAlso stops at the first false test, so IsVisible runs only
            ' when the first three pass. Blocks 1 to 5 require the "Impact Missile D - Zone 4"
            ' answer and blocks 6 to 10 require "High Velocity Hurricane Zone". Both use VB's =
            ' operator, so the match follows the project's Option Compare setting.
            bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
            If bUseWindowRules Then
                ' Lazy cache: the CFNotSet flag stays True until the condition has been asked
                ' once, and afterwards the CF value is read directly. The flags live on the window
                ' info object, so any other code holding the same object also sees the cached
                ' answer.
                If winInfo.CFNotSet_IsCasementAwningTransom Then
                    ' CustomCondition receives the window's price-mod container and the price book
                    ' id. Its answer is stored, so no later block calls it again for this window.
                    winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Each later step runs only while the flag is still True, so once one condition
                ' fails, the remaining conditions of this block are neither asked nor cached by
                ' this block.
                bUseWindowRules = winInfo.CF_IsCasementAwningTransom
            End If
            If bUseWindowRules Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frame and loose glass must be false in every block. Only the transom and
                ' round-top conditions must be true.
                bUseWindowRules = Not winInfo.CF_IsLooseFrame
            End If
            If bUseWindowRules Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bUseWindowRules = Not winInfo.CF_IsLooseGlass
            End If
            If bUseWindowRules Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Across all ten blocks the shared requirements are not loose frame, not loose
                ' glass and standard round top, plus one of five transom conditions:
                ' casement/awning, swinging door, sliding door, single hung or double hung. Blocks
                ' 1 to 5 pair these with the first performance answer, and blocks 6 to 10 repeat
                ' them with the second.
                bUseWindowRules = winInfo.CF_IsStandardRoundTop
            End If

            ' Block 2 is entered only when block 1 left the flag False. The base tests are
            ' recomputed from scratch, so a block can succeed even though the one before it failed
            ' on a custom condition.
            If Not bUseWindowRules Then
                ' Example: a window with the Impact D answer that is not loose frame, not loose
                ' glass and standard round top, with casement/awning false, swinging false and
                ' sliding true. Block 1 asks CasementAwningTransom, gets false and stops. Block 2
                ' asks LooseFrame, LooseGlass, StandardRoundTop, then SwingingDoorTransom, which
                ' is false. Block 3 reuses the cached answers, asks SlidingDoorTransom, gets true,
                ' and the price is set. Six distinct conditions are asked, each only once.
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
                If bUseWindowRules Then
                    ' Blocks 2 and 7 ask their transom condition last, after StandardRoundTop.
                    ' Blocks 3, 4, 8 and 9 ask it just before StandardRoundTop, and blocks 1, 5, 6
                    ' and 10 ask it first. The order decides which conditions get asked and cached
                    ' before a block fails.
                    If winInfo.CFNotSet_IsSwingingDoorTransom Then
                        winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsSwingingDoorTransom
                End If
            End If

            ' Block 3 is the sliding-door transom variant under the Impact D answer. Any loose
            ' frame and loose glass answers cached by block 2 are reused here without a new call.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsSlidingDoorTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Block 4 is the single-hung transom variant under the Impact D answer.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsSingleHungTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Block 5 is the last Impact D block. The double-hung transom condition is asked
            ' before loose frame, so a window that fails it leaves this block without any further
            ' condition calls.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsDoubleHungTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Block 6 repeats block 1 with the "High Velocity Hurricane Zone" answer. For a window
            ' whose answer is Impact D, this block and the four after it fail at the answer test
            ' before any custom condition is asked.
            If Not bUseWindowRules Then
                ' Example: for a window with this answer that passes the shape, series and
                ' visibility tests, blocks 1 to 5 fail at the answer test and ask nothing. Its
                ' first CustomCondition call happens here, starting with IsCasementAwningTransom.
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsCasementAwningTransom Then
                        winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsCasementAwningTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Block 7 is the swinging-door variant for the hurricane-zone answer. As in block 2,
            ' its transom condition comes after StandardRoundTop.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsSwingingDoorTransom Then
                        winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsSwingingDoorTransom
                End If
            End If

            ' Block 8 is the sliding-door variant for the hurricane-zone answer.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsSlidingDoorTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Block 9 is the single-hung variant for the hurricane-zone answer.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsSingleHungTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Block 10 is the double-hung variant and the final fallback. If it fails too, no base
            ' price is written for this window.
            If Not bUseWindowRules Then
                bUseWindowRules = winInfo.iShape = WeltaRia.WindowTypes.CasementAwningSingle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bUseWindowRules = winInfo.CF_IsDoubleHungTransom
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseFrame
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bUseWindowRules = Not winInfo.CF_IsLooseGlass
                End If
                If bUseWindowRules Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bUseWindowRules = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' A block that succeeds skips all later blocks, because each later block is guarded by
            ' Not bUseWindowRules. So the flag here is True exactly when some block held.
            If bUseWindowRules Then
                ' The lookup takes the window's containing unit, the width/height dimension set
                ' and the named price table, with FirstWidth passed as the RoundFirst argument.
                ' The result is held as a Single.
                base = DimensionalLookup(pm.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, WeltaRia.Data.RoundFirst.FirstWidth, "WindquestTransomSegHeadBasePrices IPD", 0)
                baseX = base
                ' The same "Base Price" name is passed to AddPricingHistory on the next line, so
                ' the modifier and its history entry carry one label.
                pm.SetPriceModValue("Base Price", base)
                ' Records the price against window index j; the remaining arguments are the same
                ' fixed values for every window, and base and baseX hold the same value here.
                Me.AddPricingHistory("Base Price", base, j, -1, WeltaRia.SubUnitTypes.Undefined, -1, "=", 87968, baseX, False)
            End If

        Next
    End Sub

End Class
