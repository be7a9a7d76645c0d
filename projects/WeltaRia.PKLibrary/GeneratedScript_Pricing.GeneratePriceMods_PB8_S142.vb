' Adds per-window price adjustments during a pricing pass. For each window index it pairs that
' window's PriceModContainer from m_lUnitPriceMods with its WindowInfo_PB8, tests a fixed sequence
' of rules, and changes named price mods when a rule holds. The rules look at product type,
' series, shape, configuration and visible question answers. Most rules add a looked-up beige
' exterior amount to "Base Price"; one forces "Beige Vinyl" to zero, and the last two copy "Temp
' Base Price w\o Special Charges" into "Interior Laminate". Costly checks go through
' CustomCondition and are cached on the WindowInfo_PB8 in CF_/CFNotSet_ field pairs, so each is
' computed at most once per window here. Every rule that applies also writes an AddPricingHistory
' entry with its rule number, the resulting value and the adjustment.
Option Strict Off
Option Explicit On

Imports WeltaRia.AVSAWrapping.Utility
Imports WeltaRia.Paradigm7API
Imports WeltaRia.AVConnections
Imports WeltaRia.PKLibrary.PKLUtility
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
	
#Region "Script PB8_S142"
	''' <summary>
	''' Rules are named in these comments by the number each one passes to AddPricingHistory. They
	''' run in a fixed order for each window. Every Base Price addition reads the value left by the
	''' rules before it, so moving a block changes the running totals written to the history.
	''' m_lUnitPriceMods, lWinInfos and lGaInfos must hold at least iWindowCount entries, and
	''' lWsInfos at least iWindowsetCount. A window count of zero leaves every mod untouched.
	''' </summary>
	<JitInPKCaching()>
	Private Sub GeneratePriceMods_PB8_S142(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping, _
										wrapProps As WrapInfo_PB8, lWsInfos() As WindowSetInfo_PB8, lMullInfos() As MullInfo_PB8, _
										lWinInfos() As WindowInfo_PB8, lGaInfos() As GrilleAppInfo_PB8, _
										lGlassInfos()() As GlassInfo_PB8, lSlabInfos()() As SlabInfo_PB8, _
										lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' Both values are Single. dPrice is the new value written to a mod. dPriceAdj is the
		' change alone, so the history can show the total and the change separately.
		Dim dPriceAdj, dPrice As Single
		' sQV17 carries the nominal size answer, sProductType either the window's product type as
		' text or an empty string, and sCriteria the pricing table name. Together with the price
		' book ID these form each lookup key.
		Dim sQV17, sProductType, sCriteria As String
		' Holds the outcome of the rule being evaluated and is rebuilt from scratch at the start
		' of every rule. Within a rule, AndAlso chains narrow it. The If Not bSomeBitSet fallbacks
		' widen it across alternatives, so the alternatives act as an OR.
		Dim bSomeBitSet As Boolean
		' Price mods of the current window. Every rule reads and writes named values in it, and it
		' is passed to every CustomCondition call.
		Dim pmcWindow As PriceModContainer
		Dim iWin As Integer
		Dim oWin As WindowInfo_PB8
		Dim oGa As GrilleAppInfo_PB8
		Dim iWs As Integer
		' Window set found for the current window by the search at the top of the loop.
		Dim oThisWinSet As WindowSetInfo_PB8
		
		' One pass per window index. Each rule block below is evaluated separately for the same
		' window, so one window can receive adjustments from several rules.
		For iWin = 0 To iWindowCount - 1
			' m_lUnitPriceMods is indexed in step with lWinInfos, so entry iWin must belong to the
			' same window. CType raises InvalidCastException if the entry is of an incompatible
			' type.
			pmcWindow = CType(m_lUnitPriceMods(iWin), PriceModContainer)
			oWin = lWinInfos(iWin)
			oGa = lGaInfos(iWin)
			
			' Linear search over the window sets. Exit For keeps the first set whose Windows
			' collection contains this window's oWindow, so a window listed in two sets is tied to
			' the earlier one.
			For iWs = 0 To iWindowsetCount - 1
				If lWsInfos(iWs).windowSet.Windows.Contains(oWin.oWindow) Then
					oThisWinSet = lWsInfos(iWs)
					Exit For
				End If
			Next iWs
			'window sets have been determined
			
			'Peer-Replace Surroundstop with MTS Replace price
			bSomeBitSet = oWin.iPType = ProductTypes.ptDoubleHung AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Non-Impact" AndAlso IsVisible(oWin.Q26_Performance_Performance)
			' The lines that follow narrow the first alternative, a series 37 double hung whose
			' visible performance answer is anything but "Non-Impact". The visible model answer
			' must be "New Construction", the size must not be "Oversized", and the visible
			' exterior colour must be "Beige".
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
			' Only the exact text "Oversized" excludes a window. Under the default Option Compare
			' Binary the comparison is case-sensitive, so an empty size answer, or one cased
			' differently, still passes.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			' An answer counts only while its question is visible. A "Beige" answer stored on a
			' hidden colour question does not trigger the rule.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			' CustomCondition is reached only after every field and answer test has passed.
			' Windows that fail those tests never cause the condition to be computed.
			If bSomeBitSet Then
				' While CFNotSet_IsLooseFrameOrSash is True, the condition has not yet been
				' computed for this window. Once it is computed, CF_IsLooseFrameOrSash is reused
				' by this rule and every later rule for the same window.
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					' The condition is built from this window's price mods and m_iPriceBookID.
					' Because the result is cached, later rules see the value computed here even
					' if Base Price changes afterwards.
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					' Clearing the flag is what stops a second CustomCondition call. Without it
					' the condition would be recomputed by every rule that reaches it.
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				' Once the answer tests pass, the alternative reduces to the cached loose frame or
				' sash result.
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			' The second alternative runs only if the first failed at any stage, including a False
			' loose frame or sash result. Its tests are the same as the first alternative's, for a
			' single hung.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSingleHung AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Non-Impact" AndAlso IsVisible(oWin.Q26_Performance_Performance)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			' Third alternative, for sliders. If an earlier alternative already computed
			' IsLooseFrameOrSash, the cached value is reused here without another CustomCondition
			' call.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSlider AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Non-Impact" AndAlso IsVisible(oWin.Q26_Performance_Performance)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			' Rule 87714 applies: a double hung, single hung or slider with a non-"Non-Impact"
			' performance answer that is a loose frame or sash.
			If bSomeBitSet Then
				
				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				' iPType is converted to text implicitly, which Option Strict Off permits. Rules
				' 87714 and 87716 key their lookup by product type because one table serves three
				' product types; the other lookups pass an empty string.
				sProductType = oWin.iPType
				sCriteria = "Beige Vinyl Add - Windquest Impact DH-SH-SL"
				' Looks up the addition for this size and product type in the named table for the
				' current price book. The "0" argument is the same in every lookup in this method.
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				' The looked-up amount is kept before Base Price is added to it, so the history
				' records the change as well as the new total.
				dPriceAdj = dPrice
				' Read-add-write on Base Price. With Base Price at 500 and a looked-up 35, Base
				' Price becomes 535, and the history entry below records 535 with an adjustment of
				' 35.
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				' Base Price is written back at once, so any later rule in this pass that adds to
				' it starts from the new total.
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87714, dPriceAdj, False)
			End If
			' Rule 87715, first alternative: a rectangular SurroundTop over a single hung base,
			' series 37, not in the pcSurroundChildPC configuration, with a visible "New
			' Construction" model answer. The size and colour tests follow.
			bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptSingleHung AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
				oWin.iSeriesID = 37 AndAlso oWin.iPConf <> ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
				IsVisible(oWin.Q35_Unit_Model)
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			' Impact is checked before loose frame or sash, and the second check runs only if the
			' first is True. For a non-impact window, this rule never computes IsLooseFrameOrSash.
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				' Rule 87714 reads the performance answer, but this rule relies on the cached
				' IsImpact custom condition instead.
				bSomeBitSet = oWin.CF_IsImpact
			End If
			' Chained after IsImpact, so the rule needs both custom conditions to be True.
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			' Fallback alternative with a double hung base. All other tests match the first
			' alternative, and any custom condition it already computed comes from the cache.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptDoubleHung AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
					oWin.iSeriesID = 37 AndAlso oWin.iPConf <> ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
					IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				' Unlike rule 87714, this table is looked up with an empty product type, so only
				' size and criteria distinguish the row.
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Impact DHS"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87715, dPriceAdj, False)
			End If
			'Peer-Replace Surroundstop with MTS Replace price
			bSomeBitSet = oWin.iPType = ProductTypes.ptDoubleHung AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
			' Rule 87716 mirrors the three alternatives of 87714. It drops the performance answer
			' test and requires IsImpact to be False instead.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				' Negated read of the same cached value the impact rules use. Two rules that
				' differ only in this test, such as 87715 and 87717, can never both fire for one
				' window.
				bSomeBitSet = Not oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			' When an alternative fails, the next one reuses any cached result. IsImpact and
			' IsLooseFrameOrSash are each computed at most once, however many alternatives run.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSingleHung AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = Not oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSlider AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = Not oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				' Product type is passed as text again, as in rule 87714, since this table also
				' serves double hung, single hung and slider.
				sProductType = oWin.iPType
				sCriteria = "Beige Vinyl Add - Windquest Non Impact DH-SH-SL"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87716, dPriceAdj, False)
			End If
			' Rule 87717 is the non-impact counterpart of 87715. Its shape, series, configuration
			' and answer tests are identical, with either a single hung or a double hung base.
			bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptSingleHung AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
				oWin.iSeriesID = 37 AndAlso oWin.iPConf <> ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
				IsVisible(oWin.Q35_Unit_Model)
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = Not oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptDoubleHung AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
					oWin.iSeriesID = 37 AndAlso oWin.iPConf <> ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
					IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = Not oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Non Impact DHS-SHS"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87717, dPriceAdj, False)
			End If
			'Peer-Replace Transom Surroundstop with MTS Replace price
			bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptPictureWindow AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
				oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
				IsVisible(oWin.Q35_Unit_Model)
			' Rule 87718 covers windows in the pcSurroundChildPC configuration, the reverse of the
			' configuration test in 87715. There are three alternatives: a SurroundTop over a
			' picture window, a finish shape option over a SurroundTop, and a SurroundTop over a
			' SurroundTop. Each is rectangular and series 37, and each needs IsImpact and loose
			' frame or sash.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			' Second alternative. It runs only when the first failed, whether on a field test or
			' on a custom condition.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptFinishShapeOption AndAlso oWin.iBasePType = ProductTypes.ptSurroundTop AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
					oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
					IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			' Third alternative. IsImpact and IsLooseFrameOrSash come from the cache if either
			' earlier alternative got far enough to compute them.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptSurroundTop AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
					oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
					IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			' The transom rule adds its amount on top of whatever earlier rules in this pass left
			' in Base Price.
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Impact Transom"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87718, dPriceAdj, False)
			End If
			'Peer-Replace Transom Surroundstop with MTS Replace price
			bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptPictureWindow AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
				oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
				IsVisible(oWin.Q35_Unit_Model)
			' Rule 87719 repeats the three transom alternatives of 87718 with IsImpact negated.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = Not oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptFinishShapeOption AndAlso oWin.iBasePType = ProductTypes.ptSurroundTop AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
					oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
					IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = Not oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.iPType = ProductTypes.ptSurroundTop AndAlso oWin.iBasePType = ProductTypes.ptSurroundTop AndAlso oWin.iShape = WindowTypes.wtRectangle AndAlso _
					oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
					IsVisible(oWin.Q35_Unit_Model)
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsImpact Then
						oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsImpact = False
					End If
					bSomeBitSet = Not oWin.CF_IsImpact
				End If
				If bSomeBitSet Then
					If oWin.CFNotSet_IsLooseFrameOrSash Then
						oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsLooseFrameOrSash = False
					End If
					bSomeBitSet = oWin.CF_IsLooseFrameOrSash
				End If
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Non Impact Transom"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87719, dPriceAdj, False)
			End If
			'Peer-Replace Radius Surroundstop with MTS Replace price
			bSomeBitSet = oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.bIsRadius AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
				IsVisible(oWin.Q35_Unit_Model)
			' Rule 87720 does not test iPType or iShape. Any series 37 window in the
			' pcSurroundChildPC configuration flagged bIsRadius qualifies, subject to the usual
			' answer tests.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = oWin.CF_IsImpact
			End If
			' A third custom condition, IsStandardRoundTop, sits between IsImpact and
			' IsLooseFrameOrSash. Each condition is reached only if the one before it was True.
			If bSomeBitSet Then
				' Same lazy cache pattern as the other custom conditions, with its own flag pair
				' on the window.
				If oWin.CFNotSet_IsStandardRoundTop Then
					oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsStandardRoundTop = False
				End If
				bSomeBitSet = oWin.CF_IsStandardRoundTop
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Impact Radius"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87720, dPriceAdj, False)
			End If
			'Peer-Replace Radius Surroundstop with MTS Replace price
			bSomeBitSet = oWin.iSeriesID = 37 AndAlso oWin.iPConf = ProductConfigurations.pcSurroundChildPC AndAlso oWin.bIsRadius AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso _
				IsVisible(oWin.Q35_Unit_Model)
			' Rule 87721 is the non-impact counterpart of 87720, with the same three-condition
			' chain and IsImpact negated.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = Not oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsStandardRoundTop Then
					oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsStandardRoundTop = False
				End If
				bSomeBitSet = oWin.CF_IsStandardRoundTop
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Non Impact Radius"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87721, dPriceAdj, False)
			End If
			'Peer-Replace SpecialtyPanel with MTS Replace price
			bSomeBitSet = oWin.iPType = ProductTypes.ptSpecialtyPanel AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
			' Rule 87722 is the non-impact case for series 37 specialty panels, and rule 87723
			' after it is the impact case. The pair is in the reverse order of the earlier pairs,
			' but since they differ only in the IsImpact test, at most one of them applies.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = Not oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Non Impact SP"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87722, dPriceAdj, False)
			End If
			'Peer-Replace SpecialtyPanel with MTS Replace price
			bSomeBitSet = oWin.iPType = ProductTypes.ptSpecialtyPanel AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				' Impact case for specialty panels. It reuses the IsImpact value cached by rule
				' 87722 just above whenever that rule reached its custom conditions.
				bSomeBitSet = oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Impact SP"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87723, dPriceAdj, False)
			End If
			'Peer-Replace Octagontop Sectional - Spline in Glass with MTS Replace price
			bSomeBitSet = oWin.iShape = WindowTypes.wtOctagon AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
			' Rule 87724 selects by octagon shape rather than by product type. This is the impact
			' version; 87725 below is the non-impact one.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If bSomeBitSet Then

				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Impact Octagon"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87724, dPriceAdj, False)
			End If
			'Peer-Replace Octagontop Sectional - Spline in Glass with MTS Replace AMOU
			bSomeBitSet = oWin.iShape = WindowTypes.wtOctagon AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model)
			' Rule 87725 uses the same tests as 87724 with IsImpact negated.
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bSomeBitSet = bSomeBitSet AndAlso oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsImpact Then
					oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsImpact = False
				End If
				bSomeBitSet = Not oWin.CF_IsImpact
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsLooseFrameOrSash Then
					oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseFrameOrSash = False
				End If
				bSomeBitSet = oWin.CF_IsLooseFrameOrSash
			End If
			If bSomeBitSet Then
						
				sQV17 = oWin.QV17_Unit_NominalSizeAnswer
				sProductType = String.Empty
				sCriteria = "Beige Vinyl Add - Windquest Non Impact Octagon"
				dPrice = DataAccess.LookupPricingAttr(sCriteria, "0", sQV17, sProductType, m_iPriceBookID)
				dPriceAdj = dPrice
				dPrice += pmcWindow.GetPriceModValue("Base Price")
				pmcWindow.SetPriceModValue("Base Price", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Base Price", dPrice, iWin, -1, -1, -1, "+", 87725, dPriceAdj, False)
			End If
			' Rule 87726 does not depend on the additions above. Any window with a visible "Beige"
			' exterior that is loose glass, or else a component part kit, gets its "Beige Vinyl"
			' mod set to zero.
			bSomeBitSet = oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
			If bSomeBitSet Then
				' IsLooseGlass is computed only for windows with a visible beige exterior. Other
				' windows skip both custom conditions of this rule.
				If oWin.CFNotSet_IsLooseGlass Then
					oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsLooseGlass = False
				End If
				bSomeBitSet = oWin.CF_IsLooseGlass
			End If
			' The fallback repeats the colour test, so IsComponentPartKit is evaluated only for
			' beige windows that are not loose glass.
			If Not bSomeBitSet Then
				bSomeBitSet = oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor)
				If bSomeBitSet Then
					If oWin.CFNotSet_IsComponentPartKit Then
						oWin.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
						oWin.CFNotSet_IsComponentPartKit = False
					End If
					bSomeBitSet = oWin.CF_IsComponentPartKit
				End If
			End If
			If bSomeBitSet Then
				
				' A fixed zero rather than a lookup. The history uses "=" because the mod is
				' overwritten, not added to, and the recorded adjustment equals the new value, 0.
				dPrice = 0
				dPriceAdj = dPrice
				pmcWindow.SetPriceModValue("Beige Vinyl", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Beige Vinyl", dPrice, iWin, -1, -1, -1, "=", 87726, dPriceAdj, False)
			End If

			' Rule 88210 applies to series 32 windows with a visible "Interior Laminate" interior
			' finish. It needs IsDoubleHungBay, KVWPocketReplacement and IsOversizedVinylDH all to
			' be False.
			bSomeBitSet = oWin.iSeriesID = 32 AndAlso oWin.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(oWin.Q245_SpeciesFinishColor_InteriorFinish)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsDoubleHungBay Then
					oWin.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsDoubleHungBay = False
				End If
				' Negated result: a double hung bay excludes the window, and the two conditions
				' after this one are then not computed.
				bSomeBitSet = Not oWin.CF_IsDoubleHungBay
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_KVWPocketReplacement Then
					oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_KVWPocketReplacement = False
				End If
				' Checked only for windows that passed the bay test. A True result excludes the
				' window before the oversized vinyl check runs.
				bSomeBitSet = Not oWin.CF_KVWPocketReplacement
			End If
			If bSomeBitSet Then
				If oWin.CFNotSet_IsOversizedVinylDH Then
					oWin.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsOversizedVinylDH = False
				End If
				' Last exclusion in the chain. The window qualifies only if it is not an oversized
				' vinyl double hung.
				bSomeBitSet = Not oWin.CF_IsOversizedVinylDH
			End If
			If bSomeBitSet Then

				' "Interior Laminate" is set equal to the current "Temp Base Price w\o Special
				' Charges" mod; if that mod holds 420, Interior Laminate becomes 420. The key
				' contains a literal backslash, since VB strings have no escape sequences.
				dPrice = pmcWindow.GetPriceModValue("Temp Base Price w\o Special Charges")
				dPriceAdj = dPrice
				' Overwrites the mod rather than adding to it, matching the "=" operator in the
				' history entry.
				pmcWindow.SetPriceModValue("Interior Laminate", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Interior Laminate", dPrice, iWin, -1, -1, -1, "=", 88210, dPriceAdj, False)
			End If
			
			' Rule 88211 tests the same series and interior finish but requires IsSlidingDoor
			' instead. A window matching both 88210 and 88211 has Interior Laminate written twice
			' from the same source mod and gets two history entries.
			bSomeBitSet = oWin.iSeriesID = 32 AndAlso oWin.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(oWin.Q245_SpeciesFinishColor_InteriorFinish)
			If bSomeBitSet Then
				If oWin.CFNotSet_IsSlidingDoor Then
					oWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcWindow, m_iPriceBookID))
					oWin.CFNotSet_IsSlidingDoor = False
				End If
				bSomeBitSet = oWin.CF_IsSlidingDoor
			End If
			If bSomeBitSet Then
				
				' Reads the source mod again rather than reusing dPrice from rule 88210. This
				' block gives the same result whether or not that rule fired.
				dPrice = pmcWindow.GetPriceModValue("Temp Base Price w\o Special Charges")
				dPriceAdj = dPrice
				pmcWindow.SetPriceModValue("Interior Laminate", dPrice)
				
				'A new pricing history entry is applied here
				AddPricingHistory("Interior Laminate", dPrice, iWin, -1, -1, -1, "=", 88211, dPriceAdj, False)
			End If
		Next iWin
	End Sub
#End Region
End Class 'GeneratedScript_Pricing
