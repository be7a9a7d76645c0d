' Applies two price modifiers to each window of a unit that is a radius window in series 37 and is
' not oversized, driven by chains of answer checks and named custom conditions. For each window
' index it takes the price-mod container, window info and grille info at that index, then finds
' the window set that holds the window. The first rule group covers visible insulated glass: four
' alternative transom chains, any one of which sets "Insulated Glass Deduct" to a dimensional
' lookup. The second rule group covers loose-frame units and visible "No Glass" units: eight
' alternative chains, any one of which adds the same lookup's value onto "Base Price". Custom
' conditions are computed lazily and stored on the window info through paired CF_ and CFNotSet_
' fields, so each is computed only when an earlier test in its chain has passed and is reused
' afterwards.
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.Interface

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

#Region "Single-Type Calculations [WindowMull]"

	''' <summary>
	''' Prices every window from index 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and
	''' lGaInfos must each hold at least iWindowCount elements, and lWsInfos at least
	''' iWindowsetCount. A window count of zero leaves every container untouched.
	''' </summary>
	<JitInPKCaching()>
	Private Sub GeneratePriceMods_PB8_S133(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' Both are Single. sngValueBeforeRounding keeps the raw lookup result for the history
		' record, and curValue carries the value written to the price mod.
		Dim curValue, sngValueBeforeRounding As Single
		Dim oOV As GrilleAppInfo_PB8
		' Holds the result of the rule chain being tested. Every test inside a chain is guarded by
		' it, so a chain stops at its first failing test. After a chain ends, it decides whether
		' the next alternative is tried.
		Dim bDoAction As Boolean
		Dim oCont As PKLibrary.NonCS_Pricing.PriceModContainer
		Dim oWI As WindowInfo_PB8
		' Declared once, outside the window loop. If no window set contains the current window, it
		' keeps the set found for an earlier window, or Nothing for the first window.
		Dim oWS As WindowSetInfo_PB8 = Nothing

		' Each pass reads and writes only the objects at index iWin. The exceptions are oWS and
		' the condition results cached on the window info.
		For iWin As Integer = 0 To iWindowCount - 1
			' CType throws InvalidCastException if the element at this index is not a
			' PriceModContainer. The container is both the target of the price mods and the
			' context handed to each custom condition.
			oCont = CType(m_lUnitPriceMods(iWin), NonCS_Pricing.PriceModContainer)
			oWI = CType(lWinInfos(iWin), WindowInfo_PB8)
			oOV = lGaInfos(iWin)
			'Find the window set this window belongs to - this info should be in the structure but for now just do like this
			For iWindowset As Integer = 0 To iWindowsetCount - 1
				' The first set whose Windows collection contains this window wins, because Exit
				' For stops the search. If two sets held the same window, only the lower index
				' would be used.
				If lWsInfos(iWindowset).windowSet.Windows.Contains(oWI.oWindow) Then
					oWS = lWsInfos(iWindowset)
					Exit For
				End If
			Next

			' Base gate for the first group. AndAlso short-circuits, so IsVisible is only called
			' when the glass answer is exactly "Insulated". The size test is a plain inequality,
			' so any answer other than "Oversized", including an empty one, passes. Example:
			' series 37, radius, size "Standard", glass "Insulated" with its question visible
			' gives True.
			bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
			If (bDoAction) Then
				'./Condition[@Name='IsCasementAwningTransom']
				If (bDoAction) Then
					' Lazy cache. The condition is computed only while its CFNotSet_ flag is True.
					' Clearing the flag afterwards makes later chains in this method, and later
					' reads of the same window info, reuse the stored result.
					If oWI.CFNotSet_IsCasementAwningTransom Then
						' The named condition is evaluated against this window's container and the
						' current price book id. The result is stored on the window info, not in a
						' local.
						oWI.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsCasementAwningTransom = False
					End If
					' The first chain requires the casement/awning transom condition to be True.
					' Every later test in this chain depends on it.
					bDoAction = oWI.CF_IsCasementAwningTransom
				End If
				'./Condition[@Name='IsImpact']
				If (bDoAction) Then
					If oWI.CFNotSet_IsImpact Then
						oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsImpact = False
					End If
					bDoAction = oWI.CF_IsImpact
				End If
				'./Condition[@Name='IsLooseFrameOrSash']
				If (bDoAction) Then
					If oWI.CFNotSet_IsLooseFrameOrSash Then
						oWI.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsLooseFrameOrSash = False
					End If
					' This condition must be False for the chain to continue, so the stored value
					' is negated.
					bDoAction = Not oWI.CF_IsLooseFrameOrSash
				End If
				'./Condition[@Name='IsLooseGlass']
				If (bDoAction) Then
					If oWI.CFNotSet_IsLooseGlass Then
						oWI.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsLooseGlass = False
					End If
					' This condition must also be False for the chain to continue.
					bDoAction = Not oWI.CF_IsLooseGlass
				End If
				'./Condition[@Name='KVWPocketReplacement']
				If (bDoAction) Then
					If oWI.CFNotSet_KVWPocketReplacement Then
						oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_KVWPocketReplacement = False
					End If
					' This is the last test of the casement chain. When it leaves bDoAction True,
					' the three alternatives below are skipped and the deduct is applied.
					bDoAction = Not oWI.CF_KVWPocketReplacement
				End If
			End If
			' Second alternative. It runs only when the casement chain failed, which includes the
			' case where the base gate failed. Because bDoAction was overwritten, the base gate is
			' evaluated again. Example: if IsCasementAwningTransom was False, IsImpact was never
			' computed above, so its CFNotSet_ flag is still True and the call below computes it
			' for the first time.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsDoubleHungTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsDoubleHungTransom Then
							oWI.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsDoubleHungTransom = False
						End If
						' The double-hung transom condition replaces the casement condition. The
						' impact and loose-item tests that follow are the same as in the first
						' chain.
						bDoAction = oWI.CF_IsDoubleHungTransom
					End If
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsLooseFrameOrSash']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseFrameOrSash Then
							oWI.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseFrameOrSash = False
						End If
						bDoAction = Not oWI.CF_IsLooseFrameOrSash
					End If
					'./Condition[@Name='IsLooseGlass']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseGlass Then
							oWI.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseGlass = False
						End If
						bDoAction = Not oWI.CF_IsLooseGlass
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Third alternative. Here IsImpact is tested before the transom type, and the
			' single-hung test comes after the loose-frame and loose-glass tests. If IsImpact is
			' False, IsSingleHungTransom is never computed on this path.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsLooseFrameOrSash']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseFrameOrSash Then
							oWI.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseFrameOrSash = False
						End If
						bDoAction = Not oWI.CF_IsLooseFrameOrSash
					End If
					'./Condition[@Name='IsLooseGlass']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseGlass Then
							oWI.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseGlass = False
						End If
						bDoAction = Not oWI.CF_IsLooseGlass
					End If
					'./Condition[@Name='IsSingleHungTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsSingleHungTransom Then
							oWI.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsSingleHungTransom = False
						End If
						' The single-hung transom condition must be True.
						bDoAction = oWI.CF_IsSingleHungTransom
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Last insulated-glass alternative, the sliding-door transom chain. If it also fails,
			' bDoAction stays False and no deduct is written for this window.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsLooseFrameOrSash']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseFrameOrSash Then
							oWI.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseFrameOrSash = False
						End If
						bDoAction = Not oWI.CF_IsLooseFrameOrSash
					End If
					'./Condition[@Name='IsLooseGlass']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseGlass Then
							oWI.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseGlass = False
						End If
						bDoAction = Not oWI.CF_IsLooseGlass
					End If
					'./Condition[@Name='IsSlidingDoorTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsSlidingDoorTransom Then
							oWI.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsSlidingDoorTransom = False
						End If
						' The sliding-door transom condition must be True.
						bDoAction = oWI.CF_IsSlidingDoorTransom
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Reached when any one of the four insulated-glass chains passed.
			If (bDoAction) Then
				'    Action:  Dimensional Price
				sngValueBeforeRounding = DimensionalLookup(oCont.ContainingUnit, Nothing, DimensionSets.Single_DimSets, False, WeltaRia.Data.RoundFirst.None, "WindquestRadiusTransom-Impact", 0)
				' No rounding step follows the lookup, so curValue equals the raw value. Both are
				' still passed to the history record.
				curValue = sngValueBeforeRounding
				' Assignment, not accumulation. If the lookup returns 25, the mod becomes 25
				' whatever it held before.
				oCont.SetPriceModValue("Insulated Glass Deduct", curValue)
				' "=" records an overwrite. The matching Base Price entry below uses "+".
				AddPricingHistory("Insulated Glass Deduct", curValue, iWin, -1, -1, -1, "=", 87599, sngValueBeforeRounding, False)
			End If
			' The second group starts fresh by reassigning bDoAction, so the first group's outcome
			' does not affect it. One window can receive both the deduct and the Base Price
			' addition. This gate leaves out the glass test.
			bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized"))
			If (bDoAction) Then
				'./Condition[@Name='IsCasementAwningTransom']
				If (bDoAction) Then
					If oWI.CFNotSet_IsCasementAwningTransom Then
						oWI.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsCasementAwningTransom = False
					End If
					bDoAction = oWI.CF_IsCasementAwningTransom
				End If
				'./Condition[@Name='IsImpact']
				If (bDoAction) Then
					If oWI.CFNotSet_IsImpact Then
						oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsImpact = False
					End If
					bDoAction = oWI.CF_IsImpact
				End If
				'./Condition[@Name='IsLooseFrame']
				If (bDoAction) Then
					' IsLooseFrame has its own cache fields, separate from IsLooseFrameOrSash.
					' Here it must be True, whereas the first group required IsLooseFrameOrSash to
					' be False.
					If oWI.CFNotSet_IsLooseFrame Then
						oWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_IsLooseFrame = False
					End If
					bDoAction = oWI.CF_IsLooseFrame
				End If
				'./Condition[@Name='KVWPocketReplacement']
				If (bDoAction) Then
					If oWI.CFNotSet_KVWPocketReplacement Then
						oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
						oWI.CFNotSet_KVWPocketReplacement = False
					End If
					' This chain needs the casement transom, impact and loose-frame conditions all
					' True and the pocket-replacement condition False.
					bDoAction = Not oWI.CF_KVWPocketReplacement
				End If
			End If
			' Double-hung alternative of the loose-frame chain. Conditions already computed by
			' earlier chains for this window come straight from the cache.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized"))
				If (bDoAction) Then
					'./Condition[@Name='IsDoubleHungTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsDoubleHungTransom Then
							oWI.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsDoubleHungTransom = False
						End If
						bDoAction = oWI.CF_IsDoubleHungTransom
					End If
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsLooseFrame']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseFrame Then
							oWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseFrame = False
						End If
						bDoAction = oWI.CF_IsLooseFrame
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Single-hung alternative of the loose-frame chain. Its tests run in the order impact,
			' loose frame, transom type.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized"))
				If (bDoAction) Then
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsLooseFrame']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseFrame Then
							oWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseFrame = False
						End If
						bDoAction = oWI.CF_IsLooseFrame
					End If
					'./Condition[@Name='IsSingleHungTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsSingleHungTransom Then
							oWI.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsSingleHungTransom = False
						End If
						bDoAction = oWI.CF_IsSingleHungTransom
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Sliding-door alternative, the last loose-frame chain.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized"))
				If (bDoAction) Then
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsLooseFrame']
					If (bDoAction) Then
						If oWI.CFNotSet_IsLooseFrame Then
							oWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsLooseFrame = False
						End If
						bDoAction = oWI.CF_IsLooseFrame
					End If
					'./Condition[@Name='IsSlidingDoorTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsSlidingDoorTransom Then
							oWI.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsSlidingDoorTransom = False
						End If
						bDoAction = oWI.CF_IsSlidingDoorTransom
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' The "No Glass" chains begin. They run only when all four loose-frame chains failed.
			If (Not bDoAction) Then
				' These chains need the glass answer "No Glass" with its question visible. Unlike
				' the loose-frame chains, they do not test any loose-frame condition.
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsCasementAwningTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsCasementAwningTransom Then
							oWI.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsCasementAwningTransom = False
						End If
						bDoAction = oWI.CF_IsCasementAwningTransom
					End If
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Double-hung alternative for units with no glass.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsDoubleHungTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsDoubleHungTransom Then
							oWI.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsDoubleHungTransom = False
						End If
						bDoAction = oWI.CF_IsDoubleHungTransom
					End If
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Single-hung alternative for units with no glass.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsSingleHungTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsSingleHungTransom Then
							oWI.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsSingleHungTransom = False
						End If
						bDoAction = oWI.CF_IsSingleHungTransom
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Sliding-door alternative for units with no glass, the last chain of the second
			' group.
			If (Not bDoAction) Then
				bDoAction = ((oWI.iSeriesID = 37 AndAlso oWI.bIsRadius AndAlso oWI.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso (oWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWI.Q23_Glass_Glass)))
				If (bDoAction) Then
					'./Condition[@Name='IsImpact']
					If (bDoAction) Then
						If oWI.CFNotSet_IsImpact Then
							oWI.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsImpact = False
						End If
						bDoAction = oWI.CF_IsImpact
					End If
					'./Condition[@Name='IsSlidingDoorTransom']
					If (bDoAction) Then
						If oWI.CFNotSet_IsSlidingDoorTransom Then
							oWI.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_IsSlidingDoorTransom = False
						End If
						bDoAction = oWI.CF_IsSlidingDoorTransom
					End If
					'./Condition[@Name='KVWPocketReplacement']
					If (bDoAction) Then
						If oWI.CFNotSet_KVWPocketReplacement Then
							oWI.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oCont, m_iPriceBookID))
							oWI.CFNotSet_KVWPocketReplacement = False
						End If
						bDoAction = Not oWI.CF_KVWPocketReplacement
					End If
				End If
			End If
			' Reached when any one of the eight chains in the second group passed. It uses the
			' same lookup table name as the deduct above.
			If (bDoAction) Then
				'    Action:  Dimensional Price
				sngValueBeforeRounding = DimensionalLookup(oCont.ContainingUnit, Nothing, DimensionSets.Single_DimSets, False, WeltaRia.Data.RoundFirst.None, "WindquestRadiusTransom-Impact", 0)
				' As with the deduct, no rounding is applied, so this is the raw lookup value.
				curValue = sngValueBeforeRounding
				' Accumulates onto whatever Base Price the container holds now. Example: a lookup
				' of 40 on a Base Price of 500 gives 540. An assignment to Base Price made after
				' this runs would replace the sum.
				curValue = curValue + oCont.GetPriceModValue("Base Price")
				' Writes the new total back to the same container that was read on the line above.
				oCont.SetPriceModValue("Base Price", curValue)
				' "+" marks an addition. The history receives the new total, 540 in the example,
				' along with the raw lookup value of 40.
				AddPricingHistory("Base Price", curValue, iWin, -1, -1, -1, "+", 87600, sngValueBeforeRounding, False)
			End If
		Next iWin
	End Sub

#End Region

End Class
