' Applies two lookup-table prices to each window unit, one for series 37 radius transoms and one
' for series 32 doors. For each unit index it takes that unit's price-mod container and window
' info and tests chains of conditions joined by AndAlso, with later chains tried only when earlier
' ones fail, so together they act as alternatives. When a group holds, it reads a value by
' dimensions and either overwrites "Insulated Glass Deduct" or adds to "Base Price", then records
' the change in the pricing history. Named custom conditions are computed on first use and cached
' on the window info through CFNotSet_/CF_ flag pairs, so within a unit's pass each one is
' evaluated at most once however many chains test it.
Option Explicit On
Option Infer Off

Imports WeltaRia.PKLibrary.Basics
Imports WeltaRia.PKLibrary.DBPricing
Imports WeltaRia.PKLibrary.Interfaces
Imports WeltaRia.PKLibrary.Pricing
Imports PKLibDefs


Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

#Region " **** PB8_S131 Subroutines **** "
	''' <summary>
	''' Runs one unit at a time, in index order, from 0 to iWindowCount - 1. m_lUnitPriceMods,
	''' lWinInfos and lGaInfos are all indexed by the same unit index, so each must hold at least
	''' iWindowCount entries. The first iWindowsetCount entries of lWsInfos are searched per unit.
	''' With iWindowCount of 0 nothing is priced and no history is added.
	''' </summary>
	<JitInPKCaching()>
	Private Sub GeneratePriceMods_PB8_S131(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping, wrapProps As WrapInfo_PB8, lWsInfos As WindowSetInfo_PB8(),
	 lMullInfos As MullInfo_PB8(), lWinInfos As WindowInfo_PB8(), lGaInfos As GrilleAppInfo_PB8(), lGlassInfos As GlassInfo_PB8()(),
	 lSlabInfos As SlabInfo_PB8()(), lWoodPanelInfos As WoodPanelInfo_PB8()())

		'Full code compile of PB8 scripts for S131.

		Dim NewPrice As Single
		' Holds the looked-up amount. In the "Base Price" branches it is then reused to hold the
		' new running total.
		Dim val As Single
		' Window info for the current unit; its CF_ fields act as the per-unit cache of
		' custom-condition results.
		Dim wp As WindowInfo_PB8
		Dim wg As GrilleAppInfo_PB8
		Dim bTemp As Boolean
		' Price-mod container for the current unit. It supplies the unit passed to
		' DimensionalLookup and is the target of every Get/SetPriceModValue call.
		Dim pmcTemp As PriceModContainer
		' Set from the windowset search below. It is not cleared at the start of each unit, so
		' when no windowset contains the window it keeps the value found for an earlier unit.
		Dim wptc As WindowSetInfo_PB8 = Nothing
		Dim iTemp As Integer
		Dim iTemp2 As Integer

		' Every group below is re-evaluated from scratch for each unit. The cached CF_ flags live
		' on that unit's window info, so results never carry from one unit to another.
		For iTemp = 0 To iWindowCount - 1
			pmcTemp = m_lUnitPriceMods(iTemp)
			wp = lWinInfos(iTemp)
			wg = lGaInfos(iTemp)

			'find parent windowset
			For iTemp2 = 0 To iWindowsetCount - 1
				' Picks the first windowset, in array order, whose Windows collection contains
				' this unit's window. The search stops there, so a window listed in two sets
				' resolves to the lower index.
				If lWsInfos(iTemp2).windowSet.Windows.Contains(wp.oWindow) Then
					wptc = lWsInfos(iTemp2)
					Exit For

				End If
			Next

			' First alternative of the deduct group: series 37, radius, not "Oversized", insulated
			' glass with the glass question visible, and a casement-awning transom. It also
			' requires the unit to be none of impact, loose frame-or-sash, loose glass or KVW
			' pocket replacement. Because AndAlso stops at the first false term, a unit failing
			' here triggers no CustomCondition calls.
			bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
			bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(wp.Q23_Glass_Glass))
			If bTemp Then
				' Single-line If with colon-separated statements: the condition call and the flag
				' reset both run only while the flag is still set. The first test computes and
				' caches the result, and any later test for the same unit reads the cached CF_
				' value.
				If wp.CFNotSet_IsCasementAwningTransom Then wp.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsCasementAwningTransom = False
				bTemp = wp.CF_IsCasementAwningTransom
			End If
			If bTemp Then
				If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
				bTemp = Not wp.CF_IsImpact
			End If
			If bTemp Then
				If wp.CFNotSet_IsLooseFrameOrSash Then wp.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrameOrSash = False
				bTemp = Not wp.CF_IsLooseFrameOrSash
			End If
			If bTemp Then
				If wp.CFNotSet_IsLooseGlass Then wp.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseGlass = False
				bTemp = Not wp.CF_IsLooseGlass
			End If
			If bTemp Then
				If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
				bTemp = Not wp.CF_KVWPocketReplacement
			End If
			' Reached only when the previous alternative failed. It rebuilds the same base test
			' but requires a double-hung transom instead of a casement-awning one. Conditions
			' cached by the first chain, such as IsImpact, are not re-evaluated here.
			If Not bTemp Then
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsDoubleHungTransom Then wp.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsDoubleHungTransom = False
					bTemp = wp.CF_IsDoubleHungTransom
				End If
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseFrameOrSash Then wp.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrameOrSash = False
					bTemp = Not wp.CF_IsLooseFrameOrSash
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseGlass Then wp.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseGlass = False
					bTemp = Not wp.CF_IsLooseGlass
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			' Third alternative: same base test and exclusions, with the transom type
			' IsSingleHungTransom. In this chain the transom check comes after the loose-glass
			' check rather than first.
			If Not bTemp Then
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseFrameOrSash Then wp.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrameOrSash = False
					bTemp = Not wp.CF_IsLooseFrameOrSash
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseGlass Then wp.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseGlass = False
					bTemp = Not wp.CF_IsLooseGlass
				End If
				If bTemp Then
					If wp.CFNotSet_IsSingleHungTransom Then wp.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsSingleHungTransom = False
					bTemp = wp.CF_IsSingleHungTransom
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			' Fourth alternative: sliding-door transom. After this chain bTemp is true if any one
			' of the four transom variants matched.
			If Not bTemp Then
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseFrameOrSash Then wp.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrameOrSash = False
					bTemp = Not wp.CF_IsLooseFrameOrSash
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseGlass Then wp.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseGlass = False
					bTemp = Not wp.CF_IsLooseGlass
				End If
				If bTemp Then
					If wp.CFNotSet_IsSlidingDoorTransom Then wp.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsSlidingDoorTransom = False
					bTemp = wp.CF_IsSlidingDoorTransom
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			' Uses "=": the lookup value replaces any existing "Insulated Glass Deduct" rather
			' than adding to it. A unit matching several transom chains is therefore still applied
			' only once.
			If bTemp Then

				'windquestradiustransom-ns
				val = DimensionalLookup(pmcTemp.ContainingUnit, Nothing, DimensionSets.Net, False, Data.RoundFirst.Yes, "WindquestRadiusTransom-NonImpact", 0)
				' With an assignment the increment and the result are the same number, so NewPrice
				' equals val in the history entry.
				NewPrice = val
				pmcTemp.SetPriceModValue("Insulated Glass Deduct", val)
				Me.AddPricingHistory("Insulated Glass Deduct", val, iTemp, -1, CType(-1, SubUnitTypes), -1, "=", 87593, NewPrice, False)
			End If

			' Second group, feeding "Base Price". Its first four alternatives drop the glass-type
			' test, require IsLooseFrame to be true rather than false, and skip the loose-glass
			' and loose frame-or-sash exclusions. Impact and KVW pocket replacement still exclude
			' the unit.
			bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bTemp Then
				If wp.CFNotSet_IsCasementAwningTransom Then wp.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsCasementAwningTransom = False
				bTemp = wp.CF_IsCasementAwningTransom
			End If
			If bTemp Then
				If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
				bTemp = Not wp.CF_IsImpact
			End If
			If bTemp Then
				If wp.CFNotSet_IsLooseFrame Then wp.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrame = False
				bTemp = wp.CF_IsLooseFrame
			End If
			If bTemp Then
				If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
				bTemp = Not wp.CF_KVWPocketReplacement
			End If
			If Not bTemp Then
				' Double-hung transom variant of the loose-frame alternative. It reuses any
				' IsImpact, IsLooseFrame or KVWPocketReplacement result cached by earlier chains.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				If bTemp Then
					If wp.CFNotSet_IsDoubleHungTransom Then wp.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsDoubleHungTransom = False
					bTemp = wp.CF_IsDoubleHungTransom
				End If
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseFrame Then wp.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrame = False
					bTemp = wp.CF_IsLooseFrame
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If Not bTemp Then
				' Single-hung transom variant of the loose-frame alternative. Unlike the others in
				' this group, the transom check comes after the loose-frame check.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseFrame Then wp.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrame = False
					bTemp = wp.CF_IsLooseFrame
				End If
				If bTemp Then
					If wp.CFNotSet_IsSingleHungTransom Then wp.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsSingleHungTransom = False
					bTemp = wp.CF_IsSingleHungTransom
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If Not bTemp Then
				' Sliding-door transom variant of the loose-frame alternative, the last one that
				' requires IsLooseFrame.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsLooseFrame Then wp.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrame = False
					bTemp = wp.CF_IsLooseFrame
				End If
				If bTemp Then
					If wp.CFNotSet_IsSlidingDoorTransom Then wp.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsSlidingDoorTransom = False
					bTemp = wp.CF_IsSlidingDoorTransom
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If Not bTemp Then
				' Remaining alternatives accept "No Glass" with the glass question visible, in
				' place of a loose frame. They need no loose-frame or loose-glass test, only the
				' transom type, not impact and not KVW pocket replacement.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsCasementAwningTransom Then wp.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsCasementAwningTransom = False
					bTemp = wp.CF_IsCasementAwningTransom
				End If
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If Not bTemp Then
				' "No Glass" alternative for a double-hung transom.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsDoubleHungTransom Then wp.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsDoubleHungTransom = False
					bTemp = wp.CF_IsDoubleHungTransom
				End If
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If Not bTemp Then
				' "No Glass" alternative for a single-hung transom.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsSingleHungTransom Then wp.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsSingleHungTransom = False
					bTemp = wp.CF_IsSingleHungTransom
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If Not bTemp Then
				' "No Glass" alternative for a sliding-door transom. This is the last chance for a
				' series 37 unit to reach the "Base Price" adjustment.
				bTemp = (wp.iSeriesID = 37) AndAlso (wp.bIsRadius) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsImpact Then wp.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsImpact = False
					bTemp = Not wp.CF_IsImpact
				End If
				If bTemp Then
					If wp.CFNotSet_IsSlidingDoorTransom Then wp.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsSlidingDoorTransom = False
					bTemp = wp.CF_IsSlidingDoorTransom
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			If bTemp Then

				'windquestradiustransom-ns
				val = DimensionalLookup(pmcTemp.ContainingUnit, Nothing, DimensionSets.Net, False, Data.RoundFirst.Yes, "WindquestRadiusTransom-NonImpact", 0)
				NewPrice = val
				' The amount is added to the current "Base Price". NewPrice keeps only the
				' looked-up increment while val becomes the new total. For example, a base of 500
				' and a lookup of 120 store 620, and the history receives 620 with increment 120.
				val += pmcTemp.GetPriceModValue("Base Price")
				pmcTemp.SetPriceModValue("Base Price", val)
				' Logged with "+", matching the addition, and with both the total (val) and the
				' increment (NewPrice).
				Me.AddPricingHistory("Base Price", val, iTemp, -1, CType(-1, SubUnitTypes), -1, "+", 87594, NewPrice, False)
			End If

			' Series 32 door deduct: not "Oversized" and insulated glass with the question
			' visible. The unit must also not be a loose frame-or-sash, loose glass or KVW pocket
			' replacement. A unit cannot be both series 37 and series 32, so at most one of the
			' two deduct groups can write for any unit.
			bTemp = (wp.iPType = ProductTypes.Door) AndAlso (wp.iSeriesID = 32) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
			bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(wp.Q23_Glass_Glass))
			If bTemp Then
				If wp.CFNotSet_IsLooseFrameOrSash Then wp.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrameOrSash = False
				bTemp = Not wp.CF_IsLooseFrameOrSash
			End If
			If bTemp Then
				If wp.CFNotSet_IsLooseGlass Then wp.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseGlass = False
				bTemp = Not wp.CF_IsLooseGlass
			End If
			If bTemp Then
				If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
				bTemp = Not wp.CF_KVWPocketReplacement
			End If
			' Like the series 37 deduct, this overwrites "Insulated Glass Deduct" with the lookup
			' value, logged with "=".
			If bTemp Then

				'latitudecsinsdeduct
				val = DimensionalLookup(pmcTemp.ContainingUnit, Nothing, DimensionSets.Net, False, Data.RoundFirst.Yes, "LatitudeCSInsDeduct", 0)
				NewPrice = val
				pmcTemp.SetPriceModValue("Insulated Glass Deduct", val)
				Me.AddPricingHistory("Insulated Glass Deduct", val, iTemp, -1, CType(-1, SubUnitTypes), -1, "=", 87595, NewPrice, False)
			End If

			' Series 32 "Base Price" adjustment, first alternative: a loose frame that is not a
			' KVW pocket replacement, with no glass-type test.
			bTemp = (wp.iPType = ProductTypes.Door) AndAlso (wp.iSeriesID = 32) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bTemp Then
				If wp.CFNotSet_IsLooseFrame Then wp.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseFrame = False
				bTemp = wp.CF_IsLooseFrame
			End If
			If bTemp Then
				If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
				bTemp = Not wp.CF_KVWPocketReplacement
			End If
			' Second alternative, tried only if the first failed: insulated glass visible plus a
			' loose sash, again excluding KVW pocket replacement. Either alternative leads to the
			' same addition below.
			If Not bTemp Then
				bTemp = (wp.iPType = ProductTypes.Door) AndAlso (wp.iSeriesID = 32) AndAlso (wp.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bTemp = bTemp AndAlso (wp.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(wp.Q23_Glass_Glass))
				If bTemp Then
					If wp.CFNotSet_IsLooseSash Then wp.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_IsLooseSash = False
					bTemp = wp.CF_IsLooseSash
				End If
				If bTemp Then
					If wp.CFNotSet_KVWPocketReplacement Then wp.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcTemp, m_iPriceBookID)) : wp.CFNotSet_KVWPocketReplacement = False
					bTemp = Not wp.CF_KVWPocketReplacement
				End If
			End If
			' Reads the same "LatitudeCSInsDeduct" table as the deduct branch, but adds the amount
			' to "Base Price" instead of replacing the deduct.
			If bTemp Then

				'latitudecsinsdeduct
				val = DimensionalLookup(pmcTemp.ContainingUnit, Nothing, DimensionSets.Net, False, Data.RoundFirst.Yes, "LatitudeCSInsDeduct", 0)
				NewPrice = val
				' As in the series 37 branch, val becomes the new total while NewPrice keeps the
				' increment, and both go to the "+" history entry.
				val += pmcTemp.GetPriceModValue("Base Price")
				pmcTemp.SetPriceModValue("Base Price", val)
				Me.AddPricingHistory("Base Price", val, iTemp, -1, CType(-1, SubUnitTypes), -1, "+", 87596, NewPrice, False)
			End If
		Next

	End Sub
#End Region


End Class
