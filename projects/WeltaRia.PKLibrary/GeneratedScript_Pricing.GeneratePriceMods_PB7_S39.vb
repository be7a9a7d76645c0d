' Applies two pricing rules to each window in turn: an oversized surcharge and a snapshot of the
' resulting base price. For each window index, the method takes that window's price-mod container,
' window info and grille info, and finds the first window set that holds the window. A chain of
' alternative condition groups then decides whether the Square Foot charge is added to Base Price.
' Custom conditions are evaluated lazily and cached on the window through paired CF_/CFNotSet_
' fields, so each is requested from CustomCondition at most once per window even though many
' groups test it. The surcharge must run before the snapshot, which copies the resulting Base
' Price into a temporary mod for series 32 windows that are neither double-hung bay nor loose
' glass.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.AVSAWrapping.Dimension
Imports WeltaRia.PKLibrary.NonCS_Pricing
Imports WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
	
	<JitInPKCachingAttribute()>  _
	Private Sub GeneratePriceMods_PB7_S39(  _
					ByVal iWindowCount As Integer,  _
					ByVal iMullCount As Integer,  _
					ByVal iWindowsetCount As Integer,  _
					ByVal oWrap As AVSAWrapping,  _
					ByVal wrapProps as WrapInfo_PB7,  _
					ByVal lWsInfos As WindowSetInfo_PB7(),  _
					ByVal lMullInfos As MullInfo_PB7(),  _ 
					ByVal lWinInfos As WindowInfo_PB7(),  _ 
					ByVal lGaInfos as GrilleAppInfo_PB7(), _ 
					ByVal lGlassInfos As GlassInfo_PB7()(), _ 
					ByVal lSlabInfos As SlabInfo_PB7()(), _ 
					ByVal lWoodPanelInfos As WoodPanelInfo_PB7()() )
	
		' v carries the running price value. u21 carries the amount written to pricing history
		' beside it: the added increment for the surcharge rule and the copied value for the
		' snapshot rule.
		Dim   v,   u21 As Single
					
		Dim oGrilleAppInfo As GrilleAppInfo_PB7
		Dim bIsAuto As Boolean
		Dim lPriceModContainer As PriceModContainer
		Dim oWin As WindowInfo_PB7
		Dim iWindow As Integer
		' Declared outside the window loop, so it keeps the previous window's match when a later
		' window belongs to no window set.
		Dim oWS As WindowSetInfo_PB7 = Nothing
		Dim iWinInWs As Integer
		' Windows are processed in index order, each against its own container, window info and
		' grille info.
		For iWindow = 0 To iWindowCount-1 
			' This container supplies the Square Foot and Base Price values, receives the writes
			' below, and is passed into every custom condition for this window.
			lPriceModContainer = m_lUnitPriceMods(iWindow)
			'Interface Design #36 Modification Begin
			oWin = lWinInfos(iWindow)
			oGrilleAppInfo = lGaInfos(iWindow)
			'Interface Design #36 Modification End

			For iWinInWs = 0 To iWindowsetCount-1
				' Linear search in which the first window set whose Windows collection contains
				' this window wins and the search stops.
				If lWsInfos(iWinInWs).windowSet.Windows.Contains(oWin.oWindow) Then
					oWS = lWsInfos(iWinInWs)
					Exit For
				End If
			Next

			' First alternative group: oversized, casement/awning picture, not loose glass,
			' rectangle, vinyl, and not KVW pocket replacement. Each step runs only while bIsAuto
			' is still True, so the cheap answer comparison comes first and a False at any step
			' skips every later CustomCondition call in the group.
			bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
			If bIsAuto Then
				' Lazy cache: CustomCondition is called only while the NotSet flag is True, and
				' clearing the flag afterwards makes every later group reuse the stored result
				' instead of calling again.
				If oWin.CFNotSet_IsCasementAwningPicture Then
					' Each call builds a fresh parameter from this window's container and the
					' price book ID, so the condition is judged against this window's current
					' price mods.
					oWin.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_IsCasementAwningPicture = False
				End If
				bIsAuto = oWin.CF_IsCasementAwningPicture
			End If
			If bIsAuto Then
				If oWin.CFNotSet_IsLooseGlass Then
					oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_IsLooseGlass = False
				End If
				' Negated test, so loose glass disqualifies the group.
				bIsAuto = Not oWin.CF_IsLooseGlass
			End If
			If bIsAuto Then
				If oWin.CFNotSet_IsRectangle Then
					oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_IsRectangle = False
				End If
				bIsAuto = oWin.CF_IsRectangle
			End If
			If bIsAuto Then
				If oWin.CFNotSet_IsVinyl Then
					oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_IsVinyl = False
				End If
				bIsAuto = oWin.CF_IsVinyl
			End If
			If bIsAuto Then
				If oWin.CFNotSet_KVWPocketReplacement Then
					oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_KVWPocketReplacement = False
				End If
				bIsAuto = Not oWin.CF_KVWPocketReplacement
			End If

			' Each later group runs only when every earlier group ended False, so together they
			' form an OR of AND chains. The first group that stays True ends the search, because
			' each following block is guarded by Not bIsAuto. This group swaps the picture check
			' for casement/awning transom.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsCasementAwningTransom Then
						oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsCasementAwningTransom = False
					End If
					bIsAuto = oWin.CF_IsCasementAwningTransom
				End If
				If bIsAuto Then
					' Reuses the cached value when an earlier group already reached this test;
					' otherwise this is where the condition is first evaluated for the window.
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			' Double-hung studio variant of the same six-step chain.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsDoubleHungStudio Then
						oWin.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsDoubleHungStudio = False
					End If
					bIsAuto = oWin.CF_IsDoubleHungStudio
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			' Here loose glass and rectangle are tested before the single-hung studio condition,
			' so for an oversized window that is not a rectangle the studio condition is never
			' requested.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsSingleHungStudio Then
						oWin.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsSingleHungStudio = False
					End If
					bIsAuto = oWin.CF_IsSingleHungStudio
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			' Double-hung transom variant, with the type check placed right after the size check.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsDoubleHungTransom Then
						oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsDoubleHungTransom = False
					End If
					bIsAuto = oWin.CF_IsDoubleHungTransom
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			' Single-hung transom variant, tested after rectangle like the single-hung studio
			' group.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsSingleHungTransom Then
						oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsSingleHungTransom = False
					End If
					bIsAuto = oWin.CF_IsSingleHungTransom
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			' Swinging door transom variant, again with the type check after loose glass and
			' rectangle.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsSwingingDoorTransom Then
						oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsSwingingDoorTransom = False
					End If
					bIsAuto = oWin.CF_IsSwingingDoorTransom
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			' Starts with a negated Is4500 check, so a window for which Is4500 holds fails this
			' group before the later conditions are consulted.
			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_Is4500 Then
						oWin.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_Is4500 = False
					End If
					bIsAuto = Not oWin.CF_Is4500
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsSlidingDoorTransom Then
						oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsSlidingDoorTransom = False
					End If
					bIsAuto = oWin.CF_IsSlidingDoorTransom
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			If Not bIsAuto Then
				' These two groups require series 32 with hinging answer S whose question is
				' visible, plus oversized, and they drop the vinyl test. Because AndAlso
				' short-circuits, IsVisible is called only when the first two comparisons hold.
				bIsAuto = (oWin.iSeriesID = 32) AndAlso (oWin.QV20_Unit_HingingAnswer = "S") AndAlso IsVisible(oWin.Q20_Unit_Hinging)
				bIsAuto = bIsAuto AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsAwning Then
						oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsAwning = False
					End If
					bIsAuto = oWin.CF_IsAwning
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			If Not bIsAuto Then
				' Casement variant of the series 32 hinged group, otherwise identical to the
				' awning group above.
				bIsAuto = (oWin.iSeriesID = 32) AndAlso (oWin.QV20_Unit_HingingAnswer = "S") AndAlso IsVisible(oWin.Q20_Unit_Hinging)
				bIsAuto = bIsAuto AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsCasement Then
						oWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsCasement = False
					End If
					bIsAuto = oWin.CF_IsCasement
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			If Not bIsAuto Then
				' Casement bay group: it also needs product type 3 and a visible frame width
				' strictly above 36, so a width of 36 fails while 37 passes. It tests neither
				' rectangle nor vinyl.
				bIsAuto = (oWin.iPType = 3) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.DV19_FrameWidthValue > 36) AndAlso IsVisible(oWin.D19_FrameWidthFree)
				bIsAuto = bIsAuto AndAlso (oWin.QV20_Unit_HingingAnswer = "S") AndAlso IsVisible(oWin.Q20_Unit_Hinging)
				bIsAuto = bIsAuto AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsCasementBay Then
						oWin.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsCasementBay = False
					End If
					bIsAuto = oWin.CF_IsCasementBay
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			If Not bIsAuto Then
				bIsAuto = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
				If bIsAuto Then
					If oWin.CFNotSet_IsLooseGlass Then
						oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsLooseGlass = False
					End If
					bIsAuto = Not oWin.CF_IsLooseGlass
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsRectangle Then
						oWin.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsRectangle = False
					End If
					bIsAuto = oWin.CF_IsRectangle
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsSwingingDoorTransom Then
						oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsSwingingDoorTransom = False
					End If
					bIsAuto = oWin.CF_IsSwingingDoorTransom
				End If
				If bIsAuto Then
					If oWin.CFNotSet_IsVinyl Then
						oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_IsVinyl = False
					End If
					bIsAuto = oWin.CF_IsVinyl
				End If
				If bIsAuto Then
					If oWin.CFNotSet_KVWPocketReplacement Then
						oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
						oWin.CFNotSet_KVWPocketReplacement = False
					End If
					bIsAuto = Not oWin.CF_KVWPocketReplacement
				End If
			End If

			If bIsAuto Then
				' Surcharge: the Square Foot value is added on top of the current Base Price, and
				' u21 keeps only the Square Foot part. For example, Square Foot 12.3 and Base
				' Price 200 give v = 212.3 and u21 = 12.3 before the rounding step.
				v = lPriceModContainer.GetPriceModValue("Square Foot")
				u21 = v
				'Offset Calculation 
				v += lPriceModContainer.GetPriceModValue("Base Price")
				'Rounds begin #1
				v = Round(v, 1.0F, RoundingDirections.Up)
				'Rounds End #1
				lPriceModContainer.SetPriceModValue("Base Price", v)
				' The history entry records the rounded new Base Price with operator + and u21 as
				' the increment, so the Square Foot amount stays traceable after being merged into
				' Base Price.
				AddPricingHistory("Base Price", v, iWindow, -1, -1, -1, "+", 85779, u21, False)
			End If

			' The second rule starts afresh whatever the surcharge outcome was. It must stay after
			' the surcharge because it reads Base Price after any surcharge was added.
			bIsAuto = (oWin.iSeriesID = 32)
			If bIsAuto Then
				' Same lazy caching pattern; double-hung bay windows are excluded from the
				' snapshot.
				If oWin.CFNotSet_IsDoubleHungBay Then
					oWin.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_IsDoubleHungBay = False
				End If
				bIsAuto = Not oWin.CF_IsDoubleHungBay
			End If
			If bIsAuto Then
				' Reuses the LooseGlass value cached by the surcharge groups when any of them
				' reached that test.
				If oWin.CFNotSet_IsLooseGlass Then
					oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceModContainer, m_iPriceBookID))
					oWin.CFNotSet_IsLooseGlass = False
				End If
				bIsAuto = Not oWin.CF_IsLooseGlass
			End If
			If bIsAuto Then
				' Snapshot: Base Price is copied unchanged, so v and u21 are equal and the history
				' operator is =. In the example above, the snapshot would hold the rounded
				' surcharged value rather than 200.
				v = lPriceModContainer.GetPriceModValue("Base Price")
				'Parameter Finish 
				u21 = v
				' VB strings have no escape sequences, so the backslash is literal text in the mod
				' name and must match exactly wherever this mod is read.
				lPriceModContainer.SetPriceModValue("Temp Base Price w\o Special Charges", v)
				AddPricingHistory("Temp Base Price w\o Special Charges", v, iWindow, -1, -1, -1, "=", 85780, u21, True)
			End If
		Next
	End Sub
	
	
End Class
