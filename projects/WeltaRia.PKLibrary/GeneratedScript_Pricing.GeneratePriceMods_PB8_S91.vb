' Computes per-window hardware price modifiers (lift handles, sash limit clips, chain and pulley,
' ogee lugs, latches, custodial locks, balances and similar items) and writes them into each
' window's PriceModContainer. For each index below iWindowCount the method pairs m_lUnitPriceMods,
' lWinInfos and lGaInfos by the same index, then runs a fixed sequence of rule blocks. Each block
' builds bCondition from questionnaire answers, IsVisible checks and lazily cached CustomCondition
' results, and when it holds, prices the item through DataAccess.LookupPricingAttr or CustomValue.
' The price is then added to ('+'), replaces ('=') or divides ('/') the named modifier and is
' logged through AddPricingHistory. Later blocks can replace or divide values that earlier blocks
' wrote under the same modifier name, so the block order is part of the result.
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
#Region "Generated Conversions"
	''' <summary>
	''' m_lUnitPriceMods, lWinInfos and lGaInfos need at least iWindowCount entries, and lWsInfos
	''' needs at least iWindowsetCount entries, or indexing throws; an iWindowCount of zero or less
	''' skips the loop and changes nothing.
	''' </summary>
	<WeltaRia.JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB8_S91(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' Holds the value written to the container, so for '+' rules it is the running total after
		' adding, for '=' rules the new value, and for the '/' rule the quotient.
		Dim dPrice As Single
		' Holds what this rule itself contributed (the looked-up or custom price, or the divisor)
		' and is passed to AddPricingHistory next to the resulting dPrice.
		Dim dOrgPrice As Single
		Dim strSearchText As String
		Dim strSearchCondition As String
		Dim strSearch As String
		' Reused by every rule block: each block overwrites it from scratch before deciding
		' whether to price its item, so no result carries over between blocks.
		Dim bCondition As Boolean
		Dim oPriceContainer As PriceModContainer
		Dim oWindowSetInfo As WindowSetInfo_PB8 = Nothing
		Dim oWindowInfo As WindowInfo_PB8
		Dim i As Integer
		Dim oGaInfo As GrilleAppInfo_PB8
		Dim iWinSetIndex As Integer

		'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
		'Start building Window Price Modifiers

		For i = 0 To iWindowCount - 1

			' The same index i selects the container, the window info and the grille info, so the
			' three arrays must be kept in the same window order.
			oPriceContainer = m_lUnitPriceMods(i)
			oWindowInfo = lWinInfos(i)
			oGaInfo = lGaInfos(i)
			' Takes the first window set whose Windows collection contains this window and stops
			' searching there; later sets are not checked.
			For iWinSetIndex = 0 To iWindowsetCount - 1
				If lWsInfos(iWinSetIndex).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
					oWindowSetInfo = lWsInfos(iWinSetIndex)
					Exit For
				End If
			Next

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Sash Hardware pricing
			'Price Mod Formulas
			bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTAward AndAlso oWindowInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' Each step ANDs onto the previous result, and AndAlso short-circuits, so the answer
			' comparison and IsVisible on a later question run only while everything before it
			' still holds.
			bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
			bCondition = (bCondition AndAlso oWindowInfo.QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = "2 Per Bottom Sash" AndAlso IsVisible(oWindowInfo.Q140_HardwareAccessories_SashLiftHandleQuantity))
			If bCondition Then
				' A CFNotSet flag that is still True means the custom condition has not been
				' evaluated for this window; the first block to reach it calls CustomCondition
				' once, stores the result in CF_IsSubUnitIncludedSash and clears the flag, so
				' later blocks reuse the stored value.
				If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
					oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
				End If
				bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				' The condition is negated here, so this branch needs the window not to be vinyl.
				bCondition = Not oWindowInfo.CF_IsVinyl
			End If
			' Each 'If Not bCondition' block tries the next alternative only when every earlier
			' one failed, which makes the chain an OR of the branches; the first branch that holds
			' decides the outcome.
			If Not bCondition Then
				bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTClad AndAlso oWindowInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
				bCondition = (bCondition AndAlso oWindowInfo.QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = "2 Per Bottom Sash" AndAlso IsVisible(oWindowInfo.Q140_HardwareAccessories_SashLiftHandleQuantity))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
						oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = Not oWindowInfo.CF_IsVinyl
				End If
			End If
			' The Magnum and Old World Classic branches drop the handle-quantity and vinyl checks
			' and need only a non-"No" handle answer plus the sub-unit sash condition.
			If Not bCondition Then
				bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTAward AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "Magnum" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
						oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
				End If
			End If
			If Not bCondition Then
				bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTClad AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "Magnum" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
						oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
				End If
			End If
			If Not bCondition Then
				bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTAward AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
						oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
				End If
			End If
			If Not bCondition Then
				bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTClad AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
						oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
				End If
			End If
			' This last alternative has no product-type or model check; it requires two handles
			' per bottom sash together with the pocket-window, sub-unit sash and not-vinyl
			' conditions, each evaluated only if the one before it held.
			If Not bCondition Then
				bCondition = (oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
				bCondition = (bCondition AndAlso oWindowInfo.QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = "2 Per Bottom Sash" AndAlso IsVisible(oWindowInfo.Q140_HardwareAccessories_SashLiftHandleQuantity))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsPocketWindow Then
						oWindowInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsPocketWindow = False
					End If
					bCondition = oWindowInfo.CF_IsPocketWindow
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
						oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = Not oWindowInfo.CF_IsVinyl
				End If
			End If
			If bCondition Then

				' The handle answer is passed as the search condition and the handle colour answer
				' as the search text, so the lookup varies by both.
				strSearchCondition = oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = oWindowInfo.QV118_HardwareAccessories_SashLiftHandleColorAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - DH-SH Bottom Lift Handles Add 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				' The looked-up price is doubled before it is added. For example, a lookup of 12.5
				' gives 25; with an existing "Lift Handle" value of 0 the container then holds 25,
				' and 25 is logged as both the result and the contribution.
				dPrice = (2 * dPrice)
				dOrgPrice = dPrice
				' Adds to any "Lift Handle" value already in the container rather than replacing
				' it.
				dPrice = dPrice + oPriceContainer.GetPriceModValue("Lift Handle")
				oPriceContainer.SetPriceModValue("Lift Handle", dPrice)

				AddPricingHistory("Lift Handle", dPrice, i, -1, -1 _
						, -1, "+", 87314, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Sash Hardware pricing
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' Majesta units need only a non-"No" handle answer and the sub-unit sash condition,
			' with no product-type, quantity or vinyl check.
			bCondition = (bCondition AndAlso oWindowInfo.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(oWindowInfo.Q139_HardwareAccessories_BottomSashLiftHandles))
			If bCondition Then
				If oWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
					oWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
				End If
				bCondition = oWindowInfo.CF_IsSubUnitIncludedSash
			End If
			If bCondition Then

				' This lookup is keyed by the unit's pricing-lookup answer instead of the handle
				' answer, and it passes an empty search text.
				strSearchCondition = oWindowInfo.QV16_Unit_PricingLookupAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - Majesta Lift Handles Add 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				' Replaces the value instead of adding to it. The fallback branch above has no
				' model check, so a Majesta window can also satisfy it; in that case this
				' assignment discards the doubled amount written just before.
				oPriceContainer.SetPriceModValue("Lift Handle", dPrice)

				AddPricingHistory("Lift Handle", dPrice, i, -1, -1 _
						, -1, "=", 87315, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Sash Hardware pricing
			'Price Mod Formulas
			bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTAward AndAlso oWindowInfo.QV141_HardwareAccessories_SashLimitClipsAnswer <> "None" AndAlso IsVisible(oWindowInfo.Q141_HardwareAccessories_SashLimitClips))
			' Limit clips are priced only for Award or Clad windows that are not vinyl; the vinyl
			' check runs only once the type and clip answer have matched.
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = Not oWindowInfo.CF_IsVinyl
			End If
			If Not bCondition Then
				bCondition = (oWindowInfo.iPType = WeltaRia.ProductTypes.PTClad AndAlso oWindowInfo.QV141_HardwareAccessories_SashLimitClipsAnswer <> "None" AndAlso IsVisible(oWindowInfo.Q141_HardwareAccessories_SashLimitClips))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = Not oWindowInfo.CF_IsVinyl
				End If
			End If
			If bCondition Then

				strSearchCondition = oWindowInfo.QV141_HardwareAccessories_SashLimitClipsAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - DH-SH Sash Limit Clips Add 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				' Accumulates onto "Sash Limit Clips", so a value already present in the container
				' is kept and increased.
				dPrice = dPrice + oPriceContainer.GetPriceModValue("Sash Limit Clips")
				oPriceContainer.SetPriceModValue("Sash Limit Clips", dPrice)

				AddPricingHistory("Sash Limit Clips", dPrice, i, -1, -1 _
						, -1, "+", 87316, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Sash Hardware pricing
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' Old World Classic units qualify when they are a complete unit, a loose sash or a
			' loose frame; each later custom condition is evaluated only if the earlier ones were
			' false, so its cache flag may still be unset after this block.
			If bCondition Then
				If oWindowInfo.CFNotSet_IsCompleteUnit Then
					oWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsCompleteUnit = False
				End If
				bCondition = oWindowInfo.CF_IsCompleteUnit
			End If
			If Not bCondition Then
				bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseSash Then
						oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseSash = False
					End If
					bCondition = oWindowInfo.CF_IsLooseSash
				End If
			End If
			If Not bCondition Then
				bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseFrame Then
						oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = oWindowInfo.CF_IsLooseFrame
				End If
			End If
			If bCondition Then

				' The chain-and-pulley answer is the search condition, so the lookup depends on
				' which option was chosen.
				strSearchCondition = oWindowInfo.QV142_HardwareAccessories_ChainandPulleyandComplimentaryScrewsAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - Old World DH Chain and Pulley 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				' Adds to "Hardware". The Majesta hardware rule further down replaces "Hardware"
				' instead, but it needs a different model, so within one pass the two never both
				' apply.
				dPrice = dPrice + oPriceContainer.GetPriceModValue("Hardware")
				oPriceContainer.SetPriceModValue("Hardware", dPrice)

				AddPricingHistory("Hardware", dPrice, i, -1, -1 _
						, -1, "+", 87317, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Hardware Price Mods
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' Either Old World Classic or Sterling qualifies; the Sterling test runs only when the
			' model is not Old World Classic.
			If Not bCondition Then
				bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			End If
			If bCondition Then

				' The window's series ID, converted to text, is the search condition and the
				' ogee-lug answer is the search text.
				strSearchCondition = CStr(oWindowInfo.iSeriesID) ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = oWindowInfo.QV143_HardwareAccessories_OgeeLugsAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = String.Empty
				' The search name is empty, and a numeric key string goes in the argument position
				' where the named lookups pass "0".
				dPrice = DataAccess.LookupPricingAttr(strSearch, "1788", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				dPrice = dPrice + oPriceContainer.GetPriceModValue("Ogee Lugs")
				oPriceContainer.SetPriceModValue("Ogee Lugs", dPrice)

				AddPricingHistory("Ogee Lugs", dPrice, i, -1, -1 _
						, -1, "+", 87318, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' A visible Sterling unit with ogee lugs set to "Yes" and the K-Kron2 exterior sash
			' finish also meets the block above, so it gets both lookups added into "Ogee Lugs".
			bCondition = (bCondition AndAlso oWindowInfo.QV143_HardwareAccessories_OgeeLugsAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q143_HardwareAccessories_OgeeLugs))
			bCondition = (bCondition AndAlso oWindowInfo.QV144_SpeciesFinishColor_ExteriorSashFinishAnswer = "K-Kron2" AndAlso IsVisible(oWindowInfo.Q144_SpeciesFinishColor_ExteriorSashFinish))
			If bCondition Then

				strSearchCondition = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = String.Empty
				' The lookup passes an empty name, condition and text, so its result does not
				' depend on any answer for this window.
				dPrice = DataAccess.LookupPricingAttr(strSearch, "1802", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				' Adds on top of the amount the previous block just wrote, so the two ogee-lug
				' contributions accumulate.
				dPrice = dPrice + oPriceContainer.GetPriceModValue("Ogee Lugs")
				oPriceContainer.SetPriceModValue("Ogee Lugs", dPrice)

				AddPricingHistory("Ogee Lugs", dPrice, i, -1, -1 _
						, -1, "+", 87319, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Hardware Price Mods
			'Price Mod Formulas
			If oWindowInfo.CFNotSet_IsVinyl Then
				' Shares the cached vinyl flag with the earlier blocks, so
				' CustomCondition("IsVinyl") runs here only if no earlier block for this window
				' needed it.
				oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
				oWindowInfo.CFNotSet_IsVinyl = False
			End If
			bCondition = oWindowInfo.CF_IsVinyl
			If bCondition Then
				' The price comes from the named custom value function instead of a table lookup,
				' and it replaces any earlier "Nite Latch" value.
				dPrice = CustomValue("ReturnNiteLatchPrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Nite Latch", dPrice)

				AddPricingHistory("Nite Latch", dPrice, i, -1, -1 _
						, -1, "=", 87320, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			bCondition = True
			' This block always applies, so every window gets its "Window Opening Control Device"
			' value replaced by the custom value and gets a history entry, even when that value is
			' zero.
			If bCondition Then
				dPrice = CustomValue("ReturnFallProtectionDevicePrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Window Opening Control Device", dPrice)

				AddPricingHistory("Window Opening Control Device", dPrice, i, -1, -1 _
						, -1, "=", 87321, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Hardware Price Mods
			'Price Mod Formulas
			If oWindowInfo.CFNotSet_IsVinyl Then
				oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
				oWindowInfo.CFNotSet_IsVinyl = False
			End If
			' Reads the vinyl result cached by the block above, so no further CustomCondition call
			' is made here.
			bCondition = oWindowInfo.CF_IsVinyl
			If bCondition Then
				dPrice = CustomValue("ReturnTopSashHandlePrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Top Sash Handle", dPrice)

				AddPricingHistory("Top Sash Handle", dPrice, i, -1, -1 _
						, -1, "=", 87322, dOrgPrice, False)
				' The same vinyl condition also prices the sash limiter, which is written under
				' its own modifier name with its own history entry.
				dPrice = CustomValue("ReturnSashLimiterPrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Sash Limiter", dPrice)

				AddPricingHistory("Sash Limiter", dPrice, i, -1, -1 _
						, -1, "=", 87323, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV145_HardwareAccessories_FixedSashAnswer <> "None" AndAlso IsVisible(oWindowInfo.Q145_HardwareAccessories_FixedSash))
			' Fixed sash needs an answer other than "None", then the double-hung condition, then
			' the Forgent condition, each custom condition evaluated only if the previous step
			' held.
			If bCondition Then
				If oWindowInfo.CFNotSet_IsDoubleHung Then
					oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsDoubleHung = False
				End If
				bCondition = oWindowInfo.CF_IsDoubleHung
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsForgent Then
					oWindowInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsForgent = False
				End If
				bCondition = oWindowInfo.CF_IsForgent
			End If
			If bCondition Then
				dPrice = CustomValue("ReturnFixedSashPrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Fixed Sash", dPrice)

				AddPricingHistory("Fixed Sash", dPrice, i, -1, -1 _
						, -1, "=", 87324, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			If oWindowInfo.CFNotSet_IsLatitude Then
				oWindowInfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
				oWindowInfo.CFNotSet_IsLatitude = False
			End If
			' When the Latitude condition holds, two separate modifiers are set from two custom
			' value functions, each replacing its earlier value and logged on its own.
			bCondition = oWindowInfo.CF_IsLatitude
			If bCondition Then
				dPrice = CustomValue("ReturnBalanceCoverPrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Balance Cover", dPrice)

				AddPricingHistory("Balance Cover", dPrice, i, -1, -1 _
						, -1, "=", 87325, dOrgPrice, False)
				dPrice = CustomValue("ReturnPassThruPrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Pass Thru", dPrice)

				AddPricingHistory("Pass Thru", dPrice, i, -1, -1 _
						, -1, "=", 87326, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Hardware Price Mods
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' The Majesta rule prices only an answer of exactly "Yes" and only when the 4500
			' condition is false.
			bCondition = (bCondition AndAlso oWindowInfo.QV146_HardwareAccessories_CustodialLockAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q146_HardwareAccessories_CustodialLock))
			If bCondition Then
				If oWindowInfo.CFNotSet_Is4500 Then
					oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_Is4500 = False
				End If
				bCondition = Not oWindowInfo.CF_Is4500
			End If
			If bCondition Then

				' The custodial-lock answer is the search condition, so the lookup row follows the
				' answer given.
				strSearchCondition = oWindowInfo.QV146_HardwareAccessories_CustodialLockAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - Majesta Custodial\Rosette Lock 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Custodial Lock", dPrice)

				AddPricingHistory("Custodial Lock", dPrice, i, -1, -1 _
						, -1, "=", 87327, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' Mirrors the Majesta rule for every other visible model. Both rules need "Yes" and
			' split on the model, so at most one of them applies to a window.
			bCondition = (bCondition AndAlso oWindowInfo.QV146_HardwareAccessories_CustodialLockAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q146_HardwareAccessories_CustodialLock))
			If bCondition Then
				If oWindowInfo.CFNotSet_Is4500 Then
					oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_Is4500 = False
				End If
				bCondition = Not oWindowInfo.CF_Is4500
			End If
			If bCondition Then

				strSearchCondition = oWindowInfo.QV146_HardwareAccessories_CustodialLockAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - CS-AW Custodial Lock 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Custodial Lock", dPrice)

				AddPricingHistory("Custodial Lock", dPrice, i, -1, -1 _
						, -1, "=", 87328, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Hardware Price Mods
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV146_HardwareAccessories_CustodialLockAnswer = "Yes - Keyed Alike" AndAlso IsVisible(oWindowInfo.Q146_HardwareAccessories_CustodialLock))
			' Only the "Yes - Keyed Alike" answer reaches this rule, and it requires the 4500
			' condition to be true. It therefore never coincides with the two "Yes" rules above,
			' and each of the three replaces "Custodial Lock".
			If bCondition Then
				If oWindowInfo.CFNotSet_Is4500 Then
					oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_Is4500 = False
				End If
				bCondition = oWindowInfo.CF_Is4500
			End If
			If bCondition Then

				strSearchCondition = oWindowInfo.QV146_HardwareAccessories_CustodialLockAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - 4500 Custodial Lock 2014"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				oPriceContainer.SetPriceModValue("Custodial Lock", dPrice)

				AddPricingHistory("Custodial Lock", dPrice, i, -1, -1 _
						, -1, "=", 87329, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' A Majesta unit qualifies when its lock answer is anything other than "Top and Bottom
			' Locks", or when its check-rail lock count is anything other than "0".
			bCondition = (bCondition AndAlso oWindowInfo.QV147_HardwareAccessories_HoppeLockAnswer <> "Top and Bottom Locks" AndAlso IsVisible(oWindowInfo.Q147_HardwareAccessories_HoppeLock))
			If Not bCondition Then
				bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV148_HardwareAccessories_AmountofCheckRailLocksAnswer <> "0" AndAlso IsVisible(oWindowInfo.Q148_HardwareAccessories_AmountofCheckRailLocks))
			End If
			If bCondition Then
				dPrice = CustomValue("ReturnMajestaHardwarePrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
				dOrgPrice = dPrice
				' Replaces "Hardware" with the Majesta custom value, discarding anything the
				' container already held under that name.
				oPriceContainer.SetPriceModValue("Hardware", dPrice)

				AddPricingHistory("Hardware", dPrice, i, -1, -1 _
						, -1, "=", 87330, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'This annotation marks the start of Hardware Price Mods
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer <> "XL Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' Any visible model except XL Sterling qualifies on a "Yes" Class 5 balance answer
			' alone; XL Sterling units go through the stricter alternative below.
			bCondition = (bCondition AndAlso oWindowInfo.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q149_HardwareAccessories_Class5Balance))
			If Not bCondition Then
				bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q149_HardwareAccessories_Class5Balance))
				' An XL Sterling unit must be a loose jambliner and must not be flagged
				' all-without-balances, left-with-balances or right-with-balances, each condition
				' evaluated only while the previous one held.
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseJambliner Then
						oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseJambliner = False
					End If
					bCondition = oWindowInfo.CF_IsLooseJambliner
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSUAllwithoutBalances Then
						oWindowInfo.CF_IsSUAllwithoutBalances = CustomCondition("IsSUAllwithoutBalances", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSUAllwithoutBalances = False
					End If
					bCondition = Not oWindowInfo.CF_IsSUAllwithoutBalances
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSULeftwithBalances Then
						oWindowInfo.CF_IsSULeftwithBalances = CustomCondition("IsSULeftwithBalances", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSULeftwithBalances = False
					End If
					bCondition = Not oWindowInfo.CF_IsSULeftwithBalances
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSURightwithBalances Then
						oWindowInfo.CF_IsSURightwithBalances = CustomCondition("IsSURightwithBalances", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSURightwithBalances = False
					End If
					bCondition = Not oWindowInfo.CF_IsSURightwithBalances
				End If
			End If
			If bCondition Then

				strSearchCondition = oWindowInfo.QV149_HardwareAccessories_Class5BalanceAnswer ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearchText = String.Empty ' - Search values will be the Alias from the Answers selected in the questionnaire
				strSearch = "Hardware - Class 5 Balance 2017"
				dPrice = DataAccess.LookupPricingAttr(strSearch, "0", strSearchCondition, strSearchText, m_iPriceBookID)
				dOrgPrice = dPrice
				' Replaces "Class 5 Balance" with the looked-up price.
				oPriceContainer.SetPriceModValue("Class 5 Balance", dPrice)

				AddPricingHistory("Class 5 Balance", dPrice, i, -1, -1 _
						, -1, "=", 87331, dOrgPrice, False)
			End If

			'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
			'Price Mod Formulas
			bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
			' An XL Sterling loose-jambliner unit with left-side balances qualifies here; the
			' alternative below covers right-side balances.
			bCondition = (bCondition AndAlso oWindowInfo.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q149_HardwareAccessories_Class5Balance))
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseJambliner Then
					oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseJambliner = False
				End If
				bCondition = oWindowInfo.CF_IsLooseJambliner
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsSULeftwithBalances Then
					oWindowInfo.CF_IsSULeftwithBalances = CustomCondition("IsSULeftwithBalances", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsSULeftwithBalances = False
				End If
				bCondition = oWindowInfo.CF_IsSULeftwithBalances
			End If
			' Both alternatives need left or right balances, and the XL Sterling path of the block
			' above needs neither, so when this block applies it did not set the value in this
			' pass. The division then acts on whatever "Class 5 Balance" the container already
			' held.
			If Not bCondition Then
				bCondition = (oWindowInfo.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model))
				bCondition = (bCondition AndAlso oWindowInfo.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q149_HardwareAccessories_Class5Balance))
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseJambliner Then
						oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseJambliner = False
					End If
					bCondition = oWindowInfo.CF_IsLooseJambliner
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSURightwithBalances Then
						oWindowInfo.CF_IsSURightwithBalances = CustomCondition("IsSURightwithBalances", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSURightwithBalances = False
					End If
					bCondition = oWindowInfo.CF_IsSURightwithBalances
				End If
			End If
			If bCondition Then

				' Builds the divisor 2 from zero, and that divisor is what gets recorded as the
				' rule's own value.
				dPrice = 0
				dPrice = dPrice + 2
				dOrgPrice = dPrice
				' Halves the stored value. For example, a container value of 30 becomes 15, and
				' the history entry records 15 as the result with 2 as the operand.
				dPrice = oPriceContainer.GetPriceModValue("Class 5 Balance") / (dPrice)
				oPriceContainer.SetPriceModValue("Class 5 Balance", dPrice)

				AddPricingHistory("Class 5 Balance", dPrice, i, -1, -1 _
						, -1, "/", 87332, dOrgPrice, False)
			End If

		Next

	End Sub
#End Region
End Class
