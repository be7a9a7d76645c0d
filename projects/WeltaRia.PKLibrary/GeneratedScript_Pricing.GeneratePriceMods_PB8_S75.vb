' Two per-window pricing steps walk the parallel arrays m_lUnitPriceMods, lWinInfos and lGaInfos
' by window index. For each window they test chains of named custom conditions to decide whether
' to write a price modifier. Each condition result comes from CustomCondition the first time it is
' tested while its CFNotSet_ flag is still set, and is then cached in the matching CF_ field of
' the WindowInfo_PB8, so any later test on the same winInfo reuses it. GeneratePriceMods_PB8_S75
' can copy Oversized Venting into Venting and double it, and can set Additional Screen;
' GeneratePriceMods_PB8_S76 can set Venting from a custom value. Every write is paired with an
' AddPricingHistory call carrying the key, value, window index, operator, spec number and operand,
' and because both methods write Venting, the order in which the caller runs them matters.
Imports System
Imports ZALDETIA.DataServices
Imports ZALDETIA.Services
Imports WeltaRiaServices
Imports WeltaRia.PKLibrary.ArrayListExtensions
Imports System.Math
Imports WeltaRia.PKLibrary.MathExtensions

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing
	''' <summary>
	''' Runs once for each window index from 0 to iWindowCount - 1; with iWindowCount of zero
	''' nothing is touched. m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least
	''' iWindowCount entries in the same window order, or the indexing throws. The method has two
	''' independent rules, one for Venting and one for Additional Screen, each with its own group of
	''' alternative condition chains. A window for which no chain holds keeps whatever Venting and
	''' Additional Screen values it already had, since nothing is reset.
	''' </summary>
	<WeltaRia.JitInPKCachingAttribute()>  _
	Private Sub GeneratePriceMods_PB8_S75(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
		Dim dVal As Single
		Dim dValBeforeUserValue As Single
		Dim oWindowset As WindowSetInfo_PB8 = Nothing
		Dim gaInfo As GrilleAppInfo_PB8
		Dim bEvaluatCondition As Boolean
		Dim currUnit As PriceModContainer
		Dim winInfo As WindowInfo_PB8
		'Insert Custom Screen Option 2 or 5 (PB Spec #86897)
		'Since unitVenting value is = Max number of rotating vents, we need to change it from 0 to 1 for rotational vents
		'Default unitVenting value is 1 for Vinyl Casement, Vinyl CasementBay and CasementBow
		For iWinCtr As Integer = 0 To iWindowCount - 1
			' currUnit is the price mod container for this window: the price mods below are
			' written to it, and it is the argument given to every CustomCondition and CustomValue
			' call.
			currUnit = m_lUnitPriceMods(iWinCtr)
			' winInfo is an element of the caller's array, so CF_ values cached on it here stay on
			' it after this call and are seen by GeneratePriceMods_PB8_S76.
			winInfo = lWinInfos(iWinCtr)
			gaInfo = lGaInfos(iWinCtr)
			For iWsCtr As Integer = 0 To iWindowsetCount - 1
				If lWsInfos(iWsCtr).windowSet.Windows.Contains(winInfo.oWindow) Then
					oWindowset = lWsInfos(iWsCtr)
					Exit For
				End If
			Next
			' Cache pattern used for every condition below: while CFNotSet_ is True the condition
			' is evaluated once with CustomCondition, stored in the CF_ field and the flag
			' cleared. The flag is only ever set to False here, so a stored result is not
			' recomputed even if currUnit's price mods change later in this loop.
			If winInfo.CFNotSet_IsInswingFrenchCasement Then
				winInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
				winInfo.CFNotSet_IsInswingFrenchCasement = False
			End If
			' First Venting chain: inswing French casement, not priced as casement, oversized,
			' sub-unit included frame. Each link runs only when the previous one left True, so
			' conditions after the first False are neither evaluated nor cached.
			bEvaluatCondition = winInfo.CF_IsInswingFrenchCasement
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsInswgCSpricedAsCS Then
					winInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsInswgCSpricedAsCS = False
				End If
				' The negation means an inswing French casement that is priced as a casement fails
				' this chain.
				bEvaluatCondition = Not (winInfo.CF_IsInswgCSpricedAsCS)
				'PB Spec #86897
			End If
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsOversized Then
					winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsOversized = False
				End If
				bEvaluatCondition = (winInfo.CF_IsOversized)
			End If
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
					winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
			End If
			' When the first chain failed, a second chain recomputes the flag from scratch: French
			' casement, oversized, not priced as casement, sub-unit included frame. When the first
			' chain held, this block is skipped and its conditions stay unevaluated.
			If Not (bEvaluatCondition) Then
				If winInfo.CFNotSet_IsFrenchCasement Then
					winInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsFrenchCasement = False
				End If
				bEvaluatCondition = winInfo.CF_IsFrenchCasement
				If bEvaluatCondition Then
					If winInfo.CFNotSet_IsOversized Then
						winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsOversized = False
					End If
					bEvaluatCondition = (winInfo.CF_IsOversized)
				End If
				If bEvaluatCondition Then
					If winInfo.CFNotSet_IsFrenchCSpricedAsCS Then
						winInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsFrenchCSpricedAsCS = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsFrenchCSpricedAsCS)
				End If
				If bEvaluatCondition Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
					'PB Spec #86897
				End If
			End If
			' The flag here is the OR of the two chains. Example: a French casement that is not
			' inswing, is oversized, is not priced as casement and has a sub-unit included frame
			' fails the first chain at IsInswingFrenchCasement, passes the second, and so gets the
			' Venting writes.
			If bEvaluatCondition = True Then
				' First write copies the Oversized Venting price mod into Venting; dVal mirrors
				' the value, so the "=" history entry carries the value itself as its operand.
				dValBeforeUserValue = currUnit.GetPriceModValue("Oversized Venting")
				dVal = dValBeforeUserValue
				currUnit.SetPriceModValue("Venting", dValBeforeUserValue)
				AddPricingHistory("Venting", dValBeforeUserValue, iWinCtr, -1, -1, -1, "=", 86897, dVal, False)
				' Second write doubles Venting. The accumulator is reset to 0 and raised to 2 so
				' that dVal holds the multiplier for the "x" history entry, and it is then
				' multiplied by the Venting value just written. Example: Oversized Venting of 1.5
				' gives Venting 1.5 after the first write and 3 after this one. The Double literal
				' 2.0R is narrowed to Single on assignment.
				dValBeforeUserValue = 0
				dValBeforeUserValue += 2.0R
				dVal = dValBeforeUserValue
				dValBeforeUserValue *= currUnit.GetPriceModValue("Venting")
				currUnit.SetPriceModValue("Venting", dValBeforeUserValue)
				AddPricingHistory("Venting", dValBeforeUserValue, iWinCtr, -1, -1, -1, "x", 86898, dVal, False)
			End If
			'Insert Custom Screen Option 2 or 5 (PB Spec #86899)
			bEvaluatCondition = ((winInfo.QV67_HardwareAccessories_ScreenAnswer <> "Prep Only") AndAlso IsVisible(winInfo.Q67_HardwareAccessories_Screen))
			' Both answer comparisons must pass. With the answer "Prep Only" the flag is already
			' False here, and none of this chain's custom conditions are evaluated.
			bEvaluatCondition = (bEvaluatCondition AndAlso (winInfo.QV67_HardwareAccessories_ScreenAnswer <> "No Screen - No Prep") AndAlso IsVisible(winInfo.Q67_HardwareAccessories_Screen))
			' The chain continues with multi-wide casement pricing, casement, not oversized,
			' sub-unit included frame and not VistaLuxe, each tested only while the flag is still
			' True.
			If bEvaluatCondition = True Then
				If winInfo.CFNotSet_MultiWideCasementPricing Then
					winInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_MultiWideCasementPricing = False
				End If
				bEvaluatCondition = winInfo.CF_MultiWideCasementPricing
			End If
			If bEvaluatCondition = True Then
				If winInfo.CFNotSet_IsCasement Then
					winInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsCasement = False
				End If
				bEvaluatCondition = winInfo.CF_IsCasement
			End If
			If bEvaluatCondition = True Then
				If winInfo.CFNotSet_IsOversized Then
					winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsOversized = False
				End If
				bEvaluatCondition = (Not (winInfo.CF_IsOversized))
				'PB Spec #86899
			End If
			If bEvaluatCondition = True Then
				If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
					winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
				'PB Spec #86899
			End If
			If bEvaluatCondition = True Then
				If winInfo.CFNotSet_IsVistaLuxe Then
					winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsVistaLuxe = False
				End If
				bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
			End If
			'PB Spec #86899
			If bEvaluatCondition = False Then
				If winInfo.CFNotSet_MultiWideCasementPricing Then
					winInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_MultiWideCasementPricing = False
				End If
				bEvaluatCondition = winInfo.CF_MultiWideCasementPricing
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVinyl Then
						winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVinyl = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVinyl)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasementBay Then
						winInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementBay = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasementBay
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasementBow Then
						winInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementBow = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasementBow
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasement Then
						winInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasement = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasement
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsOversized Then
						winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsOversized = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsOversized)
					'PB Spec #86899
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
					'PB Spec #86899
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
					'PB Spec #86899
				End If
			End If
			' Third screen chain, tried only if both earlier ones ended False: not vinyl, casement
			' bay, standard-size bay, sub-unit included frame, not VistaLuxe.
			If bEvaluatCondition = False Then
				If winInfo.CFNotSet_IsVinyl Then
					winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsVinyl = False
				End If
				bEvaluatCondition = Not (winInfo.CF_IsVinyl)
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasementBay Then
						winInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementBay = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasementBay
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsStandardSizeBay Then
						winInfo.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardSizeBay = False
					End If
					bEvaluatCondition = winInfo.CF_IsStandardSizeBay
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
					'PB Spec #86899
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
					'PB Spec #86899
				End If
			End If
			' Fourth screen chain mirrors the third for bows: not vinyl, casement bow,
			' standard-size bow, sub-unit included frame, not VistaLuxe. After it, the flag is
			' True when any one of the four screen chains held.
			If bEvaluatCondition = False Then
				If winInfo.CFNotSet_IsVinyl Then
					winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsVinyl = False
				End If
				bEvaluatCondition = Not (winInfo.CF_IsVinyl)
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasementBow Then
						winInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementBow = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasementBow
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsStandardSizeBow Then
						winInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardSizeBow = False
					End If
					bEvaluatCondition = winInfo.CF_IsStandardSizeBow
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
					'PB Spec #86899
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
					'PB Spec #86899
				End If
			End If
			' Additional Screen is set directly to the ReturnExtraVentScreenAdd custom value
			' computed for this unit. Unlike Venting it is not scaled, and its history entry uses
			' "=" with the value itself as the operand.
			If bEvaluatCondition Then
				dValBeforeUserValue = CustomValue("ReturnExtraVentScreenAdd", New CustomPricingValueParam(currUnit, m_iPriceBookID))
				dVal = dValBeforeUserValue
				currUnit.SetPriceModValue("Additional Screen", dValBeforeUserValue)
				AddPricingHistory("Additional Screen", dValBeforeUserValue, iWinCtr, -1, -1, -1, "=", 86899, dVal, False)
			End If
		Next
	End Sub 'GeneratePriceMods_PB8_S75

	''' <summary>
	''' Uses the same per-window walk and parallel-array preconditions as GeneratePriceMods_PB8_S75
	''' and reads and fills the same CF_/CFNotSet_ cache on each winInfo, so a condition already
	''' evaluated there is reused here without another CustomCondition call. Five alternative chains
	''' are tried in turn, each starting only when all earlier ones ended False. If any chain holds,
	''' Venting is set for the window; otherwise it is left as it was.
	''' </summary>
	<WeltaRia.JitInPKCachingAttribute()>  _
	Private Sub GeneratePriceMods_PB8_S76(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
		Dim dVal As Single
		Dim dValBeforeUserValue As Single
		Dim oWindowset As WindowSetInfo_PB8 = Nothing
		Dim gaInfo As GrilleAppInfo_PB8
		Dim bEvaluatCondition As Boolean
		Dim currUnit As PriceModContainer
		Dim winInfo As WindowInfo_PB8
		'Insert Custom Screen Option 2 or 5 (PB Spec #86900)
		'If the unit was converted from forgent to fixed the pricing should act as fixed
		For iWinCtr As Integer = 0 To iWindowCount - 1
			currUnit = m_lUnitPriceMods(iWinCtr)
			winInfo = lWinInfos(iWinCtr)
			gaInfo = lGaInfos(iWinCtr)
			For iWsCtr As Integer = 0 To iWindowsetCount - 1
				If lWsInfos(iWsCtr).windowSet.Windows.Contains(winInfo.oWindow) Then
					oWindowset = lWsInfos(iWsCtr)
					Exit For
				End If
			Next
			' First chain: casement, not forgent, not oversized, sub-unit included frame, not
			' VistaLuxe, and last multi-wide casement pricing. IsCasement is cached here, so
			' testing it again at the start of the next chain costs no further CustomCondition
			' call.
			If winInfo.CFNotSet_IsCasement Then
				winInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
				winInfo.CFNotSet_IsCasement = False
			End If
			bEvaluatCondition = winInfo.CF_IsCasement
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsForgent Then
					winInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsForgent = False
				End If
				bEvaluatCondition = Not (winInfo.CF_IsForgent)
			End If
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsOversized Then
					winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsOversized = False
				End If
				bEvaluatCondition = Not (winInfo.CF_IsOversized)
			End If
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
					winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
			End If
			If bEvaluatCondition Then
				If winInfo.CFNotSet_IsVistaLuxe Then
					winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsVistaLuxe = False
				End If
				bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
			End If
			'PB Spec #86900
			If bEvaluatCondition Then
				If winInfo.CFNotSet_MultiWideCasementPricing Then
					winInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_MultiWideCasementPricing = False
				End If
				bEvaluatCondition = winInfo.CF_MultiWideCasementPricing
			End If
			'PB Spec #86901
			If bEvaluatCondition = False Then
				If winInfo.CFNotSet_IsCasement Then
					winInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsCasement = False
				End If
				bEvaluatCondition = winInfo.CF_IsCasement
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasementBay Then
						winInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementBay = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasementBay
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsCasementBow Then
						winInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementBow = False
					End If
					bEvaluatCondition = winInfo.CF_IsCasementBow
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsOversized Then
						winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsOversized = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsOversized)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVinyl Then
						winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVinyl = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVinyl)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_MultiWideCasementPricing Then
						winInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_MultiWideCasementPricing = False
					End If
					bEvaluatCondition = winInfo.CF_MultiWideCasementPricing
				End If
			End If
			' Third chain, for bays, has no casement, oversized or multi-wide test: casement bay,
			' standard-size bay, sub-unit included frame, not vinyl, not VistaLuxe.
			If bEvaluatCondition = False Then
				If winInfo.CFNotSet_IsCasementBay Then
					winInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsCasementBay = False
				End If
				bEvaluatCondition = winInfo.CF_IsCasementBay
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsStandardSizeBay Then
						winInfo.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardSizeBay = False
					End If
					bEvaluatCondition = winInfo.CF_IsStandardSizeBay
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVinyl Then
						winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVinyl = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVinyl)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
				End If
			End If
			' Fourth chain is the bow counterpart of the third: casement bow, standard-size bow,
			' sub-unit included frame, not vinyl, not VistaLuxe.
			If bEvaluatCondition = False Then
				If winInfo.CFNotSet_IsCasementBow Then
					winInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
					winInfo.CFNotSet_IsCasementBow = False
				End If
				bEvaluatCondition = winInfo.CF_IsCasementBow
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsStandardSizeBow Then
						winInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardSizeBow = False
					End If
					bEvaluatCondition = winInfo.CF_IsStandardSizeBow
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVinyl Then
						winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVinyl = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVinyl)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
				End If
			End If
			If bEvaluatCondition = False Then
				' Fifth chain is the only one here that starts from a question answer.
				' QV20_Unit_HingingAnswer must equal "V" and Q20_Unit_Hinging must be visible, so
				' a hidden hinging question fails it even when the answer is "V". It then requires
				' awning, not forgent, not oversized, oversized awning priced as picture, sub-unit
				' included frame and not VistaLuxe.
				bEvaluatCondition = ((winInfo.QV20_Unit_HingingAnswer = "V") AndAlso IsVisible(winInfo.Q20_Unit_Hinging))
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsAwning Then
						winInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsAwning = False
					End If
					bEvaluatCondition = winInfo.CF_IsAwning
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsForgent Then
						winInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsForgent = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsForgent)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsOversized Then
						winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsOversized = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsOversized)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
						winInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
					End If
					bEvaluatCondition = (winInfo.CF_IsOversizedAwnPricedAsPicture)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
						winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bEvaluatCondition = (winInfo.CF_IsSubUnitIncludedFrame)
				End If
				If bEvaluatCondition = True Then
					If winInfo.CFNotSet_IsVistaLuxe Then
						winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currUnit, m_iPriceBookID))
						winInfo.CFNotSet_IsVistaLuxe = False
					End If
					bEvaluatCondition = Not (winInfo.CF_IsVistaLuxe)
				End If
			End If
			'PB Spec #86901
			If bEvaluatCondition Then
				'PB Spec #86900
				dValBeforeUserValue = CustomValue("ReturnExtraVentHrdwAdd", New CustomPricingValueParam(currUnit, m_iPriceBookID))
				' Venting is written with "=" under spec number 86900, with the custom value as
				' the operand. The Venting chains in GeneratePriceMods_PB8_S75 require oversized,
				' while the bay and bow chains here do not test it, so one window can reach both
				' methods' Venting writes.
				dVal = dValBeforeUserValue
				currUnit.SetPriceModValue("Venting", dValBeforeUserValue)
				AddPricingHistory("Venting", dValBeforeUserValue, iWinCtr, -1, -1, -1, "=", 86900, dVal, False)
			End If
		Next
	End Sub 'GeneratePriceMods_PB8_S76

End Class
