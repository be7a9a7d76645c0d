' Applies trim, casing and sash-only pricing adjustments for one price book step, writes the
' results into price-mod containers and logs each change through AddPricingHistory. Wrap-level
' answers first set or add values in the shared m_CommonPriceMods container. Two passes over the
' windows then change each window's own container in m_lUnitPriceMods, which is indexed in step
' with lWinInfos. Product conditions come from CustomCondition and are cached on the window or
' wrap info through paired CFNotSet_ and CF_ flags, so a condition is asked again only while its
' flag is still set. In the second pass the Base Price adjustments run in a fixed order, and each
' one works on the value left by the one before, so reordering the blocks changes the totals.
Option Strict Off
Option Explicit On

Imports System
Imports ZALDETIA.Data
Imports ZALDETIA.Data.Enumerations
Imports ZALDETIA.LanguageService
Imports ZALDETIA.Services


Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

#Region "Generate functions"
	''' <summary>
	''' Expects lWinInfos, lGaInfos and m_lUnitPriceMods to hold at least iWindowCount entries, and
	''' lWinInfos, lGaInfos and lWsInfos to hold at least one entry each; iWindowsetCount limits the
	''' windowset scan.
	''' </summary>
	<JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB7_S144(ByVal iWindowCount As Integer, _
										   ByVal iMullCount As Integer, _
										   ByVal iWindowsetCount As Integer, _
										   ByVal oWrap As AVSAWrapping, _
										   ByVal wrapProps As WrapInfo_PB7, _
										   ByVal lWsInfos() As WindowSetInfo_PB7, _
										   ByVal lMullInfos() As MullInfo_PB7, _
										   ByVal lWinInfos() As WindowInfo_PB7, _
										   ByVal lGaInfos() As GrilleAppInfo_PB7, _
										   ByVal lGlassInfos()() As GlassInfo_PB7, _
										   ByVal lSlabInfos()() As SlabInfo_PB7, _
										   ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

		' dPrevValue holds the operand recorded with each history entry: the value assigned for
		' "=", the custom amount added for "+", the lookup divisor for "/" and the multiplier for
		' "x".
		Dim dValue, dCustom, dPrevValue As Single
		Dim aga As GrilleAppInfo_PB7
		Dim sLookupResult, sLookupValue, sTablename As String
		Dim bRes As Boolean
		Dim oPriceMods As PriceModContainer
		Dim wInfo As WindowInfo_PB7
		Dim wsInfo As WindowSetInfo_PB7 = Nothing
		Dim iWindowIndex As Integer
		Dim iWindowsetIndex As Integer
		' Before any window loop, window, grille and windowset info point at the first entries; an
		' empty array raises IndexOutOfRangeException here.
		wInfo = lWinInfos(0)
		aga = lGaInfos(0)

		wsInfo = lWsInfos(0)

		' Each wrap-level block runs only when the answer text matches exactly and the question is
		' visible; AndAlso skips the IsVisible call when the answer differs.
		If wrapProps.QV244_CasingJambsTrim_ExteriorCasingAccessoriesAnswer = "Custom Casing" AndAlso IsVisible(wrapProps.Q244_CasingJambsTrim_ExteriorCasingAccessories) Then
			' CustomValue is given the common container and the price book ID, so wrap-level
			' values are computed against the shared container rather than a window's.
			dCustom = CustomValue("ReturnCustomExteriorCasingAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			m_CommonPriceMods.SetPriceModValue("Custom Exterior Casing-Accessory", dCustom)
			AddPricingHistory("Custom Exterior Casing-Accessory", dCustom, -1, -1, -1, -1, "=", 85309, dPrevValue, False)
		End If

		' Must run after the exterior casing block, because it adds to the value that block stored
		' under the same name.
		If wrapProps.QV250_CasingJambsTrim_BackBandAnswer = "Custom Back Band" AndAlso IsVisible(wrapProps.Q250_CasingJambsTrim_BackBand) Then
			dCustom = CustomValue("ReturnCustomBackBandAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			' Accumulates into the casing entry, e.g. 40 stored for custom casing plus 15 for back
			' band gives 55, and the history records "+" with 15; if the casing block did not run,
			' the 15 is added to whatever the container already holds under that name.
			dCustom += m_CommonPriceMods.GetPriceModValue("Custom Exterior Casing-Accessory")
			m_CommonPriceMods.SetPriceModValue("Custom Exterior Casing-Accessory", dCustom)
			AddPricingHistory("Custom Exterior Casing-Accessory", dCustom, -1, -1, -1, -1, "+", 85310, dPrevValue, False)
		End If

		If wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Custom Species Wood Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) Then
			dCustom = CustomValue("ReturnCustomSillAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			m_CommonPriceMods.SetPriceModValue("Custom Species Wood Sill", dCustom)
			AddPricingHistory("Custom Species Wood Sill", dCustom, -1, -1, -1, -1, "=", 85311, dPrevValue, False)
		End If

		If wrapProps.QV251_CasingJambsTrim_SillNosingAnswer = "Custom Sill Nosing" AndAlso IsVisible(wrapProps.Q251_CasingJambsTrim_SillNosing) Then
			dCustom = CustomValue("ReturnCustomSillNosingAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			m_CommonPriceMods.SetPriceModValue("Custom Sill Nosing", dCustom)
			AddPricingHistory("Custom Sill Nosing", dCustom, -1, -1, -1, -1, "=", 85312, dPrevValue, False)
		End If

		' This answer is matched against the bare text "Custom", unlike the longer answer texts
		' checked by the other blocks.
		If wrapProps.QV252_CasingJambsTrim_InteriorCasingAccessoriesAnswer = "Custom" AndAlso IsVisible(wrapProps.Q252_CasingJambsTrim_InteriorCasingAccessories) Then
			dCustom = CustomValue("ReturnCustomInteriorCasingAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			m_CommonPriceMods.SetPriceModValue("Custom Interior Accessory", dCustom)
			AddPricingHistory("Custom Interior Accessory", dCustom, -1, -1, -1, -1, "=", 85313, dPrevValue, False)
		End If

		If wrapProps.QV253_CasingJambsTrim_InstallationMethodAnswer = "Through Frame" AndAlso IsVisible(wrapProps.Q253_CasingJambsTrim_InstallationMethod) Then
			dCustom = CustomValue("ReturnInstallationMethodPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			m_CommonPriceMods.SetPriceModValue("Installation Method", dCustom)
			AddPricingHistory("Installation Method", dCustom, -1, -1, -1, -1, "=", 85314, dPrevValue, False)
		End If

		' First window pass, for frame extension only; it does not run when iWindowCount is 0, and
		' each window writes only to its own container.
		For iWindowIndex = 0 To iWindowCount - 1
			oPriceMods = m_lUnitPriceMods(iWindowIndex)
			wInfo = lWinInfos(iWindowIndex)
			aga = lGaInfos(iWindowIndex)
			' Picks the first windowset whose Windows contains this window; if none does, wsInfo
			' keeps the value it had for the previous window or from index 0.
			For iWindowsetIndex = 0 To iWindowsetCount - 1
				If lWsInfos(iWindowsetIndex).windowSet.Windows.Contains(wInfo.oWindow) Then wsInfo = lWsInfos(iWindowsetIndex) : Exit For
			Next

			' The wrap answer and its visibility are the same for every window, so only the Is4500
			' condition decides which windows get the frame extension.
			If wrapProps.QV254_CasingJambsTrim_FrameExtensionAnswer <> "None" AndAlso IsVisible(wrapProps.Q254_CasingJambsTrim_FrameExtension) Then
				' The condition is evaluated against this window's container and cached on wInfo,
				' so later Is4500 checks on wInfo in this pass reuse it.
				If wInfo.CFNotSet_Is4500 Then
					wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_Is4500 = False
				End If

				If wInfo.CF_Is4500 Then
					dCustom = CustomValue("ReturnFrameExtensionPrice", New CustomPricingValueParam(oPriceMods, m_iPriceBookID))
					dPrevValue = dCustom
					oPriceMods.SetPriceModValue("Frame Extension", dCustom)
					' Per-window history entries pass iWindowIndex in the slot where the common
					' entries pass -1.
					AddPricingHistory("Frame Extension", dCustom, iWindowIndex, -1, -1, -1, "=", 85315, dPrevValue, False)
				End If
			End If
		Next


		' The wrap-level section works from the first entries again, as it did before the first
		' pass.
		wInfo = lWinInfos(0)
		aga = lGaInfos(0)

		wsInfo = lWsInfos(0)

		If wrapProps.QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer = "Yes" AndAlso IsVisible(wrapProps.Q255_CasingJambsTrim_PrepBrickmouldforJchannel) Then
			' IsLatitude is cached on wrapProps rather than on a window and is evaluated against
			' the common container.
			If wrapProps.CFNotSet_IsLatitude Then
				wrapProps.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
				wrapProps.CFNotSet_IsLatitude = False
			End If

			If wrapProps.CF_IsLatitude Then
				sLookupResult = wrapProps.QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer
				sLookupValue = String.Empty
				sTablename = "Vinyl J-channel Prep"
				' At this point the lookup key is the answer text itself, "Yes", from the "Vinyl
				' J-channel Prep" table, and the result is stored as is.
				dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
				dPrevValue = dValue
				m_CommonPriceMods.SetPriceModValue("J-channel Prep", dValue)
				AddPricingHistory("J-channel Prep", dValue, -1, -1, -1, -1, "=", 85316, dPrevValue, False)
			End If
		End If

		' Any answer other than exactly "No" triggers the mull cover charge, as long as the
		' question is visible.
		If wrapProps.QV256_CasingJambsTrim_ShipFactoryMulledMullCoversLooseAnswer <> "No" AndAlso IsVisible(wrapProps.Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose) Then
			dCustom = CustomValue("ReturnMullCoversLoosePrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
			dPrevValue = dCustom
			m_CommonPriceMods.SetPriceModValue("Mull Covers Loose", dCustom)
			AddPricingHistory("Mull Covers Loose", dCustom, -1, -1, -1, -1, "=", 85317, dPrevValue, False)
		End If


		' Second window pass, which adjusts each window's Base Price for sash-only cases; every
		' step reads the Base Price left by the step before it.
		For iWindowIndex = 0 To iWindowCount - 1
			oPriceMods = m_lUnitPriceMods(iWindowIndex)
			wInfo = lWinInfos(iWindowIndex)
			aga = lGaInfos(iWindowIndex)
			For iWindowsetIndex = 0 To iWindowsetCount - 1
				If lWsInfos(iWindowsetIndex).windowSet.Windows.Contains(wInfo.oWindow) Then wsInfo = lWsInfos(iWindowsetIndex) : Exit For
			Next

			' Casement branch: it needs a casement product that is not Forgent, is a loose sash
			' and is vinyl, and it checks the conditions in that order, so later ones are asked
			' only when earlier ones pass.
			If wInfo.CFNotSet_IsCasementProduct Then
				wInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_IsCasementProduct = False
			End If

			If wInfo.CF_IsCasementProduct Then
				If wInfo.CFNotSet_IsForgent Then
					wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsForgent = False
				End If

				If Not wInfo.CF_IsForgent Then
					If wInfo.CFNotSet_IsLooseSash Then
						wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsLooseSash = False
					End If

					If wInfo.CF_IsLooseSash Then
						If wInfo.CFNotSet_IsVinyl Then
							wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
							wInfo.CFNotSet_IsVinyl = False
						End If

						If wInfo.CF_IsVinyl Then
							sLookupResult = wInfo.QV16_Unit_PricingLookupAnswer
							sLookupValue = String.Empty
							sTablename = "Sash Only Divider - Vinyl CS\AW"
							' The divisor comes from the CS\AW table keyed by the unit pricing
							' lookup answer, e.g. a Base Price of 300 with a table value of 2.5
							' gives 120, which Round then adjusts with 1 and RoundNearest before
							' storing; the history records "/" with 2.5.
							dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
							dPrevValue = dValue
							dValue = oPriceMods.GetPriceModValue("Base Price") / dValue
							dValue = Round(dValue, 1, RoundingDirections.RoundNearest)
							oPriceMods.SetPriceModValue("Base Price", dValue)
							AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "/", 85319, dPrevValue, False)
						End If
					End If
				End If
			End If


			' Builds the first group with bRes: not 4500, exterior door, loose sash, vinyl; each
			' If bRes step skips the remaining conditions once one fails, so they are not
			' evaluated.
			If wInfo.CFNotSet_Is4500 Then
				wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_Is4500 = False
			End If
			bRes = Not wInfo.CF_Is4500

			If bRes Then
				If wInfo.CFNotSet_IsExteriorDoor Then
					wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsExteriorDoor = False
				End If
				bRes = wInfo.CF_IsExteriorDoor
			End If

			If bRes Then
				If wInfo.CFNotSet_IsLooseSash Then
					wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsLooseSash = False
				End If
				bRes = wInfo.CF_IsLooseSash
			End If

			If bRes Then
				If wInfo.CFNotSet_IsVinyl Then
					wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsVinyl = False
				End If
				bRes = wInfo.CF_IsVinyl
			End If

			' A second group is tried only when the first fails: not 4500, loose sash, sliding
			' door, vinyl; either group passing leads to the multiplication below.
			If Not bRes Then
				If wInfo.CFNotSet_Is4500 Then
					wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_Is4500 = False
				End If
				bRes = Not wInfo.CF_Is4500

				If bRes Then
					If wInfo.CFNotSet_IsLooseSash Then
						wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsLooseSash = False
					End If
					bRes = wInfo.CF_IsLooseSash
				End If

				If bRes Then
					If wInfo.CFNotSet_IsSlidingDoor Then
						wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsSlidingDoor = False
					End If
					bRes = wInfo.CF_IsSlidingDoor
				End If

				If bRes Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If
					bRes = wInfo.CF_IsVinyl
				End If
			End If

			' This step multiplies rather than divides, and it does not round: a table value of
			' 1.15 and a Base Price of 200 give 230. It also uses the hinging answer as the lookup
			' key instead of the unit pricing lookup answer.
			If bRes Then
				sLookupResult = wInfo.QV20_Unit_HingingAnswer
				sLookupValue = String.Empty
				sTablename = "Sash Only Divider - Vinyl HP\SP"
				dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
				dPrevValue = dValue
				dValue = dValue * oPriceMods.GetPriceModValue("Base Price")
				oPriceMods.SetPriceModValue("Base Price", dValue)
				AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "x", 85320, dPrevValue, False)
			End If

			' Next the code checks whether the panel count multiplier applies: exterior door, not
			' Forgent, loose sash, SUAll, vinyl.
			If wInfo.CFNotSet_IsExteriorDoor Then
				wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_IsExteriorDoor = False
			End If
			bRes = wInfo.CF_IsExteriorDoor

			If bRes Then
				If wInfo.CFNotSet_IsForgent Then
					wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsForgent = False
				End If
				bRes = Not wInfo.CF_IsForgent
			End If

			If bRes Then
				If wInfo.CFNotSet_IsLooseSash Then
					wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsLooseSash = False
				End If
				bRes = wInfo.CF_IsLooseSash
			End If

			If bRes Then
				If wInfo.CFNotSet_IsSUAll Then
					wInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsSUAll = False
				End If
				bRes = wInfo.CF_IsSUAll
			End If

			If bRes Then
				If wInfo.CFNotSet_IsVinyl Then
					wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsVinyl = False
				End If
				bRes = wInfo.CF_IsVinyl
			End If

			' Alternative group, tried only when the first fails: not Forgent, loose sash, sliding
			' door, SUAll, vinyl.
			If Not bRes Then
				If wInfo.CFNotSet_IsForgent Then
					wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsForgent = False
				End If
				bRes = Not wInfo.CF_IsForgent

				If bRes Then
					If wInfo.CFNotSet_IsLooseSash Then
						wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsLooseSash = False
					End If
					bRes = wInfo.CF_IsLooseSash
				End If

				If bRes Then
					If wInfo.CFNotSet_IsSlidingDoor Then
						wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsSlidingDoor = False
					End If
					bRes = wInfo.CF_IsSlidingDoor
				End If

				If bRes Then
					If wInfo.CFNotSet_IsSUAll Then
						wInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsSUAll = False
					End If
					bRes = wInfo.CF_IsSUAll
				End If

				If bRes Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If
					bRes = wInfo.CF_IsVinyl
				End If
			End If

			' Base Price is scaled by the panel count from ReturnNumberPanels, e.g. 3 × 150 = 450,
			' with 3 recorded as the operand.
			If bRes Then
				dValue = CustomValue("ReturnNumberPanels", New CustomPricingValueParam(oPriceMods, m_iPriceBookID))
				dPrevValue = dValue
				dValue = dValue * oPriceMods.GetPriceModValue("Base Price")
				oPriceMods.SetPriceModValue("Base Price", dValue)
				AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "x", 85321, dPrevValue, False)
			End If

			' Three alternative groups share one divisor table: double hung, double slider and
			' triple slider, each also needing not Forgent, loose sash and vinyl; a later group is
			' tried only when every earlier one has failed.
			If wInfo.CFNotSet_IsDoubleHung Then
				wInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_IsDoubleHung = False
			End If
			bRes = wInfo.CF_IsDoubleHung

			If bRes Then
				If wInfo.CFNotSet_IsForgent Then
					wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsForgent = False
				End If
				bRes = Not wInfo.CF_IsForgent
			End If

			If bRes Then
				If wInfo.CFNotSet_IsLooseSash Then
					wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsLooseSash = False
				End If
				bRes = wInfo.CF_IsLooseSash
			End If

			If bRes Then
				If wInfo.CFNotSet_IsVinyl Then
					wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsVinyl = False
				End If
				bRes = wInfo.CF_IsVinyl
			End If

			If Not bRes Then
				If wInfo.CFNotSet_IsDoubleSlider Then
					wInfo.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsDoubleSlider = False
				End If
				bRes = wInfo.CF_IsDoubleSlider

				If bRes Then
					If wInfo.CFNotSet_IsForgent Then
						wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsForgent = False
					End If
					bRes = Not wInfo.CF_IsForgent
				End If

				If bRes Then
					If wInfo.CFNotSet_IsLooseSash Then
						wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsLooseSash = False
					End If
					bRes = wInfo.CF_IsLooseSash
				End If

				If bRes Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If
					bRes = wInfo.CF_IsVinyl
				End If
			End If

			' The triple slider group checks Forgent and loose sash before the product type, an
			' order that differs from the two groups before it; the flags it reads are the same
			' cached ones.
			If Not bRes Then
				If wInfo.CFNotSet_IsForgent Then
					wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsForgent = False
				End If
				bRes = Not wInfo.CF_IsForgent

				If bRes Then
					If wInfo.CFNotSet_IsLooseSash Then
						wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsLooseSash = False
					End If
					bRes = wInfo.CF_IsLooseSash
				End If

				If bRes Then
					If wInfo.CFNotSet_IsTripleSlider Then
						wInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsTripleSlider = False
					End If
					bRes = wInfo.CF_IsTripleSlider
				End If

				If bRes Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If
					bRes = wInfo.CF_IsVinyl
				End If
			End If

			' Divides by the DH\SL\TPL table value and rounds the same way as the casement step;
			' if this group or an earlier step already changed Base Price, the division applies to
			' that changed value.
			If bRes Then
				sLookupResult = wInfo.QV16_Unit_PricingLookupAnswer
				sLookupValue = String.Empty
				sTablename = "Sash Only Divider - Vinyl DH\SL\TPL"
				dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
				dPrevValue = dValue
				dValue = oPriceMods.GetPriceModValue("Base Price") / dValue
				dValue = Round(dValue, 1, RoundingDirections.RoundNearest)
				oPriceMods.SetPriceModValue("Base Price", dValue)
				AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "/", 85322, dPrevValue, False)
			End If

			' Single hung branch: loose sash, then single hung, then vinyl, in nested form and
			' without bRes.
			If wInfo.CFNotSet_IsLooseSash Then
				wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_IsLooseSash = False
			End If

			If wInfo.CF_IsLooseSash Then
				If wInfo.CFNotSet_IsSingleHung Then
					wInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsSingleHung = False
				End If

				If wInfo.CF_IsSingleHung Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If

					If wInfo.CF_IsVinyl Then
						sLookupResult = wInfo.QV16_Unit_PricingLookupAnswer
						sLookupValue = String.Empty
						sTablename = "Sash Only Divider - Vinyl SH"
						dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
						dPrevValue = dValue
						dValue = oPriceMods.GetPriceModValue("Base Price") / dValue
						dValue = Round(dValue, 1, RoundingDirections.RoundNearest)
						oPriceMods.SetPriceModValue("Base Price", dValue)
						AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "/", 85323, dPrevValue, False)
					End If
				End If
			End If

			' The basement branch uses the same CS\AW table and key as the casement branch; when
			' both apply, Base Price is divided at each step in turn.
			If wInfo.CFNotSet_IsBasement Then
				wInfo.CF_IsBasement = CustomCondition("IsBasement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_IsBasement = False
			End If

			If wInfo.CF_IsBasement Then
				If wInfo.CFNotSet_IsLooseSash Then
					wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsLooseSash = False
				End If

				If wInfo.CF_IsLooseSash Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If

					If wInfo.CF_IsVinyl Then
						sLookupResult = wInfo.QV16_Unit_PricingLookupAnswer
						sLookupValue = String.Empty
						sTablename = "Sash Only Divider - Vinyl CS\AW"
						dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
						dPrevValue = dValue
						dValue = oPriceMods.GetPriceModValue("Base Price") / dValue
						dValue = Round(dValue, 1, RoundingDirections.RoundNearest)
						oPriceMods.SetPriceModValue("Base Price", dValue)
						AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "/", 85324, dPrevValue, False)
					End If
				End If
			End If

			' The last pair of groups is loose sash with single slider and vinyl, or loose sash
			' with picture slider and vinyl; the second is checked only when the first fails.
			If wInfo.CFNotSet_IsLooseSash Then
				wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				wInfo.CFNotSet_IsLooseSash = False
			End If
			bRes = wInfo.CF_IsLooseSash

			If bRes Then
				If wInfo.CFNotSet_IsSingleSlider Then
					wInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsSingleSlider = False
				End If
				bRes = wInfo.CF_IsSingleSlider
			End If

			If bRes Then
				If wInfo.CFNotSet_IsVinyl Then
					wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsVinyl = False
				End If
				bRes = wInfo.CF_IsVinyl
			End If

			If Not bRes Then
				If wInfo.CFNotSet_IsLooseSash Then
					wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					wInfo.CFNotSet_IsLooseSash = False
				End If
				bRes = wInfo.CF_IsLooseSash

				If bRes Then
					If wInfo.CFNotSet_IsPictureSlider Then
						wInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsPictureSlider = False
					End If
					bRes = wInfo.CF_IsPictureSlider
				End If

				If bRes Then
					If wInfo.CFNotSet_IsVinyl Then
						wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						wInfo.CFNotSet_IsVinyl = False
					End If
					bRes = wInfo.CF_IsVinyl
				End If
			End If

			' Divides by the SS\PS table value and rounds, the final Base Price change for this
			' window before the loop moves to the next index.
			If bRes Then
				sLookupResult = wInfo.QV16_Unit_PricingLookupAnswer
				sLookupValue = String.Empty
				sTablename = "Sash Only Divider - Vinyl SS\PS"
				dValue = DataAccess.LookupPricingAttr(sTablename, "0", sLookupResult, sLookupValue, m_iPriceBookID)
				dPrevValue = dValue
				dValue = oPriceMods.GetPriceModValue("Base Price") / dValue
				dValue = Round(dValue, 1, RoundingDirections.RoundNearest)
				oPriceMods.SetPriceModValue("Base Price", dValue)
				AddPricingHistory("Base Price", dValue, iWindowIndex, -1, -1, -1, "/", 85325, dPrevValue, False)
			End If

		Next


	End Sub

#End Region
End Class
