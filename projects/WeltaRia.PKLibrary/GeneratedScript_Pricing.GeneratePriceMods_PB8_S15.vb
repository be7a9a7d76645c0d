' Sets the "Base Price" price mod of each series 37 window by looking up one of four dimensional
' price tables. Which table is used depends on the window's performance answer, its nominal size
' and a set of custom pricing conditions. One pass over the windows evaluates four rules in a
' fixed order: DH IPD, DH NI-EP, SSL IPD, then SSL NI-EP. Each rule is an OR of alternatives, and
' each alternative is an AND chain of plain field tests followed by custom conditions. Custom
' conditions are evaluated only when first needed and are then cached on the window's
' WindowInfo_PB8, so later rules reuse earlier results. A matching rule writes the looked-up price
' and adds a pricing history entry.
Imports System.Drawing.Printing
Imports WeltaRia.Data
Imports WeltaRia.Documents
Imports ZALDETIA.PK.Utility

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
#Region "Methods"
#Region "JIT in PK Caching Merge Status"
	''' <summary>
	''' This should merge in version 0 of JIT in PK caching.  At this version all conditions were cached
	''' </summary>
	''' <remarks></remarks>
#End Region
	''' <summary>
	''' Preconditions: m_lUnitPriceMods must hold a List(Of PriceModContainer). That list, lWinInfos
	''' and lGaInfos need at least iWindowCount entries each, kept in step by window position, and
	''' lWsInfos needs at least iWindowsetCount; otherwise the cast or the indexing throws. Every
	''' alternative below requires iSeriesID = 37 and a nominal size answer other than "Oversized",
	''' so any other window keeps whatever Base Price it already had.
	''' </summary>
	<JitInPKCaching()>
	Private Sub GeneratePriceMods_PB8_S15(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
		Dim sngValue As Single
		Dim sngPrice As Single
		Dim oGaInfo As GrilleAppInfo_PB8
		' Each rule starts by assigning bCondition without reading its old value, so the result of
		' one rule never carries into the next.
		Dim bCondition As Boolean
		Dim oPriceMod As NonCS_Pricing.PriceModContainer
		Dim oWinInfo As WindowInfo_PB8
		Dim oWsInfo As WindowSetInfo_PB8 = Nothing
		Dim iWin As Integer
		Dim iWs As Integer

		' The window index iWin is shared by m_lUnitPriceMods, lWinInfos and lGaInfos, and it is
		' also the unit index passed to AddPricingHistory.
		For iWin = 0 To iWindowCount - 1
			' The price mod container at position iWin receives Base Price. Its ContainingUnit is
			' what DimensionalLookup prices, and the container is also passed to every
			' CustomCondition call for this window.
			oPriceMod = CType(m_lUnitPriceMods, List(Of NonCS_Pricing.PriceModContainer))(iWin)
			oWinInfo = lWinInfos(iWin)
			oGaInfo = lGaInfos(iWin)
			' Linear search for the first window set whose Windows ArrayList contains this window.
			' Exit For stops at the first match, so a window listed in several sets takes the
			' lowest-indexed one.
			For iWs = 0 To iWindowsetCount - 1
				If CType(lWsInfos(iWs).windowSet.Windows, ArrayList).Contains(oWinInfo.oWindow) Then
					oWsInfo = lWsInfos(iWs)
					Exit For
				End If
			Next

			' WindquestDHBasePrices - IPD
			bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			' DH IPD rule: the window must be series 37 and not Oversized, and its visible
			' performance answer must be one of four impact answers. It must also be double-hung,
			' have neither loose frame nor loose glass, and use the standard vinyl base price. The
			' four alternatives differ only in the answer string, and each later one runs only
			' while bCondition is still False.
			bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			If bCondition Then
				' Lazy cache: CFNotSet_IsDoubleHung stays True until this window's condition has
				' been evaluated. The result is then kept in CF_IsDoubleHung for every later check
				' in this loop. Because each check sits behind If bCondition, a custom condition
				' is evaluated only when all earlier tests in its chain passed, so some flags may
				' still be unset when the loop ends.
				If oWinInfo.CFNotSet_IsDoubleHung Then
					oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					' Clearing the flag after storing the result makes the cache one-shot; with
					' the flag left True, every later check would call CustomCondition again.
					oWinInfo.CFNotSet_IsDoubleHung = False
				End If
				bCondition = oWinInfo.CF_IsDoubleHung
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_IsLooseFrame Then
					oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseFrame = False
				End If
				' This test is negated, so a loose frame excludes the window from the IPD table;
				' loose-frame double-hung windows are picked up by the second DH NI-EP alternative
				' instead.
				bCondition = Not oWinInfo.CF_IsLooseFrame
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_IsLooseGlass Then
					oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseGlass = False
				End If
				bCondition = Not oWinInfo.CF_IsLooseGlass
			End If
			' UseStandardVinylBasePrice is tested last in every chain, after the product-type and
			' loose checks have passed.
			If bCondition Then
				If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
					oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bCondition = oWinInfo.CF_UseStandardVinylBasePrice
			End If
			' Example: with answer "High Velocity Hurricane Zone", the first two alternatives go
			' False at the string test without evaluating any custom condition. The third
			' alternative is then the first to call CustomCondition for this window.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
				bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' The four answer strings are distinct, so a window that failed an earlier alternative
			' at a custom condition fails this one at the answer test. The rule therefore acts as
			' one test of the answer against all four values, followed by a single chain of custom
			' conditions.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
				bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Last answer variant: after it, bCondition is True only if exactly one alternative
			' passed its string test and its whole chain.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
				bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' RoundFirst.No is passed for both IPD tables and RoundFirst.Yes for both NI-EP
			' tables. The price table is named by the string argument, and the unit priced is the
			' container's ContainingUnit.
			If bCondition Then
				sngPrice = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.No, "WindquestDHBasePrices - IPD", 0)
				' sngValue is a copy of sngPrice, so the history entry records the same number as
				' both price and value. The history uses "=" as its operation and 87940 as this
				' rule's own number; the -1 and SubUnitTypes.None arguments are the same in all
				' four rules.
				sngValue = sngPrice
				oPriceMod.SetPriceModValue("Base Price", sngPrice)
				AddPricingHistory("Base Price", sngPrice, iWin, -1, SubUnitTypes.None, -1, "=", 87940, sngValue, False)
			End If

			' WindquestDHBasePrices NI-EP
			bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			' DH NI-EP rule, first alternative: the window is series 37 with a visible answer that
			' is none of the four impact answers, not Oversized, double-hung, without loose glass,
			' and uses standard vinyl. Unlike the DH IPD rule, IsLooseFrame is not tested here. A
			' hidden performance question fails this alternative, because every clause also
			' requires IsVisible.
			bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			If bCondition Then
				If oWinInfo.CFNotSet_IsDoubleHung Then
					oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsDoubleHung = False
				End If
				bCondition = oWinInfo.CF_IsDoubleHung
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_IsLooseGlass Then
					oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseGlass = False
				End If
				bCondition = Not oWinInfo.CF_IsLooseGlass
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
					oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bCondition = oWinInfo.CF_UseStandardVinylBasePrice
			End If
			' The fallback alternative ignores the answer and its visibility but requires a loose
			' frame. Example: a series 37 window with answer "Impact Missile D - Zone 4" that is
			' double-hung, loose-framed, without loose glass and standard vinyl. The DH IPD rule
			' failed on the negated IsLooseFrame, and the first alternative here failed on the
			' answer. This alternative matches, so the NI-EP table is used.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					' Not negated here, unlike the IPD rules, so this branch admits only windows
					' with a loose frame.
					bCondition = oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' The DH IPD and DH NI-EP rules cannot both match one window. IPD needs one of the
			' four answers and no loose frame, while NI-EP needs either none of those answers or a
			' loose frame; both read the same cached values.
			If bCondition Then
				sngPrice = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Yes, "WindquestDHBasePrices NI-EP", 0)
				sngValue = sngPrice
				oPriceMod.SetPriceModValue("Base Price", sngPrice)
				' History entry for the DH NI-EP table, numbered 87941, with the same fixed
				' arguments as the IPD entry.
				AddPricingHistory("Base Price", sngPrice, iWin, -1, SubUnitTypes.None, -1, "=", 87941, sngValue, False)
			End If

			' WindquestSSLBasePrices - IPD
			bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			' SSL IPD rule: it mirrors the DH IPD rule with IsSingleSlider in place of
			' IsDoubleHung, and tests it after the loose checks rather than first. IsLooseFrame
			' and IsLooseGlass may already be cached from the DH rules, in which case no
			' CustomCondition call happens for them.
			bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			If bCondition Then
				If oWinInfo.CFNotSet_IsLooseFrame Then
					oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseFrame = False
				End If
				bCondition = Not oWinInfo.CF_IsLooseFrame
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_IsLooseGlass Then
					oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseGlass = False
				End If
				bCondition = Not oWinInfo.CF_IsLooseGlass
			End If
			If bCondition Then
				' First use of IsSingleSlider in this method; the cached value is shared by the
				' SSL IPD and SSL NI-EP rules.
				If oWinInfo.CFNotSet_IsSingleSlider Then
					oWinInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsSingleSlider = False
				End If
				bCondition = oWinInfo.CF_IsSingleSlider
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
					oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bCondition = oWinInfo.CF_UseStandardVinylBasePrice
			End If
			' Second answer variant, with the same chain as the first; it runs only if the first
			' failed.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
				bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsSingleSlider Then
						oWinInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleSlider = False
					End If
					bCondition = oWinInfo.CF_IsSingleSlider
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Third answer variant. A window that failed an earlier variant at a custom condition
			' fails here at the answer test.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
				bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsSingleSlider Then
						oWinInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleSlider = False
					End If
					bCondition = oWinInfo.CF_IsSingleSlider
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Last answer variant for the SSL IPD table.
			If Not bCondition Then
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
				bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsSingleSlider Then
						oWinInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleSlider = False
					End If
					bCondition = oWinInfo.CF_IsSingleSlider
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' Same lookup and write as the DH IPD rule, but from the SSL IPD table, with history
			' number 87942.
			If bCondition Then
				sngPrice = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.No, "WindquestSSLBasePrices - IPD", 0)
				sngValue = sngPrice
				oPriceMod.SetPriceModValue("Base Price", sngPrice)
				AddPricingHistory("Base Price", sngPrice, iWin, -1, SubUnitTypes.None, -1, "=", 87942, sngValue, False)
			End If

			' WindquestSSLBasePrices NI-EP
			bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			' SSL NI-EP rule, first alternative: it mirrors the DH NI-EP one, requiring none of
			' the four answers, a visible question, not Oversized, no loose glass, single-slider
			' and standard vinyl. IsLooseFrame is not tested.
			bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			bCondition = bCondition AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
			bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			If bCondition Then
				If oWinInfo.CFNotSet_IsLooseGlass Then
					oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseGlass = False
				End If
				bCondition = Not oWinInfo.CF_IsLooseGlass
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_IsSingleSlider Then
					oWinInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsSingleSlider = False
				End If
				bCondition = oWinInfo.CF_IsSingleSlider
			End If
			If bCondition Then
				If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
					oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
				End If
				bCondition = oWinInfo.CF_UseStandardVinylBasePrice
			End If
			If Not bCondition Then
				' As in the DH NI-EP rule, this fallback drops the answer and visibility tests and
				' admits only loose-frame windows. This makes the SSL IPD and SSL NI-EP rules
				' mutually exclusive for a given window.
				bCondition = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = oWinInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_IsSingleSlider Then
						oWinInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleSlider = False
					End If
					bCondition = oWinInfo.CF_IsSingleSlider
				End If
				If bCondition Then
					If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
						oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
					End If
					bCondition = oWinInfo.CF_UseStandardVinylBasePrice
				End If
			End If
			' If a window's cached conditions make it both double-hung and single-slider, it
			' matches one DH rule and one SSL rule. SetPriceModValue for Base Price is then called
			' once by each, with this call running last.
			If bCondition Then
				sngPrice = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Yes, "WindquestSSLBasePrices NI-EP", 0)
				sngValue = sngPrice
				oPriceMod.SetPriceModValue("Base Price", sngPrice)
				' History entry for the SSL NI-EP table, numbered 87943. A window can collect up
				' to two Base Price entries in one pass.
				AddPricingHistory("Base Price", sngPrice, iWin, -1, SubUnitTypes.None, -1, "=", 87943, sngValue, False)
			End If
		Next
	End Sub
#End Region
End Class
