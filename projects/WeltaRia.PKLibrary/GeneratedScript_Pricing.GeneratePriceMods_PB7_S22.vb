' For each window in the quote, decides whether one base-price rule applies and, if it does, looks
' up a base unit price and records it. The decision is an OR of ten alternatives. Each alternative
' is an AND of a shared window test (shape, series, performance answer, question visibility) and
' four or five custom conditions, and each is tried only while no earlier one has passed. Custom
' conditions are evaluated through CustomCondition at most once per WindowInfo_PB7 object and
' cached on it, so later alternatives reuse the results. On a match, the DimensionalLookup result
' becomes the container's "Base Price" and is logged through AddPricingHistory.
Option Strict Off
Option Explicit On


Imports WeltaRia.Data
Partial Public Class GeneratedScript_Pricing
	Inherits WeltaRia.PKLibrary.NonCS_Pricing

#Region "Partial PriceMod Methods"
	''' <summary>
	''' Windows are handled in index order, and the j-th entries of m_lUnitPriceMods, lWinInfos and
	''' lGaInfos are taken to describe the same window, so all three must hold at least iWindowCount
	''' entries or indexing throws. Within this method the only writes are to the unit price
	''' containers, the pricing history, and the CF_ and CFNotSet_ fields of each lWinInfos element.
	''' </summary>
	<JitInPKCachingAttribute()> Private Sub GeneratePriceMods_PB7_S22(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
		ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

		#Region "Price Mods into Unit Price Mods"

		''''''''''''''''''''''''''''''''''
		'''NSRT Line Model ' 
		''''''''''''''''''''''''''''''''''
		'''' For Loop at QUOTE level ''''
		Dim pricemodContainer As NonCS_Pricing.PriceModContainer
		Dim winInfo As WindowInfo_PB7
		' Set to Nothing only once, before the window loop, and not reset per window. If no window
		' set contains the current window, wsInfo keeps the value found for an earlier window, or
		' Nothing for the first window.
		Dim wsInfo As WindowSetInfo_PB7 = Nothing
		Dim gaInfo As GrilleAppInfo_PB7
		Dim condition As Boolean
		Dim i, j As Integer
		' Only ever set equal to unitBasePrice, then handed to AddPricingHistory alongside it.
		Dim fMsrChg As Single
		Dim unitBasePrice As Single
		For j = 0 To iWindowCount - 1
			' CType throws InvalidCastException if m_lUnitPriceMods is not a List(Of
			' PriceModContainer), and the list indexer throws ArgumentOutOfRangeException when j
			' is not below its Count.
			pricemodContainer = CType(m_lUnitPriceMods, List(Of WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer))(j)
			winInfo = lWinInfos(j)
			gaInfo = lGaInfos(j)

			'''' For Loop at WINDOWSETQUOTE level ''''
			For i = 0 To iWindowsetCount - 1
				' ArrayList.Contains compares with Equals, so the first window set whose Windows
				' list holds this window object wins. Exit For stops the search there, and later
				' window sets are not checked.
				If ((CType(lWsInfos(i).windowSet.Windows, ArrayList)).Contains(winInfo.oWindow)) Then
					wsInfo = lWsInfos(i)
					Exit For
				End If
			Next i


			' First alternative, using the "Zone 4" answer. AndAlso short-circuits, so IsVisible
			' is called only when shape, series 37 and the exact answer text all match. When this
			' shared test fails, no custom condition for this alternative is evaluated.
			condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
			If condition Then
				' Lazy cache: the CFNotSet_ flag starts the evaluation, and clearing it afterwards
				' means every later alternative, and any later reader of this same winInfo object,
				' gets the stored CF_ value without calling CustomCondition again.
				If winInfo.CFNotSet_IsCasementAwningTransom Then
					winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
					winInfo.CFNotSet_IsCasementAwningTransom = False
				End If
				' From here, each If runs only while condition is still True, so the chain acts as
				' an AND that stops at the first failing part. For example, if this is False, the
				' loose-frame, loose-glass and round-top checks below are skipped for now.
				condition = winInfo.CF_IsCasementAwningTransom
			End If
			If condition Then
				If winInfo.CFNotSet_IsLooseFrame Then
					winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseFrame = False
				End If
				' Negated check: the alternative needs IsLooseFrame to be False, unlike the
				' transom and round-top checks, which must be True.
				condition = Not winInfo.CF_IsLooseFrame
			End If
			If condition Then
				If winInfo.CFNotSet_IsLooseGlass Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				condition = Not winInfo.CF_IsLooseGlass
			End If
			If condition Then
				If winInfo.CFNotSet_IsStandardRoundTop Then
					winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
					winInfo.CFNotSet_IsStandardRoundTop = False
				End If
				' Round top is the last requirement of this alternative. The first alternative
				' that gets this far evaluates it, and every later one reuses the cached value.
				condition = winInfo.CF_IsStandardRoundTop
			End If
			' Second alternative, tried only when the first failed. Recomputing the shared test
			' overwrites the False left by the previous chain, so each alternative starts fresh.
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
				' Here the swinging-door transom is checked after round top. When
				' IsStandardRoundTop is False, IsSwingingDoorTransom is never evaluated for this
				' alternative.
				If condition Then
					If winInfo.CFNotSet_IsSwingingDoorTransom Then
						winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					condition = winInfo.CF_IsSwingingDoorTransom
				End If
			End If
			' Third alternative: same shared test, no loose frame, no loose glass, a sliding-door
			' transom, and a standard round top.
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					' When the second alternative failed before reaching its round-top check, this
					' may be the first alternative to evaluate IsSlidingDoorTransom. Its result is
					' cached like the others.
					If winInfo.CFNotSet_IsSlidingDoorTransom Then
						winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					condition = winInfo.CF_IsSlidingDoorTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Fourth alternative: the single-hung transom variant of the same requirements.
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsSingleHungTransom Then
						winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsSingleHungTransom = False
					End If
					condition = winInfo.CF_IsSingleHungTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Fifth alternative: the double-hung transom is tested first, before loose frame and
			' loose glass. A window that is not a double-hung transom therefore stops here without
			' reaching the later checks.
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsDoubleHungTransom Then
						winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHungTransom = False
					End If
					condition = winInfo.CF_IsDoubleHungTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Alternatives six to ten repeat one to five with the "High Velocity Hurricane Zone"
			' answer instead. A single answer string cannot equal both texts, so at most one group
			' of five can pass for a window. For a window carrying the Zone 4 answer, these five
			' fail at the shared test without calling CustomCondition.
			If condition = False Then
				' Sixth alternative: mirrors the first, requiring a casement/awning transom with
				' no loose frame, no loose glass and a standard round top.
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsCasementAwningTransom Then
						winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementAwningTransom = False
					End If
					condition = winInfo.CF_IsCasementAwningTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Seventh alternative: mirrors the second (swinging-door transom), with round top
			' checked before the door.
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
				If condition Then
					If winInfo.CFNotSet_IsSwingingDoorTransom Then
						winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					condition = winInfo.CF_IsSwingingDoorTransom
				End If
			End If
			' Eighth alternative: mirrors the third (sliding-door transom).
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsSlidingDoorTransom Then
						winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					condition = winInfo.CF_IsSlidingDoorTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Ninth alternative: mirrors the fourth (single-hung transom).
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsSingleHungTransom Then
						winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsSingleHungTransom = False
					End If
					condition = winInfo.CF_IsSingleHungTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Tenth and last alternative: mirrors the fifth, with the double-hung transom tested
			' first. If this also fails, condition stays False and the window gets no price entry
			' from this method.
			If condition = False Then
				condition = (winInfo.iShape = WindowTypes.NSRTLine AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
				If condition Then
					If winInfo.CFNotSet_IsDoubleHungTransom Then
						winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHungTransom = False
					End If
					condition = winInfo.CF_IsDoubleHungTransom
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					condition = Not winInfo.CF_IsLooseFrame
				End If
				If condition Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					condition = Not winInfo.CF_IsLooseGlass
				End If
				If condition Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pricemodContainer, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					condition = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Worked example for a Zone 4 window where LooseFrame and LooseGlass are False,
			' StandardRoundTop is True, CasementAwning is False, SwingingDoor is False and
			' SlidingDoor is True. The first alternative fails at casement, the second fails at
			' swinging door, and the third passes, so the price is set. Each custom condition is
			' evaluated once, and the last five alternatives fail at the shared test. When
			' condition is False, the container's "Base Price" is left as it was.
			If condition Then

				'''' Get Base Unit Price '''''
				unitBasePrice = DimensionalLookup(pricemodContainer.ContainingUnit, Nothing, DimensionSets.usValueID, False, WeltaRia.Data.RoundFirst.LastValue, "WindquestTransomQuarterCircleBasePrices IPD", 0)
				' The same looked-up value is written to the container and to the history. fMsrChg
				' adds no adjustment of its own.
				fMsrChg = unitBasePrice
				' Writes the result into the j-th unit price container under the "Base Price" key.
				' A price of 0 from the lookup is stored as is, with no further check.
				pricemodContainer.SetPriceModValue("Base Price", unitBasePrice)
				' Records the window index j together with the fixed literal arguments. The values
				' passed are the ones just stored, so the history matches the container.
				AddPricingHistory("Base Price", unitBasePrice, j, -1, WeltaRia.SubUnitTypes.Unknown, -1, "=", 85744, fMsrChg, False)

			End If

		Next j

		#End Region
	End Sub
#End Region

End Class
