' Adjusts each window's named price modifiers during pricing. For each window index it evaluates
' chains of custom product conditions and, when a chain holds, multiplies, copies or adds values
' among the "Screen", "Base Price" and "Interior Laminate" entries of that window's
' PriceModContainer, using factors looked up from the price book. Condition results are cached on
' the WindowInfo_PB8 object through paired CF_ and CFNotSet_ members, so within this method each
' named CustomCondition runs at most once per window and later chains reuse its answer. Each
' change is logged through AddPricingHistory with its own numeric code. The steps inside the loop
' run in a fixed order because the laminate steps read the "Base Price" and "Screen" values that
' the earlier multiplier steps have already adjusted.
Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing

	''' <summary>
	''' The arrays are indexed in parallel: position i of m_lUnitPriceMods, lWinInfos and lGaInfos
	''' belongs to the same window, so each must hold at least iWindowCount entries, and lWsInfos at
	''' least iWindowSetCount. With iWindowCount zero the loop body never runs and nothing changes.
	''' </summary>
	<WeltaRia.JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB8_S148(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer _
		, ByVal oWrap As WeltaRia.AVSAWrapping _
		, ByVal wrapProps As WrapInfo_PB8 _
		, ByVal lWsInfos() As WindowSetInfo_PB8 _
		, ByVal lMullInfos() As MullInfo_PB8 _
		, ByVal lWinInfos() As WindowInfo_PB8 _
		, ByVal lGaInfos() As GrilleAppInfo_PB8 _
		, ByVal lGlassInfos()() As GlassInfo_PB8 _
		, ByVal lSlabInfos()() As SlabInfo_PB8 _
		, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8 _
		)
		' bCondition holds the running result of an AND chain. Each "If bCondition" step narrows
		' it, and each "If Not bCondition" block starts an alternative chain only when the
		' previous one failed, so a rule fires when any one of its chains holds.
		Dim bCondition As Boolean

		' dIndividualCalculatedPrice keeps the raw looked-up factor or source amount before it is
		' combined, so the history entry can show both that input and the new modifier value.
		Dim dIndividualCalculatedPrice As Single
		Dim dAdjUnitPrice As Single

		Dim sLookupAnswer As String
		Dim sLookupRowType As String
		Dim sLookupColumnType As String
		Dim oPriceMods As PriceModContainer
		Dim oWindowInfo As WindowInfo_PB8 = Nothing
		Dim oGrilleAppInfo As GrilleAppInfo_PB8
		' Initialized to Nothing and not reset per window, so if no set contains the current
		' window it keeps the match found for an earlier window.
		Dim oWindowSetInfo As WindowSetInfo_PB8 = Nothing
		'---------------------------------------------------------------------------------------------------
		'Code in this section on: 2009.09.13
		'Milestone: adjust base -
		'---------------------------------------------------------------------------------------------------
		For iIndex As Integer = 0 To iWindowCount - 1
			' The container is read and written in place; every Get/SetPriceModValue below changes
			' this window's modifiers directly, and later steps see earlier steps' results.
			oPriceMods = m_lUnitPriceMods(iIndex)
			oWindowInfo = lWinInfos(iIndex)
			oGrilleAppInfo = lGaInfos(iIndex)

			'---------------------------------------------------------------------------------------------------
			'Code in this section on: 6/23/16
			'Milestone: Each WindowSet contains a collection of Windows and adjust base is being applied
			'FB:6853 Window set should have one spec multiplier applied not one per window.
			'Add code to find the WindowSet it belongs to before proceeding
			'---------------------------------------------------------------------------------------------------
			For iWinSetCount As Integer = 0 To iWindowSetCount - 1
				' Linear search for the first window set whose Windows collection contains this
				' window's oWindow; Exit For stops at the first match, so a window listed in
				' several sets takes the lowest-indexed one.
				If lWsInfos(iWinSetCount).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
					oWindowSetInfo = lWsInfos(iWinSetCount)
					Exit For
				End If
			Next

			'---------------------------------------------------------------------------------------------------
			'Code in this section on: 2015.05.29
			'Milestone: Windows Issue #592 - Casement Loose Sash - Radius Multiplier not added
			'Windows Issue #2110 - Casement DH - Radius Multiplier not added
			'---------------------------------------------------------------------------------------------------
			If oWindowInfo.CFNotSet_IsCasementProduct Then
				' Lazy evaluation: a true CFNotSet_ flag means the condition has not been
				' evaluated for this window yet. The first use calls CustomCondition with this
				' window's price mods and the price book ID, stores the answer in CF_, and clears
				' the flag so every later check reads the cached value. The cached value reflects
				' the modifiers as they were at that first call, not changes made by later steps.
				oWindowInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				oWindowInfo.CFNotSet_IsCasementProduct = False
			End If
			' First Screen rule, chain one: IsCasementProduct, IsLooseFrame, IsStandardRoundTop
			' false, IsStandardVinylSegHead and IsVinyl must all hold; the chain stops evaluating
			' at the first failure.
			bCondition = oWindowInfo.CF_IsCasementProduct
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseFrame Then
					oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseFrame = False
				End If
				bCondition = oWindowInfo.CF_IsLooseFrame
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsStandardRoundTop Then
					oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsStandardRoundTop = False
				End If
				' Negated: a window whose IsStandardRoundTop is true fails the chain here.
				bCondition = Not oWindowInfo.CF_IsStandardRoundTop
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsStandardVinylSegHead Then
					oWindowInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsStandardVinylSegHead = False
				End If
				bCondition = oWindowInfo.CF_IsStandardVinylSegHead
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = oWindowInfo.CF_IsVinyl
			End If
			' Chain two, tried only when chain one failed; identical except that IsLooseScreen
			' replaces IsLooseFrame, and conditions cached by chain one are not re-evaluated. For
			' example, a casement vinyl window with a loose screen, IsStandardVinylSegHead true
			' and IsStandardRoundTop false fails chain one at IsLooseFrame and passes here.
			If Not bCondition Then
				If oWindowInfo.CFNotSet_IsCasementProduct Then
					oWindowInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsCasementProduct = False
				End If
				bCondition = oWindowInfo.CF_IsCasementProduct
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseScreen Then
						oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseScreen = False
					End If
					bCondition = oWindowInfo.CF_IsLooseScreen
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsStandardRoundTop Then
						oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bCondition = Not oWindowInfo.CF_IsStandardRoundTop
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsStandardVinylSegHead Then
						oWindowInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsStandardVinylSegHead = False
					End If
					bCondition = oWindowInfo.CF_IsStandardVinylSegHead
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = oWindowInfo.CF_IsVinyl
				End If
			End If
			If bCondition Then

				' The factor comes from the "Radius Multiplier - Vinyl CS" column of the pricing
				' attribute lookup, keyed by the window's unit pricing lookup answer with an empty
				' row type, and scales the "Screen" modifier. For example a factor of 1.25 and a
				' Screen value of 200 give 250, logged under code 87060 with 1.25 as the
				' individual price.
				sLookupAnswer = oWindowInfo.QV16_Unit_PricingLookupAnswer
				sLookupRowType = String.Empty
				sLookupColumnType = "Radius Multiplier - Vinyl CS"
				dAdjUnitPrice = DataAccess.LookupPricingAttr(sLookupColumnType, "0", sLookupAnswer, sLookupRowType, m_iPriceBookID)
				dIndividualCalculatedPrice = dAdjUnitPrice

				dAdjUnitPrice = dAdjUnitPrice * oPriceMods.GetPriceModValue("Screen")
				oPriceMods.SetPriceModValue("Screen", dAdjUnitPrice)
				' The empty argument positions fall to AddPricingHistory's optional defaults; the
				' number identifies which rule made the change.
				AddPricingHistory("Screen", dAdjUnitPrice, iIndex,, , , , 87060, dIndividualCalculatedPrice)
			End If

			'---------------------------------------------------------------------------------------------------
			'Code in this section on: 2015.06.01
			'Milestone: Windows Issue #248 - Frame Only Multiplier on Sliding Doors Can Be Variable.
			'---------------------------------------------------------------------------------------------------
			If oWindowInfo.CFNotSet_Is4500 Then
				oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				oWindowInfo.CFNotSet_Is4500 = False
			End If
			' Frame-only rule, four alternative chains that all end in IsVinyl: Is4500 false with
			' IsDoor and IsLooseFrame; a "No Glass" unit with Is4500 false and
			' IsSwingingDoorTransom; the same with IsSlidingDoorTransom; or Is4500 false with
			' IsDoorTransom and IsLooseFrame.
			bCondition = Not oWindowInfo.CF_Is4500
			If bCondition Then
				If oWindowInfo.CFNotSet_IsDoor Then
					oWindowInfo.CF_IsDoor = CustomCondition("IsDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsDoor = False
				End If
				bCondition = oWindowInfo.CF_IsDoor
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseFrame Then
					oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseFrame = False
				End If
				bCondition = oWindowInfo.CF_IsLooseFrame
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = oWindowInfo.CF_IsVinyl
			End If
			If Not bCondition Then
				' AndAlso short-circuits, so IsVisible is called only when the glass answer is
				' exactly "No Glass"; the answer alone is not enough if the glass question is
				' hidden.
				bCondition = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
				If bCondition Then
					If oWindowInfo.CFNotSet_Is4500 Then
						oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_Is4500 = False
					End If
					bCondition = Not oWindowInfo.CF_Is4500
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSwingingDoorTransom Then
						oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bCondition = oWindowInfo.CF_IsSwingingDoorTransom
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = oWindowInfo.CF_IsVinyl
				End If
			End If
			If Not bCondition Then
				' The glass test is repeated because bCondition was overwritten by the failed
				' swinging door chain.
				bCondition = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
				If bCondition Then
					If oWindowInfo.CFNotSet_Is4500 Then
						oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_Is4500 = False
					End If
					bCondition = Not oWindowInfo.CF_Is4500
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsSlidingDoorTransom Then
						oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bCondition = oWindowInfo.CF_IsSlidingDoorTransom
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = oWindowInfo.CF_IsVinyl
				End If
			End If
			If Not bCondition Then
				If oWindowInfo.CFNotSet_Is4500 Then
					oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_Is4500 = False
				End If
				bCondition = Not oWindowInfo.CF_Is4500
				If bCondition Then
					If oWindowInfo.CFNotSet_IsDoorTransom Then
						oWindowInfo.CF_IsDoorTransom = CustomCondition("IsDoorTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsDoorTransom = False
					End If
					bCondition = oWindowInfo.CF_IsDoorTransom
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseFrame Then
						oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = oWindowInfo.CF_IsLooseFrame
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = oWindowInfo.CF_IsVinyl
				End If
			End If
			If bCondition Then

				sLookupAnswer = oWindowInfo.QV16_Unit_PricingLookupAnswer
				sLookupRowType = String.Empty
				' VB string literals have no escape sequences, so the backslash is a literal
				' character of the column name and must match the lookup table's column exactly.
				sLookupColumnType = "Frame Only Multiplier - Vinyl SP\HP"
				dAdjUnitPrice = DataAccess.LookupPricingAttr(sLookupColumnType, "0", sLookupAnswer, sLookupRowType, m_iPriceBookID)
				dIndividualCalculatedPrice = dAdjUnitPrice

				' Scales "Base Price" rather than "Screen"; a factor of 0.8 and a base of 500
				' would store 400 under code 87061.
				dAdjUnitPrice = dAdjUnitPrice * oPriceMods.GetPriceModValue("Base Price")
				oPriceMods.SetPriceModValue("Base Price", dAdjUnitPrice)
				AddPricingHistory("Base Price", dAdjUnitPrice, iIndex,, , , , 87061, dIndividualCalculatedPrice)
			End If

			'FB:1453-Pricing for Loose CC DH windows
			If oWindowInfo.CFNotSet_IsCasementProduct Then
				oWindowInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				oWindowInfo.CFNotSet_IsCasementProduct = False
			End If
			' Base Price radius rule: the same chains as the Screen rule above, except that chain
			' two uses IsLooseSash instead of IsLooseScreen, and the factor scales "Base Price". A
			' casement loose-frame window that met the first Screen rule also meets this chain
			' one, so the same table factor is applied to both modifiers.
			bCondition = oWindowInfo.CF_IsCasementProduct
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseFrame Then
					oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseFrame = False
				End If
				bCondition = oWindowInfo.CF_IsLooseFrame
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsStandardRoundTop Then
					oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsStandardRoundTop = False
				End If
				bCondition = Not oWindowInfo.CF_IsStandardRoundTop
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsStandardVinylSegHead Then
					oWindowInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsStandardVinylSegHead = False
				End If
				bCondition = oWindowInfo.CF_IsStandardVinylSegHead
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = oWindowInfo.CF_IsVinyl
			End If
			If Not bCondition Then
				If oWindowInfo.CFNotSet_IsCasementProduct Then
					oWindowInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsCasementProduct = False
				End If
				bCondition = oWindowInfo.CF_IsCasementProduct
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseSash Then
						oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseSash = False
					End If
					bCondition = oWindowInfo.CF_IsLooseSash
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsStandardRoundTop Then
						oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bCondition = Not oWindowInfo.CF_IsStandardRoundTop
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsStandardVinylSegHead Then
						oWindowInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsStandardVinylSegHead = False
					End If
					bCondition = oWindowInfo.CF_IsStandardVinylSegHead
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsVinyl Then
						oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsVinyl = False
					End If
					bCondition = oWindowInfo.CF_IsVinyl
				End If
			End If
			If bCondition Then

				sLookupAnswer = oWindowInfo.QV16_Unit_PricingLookupAnswer
				sLookupRowType = String.Empty
				sLookupColumnType = "Radius Multiplier - Vinyl CS"
				' Same column as the Screen rule, so one table value serves both adjustments; this
				' one is logged under 87062.
				dAdjUnitPrice = DataAccess.LookupPricingAttr(sLookupColumnType, "0", sLookupAnswer, sLookupRowType, m_iPriceBookID)
				dIndividualCalculatedPrice = dAdjUnitPrice

				dAdjUnitPrice = dAdjUnitPrice * oPriceMods.GetPriceModValue("Base Price")
				oPriceMods.SetPriceModValue("Base Price", dAdjUnitPrice)
				AddPricingHistory("Base Price", dAdjUnitPrice, iIndex,, , , , 87062, dIndividualCalculatedPrice)
			End If

			'FB:1551- Radius Multiplier not being added correctly
			If oWindowInfo.CFNotSet_IsLooseFrame Then
				oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
				oWindowInfo.CFNotSet_IsLooseFrame = False
			End If
			' DH radius rule: IsLooseFrame, IsSingleHung, IsStandardRoundTop false,
			' IsStandardVinylSegHead and IsVinyl, with the factor taken from "Radius Multiplier -
			' Vinyl DH". Since each Base Price step multiplies, their relative order does not
			' change the product apart from Single rounding, but all of them must precede the
			' laminate steps that read Base Price.
			bCondition = oWindowInfo.CF_IsLooseFrame
			If bCondition Then
				If oWindowInfo.CFNotSet_IsSingleHung Then
					oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsSingleHung = False
				End If
				bCondition = oWindowInfo.CF_IsSingleHung
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsStandardRoundTop Then
					oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsStandardRoundTop = False
				End If
				bCondition = Not oWindowInfo.CF_IsStandardRoundTop
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsStandardVinylSegHead Then
					oWindowInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsStandardVinylSegHead = False
				End If
				bCondition = oWindowInfo.CF_IsStandardVinylSegHead
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = oWindowInfo.CF_IsVinyl
			End If
			If bCondition Then

				sLookupAnswer = oWindowInfo.QV16_Unit_PricingLookupAnswer
				sLookupRowType = String.Empty
				sLookupColumnType = "Radius Multiplier - Vinyl DH"
				dAdjUnitPrice = DataAccess.LookupPricingAttr(sLookupColumnType, "0", sLookupAnswer, sLookupRowType, m_iPriceBookID)
				dIndividualCalculatedPrice = dAdjUnitPrice

				dAdjUnitPrice = dAdjUnitPrice * oPriceMods.GetPriceModValue("Base Price")
				oPriceMods.SetPriceModValue("Base Price", dAdjUnitPrice)
				AddPricingHistory("Base Price", dAdjUnitPrice, iIndex,, , , , 87063, dIndividualCalculatedPrice)
			End If


			'---------------------------------------------------------------------------------------------------
			'Code in this section on: 5/20/2016
			'Milestone: spec multiplier added - FB:5666
			'---------------------------------------------------------------------------------------------------
			bCondition = oWindowInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso _
					IsVisible(oWindowInfo.Q245_SpeciesFinishColor_InteriorFinish)
			' First laminate rule: interior finish answer "Interior Laminate" with its question
			' visible, IsVinyl, KVWPocketReplacement false, and IsLooseFrameOrSash; when all hold,
			' "Interior Laminate" is set equal to the current Base Price.
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = oWindowInfo.CF_IsVinyl
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_KVWPocketReplacement Then
					oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bCondition = Not oWindowInfo.CF_KVWPocketReplacement
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
					oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
				End If
				bCondition = oWindowInfo.CF_IsLooseFrameOrSash
			End If
			If bCondition Then
				' Read after all Base Price multipliers above; a base of 500 scaled by 0.8 yields
				' 400 here, so Interior Laminate becomes 400.
				dAdjUnitPrice = oPriceMods.GetPriceModValue("Base Price")
				dIndividualCalculatedPrice = dAdjUnitPrice

				oPriceMods.SetPriceModValue("Interior Laminate", dAdjUnitPrice)
				' Passes "=" in the position the multiplier entries leave empty, matching that
				' this step assigns rather than scales.
				AddPricingHistory("Interior Laminate", dAdjUnitPrice, iIndex,, , , "=", 87064, dIndividualCalculatedPrice)
			End If
			' Second laminate rule: the same tests without the KVWPocketReplacement check, so it
			' also fires for pocket replacement units. Their Interior Laminate still holds
			' whatever value it had before this method, since the first rule skipped them.
			bCondition = oWindowInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso _
					IsVisible(oWindowInfo.Q245_SpeciesFinishColor_InteriorFinish)
			If bCondition Then
				If oWindowInfo.CFNotSet_IsVinyl Then
					oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsVinyl = False
				End If
				bCondition = oWindowInfo.CF_IsVinyl
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
					oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
				End If
				bCondition = oWindowInfo.CF_IsLooseFrameOrSash
			End If
			If bCondition Then
				' Adds the current Screen value, already scaled by the first Screen rule if it
				' fired, to Interior Laminate: 400 plus a Screen of 250 gives 650, logged with "+"
				' and 250 as the individual price.
				dAdjUnitPrice = oPriceMods.GetPriceModValue("Screen")
				dIndividualCalculatedPrice = dAdjUnitPrice

				dAdjUnitPrice += oPriceMods.GetPriceModValue("Interior Laminate")
				oPriceMods.SetPriceModValue("Interior Laminate", dAdjUnitPrice)
				AddPricingHistory("Interior Laminate", dAdjUnitPrice, iIndex,, , , "+", 87065, dIndividualCalculatedPrice)
			End If

			'---------------------------------------------------------------------------------------------------
			bCondition = oWindowInfo.iPType = 11 AndAlso oWindowInfo.iSeriesID = 32 AndAlso _
				oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			' Wood laminate rule: three alternative product tests on iPType, iSeriesID and either
			' nominal size or iShape, compared as written, each followed by KVWPocketReplacement
			' false and IsLooseFrameOrSash. The interior finish answer is not tested, so it scales
			' whatever Interior Laminate currently holds.
			If bCondition Then
				If oWindowInfo.CFNotSet_KVWPocketReplacement Then
					oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_KVWPocketReplacement = False
				End If
				bCondition = Not oWindowInfo.CF_KVWPocketReplacement
			End If
			If bCondition Then
				If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
					oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
				End If
				bCondition = oWindowInfo.CF_IsLooseFrameOrSash
			End If
			If Not bCondition Then
				' Tried only when the first product test or its follow-ups failed; this test has
				' no nominal size check.
				bCondition = oWindowInfo.iPType = 17 AndAlso oWindowInfo.iShape = 1 AndAlso oWindowInfo.iSeriesID = 32
				If bCondition Then
					If oWindowInfo.CFNotSet_KVWPocketReplacement Then
						oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bCondition = Not oWindowInfo.CF_KVWPocketReplacement
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
						oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
					End If
					bCondition = oWindowInfo.CF_IsLooseFrameOrSash
				End If
			End If
			If Not bCondition Then
				bCondition = oWindowInfo.iPType = 19 AndAlso oWindowInfo.iShape = 1 AndAlso oWindowInfo.iSeriesID = 32
				If bCondition Then
					If oWindowInfo.CFNotSet_KVWPocketReplacement Then
						oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_KVWPocketReplacement = False
					End If
					bCondition = Not oWindowInfo.CF_KVWPocketReplacement
				End If
				If bCondition Then
					If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
						oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
					End If
					bCondition = oWindowInfo.CF_IsLooseFrameOrSash
				End If
			End If
			If bCondition Then

				sLookupAnswer = oWindowInfo.QV16_Unit_PricingLookupAnswer
				sLookupRowType = String.Empty
				sLookupColumnType = "Wood Laminate - DH-DSL-TSL"
				' Uses the same lookup key as the other rules; only the column differs.
				dAdjUnitPrice = DataAccess.LookupPricingAttr(sLookupColumnType, "0", sLookupAnswer, sLookupRowType, m_iPriceBookID)
				dIndividualCalculatedPrice = dAdjUnitPrice

				dAdjUnitPrice = dAdjUnitPrice * oPriceMods.GetPriceModValue("Interior Laminate")
				' Rounded to one decimal before storing, so the modifier and its history entry
				' both carry the rounded value; for example 640 times a factor of 0.127 gives
				' about 81.28, stored as 81.3.
				dAdjUnitPrice = Round(dAdjUnitPrice, 1)
				oPriceMods.SetPriceModValue("Interior Laminate", dAdjUnitPrice)
				AddPricingHistory("Interior Laminate", dAdjUnitPrice, iIndex,, , , , 87066, dIndividualCalculatedPrice)
			End If

		Next
	End Sub
End Class
