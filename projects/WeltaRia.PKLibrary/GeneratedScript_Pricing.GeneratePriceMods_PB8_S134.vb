' Adds up to four glass-related price modifiers to each unit by testing the unit's answers and a
' set of named custom conditions, then writing a dimensional lookup value into that unit's
' price-mod container. Each rule is a chain of checks held in bRetBool: fixed answer comparisons
' come first, then CustomCondition results, and when one alternative chain fails the next is tried
' from scratch. Condition results are cached on the unit's WindowInfo_PB8 through pairs of CF_ and
' CFNotSet_ fields, so all rules and their alternatives share a single evaluation of each
' condition. A matching rule either assigns "Insulated Glass Deduct" or adds to the existing "Base
' Price", and each write is logged through AddPricingHistory.
Imports WeltaRia
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks units 0 to iWindowCount - 1 and pairs lWinInfos, lGaInfos and m_lUnitPriceMods by the
    ''' same index, so those collections must hold at least iWindowCount entries, and lWsInfos must
    ''' hold at least iWindowsetCount. When iWindowCount is zero the loop body never runs and
    ''' nothing is priced.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S134(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
	Dim iWindow As Integer
	' fAnswer and fOldCustomValue are shared by every rule, but each rule assigns both from a
	' fresh lookup before using them, so no value carries over from one rule to the next.
	Dim fAnswer As Single
	' Holds the running result of whichever rule chain is being evaluated; the first assignment of
	' each rule resets it.
	Dim bRetBool As Boolean
	Dim fOldCustomValue As Single
	' Set once per unit from m_lUnitPriceMods. Every CustomCondition call for that unit receives
	' it together with m_iPriceBookID, and the lookups read its ContainingUnit.
	Dim pPriceModContainer As PriceModContainer
	' Declared outside the unit loop, so it keeps its value between units. If no window set
	' contains a unit's window, it still refers to the set found for an earlier unit, or Nothing
	' if no unit has matched yet.
	Dim oCurrentWindowSet As WindowSetInfo_PB8 = Nothing

	'add price modifiers to individual units
	For iWindow = 0 To iWindowCount - 1
		'Entering a Unit Loop Block
		pPriceModContainer = m_lUnitPriceMods(iWindow)
		' Every dotted member below refers to lWinInfos(iWindow), including the cached CF_ and
		' CFNotSet_ fields, so cached condition results are stored on this unit's entry.
		With lWinInfos(iWindow)
		Dim oGaInfo As GrilleAppInfo_PB8 = lGaInfos(iWindow)
		Dim iTempWindowSetCount As Integer
		' Linear search over the first iWindowsetCount sets. The first set whose Windows
		' collection contains this unit's window is taken and Exit For stops there, so a window
		' listed in two sets is matched to the lower index.
		For iTempWindowSetCount = 0 To iWindowsetCount - 1
			If lWsInfos(iTempWindowSetCount).windowSet.Windows.Contains(.oWindow) Then
				oCurrentWindowSet = lWsInfos(iTempWindowSetCount)
				Exit For
			End If
		Next

		'Conditional for Casement
		bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
		bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(.Q23_Glass_Glass))
		If bRetBool Then
			' CFNotSet_ True means the condition has not yet been evaluated for this unit. The
			' result is stored in CF_ and the flag is cleared, so every later test of the same
			' condition on this unit reads the stored value instead of calling CustomCondition
			' again. The same pattern guards every condition below.
			If .CFNotSet_IsCasementAwningTransom Then
				.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsCasementAwningTransom = False
			End If
			bRetBool = .CF_IsCasementAwningTransom
		End If
		If bRetBool Then
			' IsImpact, IsLooseFrameOrSash, IsLooseGlass and KVWPocketReplacement are negated, so
			' each must be False for the chain to stay True. Every check sits behind If bRetBool,
			' so a condition after the first failing check is not evaluated here and stays unset
			' for this unit.
			If .CFNotSet_IsImpact Then
				.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsImpact = False
			End If
			bRetBool = Not .CF_IsImpact
		End If
		If bRetBool Then
			If .CFNotSet_IsLooseFrameOrSash Then
				.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsLooseFrameOrSash = False
			End If
			bRetBool = Not .CF_IsLooseFrameOrSash
		End If
		If bRetBool Then
			If .CFNotSet_IsLooseGlass Then
				.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsLooseGlass = False
			End If
			bRetBool = Not .CF_IsLooseGlass
		End If
		If bRetBool Then
			If .CFNotSet_KVWPocketReplacement Then
				.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_KVWPocketReplacement = False
			End If
			bRetBool = Not .CF_KVWPocketReplacement
		End If
		' A fallback chain runs only when the previous chain ended False. The base test is
		' recomputed identically, so if it fails, every alternative fails too. If it passes, the
		' negated conditions already cached by the Casement chain are read rather than
		' re-evaluated. Example: a series 37 unit with visible Insulated glass that is a double
		' hung transom, with none of the excluded conditions, fails at IsCasementAwningTransom and
		' then passes here.
		If Not bRetBool Then
			'Conditional for Double Hung
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsDoubleHungTransom Then
					.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsDoubleHungTransom = False
				End If
				bRetBool = .CF_IsDoubleHungTransom
			End If
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseFrameOrSash Then
					.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseFrameOrSash = False
				End If
				bRetBool = Not .CF_IsLooseFrameOrSash
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseGlass Then
					.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseGlass = False
				End If
				bRetBool = Not .CF_IsLooseGlass
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		' In this chain the transom condition is checked after the negated ones. Because the chain
		' is a plain conjunction, the order only changes which conditions are evaluated before the
		' first False.
		If Not bRetBool Then
			'Conditional for Single Hung
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseFrameOrSash Then
					.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseFrameOrSash = False
				End If
				bRetBool = Not .CF_IsLooseFrameOrSash
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseGlass Then
					.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseGlass = False
				End If
				bRetBool = Not .CF_IsLooseGlass
			End If
			If bRetBool Then
				If .CFNotSet_IsSingleHungTransom Then
					.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsSingleHungTransom = False
				End If
				bRetBool = .CF_IsSingleHungTransom
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		' The Sliding Door chain has the same layout as Single Hung, with IsSlidingDoorTransom as
		' the required condition. It is the last alternative for the first rule.
		If Not bRetBool Then
			'Conditional for Sliding Door
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseFrameOrSash Then
					.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseFrameOrSash = False
				End If
				bRetBool = Not .CF_IsLooseFrameOrSash
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseGlass Then
					.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseGlass = False
				End If
				bRetBool = Not .CF_IsLooseGlass
			End If
			If bRetBool Then
				If .CFNotSet_IsSlidingDoorTransom Then
					.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsSlidingDoorTransom = False
				End If
				bRetBool = .CF_IsSlidingDoorTransom
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		' bRetBool is True here only if one of the four chains passed every check. A unit that
		' would match several chains is still priced once, because the chains after the first
		' passing one are skipped.
		If bRetBool Then
			' Looks up the "WindquestGEOInsDeduct-NonImpact" table against the unit's dimensions,
			' rounding width first. The result is assigned directly to "Insulated Glass Deduct"
			' (history operator "=") instead of being added, as the Base Price rules do.
			fAnswer = DimensionalLookup(pPriceModContainer.ContainingUnit, Nothing, DimensionSets.PriceModDimensions, False, Data.RoundFirst.RoundWidthFirst, "WindquestGEOInsDeduct-NonImpact", 0)
			fOldCustomValue = fAnswer
			pPriceModContainer.SetPriceModValue("Insulated Glass Deduct", fAnswer)
			' fOldCustomValue equals fAnswer here because nothing is added. The history entry
			' passes 87601, a number distinct from the 87602 to 87604 passed by the other three
			' rules.
			AddPricingHistory("Insulated Glass Deduct", fAnswer, iWindow, -1, SubUnitTypes.All, -1, "=", 87601, fOldCustomValue, False)
		End If

		'Conditional for Casement
		bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
		If bRetBool Then
			If .CFNotSet_IsCasementAwningTransom Then
				.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsCasementAwningTransom = False
			End If
			bRetBool = .CF_IsCasementAwningTransom
		End If
		If bRetBool Then
			If .CFNotSet_IsImpact Then
				.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsImpact = False
			End If
			bRetBool = Not .CF_IsImpact
		End If
		' IsLooseFrame is cached separately from IsLooseFrameOrSash, so it is evaluated on its own
		' the first time any chain reaches it. Unlike the negated checks, it must be True to keep
		' the chain alive.
		If bRetBool Then
			If .CFNotSet_IsLooseFrame Then
				.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsLooseFrame = False
			End If
			bRetBool = .CF_IsLooseFrame
		End If
		If bRetBool Then
			If .CFNotSet_KVWPocketReplacement Then
				.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_KVWPocketReplacement = False
			End If
			bRetBool = Not .CF_KVWPocketReplacement
		End If
		' As in the first rule, each fallback recomputes the base test and reuses cached results.
		' In the Single Hung and Sliding Door chains, IsLooseFrame sits between IsImpact and the
		' transom check.
		If Not bRetBool Then
			'Conditional for Double Hung
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bRetBool Then
				If .CFNotSet_IsDoubleHungTransom Then
					.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsDoubleHungTransom = False
				End If
				bRetBool = .CF_IsDoubleHungTransom
			End If
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseFrame Then
					.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseFrame = False
				End If
				bRetBool = .CF_IsLooseFrame
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		If Not bRetBool Then
			'Conditional for Single Hung
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseFrame Then
					.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseFrame = False
				End If
				bRetBool = .CF_IsLooseFrame
			End If
			If bRetBool Then
				If .CFNotSet_IsSingleHungTransom Then
					.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsSingleHungTransom = False
				End If
				bRetBool = .CF_IsSingleHungTransom
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		If Not bRetBool Then
			'Conditional for Sliding Door
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseFrame Then
					.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseFrame = False
				End If
				bRetBool = .CF_IsLooseFrame
			End If
			If bRetBool Then
				If .CFNotSet_IsSlidingDoorTransom Then
					.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsSlidingDoorTransom = False
				End If
				bRetBool = .CF_IsSlidingDoorTransom
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		' Four more chains let units that are not loose frames reach the second rule. They require
		' a visible "No Glass" answer instead of IsLooseFrame, and check only the transom type,
		' IsImpact and KVWPocketReplacement. Example: a series 37 casement transom with "No Glass"
		' that is not impact, not a pocket replacement and not a loose frame fails the first four
		' chains but passes here.
		If Not bRetBool Then
			'Conditional for Casement
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsCasementAwningTransom Then
					.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsCasementAwningTransom = False
				End If
				bRetBool = .CF_IsCasementAwningTransom
			End If
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		If Not bRetBool Then
			'Conditional for Double Hung
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsDoubleHungTransom Then
					.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsDoubleHungTransom = False
				End If
				bRetBool = .CF_IsDoubleHungTransom
			End If
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		If Not bRetBool Then
			'Conditional for Single Hung
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsSingleHungTransom Then
					.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsSingleHungTransom = False
				End If
				bRetBool = .CF_IsSingleHungTransom
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		If Not bRetBool Then
			'Conditional for Sliding Door
			bRetBool = (.iShape = WindowTypes.Unknown_Window_Shape AndAlso .iSeriesID = 37 AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsImpact Then
					.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsImpact = False
				End If
				bRetBool = Not .CF_IsImpact
			End If
			If bRetBool Then
				If .CFNotSet_IsSlidingDoorTransom Then
					.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsSlidingDoorTransom = False
				End If
				bRetBool = .CF_IsSlidingDoorTransom
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		' Eight alternative chains feed this one write. It uses the same
		' "WindquestGEOInsDeduct-NonImpact" width-first lookup as the first rule, but adds the
		' result to Base Price instead of assigning it.
		If bRetBool Then
			fAnswer = DimensionalLookup(pPriceModContainer.ContainingUnit, Nothing, DimensionSets.PriceModDimensions, False, Data.RoundFirst.RoundWidthFirst, "WindquestGEOInsDeduct-NonImpact", 0)
			fOldCustomValue = fAnswer
			' fOldCustomValue keeps the looked-up increment while fAnswer becomes the new total.
			' Example: a lookup of 25 with Base Price at 300 stores 325 and logs 325, with 25 as
			' the old custom value.
			fAnswer += pPriceModContainer.GetPriceModValue("Base Price")
			pPriceModContainer.SetPriceModValue("Base Price", fAnswer)
			AddPricingHistory("Base Price", fAnswer, iWindow, -1, SubUnitTypes.All, -1, "+", 87602, fOldCustomValue, False)
		End If

		' Third rule, with no shape or series test. It requires a visible Hinging answer other
		' than "SDLT", a size other than "Oversized", and visible "Insulated" glass. Then
		' IsExteriorDoor and IsVinyl must be True, while IsFrenchHinged, IsLooseFrameOrSash,
		' IsLooseGlass and KVWPocketReplacement must be False. If Q20 is hidden, the rule fails
		' whatever answer is stored.
		bRetBool = (.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(.Q20_Unit_Hinging))
		bRetBool = (bRetBool AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
		bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(.Q23_Glass_Glass))
		If bRetBool Then
			' IsExteriorDoor is the first condition in this chain, so a unit that is not an
			' exterior door never reaches the evaluation of the later conditions here.
			If .CFNotSet_IsExteriorDoor Then
				.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsExteriorDoor = False
			End If
			bRetBool = .CF_IsExteriorDoor
		End If
		If bRetBool Then
			If .CFNotSet_IsFrenchHinged Then
				.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsFrenchHinged = False
			End If
			bRetBool = Not .CF_IsFrenchHinged
		End If
		If bRetBool Then
			If .CFNotSet_IsLooseFrameOrSash Then
				.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsLooseFrameOrSash = False
			End If
			bRetBool = Not .CF_IsLooseFrameOrSash
		End If
		If bRetBool Then
			If .CFNotSet_IsLooseGlass Then
				.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsLooseGlass = False
			End If
			bRetBool = Not .CF_IsLooseGlass
		End If
		' IsVinyl is evaluated only after the three negated checks pass. A unit that fails any of
		' them leaves IsVinyl unevaluated until the fourth rule reaches it.
		If bRetBool Then
			If .CFNotSet_IsVinyl Then
				.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsVinyl = False
			End If
			bRetBool = .CF_IsVinyl
		End If
		If bRetBool Then
			If .CFNotSet_KVWPocketReplacement Then
				.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_KVWPocketReplacement = False
			End If
			bRetBool = Not .CF_KVWPocketReplacement
		End If
		If bRetBool Then
			' Uses the "LatitudeXDInsDeduct" table with height rounded first, unlike the
			' width-first lookups above. It writes the same "Insulated Glass Deduct" key as the
			' first rule, and because it runs later, its call comes last for a unit that meets
			' both rules.
			fAnswer = DimensionalLookup(pPriceModContainer.ContainingUnit, Nothing, DimensionSets.PriceModDimensions, False, Data.RoundFirst.RoundHeightFirst, "LatitudeXDInsDeduct", 0)
			fOldCustomValue = fAnswer
			pPriceModContainer.SetPriceModValue("Insulated Glass Deduct", fAnswer)
			AddPricingHistory("Insulated Glass Deduct", fAnswer, iWindow, -1, SubUnitTypes.All, -1, "=", 87603, fOldCustomValue, False)
		End If

		' Fourth rule, with two alternative chains. The first needs a visible Hinging answer other
		' than "SDLT" and a size other than "Oversized". Is4500 and IsFrenchHinged must be False,
		' IsExteriorDoor, IsLooseFrame and IsVinyl must be True, and KVWPocketReplacement must be
		' False. This chain has no glass answer check.
		bRetBool = (.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(.Q20_Unit_Hinging))
		bRetBool = (bRetBool AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
		If bRetBool Then
			' Is4500 is checked before IsExteriorDoor, so it is evaluated for every unit that
			' passes the answer tests, whether or not the unit is an exterior door.
			If .CFNotSet_Is4500 Then
				.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_Is4500 = False
			End If
			bRetBool = Not .CF_Is4500
		End If
		If bRetBool Then
			If .CFNotSet_IsExteriorDoor Then
				.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsExteriorDoor = False
			End If
			bRetBool = .CF_IsExteriorDoor
		End If
		If bRetBool Then
			If .CFNotSet_IsFrenchHinged Then
				.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsFrenchHinged = False
			End If
			bRetBool = Not .CF_IsFrenchHinged
		End If
		If bRetBool Then
			If .CFNotSet_IsLooseFrame Then
				.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsLooseFrame = False
			End If
			bRetBool = .CF_IsLooseFrame
		End If
		If bRetBool Then
			If .CFNotSet_IsVinyl Then
				.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_IsVinyl = False
			End If
			bRetBool = .CF_IsVinyl
		End If
		If bRetBool Then
			If .CFNotSet_KVWPocketReplacement Then
				.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
				.CFNotSet_KVWPocketReplacement = False
			End If
			bRetBool = Not .CF_KVWPocketReplacement
		End If
		' The fallback chain swaps IsLooseFrame for IsLooseSash, adds the visible "Insulated"
		' glass test and drops the Is4500 check. A unit where Is4500 is True can therefore still
		' qualify. Example: a vinyl, non-French exterior door with a loose sash and Insulated
		' glass, and Is4500 True, fails the first chain at Is4500 and passes here.
		If Not bRetBool Then
			bRetBool = (.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(.Q20_Unit_Hinging))
			bRetBool = (bRetBool AndAlso .QV17_Unit_NominalSizeAnswer <> "Oversized")
			bRetBool = (bRetBool AndAlso .QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(.Q23_Glass_Glass))
			If bRetBool Then
				If .CFNotSet_IsExteriorDoor Then
					.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsExteriorDoor = False
				End If
				bRetBool = .CF_IsExteriorDoor
			End If
			If bRetBool Then
				If .CFNotSet_IsFrenchHinged Then
					.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsFrenchHinged = False
				End If
				bRetBool = Not .CF_IsFrenchHinged
			End If
			If bRetBool Then
				If .CFNotSet_IsLooseSash Then
					.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsLooseSash = False
				End If
				bRetBool = .CF_IsLooseSash
			End If
			If bRetBool Then
				If .CFNotSet_IsVinyl Then
					.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_IsVinyl = False
				End If
				bRetBool = .CF_IsVinyl
			End If
			If bRetBool Then
				If .CFNotSet_KVWPocketReplacement Then
					.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pPriceModContainer, m_iPriceBookID))
					.CFNotSet_KVWPocketReplacement = False
				End If
				bRetBool = Not .CF_KVWPocketReplacement
			End If
		End If
		' Adds the "LatitudeXDInsDeduct" height-first lookup to Base Price the same way the second
		' rule does. When both rules match a unit, both read and rewrite Base Price, the fourth
		' after the second.
		If bRetBool Then
			fAnswer = DimensionalLookup(pPriceModContainer.ContainingUnit, Nothing, DimensionSets.PriceModDimensions, False, Data.RoundFirst.RoundHeightFirst, "LatitudeXDInsDeduct", 0)
			fOldCustomValue = fAnswer
			fAnswer += pPriceModContainer.GetPriceModValue("Base Price")
			pPriceModContainer.SetPriceModValue("Base Price", fAnswer)
			' Logged with operator "+" and 87604. As in the second rule, fOldCustomValue holds
			' only the increment, not the new total.
			AddPricingHistory("Base Price", fAnswer, iWindow, -1, SubUnitTypes.All, -1, "+", 87604, fOldCustomValue, False)
		End If
		End With
	Next
	End Sub

End Class
