' Computes the unit-level and panel-level price modifiers for each window of a PB8 price book, and
' records every value it sets in the pricing history. For each window index it pairs the unit's
' PriceModContainer from m_lUnitPriceMods with the matching WindowInfo_PB8. It then walks that
' unit's PBSash sub-units, pairing each one with a SlabInfo_PB8 from lSlabInfos. Every rule is a
' chain of AndAlso tests on visible question answers, followed by named CustomCondition checks;
' some rules fall back to alternative chains when the first chain fails. Each condition result is
' stored in a CF_ field and its CFNotSet_ flag is cleared, so later rules on the same info object
' reuse it instead of calling CustomCondition again. Matching rules set a named value from
' CustomValue or from a price-book column lookup.
Option Strict Off
Option Explicit On

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing


#Region "PB8 Price Calculation"

	''' <summary>
	''' Arrays are indexed by window from 0 to iWindowCount - 1, and lSlabInfos by window and then
	''' by sash. So m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least iWindowCount
	''' entries, and lWsInfos must hold at least iWindowsetCount entries.
	''' </summary>
	<JitInPKCaching()>
	Private Sub GeneratePriceMods_PB8_S41(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping, wrapProps As WrapInfo_PB8, lWsInfos() As WindowSetInfo_PB8, lMullInfos() As MullInfo_PB8, lWinInfos() As WindowInfo_PB8, lGaInfos() As GrilleAppInfo_PB8, lGlassInfos()() As GlassInfo_PB8, lSlabInfos()() As SlabInfo_PB8, lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' fVal is the value written to a price mod. fReturn keeps the value before rounding and is
		' passed separately to AddPricingHistory, so for rules that do no rounding the two are
		' equal.
		Dim fReturn As Single, fVal As Single
		Dim oGaInfo As GrilleAppInfo_PB8
		Dim sLU As String, sLookupVal As String, sColName As String
		Dim oPMC As PriceModContainer, bApplyPricing As Boolean
		Dim oPMCUnit As PriceModContainer
		Dim oWinInfo As WindowInfo_PB8
		Dim oWindowSetInfo As WindowSetInfo_PB8 = Nothing

#Region "Unit sub-level price mods"

		' One pass per window. Every price mod in the body goes to this window's container or to
		' its PBSash sub-units, and every history entry carries i as the window index.
		For i As Integer = 0 To iWindowCount - 1
			' Run Window level add ons
			oPMCUnit = m_lUnitPriceMods(i)
			oWinInfo = lWinInfos(i)
			oGaInfo = lGaInfos(i)

			' Takes the first window set whose Windows collection contains this window's oWindow.
			' oWindowSetInfo is declared outside the loop, so if no set matches it keeps what an
			' earlier window left there, or Nothing for the first window.
			For j As Integer = 0 To iWindowsetCount - 1
				If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
					oWindowSetInfo = lWsInfos(j)
					Exit For
				End If
			Next

			' Open unit-level adders
			' Open Frame
			bApplyPricing = (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			' Frame rule, first chain: the sash material must be visible and must be neither
			' "Fiberglass" nor "Steel (Fire Rated)". Each comparison is paired with IsVisible, so
			' a hidden Q28 question fails the test even when its answer differs from both values.
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			If bApplyPricing Then
				' Lazy condition cache: CustomCondition runs only while CFNotSet_Is4500 is set.
				' The flag is then cleared, so every later rule for this window reuses CF_Is4500.
				' Window-level conditions are evaluated against the unit container oPMCUnit.
				If oWinInfo.CFNotSet_Is4500 Then
					oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_Is4500 = False
				End If
				' Negated condition: the chain continues only for units that are not Is4500. Once
				' bApplyPricing is False, no later condition in the chain is evaluated, so
				' conditions further down can stay uncached for this window.
				bApplyPricing = Not oWinInfo.CF_Is4500
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsCGIMyQ Then
					oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsCGIMyQ = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsCGIMyQ
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsExteriorDoor Then
					oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsExteriorDoor = False
				End If
				' Required condition rather than a negated one: the first chain needs both
				' IsExteriorDoor and IsLooseFrame to be true.
				bApplyPricing = oWinInfo.CF_IsExteriorDoor
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsLooseFrame Then
					oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseFrame = False
				End If
				bApplyPricing = oWinInfo.CF_IsLooseFrame
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVinyl
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVistaLuxe Then
					oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVistaLuxe = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVistaLuxe
			End If
			' Alternative chain, tried only when the first chain failed, which makes the two
			' chains an OR. It keeps the same material tests and the Is4500 and IsCGIMyQ
			' exclusions, but requires IsCompleteUnit in place of IsLooseFrame. Example: a
			' non-vinyl exterior door that is a complete unit but not a loose frame fails the
			' first chain at IsLooseFrame and passes here.
			If Not bApplyPricing Then
				bApplyPricing = (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
				bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
				If bApplyPricing Then
					' Results cached by the first chain are reused here, so Is4500 and IsCGIMyQ
					' are not evaluated again if the first chain already reached them.
					If oWinInfo.CFNotSet_Is4500 Then
						oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_Is4500 = False
					End If
					bApplyPricing = Not oWinInfo.CF_Is4500
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsCGIMyQ Then
						oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsCGIMyQ = False
					End If
					bApplyPricing = Not oWinInfo.CF_IsCGIMyQ
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsCompleteUnit Then
						oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsCompleteUnit = False
					End If
					bApplyPricing = oWinInfo.CF_IsCompleteUnit
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsExteriorDoor Then
						oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oWinInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bApplyPricing = Not oWinInfo.CF_IsVinyl
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsVistaLuxe Then
						oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVistaLuxe = False
					End If
					bApplyPricing = Not oWinInfo.CF_IsVistaLuxe
				End If
			End If
			' Both chains lead to the same "Frame" value. It comes from the
			' ReturnExteriorDoorFramePrice custom value for this unit and is stored without
			' rounding.
			If bApplyPricing Then
				'sf=ReturnExteriorDoorFramePrice
				fVal = CustomValue("ReturnExteriorDoorFramePrice", New CustomPricingValueParam(oPMCUnit, m_iPriceBookID))
				fReturn = fVal
				oPMCUnit.SetPriceModValue("Frame", fVal)
				' Unit-level history entry, so the sub-unit index and type are -1. Each rule in
				' this method passes its own number (87176 here), and no two rules share one.
				AddPricingHistory("Frame", fVal, i, -1, -1, -1, "=", 87176, fReturn, False)
			End If

			' First frame-only deduct: hinging must be visible and "SDLT", the sash material must
			' not be fiberglass or fire-rated steel, and the frame thickness must not be 2 1/4
			' inches. The doubled quote in that literal stands for one quote character.
			bApplyPricing = (oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV29_Unit_FrameThicknessAnswer <> "2 1/4""" AndAlso IsVisible(oWinInfo.Q29_Unit_FrameThickness))
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsExteriorDoor Then
					oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsExteriorDoor = False
				End If
				bApplyPricing = oWinInfo.CF_IsExteriorDoor
			End If
			' Needs both an exterior door and a loose frame, as the first Frame chain does, but
			' without the Is4500 and IsCGIMyQ exclusions.
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsLooseFrame Then
					oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseFrame = False
				End If
				bApplyPricing = oWinInfo.CF_IsLooseFrame
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVinyl
			End If
			' The amount comes from a price-book column lookup keyed by the unit's pricing lookup
			' answer, with "0" and an empty sLookupVal as the other arguments.
			If bApplyPricing Then
				sLU = oWinInfo.QV16_Unit_PricingLookupAnswer
				sLookupVal = String.Empty
				sColName = "XD Frame Only Deduct Sidelite 2017"
				fVal = DataAccess.LookupPricingAttr(sColName, "0", sLU, sLookupVal, m_iPriceBookID)
				' Negating turns the looked-up amount into a deduction. For example, a lookup of
				' 35.5 becomes -35.5, and that value is kept in fReturn before rounding.
				fVal = fVal * (-1)
				fReturn = fVal
				' Rounded to a 0.05 step in the Up direction. The stored price mod gets the
				' rounded value, while the history gets both it and the unrounded fReturn.
				fVal = Round(fVal, 0.05, RoundingDirections.Up)
				oPMCUnit.SetPriceModValue("Frame Only", fVal)
				AddPricingHistory("Frame Only", fVal, i, -1, -1, -1, "=", 87177, fReturn, False)
			End If

			' Second deduct: the same tests as the SDLT rule, but hinging must be visible and
			' anything other than "SDLT", and IsOneWide is also required. The two rules cannot
			' both match one window.
			bApplyPricing = (oWinInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV29_Unit_FrameThicknessAnswer <> "2 1/4""" AndAlso IsVisible(oWinInfo.Q29_Unit_FrameThickness))
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsExteriorDoor Then
					oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsExteriorDoor = False
				End If
				bApplyPricing = oWinInfo.CF_IsExteriorDoor
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsLooseFrame Then
					oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseFrame = False
				End If
				bApplyPricing = oWinInfo.CF_IsLooseFrame
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsOneWide Then
					oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsOneWide = False
				End If
				bApplyPricing = oWinInfo.CF_IsOneWide
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVinyl
			End If
			If bApplyPricing Then
				sLU = oWinInfo.QV16_Unit_PricingLookupAnswer
				sLookupVal = String.Empty
				' Same negate-then-round sequence as the SDLT deduct, reading a different column.
				sColName = "XD Frame Only Deduct Single Unit 2017"
				fVal = DataAccess.LookupPricingAttr(sColName, "0", sLU, sLookupVal, m_iPriceBookID)
				fVal = fVal * (-1)
				fReturn = fVal
				fVal = Round(fVal, 0.05, RoundingDirections.Up)
				oPMCUnit.SetPriceModValue("Frame Only", fVal)
				AddPricingHistory("Frame Only", fVal, i, -1, -1, -1, "=", 87178, fReturn, False)
			End If

			' Third deduct: it has no hinging test and requires IsTwoWide in place of IsOneWide.
			' It writes the same "Frame Only" name and runs last, so a window that also matched
			' one of the two rules above gets a second SetPriceModValue call under that name.
			bApplyPricing = (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV29_Unit_FrameThicknessAnswer <> "2 1/4""" AndAlso IsVisible(oWinInfo.Q29_Unit_FrameThickness))
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsExteriorDoor Then
					oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsExteriorDoor = False
				End If
				bApplyPricing = oWinInfo.CF_IsExteriorDoor
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsLooseFrame Then
					oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseFrame = False
				End If
				bApplyPricing = oWinInfo.CF_IsLooseFrame
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsTwoWide Then
					oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsTwoWide = False
				End If
				bApplyPricing = oWinInfo.CF_IsTwoWide
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVinyl
			End If
			If bApplyPricing Then
				sLU = oWinInfo.QV16_Unit_PricingLookupAnswer
				sLookupVal = String.Empty
				sColName = "XD Frame Only Deduct Double Unit 2017"
				fVal = DataAccess.LookupPricingAttr(sColName, "0", sLU, sLookupVal, m_iPriceBookID)
				fVal = fVal * (-1)
				fReturn = fVal
				fVal = Round(fVal, 0.05, RoundingDirections.Up)
				oPMCUnit.SetPriceModValue("Frame Only", fVal)
				' Logged under its own number, which keeps it apart from the other two "Frame
				' Only" entries that use the same name.
				AddPricingHistory("Frame Only", fVal, i, -1, -1, -1, "=", 87179, fReturn, False)
			End If
			'Close Frame

			' Close unit-level adders
			' Run Panel-level add ons

			For j As Integer = 0 To oPMCUnit.lSubUnits.Item(SubUnitTypes.PBSash).Count - 1
				' Sub-unit j of type PBSash is paired with lSlabInfos(i)(j). The slab array for
				' this window must therefore follow the container's sash order and hold at least
				' as many entries as there are sashes.
				oPMC = oPMCUnit.lSubUnits.Item(SubUnitTypes.PBSash).Item(j)
				Dim oSlabInfo As SlabInfo_PB8
				oSlabInfo = lSlabInfos(i)(j)

				' Panel rule, first chain, on the slab's own answers: the sash material must not
				' be fiberglass or fire-rated steel, and the panel style must be neither custom
				' panel style. Each test requires its question to be visible.
				bApplyPricing = (oSlabInfo.QV6_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oSlabInfo.Q6_Unit_SashMaterial))
				bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV6_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oSlabInfo.Q6_Unit_SashMaterial))
				bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
				bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_Is4500 Then
						' Slab conditions are cached on the SlabInfo and evaluated against the
						' sash container oPMC. This cache is separate from the window-level cache
						' that uses the same condition names.
						oSlabInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_Is4500 = False
					End If
					bApplyPricing = Not oSlabInfo.CF_Is4500
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsCustomStileRailDoor Then
						oSlabInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
					End If
					' Both chains of this rule require IsCustomStileRailDoor to be false, while
					' the second Panel rule below requires it to be true. At most one of the two
					' "Panel" writes can happen for a given sash.
					bApplyPricing = Not oSlabInfo.CF_IsCustomStileRailDoor
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsExteriorDoor Then
						oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oSlabInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsLooseSash Then
						oSlabInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsLooseSash = False
					End If
					' Needs both IsLooseSash and IsSubUnitIncludedSash, checked on this slab's own
					' cache.
					bApplyPricing = oSlabInfo.CF_IsLooseSash
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
						oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bApplyPricing = oSlabInfo.CF_IsSubUnitIncludedSash
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsVinyl Then
						oSlabInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsVinyl = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsVinyl
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsVistaLuxe Then
						oSlabInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsVistaLuxe = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsVistaLuxe
				End If
				' Fallback chain: IsCompleteUnit takes the place of the IsLooseSash and
				' IsSubUnitIncludedSash pair, and the material, panel-style, exterior-door, vinyl
				' and VistaLuxe tests are unchanged.
				If Not bApplyPricing Then
					bApplyPricing = (oSlabInfo.QV6_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oSlabInfo.Q6_Unit_SashMaterial))
					bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV6_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oSlabInfo.Q6_Unit_SashMaterial))
					bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
					bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
					If bApplyPricing Then
						If oSlabInfo.CFNotSet_Is4500 Then
							oSlabInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
							oSlabInfo.CFNotSet_Is4500 = False
						End If
						bApplyPricing = Not oSlabInfo.CF_Is4500
					End If
					If bApplyPricing Then
						If oSlabInfo.CFNotSet_IsCompleteUnit Then
							oSlabInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
							oSlabInfo.CFNotSet_IsCompleteUnit = False
						End If
						bApplyPricing = oSlabInfo.CF_IsCompleteUnit
					End If
					If bApplyPricing Then
						If oSlabInfo.CFNotSet_IsCustomStileRailDoor Then
							oSlabInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
							oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
						End If
						bApplyPricing = Not oSlabInfo.CF_IsCustomStileRailDoor
					End If
					If bApplyPricing Then
						If oSlabInfo.CFNotSet_IsExteriorDoor Then
							oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
							oSlabInfo.CFNotSet_IsExteriorDoor = False
						End If
						bApplyPricing = oSlabInfo.CF_IsExteriorDoor
					End If
					If bApplyPricing Then
						If oSlabInfo.CFNotSet_IsVinyl Then
							oSlabInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
							oSlabInfo.CFNotSet_IsVinyl = False
						End If
						bApplyPricing = Not oSlabInfo.CF_IsVinyl
					End If
					If bApplyPricing Then
						If oSlabInfo.CFNotSet_IsVistaLuxe Then
							oSlabInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
							oSlabInfo.CFNotSet_IsVistaLuxe = False
						End If
						bApplyPricing = Not oSlabInfo.CF_IsVistaLuxe
					End If
				End If
				If bApplyPricing Then
					'sf=ReturnExteriorDoorPanelPrice
					fVal = CustomValue("ReturnExteriorDoorPanelPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
					fReturn = fVal
					oPMC.SetPriceModValue("Panel", fVal)
					AddPricingHistory("Panel", fVal, i, j, SubUnitTypes.PBSash, -1, "=", 87180, fReturn, False)
				End If

				' Second Panel rule: it has no sash-material test, excludes IsCGIMyQ and requires
				' IsCustomStileRailDoor. It still rejects both custom panel styles and needs an
				' exterior door with a sub-unit-included sash.
				bApplyPricing = (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
				bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_Is4500 Then
						oSlabInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_Is4500 = False
					End If
					bApplyPricing = Not oSlabInfo.CF_Is4500
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsCGIMyQ Then
						oSlabInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsCGIMyQ = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsCGIMyQ
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsCustomStileRailDoor Then
						oSlabInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
					End If
					bApplyPricing = oSlabInfo.CF_IsCustomStileRailDoor
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsExteriorDoor Then
						oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oSlabInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
						oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bApplyPricing = oSlabInfo.CF_IsSubUnitIncludedSash
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsVinyl Then
						oSlabInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsVinyl = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsVinyl
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsVistaLuxe Then
						oSlabInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsVistaLuxe = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsVistaLuxe
				End If
				If bApplyPricing Then
					'sf=ReturnExteriorDoorPanelPrice
					fVal = CustomValue("ReturnExteriorDoorPanelPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
					fReturn = fVal

					oPMC.SetPriceModValue("Panel", fVal)

					' Uses the same custom value as the first Panel rule, but is logged under
					' 87182 instead of 87180.
					AddPricingHistory("Panel", fVal, i, j, SubUnitTypes.PBSash, -1, "=", 87182, fReturn, False)
				End If
			Next

			' Custom Panel Style cascade on the unit's Q30 answer, where each later block runs
			' only if every earlier block failed. First block: a visible Fiberglass material with
			' the "Custom WoodGrain" style, on an exterior door that is not VistaLuxe.
			bApplyPricing = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
			bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV30_Unit_PanelStyleAnswer = "Custom WoodGrain" AndAlso IsVisible(oWinInfo.Q30_Unit_PanelStyle))
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsExteriorDoor Then
					oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsExteriorDoor = False
				End If
				bApplyPricing = oWinInfo.CF_IsExteriorDoor
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVistaLuxe Then
					oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVistaLuxe = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVistaLuxe
			End If
			' Same as the WoodGrain block, but for the "Custom Smooth" style.
			If Not bApplyPricing Then
				bApplyPricing = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
				bApplyPricing = bApplyPricing AndAlso (oWinInfo.QV30_Unit_PanelStyleAnswer = "Custom Smooth" AndAlso IsVisible(oWinInfo.Q30_Unit_PanelStyle))
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsExteriorDoor Then
						oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oWinInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsVistaLuxe Then
						oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVistaLuxe = False
					End If
					bApplyPricing = Not oWinInfo.CF_IsVistaLuxe
				End If
			End If
			' The two custom panel style answers, with or without glass, try the same
			' exterior-door and not-VistaLuxe test, without any material requirement.
			If Not bApplyPricing Then
				bApplyPricing = (oWinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass" AndAlso IsVisible(oWinInfo.Q30_Unit_PanelStyle))
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsExteriorDoor Then
						oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oWinInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsVistaLuxe Then
						oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVistaLuxe = False
					End If
					bApplyPricing = Not oWinInfo.CF_IsVistaLuxe
				End If
			End If
			If Not bApplyPricing Then
				bApplyPricing = (oWinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/o Glass" AndAlso IsVisible(oWinInfo.Q30_Unit_PanelStyle))
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsExteriorDoor Then
						oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oWinInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oWinInfo.CFNotSet_IsVistaLuxe Then
						oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVistaLuxe = False
					End If
					bApplyPricing = Not oWinInfo.CF_IsVistaLuxe
				End If
			End If
			' These two bare checks repeat the panel-style tests with no condition attached. A
			' visible "Custom Panel Style w/ Glass" or "w/o Glass" answer therefore enables the
			' price even for a unit that is not an exterior door or is VistaLuxe. Example: w/
			' Glass with IsExteriorDoor False fails the two blocks above but passes here. Only
			' WoodGrain and Smooth truly depend on the conditions.
			If Not bApplyPricing Then
				bApplyPricing = (oWinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass" AndAlso IsVisible(oWinInfo.Q30_Unit_PanelStyle))
			End If
			If Not bApplyPricing Then
				bApplyPricing = (oWinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/o Glass" AndAlso IsVisible(oWinInfo.Q30_Unit_PanelStyle))
			End If
			If bApplyPricing Then
				'sf=ReturnCustomPanelStyleAddonPrice
				fVal = CustomValue("ReturnCustomPanelStyleAddonPrice", New CustomPricingValueParam(oPMCUnit, m_iPriceBookID))
				fReturn = fVal
				oPMCUnit.SetPriceModValue("Custom Panel Style", fVal)
				AddPricingHistory("Custom Panel Style", fVal, i, -1, -1, -1, "=", 87183, fReturn, False)
			End If

			' Second pass over the same sashes, after the unit's Custom Panel Style price. It
			' rebuilds the pairing with lSlabInfos in the same order as the first pass.
			For j As Integer = 0 To oPMCUnit.lSubUnits.Item(SubUnitTypes.PBSash).Count - 1
				oPMC = oPMCUnit.lSubUnits.Item(SubUnitTypes.PBSash).Item(j)
				Dim oSlabInfo As SlabInfo_PB8
				oSlabInfo = lSlabInfos(i)(j)

				' Panel Packaging requires a visible sash material that is not fiberglass or
				' fire-rated steel, excludes IsCGIMyQ, needs an exterior door with a loose,
				' sub-unit-included sash, and excludes vinyl. It has no panel-style or VistaLuxe
				' test.
				bApplyPricing = (oSlabInfo.QV6_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oSlabInfo.Q6_Unit_SashMaterial))
				bApplyPricing = bApplyPricing AndAlso (oSlabInfo.QV6_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(oSlabInfo.Q6_Unit_SashMaterial))
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsCGIMyQ Then
						oSlabInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsCGIMyQ = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsCGIMyQ
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsExteriorDoor Then
						oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsExteriorDoor = False
					End If
					bApplyPricing = oSlabInfo.CF_IsExteriorDoor
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsLooseSash Then
						oSlabInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsLooseSash = False
					End If
					bApplyPricing = oSlabInfo.CF_IsLooseSash
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
						oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
					End If
					bApplyPricing = oSlabInfo.CF_IsSubUnitIncludedSash
				End If
				If bApplyPricing Then
					If oSlabInfo.CFNotSet_IsVinyl Then
						oSlabInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
						oSlabInfo.CFNotSet_IsVinyl = False
					End If
					bApplyPricing = Not oSlabInfo.CF_IsVinyl
				End If
				If bApplyPricing Then
					'sf=ReturnPanelPackagePrice
					fVal = CustomValue("ReturnPanelPackagePrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
					fReturn = fVal
					oPMC.SetPriceModValue("Panel Packaging", fVal)
					' Recorded against the sash, like the Panel entries, with j and PBSash as the
					' sub-unit index and type.
					AddPricingHistory("Panel Packaging", fVal, i, j, SubUnitTypes.PBSash, -1, "=", 87184, fReturn, False)
				End If
			Next

			' The Astragal rule starts directly with the cached IsExteriorDoor test and has no
			' question-answer gate. So if no earlier rule evaluated that condition for this
			' window, CustomCondition is called here.
			If oWinInfo.CFNotSet_IsExteriorDoor Then
				oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
				oWinInfo.CFNotSet_IsExteriorDoor = False
			End If
			bApplyPricing = oWinInfo.CF_IsExteriorDoor
			' Loose sash and sub-unit-included sash are read from the window's own cache and
			' evaluated against oPMCUnit, not taken from any slab's cached results.
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsLooseSash Then
					oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseSash = False
				End If
				bApplyPricing = oWinInfo.CF_IsLooseSash
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
					oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
				End If
				bApplyPricing = oWinInfo.CF_IsSubUnitIncludedSash
			End If
			If bApplyPricing Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMCUnit, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				bApplyPricing = Not oWinInfo.CF_IsVinyl
			End If
			If bApplyPricing Then
				' The Astragal value is a unit-level custom value, stored without rounding, so
				' fVal and fReturn are equal in the history entry.
				fVal = CustomValue("ReturnAstragalPrice", New CustomPricingValueParam(oPMCUnit, m_iPriceBookID))
				fReturn = fVal
				oPMCUnit.SetPriceModValue("Astragal", fVal)

				AddPricingHistory("Astragal", fVal, i, -1, -1, -1, "=", 87185, fReturn, False)
			End If
		Next

#End Region

		' Close unit-level and above price mods
	End Sub

#End Region

End Class
