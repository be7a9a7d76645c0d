' Sets the "Base Price" price mod for window units of series 37. Each unit gets its price from one
' of four dimensional lookup tables: double-hung or single-slider, each in an "- IPD" form and an
' "NI-EP" form. The sub walks lWinInfos in step with m_lUnitPriceMods by index. For each unit it
' runs four rule groups in a fixed order; each group starts from a fresh bRes, and when it matches
' it ends in DimensionalLookup, SetPriceModValue and AddPricingHistory. A group runs its cheap
' tests first (series id, the visible performance answer, the nominal size answer) and only then
' calls named CustomCondition checks. Each CustomCondition result is stored on the WindowInfo_PB7
' and its CFNotSet flag is cleared, so later groups reuse it instead of calling again.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
	
	
	''' <summary>
	''' iWindowCount bounds the unit loop, and the same counter indexes m_lUnitPriceMods, lWinInfos
	''' and lGaInfos, so none of them may be shorter than iWindowCount. With zero windows the loop
	''' body never runs and no price is set.
	''' </summary>
	<JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB7_S15(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
		' Declared outside the loop, so a unit whose window is in no set keeps the set found for
		' the previous unit, or Nothing if it is the first unit.
		Dim wsInfo As WindowSetInfo_PB7 = Nothing
        'windows
		For iCompCount As Integer = 0 To iWindowCount - 1
			' The container at index iCompCount belongs to lWinInfos(iCompCount). Every
			' CustomCondition parameter and every lookup below works on this container. CType
			' throws if the item is some other type.
			Dim unitPriceMods As PriceModContainer = CType(Me.m_lUnitPriceMods.Item(iCompCount), PriceModContainer)
			Dim winInfo As WindowInfo_PB7 = lWinInfos(iCompCount)
			Dim gaInfo As GrilleAppInfo_PB7 = lGaInfos(iCompCount)
			' Assigned only by a matching group's lookup and read right after it, so a unit
			' matching no group leaves its "Base Price" untouched here.
			Dim dBasePrice As Single
			Dim bRes As Boolean
			'Get window set info for this unit
			For iWsCount As Integer = 0 To iWindowsetCount - 1
				' The search stops at the first set whose Windows contains this window, so if
				' several sets held it, the lowest index wins.
				If lWsInfos(iWsCount).windowSet.Windows.Contains(winInfo.oWindow) Then
					wsInfo = lWsInfos(iWsCount)
					Exit For
				End If
			Next
			'template base price for units of same series id
			If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
				bRes = True
			Else
				bRes = False
			End If
			' An "Oversized" nominal size fails the alternative whatever the performance answer
			' is.
			If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes) Then
				' Lazy, cached evaluation: CustomCondition runs only if every earlier test passed
				' and no value is stored yet. Its result goes into CF_IsDoubleHung and the flag is
				' cleared, so each named condition is called at most once per winInfo in this sub.
				If (winInfo.CFNotSet_IsDoubleHung) Then
					winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsDoubleHung = False
				End If
				bRes = winInfo.CF_IsDoubleHung
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_IsLooseFrame) Then
					winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsLooseFrame = False
				End If
				' Inverted test: a loose frame fails this group, and loose-frame double-hung units
				' can only be priced by the second NI-EP alternative.
				bRes = (Not (winInfo.CF_IsLooseFrame))
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_IsLooseGlass) Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				' Every alternative of all four groups requires no loose glass, so a loose-glass
				' unit gets no base price from this sub.
				bRes = (Not (winInfo.CF_IsLooseGlass))
			End If
			' Final test of the alternative; bRes is True here only if every earlier step held.
			If (bRes) Then
				If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
					winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bRes = winInfo.CF_UseStandardVinylBasePrice
			End If
			' Second alternative, tried only when the first failed. Any CF value already computed
			' by the first alternative is reused rather than recomputed.
			If (Not (bRes)) Then
				' Example: the answer "Impact Missile D - Zone 4 - Not Rated" fails the first
				' alternative at its answer test, then passes here if the other conditions hold.
				If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsDoubleHung) Then
						winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHung = False
					End If
					bRes = winInfo.CF_IsDoubleHung
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bRes = (Not (winInfo.CF_IsLooseFrame))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Third alternative, for the answer "High Velocity Hurricane Zone".
			If (Not (bRes)) Then
				If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsDoubleHung) Then
						winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHung = False
					End If
					bRes = winInfo.CF_IsDoubleHung
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bRes = (Not (winInfo.CF_IsLooseFrame))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Last alternative; if it fails too, bRes stays False and no double-hung IPD price is
			' set. Trace: series 37, visible answer "High Velocity Hurricane Zone", not Oversized,
			' double-hung, no loose frame or glass, standard vinyl. This unit fails the first two
			' alternatives at the answer test and matches the third, so this one is skipped.
			If (Not (bRes)) Then
				If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsDoubleHung) Then
						winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHung = False
					End If
					bRes = winInfo.CF_IsDoubleHung
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bRes = (Not (winInfo.CF_IsLooseFrame))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' True only when one alternative matched: series 37, a visible listed answer, not
			' Oversized, double-hung, no loose frame or glass, and UseStandardVinylBasePrice.
			If (bRes) Then
				' Price comes from the unit's RO dimension set in the named table with
				' RoundFirst.No. The remaining arguments are the same in all four lookups.
				dBasePrice = DimensionalLookup(unitPriceMods.ContainingUnit, Nothing, DimensionSets.RO, False, RoundFirst.No, "WindquestDHBasePrices - IPD", 0)
				Dim dRet As Single = dBasePrice
				' Stores the looked-up value under "Base Price" on this unit's container.
				unitPriceMods.SetPriceModValue("Base Price", dBasePrice)
				' Records the step for unit iCompCount with the "=" operator, passing the value as
				' both input and result. Each of the four lookups passes its own numeric constant
				' here.
				Me.AddPricingHistory("Base Price", dBasePrice, iCompCount, -1, SubUnitTypes.None, -1, "=", 85724, dRet, False)
			End If
			' Second group, the double-hung NI-EP table. bRes is reassigned unconditionally, so
			' the IPD group's result does not carry over. The first alternative needs series 37
			' and a visible answer that is not "Impact Missile D - Zone 4"; the following tests
			' exclude the other three listed answers.
			If (((winInfo.iSeriesID = 37) AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4")) AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
				bRes = True
			Else
				bRes = False
			End If
			' Each following test re-checks visibility and excludes one more listed answer, so a
			' match needs a visible answer outside all four. A hidden Q26 fails this alternative.
			If (bRes AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(winInfo.Q26_Performance_Performance)) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone")) AndAlso IsVisible(winInfo.Q26_Performance_Performance)) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(winInfo.Q26_Performance_Performance)) Then
				bRes = True
			Else
				bRes = False
			End If
			' Same Oversized exclusion as in the IPD group.
			If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_IsDoubleHung) Then
					winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsDoubleHung = False
				End If
				bRes = winInfo.CF_IsDoubleHung
			End If
			' Unlike the IPD group, this alternative has no loose-frame test, so a unit with a
			' non-listed answer qualifies with or without a loose frame.
			If (bRes) Then
				If (winInfo.CFNotSet_IsLooseGlass) Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				bRes = (Not (winInfo.CF_IsLooseGlass))
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
					winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bRes = winInfo.CF_UseStandardVinylBasePrice
			End If
			' Second alternative: it ignores the performance answer and its visibility and needs
			' only series 37 and a size that is not Oversized before the custom conditions.
			' Example: a series 37 double-hung loose-frame unit answering "Impact Missile D - Zone
			' 4" fails the IPD group at the loose-frame test and fails the first alternative here
			' at the answer test, but passes here.
			If (Not (bRes)) Then
				' Written as the negation: a different series or an Oversized size gives False.
				If (Not (winInfo.iSeriesID = 37)) OrElse (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized") Then
					bRes = False
				Else
					bRes = True
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsDoubleHung) Then
						winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHung = False
					End If
					bRes = winInfo.CF_IsDoubleHung
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					' Not inverted: only loose-frame units pass, the opposite of the IPD group, so
					' the two cannot both match the same unit.
					bRes = winInfo.CF_IsLooseFrame
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			If (bRes) Then
				' Same lookup shape as the IPD one but in the NI-EP table and with RoundFirst.Yes.
				dBasePrice = DimensionalLookup(unitPriceMods.ContainingUnit, Nothing, DimensionSets.RO, False, RoundFirst.Yes, "WindquestDHBasePrices NI-EP", 0)
				Dim dRet As Single = dBasePrice
				unitPriceMods.SetPriceModValue("Base Price", dBasePrice)
				Me.AddPricingHistory("Base Price", dBasePrice, iCompCount, -1, SubUnitTypes.None, -1, "=", 85725, dRet, False)
			End If
			' Third group, the single-slider IPD table. It has the same four-alternative shape as
			' the double-hung IPD group, but checks IsSingleSlider in place of IsDoubleHung, after
			' the loose-frame and loose-glass tests.
			If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
				bRes = True
			Else
				bRes = False
			End If
			' A loose frame fails this group too; such single sliders can only be priced by the
			' second single-slider NI-EP alternative.
			If (bRes) Then
				If (winInfo.CFNotSet_IsLooseFrame) Then
					winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsLooseFrame = False
				End If
				bRes = (Not (winInfo.CF_IsLooseFrame))
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_IsLooseGlass) Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				bRes = (Not (winInfo.CF_IsLooseGlass))
			End If
			' IsSingleSlider is first evaluated in this group. Loose-frame, loose-glass and vinyl
			' values cached by the double-hung groups are reused here without a new call.
			If (bRes) Then
				If (winInfo.CFNotSet_IsSingleSlider) Then
					winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsSingleSlider = False
				End If
				bRes = winInfo.CF_IsSingleSlider
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
					winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bRes = winInfo.CF_UseStandardVinylBasePrice
			End If
			' Second alternative, for the answer "Impact Missile D - Zone 4 - Not Rated".
			If (Not (bRes)) Then
				If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bRes = (Not (winInfo.CF_IsLooseFrame))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsSingleSlider) Then
						winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsSingleSlider = False
					End If
					bRes = winInfo.CF_IsSingleSlider
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Third alternative, for the answer "High Velocity Hurricane Zone".
			If (Not (bRes)) Then
				If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bRes = (Not (winInfo.CF_IsLooseFrame))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsSingleSlider) Then
						winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsSingleSlider = False
					End If
					bRes = winInfo.CF_IsSingleSlider
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Last alternative, for the answer "High Velocity Hurricane Zone - Not Rated"; if it
			' fails, no single-slider IPD price is set.
			If (Not (bRes)) Then
				If (((winInfo.iSeriesID = 37) AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
					bRes = True
				Else
					bRes = False
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bRes = (Not (winInfo.CF_IsLooseFrame))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsSingleSlider) Then
						winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsSingleSlider = False
					End If
					bRes = winInfo.CF_IsSingleSlider
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Reached only for a series 37 single slider with a visible listed answer, not
			' Oversized, no loose frame or glass, and UseStandardVinylBasePrice.
			If (bRes) Then
				' Single-slider IPD lookup, with RoundFirst.No like the double-hung IPD lookup.
				dBasePrice = DimensionalLookup(unitPriceMods.ContainingUnit, Nothing, DimensionSets.RO, False, RoundFirst.No, "WindquestSSLBasePrices - IPD", 0)
				Dim dRet As Single = dBasePrice
				unitPriceMods.SetPriceModValue("Base Price", dBasePrice)
				Me.AddPricingHistory("Base Price", dBasePrice, iCompCount, -1, SubUnitTypes.None, -1, "=", 85726, dRet, False)
			End If
			' Fourth group, the single-slider NI-EP table, mirroring the double-hung NI-EP group.
			' bRes is reset here; the first alternative needs a visible answer outside the four
			' listed values and a size that is not Oversized.
			If (((winInfo.iSeriesID = 37) AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4")) AndAlso IsVisible(winInfo.Q26_Performance_Performance))) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(winInfo.Q26_Performance_Performance)) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone")) AndAlso IsVisible(winInfo.Q26_Performance_Performance)) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(winInfo.Q26_Performance_Performance)) Then
				bRes = True
			Else
				bRes = False
			End If
			If (bRes AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
				bRes = True
			Else
				bRes = False
			End If
			' As in the double-hung NI-EP group, this alternative has no loose-frame test.
			If (bRes) Then
				If (winInfo.CFNotSet_IsLooseGlass) Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				bRes = (Not (winInfo.CF_IsLooseGlass))
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_IsSingleSlider) Then
					winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_IsSingleSlider = False
				End If
				bRes = winInfo.CF_IsSingleSlider
			End If
			If (bRes) Then
				If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
					winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
					winInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bRes = winInfo.CF_UseStandardVinylBasePrice
			End If
			' Second alternative: it needs series 37 and a size that is not Oversized, with no
			' check on the performance answer, then requires a loose frame.
			If (Not (bRes)) Then
				If (Not (winInfo.iSeriesID = 37)) OrElse (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized") Then
					bRes = False
				Else
					bRes = True
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseFrame) Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					' Not inverted: a loose frame is required here, which keeps this alternative
					' from overlapping the single-slider IPD group.
					bRes = winInfo.CF_IsLooseFrame
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsLooseGlass) Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bRes = (Not (winInfo.CF_IsLooseGlass))
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_IsSingleSlider) Then
						winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_IsSingleSlider = False
					End If
					bRes = winInfo.CF_IsSingleSlider
				End If
				If (bRes) Then
					If (winInfo.CFNotSet_UseStandardVinylBasePrice) Then
						winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(unitPriceMods, Me.m_iPriceBookID))
						winInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bRes = winInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Last pricing step for the unit; after it the loop moves on to the next window.
			If (bRes) Then
				' Single-slider NI-EP lookup with RoundFirst.Yes, like the double-hung NI-EP
				' lookup.
				dBasePrice = DimensionalLookup(unitPriceMods.ContainingUnit, Nothing, DimensionSets.RO, False, RoundFirst.Yes, "WindquestSSLBasePrices NI-EP", 0)
				Dim dRet As Single = dBasePrice
				unitPriceMods.SetPriceModValue("Base Price", dBasePrice)
				Me.AddPricingHistory("Base Price", dBasePrice, iCompCount, -1, SubUnitTypes.None, -1, "=", 85727, dRet, False)
			End If
		Next
	End Sub
End Class
