' Applies glass-related price modifiers to each window of a unit, one rule at a time. For each
' window index it takes the matching price-mod container from m_lUnitPriceMods and the window's
' WindowInfo_PB7, then runs seven rule blocks in a fixed order. Each block is an AND-chain of
' plain answer checks and custom conditions, with fallback alternatives tried only when the
' previous one failed. A rule that holds reads an amount from a named dimensional lookup table. It
' then either overwrites "Insulated Glass Deduct" or adds to "Base Price", and logs the change
' with AddPricingHistory under its rule number. Custom-condition results are cached on the window
' info through CF_/CFNotSet_ pairs, so a condition shared by several rules calls CustomCondition
' only the first time it is reached.
Option Strict Off
Option Explicit On

Imports WeltaRia.DBAccessWrapper
Imports WeltaRia.Data


Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

	''' <summary>
	''' Receives parallel per-window arrays indexed from 0 to iWindowCount - 1. lWinInfos, lGaInfos
	''' and m_lUnitPriceMods must each hold at least iWindowCount entries, and lWsInfos at least
	''' iWindowsetCount, or the indexing throws. With iWindowCount zero the loop body never runs and
	''' no price mod changes.
	''' </summary>
	<JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB7_S123(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())

		' Starts as Nothing and is assigned only when a window set containing the current window
		' is found; the loop does not reset it between windows.
		Dim wsInfo As WindowSetInfo_PB7 = Nothing
		Dim i As Integer
		Dim n As Integer
		' DLBase keeps the raw looked-up amount for the history entry. DLDim carries the value
		' actually written, which for the additive Base Price rules is that amount plus the
		' existing Base Price.
		Dim DLBase As Single
		Dim DLDim As Single
		Dim gaInfo As GrilleAppInfo_PB7
		' Holds the running result of the current rule. Each further check runs only while it is
		' still True, and a fallback alternative runs only when the chain before it ended False.
		Dim bApplied As Boolean
		Dim pmContainer As NonCS_Pricing.PriceModContainer
		Dim WinInfo As WindowInfo_PB7

		'Iterate through all the windows
		For i = 0 To iWindowCount - 1
			' Index i ties the container, the window info and the grille info together, so all
			' these arrays must list the windows in the same order.
			pmContainer = m_lUnitPriceMods(i)
			WinInfo = lWinInfos(i)
			gaInfo = lGaInfos(i)

			'Associate Window Set info with current window
			For n = 0 To iWindowsetCount - 1
				' The first set whose Windows collection contains this window's oWindow is taken.
				' Exit For stops the search, so a window listed in two sets is associated with the
				' earlier one.
				If lWsInfos(n).windowSet.Windows.Contains(WinInfo.oWindow) Then
					wsInfo = lWsInfos(n)
					Exit For
				End If
			Next

			' Rule 86280, first alternative. It needs a rectangular series 32 unit whose nominal
			' size answer is anything but "Oversized", with an "Insulated" glass answer. The unit
			' must also not be loose glass, must be a sliding door transom, and must not be a KVW
			' pocket replacement.
			bApplied = (WinInfo.iShape = WindowTypes.Rectangle AndAlso WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			' The glass answer counts only while the glass question is visible, so an "Insulated"
			' answer on a hidden question leaves the rule off.
			bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
			If bApplied Then
				' A True CFNotSet_ flag means the condition has not been evaluated for this window
				' yet. The first evaluation stores the result in CF_ and clears the flag, so every
				' later rule that tests IsLooseGlass reads the stored value instead of calling
				' CustomCondition again.
				If WinInfo.CFNotSet_IsLooseGlass Then
					WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseGlass = False
				End If
				' Loose glass excludes the deduct, so a True condition turns the rule off at this
				' step.
				bApplied = Not WinInfo.CF_IsLooseGlass
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSlidingDoorTransom Then
					WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSlidingDoorTransom = False
				End If
				' Each step sits behind If bApplied, so conditions later in the chain are never
				' evaluated for a window already ruled out. Their CFNotSet_ flags stay set until
				' some later rule reaches them.
				bApplied = WinInfo.CF_IsSlidingDoorTransom
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			' Fallback alternative of rule 86280. It drops the rectangle requirement but adds
			' IsStandardRoundTop, so a non-rectangular series 32 insulated sliding door transom
			' still qualifies when it is a standard round top. bApplied is rebuilt from scratch
			' here; only the cached conditions carry over from the first alternative.
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsLooseGlass Then
						WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsLooseGlass = False
					End If
					bApplied = Not WinInfo.CF_IsLooseGlass
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsSlidingDoorTransom Then
						WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSlidingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsStandardRoundTop Then
						WinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bApplied = WinInfo.CF_IsStandardRoundTop
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			If bApplied Then
				' Looks up the "LatitudeSPTInsDeduct" amount for the containing unit. The result
				' replaces "Insulated Glass Deduct" outright, so the history records operator "="
				' with the same figure as both value and base.
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "LatitudeSPTInsDeduct", 0)
				DLBase = DLDim
				pmContainer.SetPriceModValue("Insulated Glass Deduct", DLDim)
				' The history entry is tied to window index i with no sub-unit, and 86280
				' identifies the rule that produced it.
				AddPricingHistory("Insulated Glass Deduct", DLDim, i, -1, SubUnitTypes.None, -1, "=", 86280, DLBase, False)
			End If

			' Rule 86281 adds the same LatitudeSPTInsDeduct amount to Base Price instead of
			' setting a deduct. Four alternatives are tried in turn: loose frame on a rectangle,
			' loose frame on a standard round top, no glass on a rectangle, and no glass on a
			' standard round top. Every alternative requires series 32, a non-Oversized size, a
			' sliding door transom and no KVW pocket replacement.
			bApplied = (WinInfo.iShape = WindowTypes.Rectangle AndAlso WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseFrame Then
					WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseFrame = False
				End If
				' Unlike the glass test of rule 86280, a loose frame is required here, not
				' excluded.
				bApplied = WinInfo.CF_IsLooseFrame
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSlidingDoorTransom Then
					WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSlidingDoorTransom = False
				End If
				bApplied = WinInfo.CF_IsSlidingDoorTransom
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				If bApplied Then
					If WinInfo.CFNotSet_IsLooseFrame Then
						WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsLooseFrame = False
					End If
					bApplied = WinInfo.CF_IsLooseFrame
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsSlidingDoorTransom Then
						WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSlidingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsStandardRoundTop Then
						WinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bApplied = WinInfo.CF_IsStandardRoundTop
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			' The no-glass alternatives do not test IsLooseFrame. Instead they need a "No Glass"
			' answer on a visible glass question.
			If Not bApplied Then
				bApplied = (WinInfo.iShape = WindowTypes.Rectangle AndAlso WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsSlidingDoorTransom Then
						WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSlidingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsSlidingDoorTransom Then
						WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSlidingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsStandardRoundTop Then
						WinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bApplied = WinInfo.CF_IsStandardRoundTop
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			' Additive update. With a lookup of 25 and an existing Base Price of 400, DLDim
			' becomes 425, Base Price is set to 425, and the history logs 425 with operator "+"
			' and base 25. The sum depends on whatever Base Price holds when this rule runs.
			If bApplied Then
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "LatitudeSPTInsDeduct", 0)
				DLBase = DLDim
				DLDim += pmContainer.GetPriceModValue("Base Price")
				pmContainer.SetPriceModValue("Base Price", DLDim)
				AddPricingHistory("Base Price", DLDim, i, -1, SubUnitTypes.None, -1, "+", 86281, DLBase, False)
			End If

			' Rule 86282 applies to series 37, non-Oversized, insulated units that are impact,
			' neither loose frame or sash nor loose glass, sliding doors, and not KVW pocket
			' replacements. The series 37 rules apply no shape test, and their series check makes
			' them exclusive of the series 32 rules.
			bApplied = (WinInfo.iSeriesID = 37 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
			If bApplied Then
				If WinInfo.CFNotSet_IsImpact Then
					WinInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsImpact = False
				End If
				bApplied = WinInfo.CF_IsImpact
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseFrameOrSash Then
					WinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseFrameOrSash = False
				End If
				bApplied = Not WinInfo.CF_IsLooseFrameOrSash
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseGlass Then
					WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseGlass = False
				End If
				bApplied = Not WinInfo.CF_IsLooseGlass
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSlidingDoor Then
					WinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSlidingDoor = False
				End If
				bApplied = WinInfo.CF_IsSlidingDoor
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			If bApplied Then
				' Uses the impact variant of the WindquestSPInsDeduct table and overwrites
				' Insulated Glass Deduct, just as rule 86280 does.
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "WindquestSPInsDeduct-Impact", 0)
				DLBase = DLDim
				pmContainer.SetPriceModValue("Insulated Glass Deduct", DLDim)
				AddPricingHistory("Insulated Glass Deduct", DLDim, i, -1, SubUnitTypes.None, -1, "=", 86282, DLBase, False)
			End If

			' Rule 86283, first alternative: series 37, non-Oversized, impact, loose frame,
			' sliding door and not a KVW pocket replacement. The glass answer is not consulted in
			' this alternative.
			bApplied = (WinInfo.iSeriesID = 37 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bApplied Then
				If WinInfo.CFNotSet_IsImpact Then
					WinInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsImpact = False
				End If
				bApplied = WinInfo.CF_IsImpact
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseFrame Then
					WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseFrame = False
				End If
				bApplied = WinInfo.CF_IsLooseFrame
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSlidingDoor Then
					WinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSlidingDoor = False
				End If
				bApplied = WinInfo.CF_IsSlidingDoor
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			' The second alternative swaps the loose frame for a loose sash and requires an
			' "Insulated" answer on a visible glass question.
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 37 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsImpact Then
						WinInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsImpact = False
					End If
					bApplied = WinInfo.CF_IsImpact
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsLooseSash Then
						WinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsLooseSash = False
					End If
					bApplied = WinInfo.CF_IsLooseSash
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsSlidingDoor Then
						WinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bApplied = WinInfo.CF_IsSlidingDoor
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			' Adds the impact WindquestSPInsDeduct amount to the current Base Price, logged with
			' "+" under rule 86283.
			If bApplied Then
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "WindquestSPInsDeduct-Impact", 0)
				DLBase = DLDim
				DLDim += pmContainer.GetPriceModValue("Base Price")
				pmContainer.SetPriceModValue("Base Price", DLDim)
				AddPricingHistory("Base Price", DLDim, i, -1, SubUnitTypes.None, -1, "+", 86283, DLBase, False)
			End If

			' Rule 86284 mirrors rule 86280, including the standard-round-top fallback. It uses
			' IsSwingingDoorTransom in place of IsSlidingDoorTransom and reads the
			' LatitudeXDTInsDeduct table.
			bApplied = (WinInfo.iShape = WindowTypes.Rectangle AndAlso WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseGlass Then
					WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseGlass = False
				End If
				bApplied = Not WinInfo.CF_IsLooseGlass
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSwingingDoorTransom Then
					WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSwingingDoorTransom = False
				End If
				bApplied = WinInfo.CF_IsSwingingDoorTransom
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsLooseGlass Then
						WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsLooseGlass = False
					End If
					bApplied = Not WinInfo.CF_IsLooseGlass
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsStandardRoundTop Then
						WinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bApplied = WinInfo.CF_IsStandardRoundTop
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsSwingingDoorTransom Then
						WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSwingingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			' This line sets the deduct rather than adding to it; the Base Price rules read the
			' old value explicitly and this one does not. A series 32 window that passed both
			' 86280 and 86284 therefore ends with this rule's figure.
			If bApplied Then
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "LatitudeXDTInsDeduct", 0)
				DLBase = DLDim
				pmContainer.SetPriceModValue("Insulated Glass Deduct", DLDim)
				AddPricingHistory("Insulated Glass Deduct", DLDim, i, -1, SubUnitTypes.None, -1, "=", 86284, DLBase, False)
			End If

			' Rule 86285 mirrors rule 86281 for swinging door transoms. It accepts a loose frame
			' on a rectangle or standard round top, or a visible "No Glass" answer on a rectangle
			' or standard round top.
			bApplied = (WinInfo.iShape = WindowTypes.Rectangle AndAlso WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseFrame Then
					WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseFrame = False
				End If
				bApplied = WinInfo.CF_IsLooseFrame
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSwingingDoorTransom Then
					WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSwingingDoorTransom = False
				End If
				bApplied = WinInfo.CF_IsSwingingDoorTransom
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				If bApplied Then
					If WinInfo.CFNotSet_IsLooseFrame Then
						WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsLooseFrame = False
					End If
					bApplied = WinInfo.CF_IsLooseFrame
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsStandardRoundTop Then
						WinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bApplied = WinInfo.CF_IsStandardRoundTop
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsSwingingDoorTransom Then
						WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSwingingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			If Not bApplied Then
				bApplied = (WinInfo.iShape = WindowTypes.Rectangle AndAlso WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsSwingingDoorTransom Then
						WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSwingingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			' This last alternative checks IsStandardRoundTop before IsSwingingDoorTransom, the
			' reverse of the loose-frame fallback. The outcome is the same; only the order in
			' which conditions are evaluated and cached differs.
			If Not bApplied Then
				bApplied = (WinInfo.iSeriesID = 32 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
				bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
				If bApplied Then
					If WinInfo.CFNotSet_IsStandardRoundTop Then
						WinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bApplied = WinInfo.CF_IsStandardRoundTop
				End If
				If bApplied Then
					If WinInfo.CFNotSet_IsSwingingDoorTransom Then
						WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bApplied = WinInfo.CF_IsSwingingDoorTransom
				End If
				If bApplied Then
					If WinInfo.CFNotSet_KVWPocketReplacement Then
						WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
						WinInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bApplied = Not WinInfo.CF_KVWPocketReplacement
				End If
			End If
			' Adds the LatitudeXDTInsDeduct amount to Base Price. If rule 86281 also applied to
			' this window, both amounts accumulate on the same Base Price.
			If bApplied Then
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "LatitudeXDTInsDeduct", 0)
				DLBase = DLDim
				DLDim += pmContainer.GetPriceModValue("Base Price")
				pmContainer.SetPriceModValue("Base Price", DLDim)
				AddPricingHistory("Base Price", DLDim, i, -1, SubUnitTypes.None, -1, "+", 86285, DLBase, False)
			End If

			' Rule 86286 is rule 86282 with the impact test inverted: it needs a non-impact,
			' insulated, series 37 sliding door. Both rules read the same cached IsImpact value,
			' so they never both apply to one window.
			bApplied = (WinInfo.iSeriesID = 37 AndAlso WinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
			bApplied = (bApplied AndAlso WinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(WinInfo.Q23_Glass_Glass))
			If bApplied Then
				If WinInfo.CFNotSet_IsImpact Then
					WinInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsImpact = False
				End If
				bApplied = Not WinInfo.CF_IsImpact
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseFrameOrSash Then
					WinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseFrameOrSash = False
				End If
				bApplied = Not WinInfo.CF_IsLooseFrameOrSash
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsLooseGlass Then
					WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsLooseGlass = False
				End If
				bApplied = Not WinInfo.CF_IsLooseGlass
			End If
			If bApplied Then
				If WinInfo.CFNotSet_IsSlidingDoor Then
					WinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_IsSlidingDoor = False
				End If
				bApplied = WinInfo.CF_IsSlidingDoor
			End If
			If bApplied Then
				If WinInfo.CFNotSet_KVWPocketReplacement Then
					WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pmContainer, m_iPriceBookID))
					WinInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bApplied = Not WinInfo.CF_KVWPocketReplacement
			End If
			If bApplied Then
				' Reads the non-impact variant of the WindquestSPInsDeduct table and overwrites
				' Insulated Glass Deduct under rule 86286.
				DLDim = DimensionalLookup(pmContainer.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Up, "WindquestSPInsDeduct-NonImpact", 0)
				DLBase = DLDim
				pmContainer.SetPriceModValue("Insulated Glass Deduct", DLDim)
				AddPricingHistory("Insulated Glass Deduct", DLDim, i, -1, SubUnitTypes.None, -1, "=", 86286, DLBase, False)
			End If
		Next
	End Sub
End Class
