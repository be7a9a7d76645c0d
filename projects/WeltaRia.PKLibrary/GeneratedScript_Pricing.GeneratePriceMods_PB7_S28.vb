' Sets a "Base Price" price-mod value for each window unit that fits one narrow category. For each
' window index, it tries ten alternative modifiers in order and stops at the first one whose
' conditions all hold. Every modifier needs shape PentagonIPDTop, series 37, a visible performance
' question, and one of two performance answers, plus a fixed set of named custom conditions.
' Custom conditions are computed on demand through CustomCondition and stored on the window's info
' object behind a CFNotSet_ flag, so all modifiers share those results. A match looks up a
' dimensional base price, writes it into that window's price-mod container from m_lUnitPriceMods,
' and adds a pricing-history entry; windows with no match get no price from this method.
Option Strict Off
Option Explicit On
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1 and reads m_lUnitPriceMods, lWinInfos and lGaInfos at
    ''' the same index i, so each must hold at least iWindowCount entries in the same window order.
    ''' lWsInfos must hold iWindowsetCount entries. When iWindowCount is zero or less, the loop body
    ''' never runs and nothing is priced.
    ''' </summary>
    <Global.WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S28( _
   ByVal iWindowCount As Integer, _
   ByVal iMullCount As Integer, _
   ByVal iWindowsetCount As Integer, _
   ByVal oWrap As WeltaRia.AVSAWrapping, _
   ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, _
   ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, _
   ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, _
   ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, _
   ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, _
   ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, _
   ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, _
   ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7 _
   )

        'Local handling of modules
        Dim pmcParent As PriceModContainer
        ' Carries the running result through the modifier chain. Each modifier block runs only
        ' while it is False, and after the last block its value alone decides whether a base price
        ' is written.
        Dim bConditionMet As Boolean
        ' Single-precision price returned by DimensionalLookup, passed both to the price mod and
        ' to the history entry.
        Dim dBase As Single
        ' Copy of dBase taken straight after the lookup; nothing changes dBase in between, so both
        ' history values are equal here.
        Dim dOriginalBase As Single
        Dim winInfo As WindowInfo_PB7

        ' Starts as Nothing and is assigned only by the windowset search inside the loop.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing

        Dim gaInfo As GrilleAppInfo_PB7 'Set when the window is retrieved
        Dim i As Integer = 0 ' window level counter

        Dim iWs As Integer

        ' One pass per window. The index i selects the price-mod container, the window info and
        ' the grille info together, and it is also the window index written to the pricing
        ' history.
        For i = 0 To iWindowCount - 1
            ' Container for window i. Its ContainingUnit feeds the price lookup, it receives the
            ' Base Price value, and it is handed to every CustomCondition call for this window.
            pmcParent = m_lUnitPriceMods.Item(i)
            winInfo = lWinInfos(i)
            gaInfo = lGaInfos(i)


            '*** Access the windowset info as itw's pulled back int he linking info
            For iWs = 0 To iWindowsetCount - 1
                ' Takes the first windowset whose Windows collection holds this window's oWindow;
                ' Exit For stops at that match, so a window found in several sets resolves to the
                ' lowest index.
                If lWsInfos(iWs).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(iWs)
                    Exit For
                End If

            Next iWs


            '******************************************List starts here*************************************************
			''MODIFICATION SET 1
			'Modifier 1


			bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
			' AndAlso short-circuits left to right, so when the shape, series or answer test
			' fails, IsVisible is not called and none of the custom conditions below are computed
			' for this modifier.
			If bConditionMet Then
				' Lazy cache: CustomCondition runs only while the CFNotSet_ flag is True, then the
				' flag is cleared so every later modifier for this window reads the stored CF_
				' value. Modifier 1 needs IsCasementAwningTransom True, IsLooseFrame and
				' IsLooseGlass False, and IsStandardRoundTop True.
				If winInfo.CFNotSet_IsCasementAwningTransom Then
					winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
					winInfo.CFNotSet_IsCasementAwningTransom = False
				End If
				bConditionMet = winInfo.CF_IsCasementAwningTransom
			End If
			If bConditionMet Then
				If winInfo.CFNotSet_IsLooseFrame Then
					winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseFrame = False
				End If
				' Negated result: a loose frame rules this modifier out, and loose glass does the
				' same in the next step.
				bConditionMet = Not (winInfo.CF_IsLooseFrame)
			End If
			If bConditionMet Then
				If winInfo.CFNotSet_IsLooseGlass Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				bConditionMet = Not (winInfo.CF_IsLooseGlass)
			End If
			If bConditionMet Then
				If winInfo.CFNotSet_IsStandardRoundTop Then
					winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
					winInfo.CFNotSet_IsStandardRoundTop = False
				End If
				bConditionMet = winInfo.CF_IsStandardRoundTop
			End If
			' Each later modifier runs only when every earlier one failed, so the first match ends
			' the search and the remaining blocks are skipped.
			If Not bConditionMet Then
				'Modifier 2


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
				' Modifier 2 checks loose frame, loose glass and standard round top first and the
				' transom type last. If modifier 1 already cached any of these, they are reused
				' here without another CustomCondition call.
				If bConditionMet Then
					If winInfo.CFNotSet_IsSwingingDoorTransom Then
						winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bConditionMet = winInfo.CF_IsSwingingDoorTransom
				End If
			End If
			' Modifier 3 tests IsSlidingDoorTransom before IsStandardRoundTop, the reverse of
			' modifier 2's order. The outcome does not depend on the order; it only changes which
			' conditions get computed before a failure stops the chain.
			If Not bConditionMet Then
				'Modifier 3


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsSlidingDoorTransom Then
						winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bConditionMet = winInfo.CF_IsSlidingDoorTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Modifier 4 is the single-hung transom case, otherwise matching modifier 3's checks.
			If Not bConditionMet Then
				'Modifier 4


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsSingleHungTransom Then
						winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsSingleHungTransom = False
					End If
					bConditionMet = winInfo.CF_IsSingleHungTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Modifier 5 evaluates IsDoubleHungTransom first, so that condition is computed even
			' when the cached loose-frame or loose-glass result would reject the window.
			If Not bConditionMet Then
				'Modifier 5


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsDoubleHungTransom Then
						winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHungTransom = False
					End If
					bConditionMet = winInfo.CF_IsDoubleHungTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Modifiers 6 to 10 repeat the custom conditions of modifiers 1 to 5 in the same
			' order; only the required answer text changes. An answer matching neither string
			' fails all ten modifiers at that comparison.
			If Not bConditionMet Then
				'Modifier 6


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsCasementAwningTransom Then
						winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementAwningTransom = False
					End If
					bConditionMet = winInfo.CF_IsCasementAwningTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Swinging-door transom variant for the hurricane-zone answer, mirroring modifier 2.
			If Not bConditionMet Then
				'Modifier 7


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsSwingingDoorTransom Then
						winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bConditionMet = winInfo.CF_IsSwingingDoorTransom
				End If
			End If
			' Sliding-door transom variant for the hurricane-zone answer, mirroring modifier 3.
			If Not bConditionMet Then
				'Modifier 8


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsSlidingDoorTransom Then
						winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bConditionMet = winInfo.CF_IsSlidingDoorTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Single-hung transom variant for the hurricane-zone answer, mirroring modifier 4.
			If Not bConditionMet Then
				'Modifier 9


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsSingleHungTransom Then
						winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsSingleHungTransom = False
					End If
					bConditionMet = winInfo.CF_IsSingleHungTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Double-hung transom variant for the hurricane-zone answer and the last chance to
			' match; if it fails, bConditionMet stays False and this window is skipped.
			If Not bConditionMet Then
				'Modifier 10


				bConditionMet = (winInfo.iShape = WindowTypes.PentagonIPDTop) AndAlso (winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (IsVisible(winInfo.Q26_Performance_Performance))
				If bConditionMet Then
					If winInfo.CFNotSet_IsDoubleHungTransom Then
						winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHungTransom = False
					End If
					bConditionMet = winInfo.CF_IsDoubleHungTransom
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseFrame)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bConditionMet = Not (winInfo.CF_IsLooseGlass)
				End If
				If bConditionMet Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcParent, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bConditionMet = winInfo.CF_IsStandardRoundTop
				End If
			End If

			' Example: a PentagonIPDTop series 37 window with a visible "High Velocity Hurricane
			' Zone - Not Rated" answer, no loose frame or glass, a standard round top, and only
			' IsDoubleHungTransom True. Modifiers 1 to 5 stop at the answer test. Modifier 6
			' computes IsCasementAwningTransom (False). Modifier 7 computes IsLooseFrame,
			' IsLooseGlass, IsStandardRoundTop and IsSwingingDoorTransom (False). Modifiers 8 and
			' 9 add IsSlidingDoorTransom and IsSingleHungTransom (False). Modifier 10 computes
			' IsDoubleHungTransom (True) and reuses the rest, so the price is set.
			If bConditionMet Then
				'*******************************************List ends here**************************************************
				dBase = DimensionalLookup(pmcParent.ContainingUnit, Nothing, DimensionSets.WindquestTransomHalfCircleBasePrices_IPD, False, WeltaRia.Data.RoundFirst.Width, "WindquestTransomHalfCircleBasePrices IPD", 0)
				' Kept separate so the history call receives an original base; both values are
				' identical because no adjustment follows the lookup.
				dOriginalBase = dBase

                ' Stores the looked-up price under the "Base Price" key. The history call that
                ' follows records the same value against window index i, giving dBase both as the
                ' result and as the original base.
                pmcParent.SetPriceModValue("Base Price", dBase)

                'Add to pricing history array
                AddPricingHistory("Base Price", dBase, i, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85750, dOriginalBase, False)

            End If
        Next

    End Sub

End Class
