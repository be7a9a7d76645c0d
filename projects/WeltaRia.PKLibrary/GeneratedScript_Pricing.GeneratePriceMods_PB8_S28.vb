' Sets a "Base Price" modifier on each qualifying window. A window qualifies if it has shape 18
' and series 37, one of two performance answers, and a visible performance question. It must also
' fail the IsLooseFrame and IsLooseGlass custom conditions and pass IsStandardRoundTop plus one of
' five transom conditions. The loop walks the windows by index and reads the matching entries of
' m_lUnitPriceMods, lWinInfos and lGaInfos. Custom conditions are evaluated lazily and cached on
' the window info, so each is called at most once per window. For a match, the price comes from a
' dimensional lookup, is written to the window's price modifier and is logged in the pricing
' history.
Imports WeltaRia.Data
Imports WeltaRia.Configuration
Imports WeltaRia.DataAccess
Imports WeltaRia.PKCalculator

Partial Public Class GeneratedScript_Pricing
Inherits WeltaRia.PKLibrary.NonCS_Pricing
''' <summary>
''' Walks windows 0 to iWindowCount - 1 and tests ten alternative condition groups, joined by OR.
''' Each group repeats the shape, series, answer and visibility test. The first five groups use the
''' "Impact Missile D" answer and the last five use the "High Velocity Hurricane Zone" answer, with
''' one transom kind per group. m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least
''' iWindowCount entries, in the same window order. Windows that match no group leave their price
''' modifier untouched.
''' </summary>
<WeltaRia.JitInPKCaching()>
Private Sub GeneratePriceMods_PB8_S28(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As WeltaRia.AVSAWrapping, wrapProps As WrapInfo_PB8, lWsInfos As WindowSetInfo_PB8(), lMullInfos As MullInfo_PB8(), lWinInfos As WindowInfo_PB8(), lGaInfos As GrilleAppInfo_PB8(), lGlassInfos As GlassInfo_PB8()(), lSlabInfos As SlabInfo_PB8()(), lWoodPanelInfos As WoodPanelInfo_PB8()())
		' result holds the looked-up price, and factor copies it for the history entry. Both are
		' set only inside the final match branch, so a value from an earlier window is never
		' written to a later one.
		Dim result As Single
		Dim factor As Single
		Dim gaInfo As GrilleAppInfo_PB8 = Nothing
		Dim bIfTest_1 As Boolean
		' Cast from m_lUnitPriceMods for the current index. It is also passed to every
		' CustomCondition call, so conditions are judged against this window's unit.
		Dim priceMod As WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer = Nothing
		Dim winInfo As WindowInfo_PB8 = Nothing
		Dim wsInfo As WindowSetInfo_PB8 = Nothing
		' w indexes the window-set search. idx is the window index, and it is also written to the
		' pricing history as a Single.
		Dim w As Integer = 0
		Dim idx As Integer = 0
		For idx = 0 To iWindowCount - 1
			' The unit price modifiers are assumed to be in the same order as lWinInfos, so the
			' same index selects the container that belongs to this window.
			priceMod = CType(Me.m_lUnitPriceMods(idx), WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer)
			winInfo = lWinInfos(idx)
			gaInfo = lGaInfos(idx)
			' Finds the first window set whose Windows collection holds this window, then stops.
			' If no set matches, wsInfo keeps whatever it held from the previous window, or
			' Nothing on the first one.
			For w = 0 To iWindowsetCount - 1
				If lWsInfos(w).windowSet.Windows.Contains(winInfo.oWindow) Then
					wsInfo = lWsInfos(w)
					Exit For
				End If
			Next
			' First group: the base test for the "Impact Missile D" answer. IsVisible comes last
			' in the AndAlso chain, so it runs only once shape, series and answer already match.
			' If any of these fails, no custom condition below is evaluated for this group.
			bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
			If bIfTest_1 Then
				' The CFNotSet flag means the condition has not yet been computed for this window.
				' After one evaluation the cached CF_ value is reused by every later group in this
				' iteration.
				If winInfo.CFNotSet_IsCasementAwningTransom Then
					winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
					winInfo.CFNotSet_IsCasementAwningTransom = False
				End If
				' Each step runs only while bIfTest_1 is still True. The first failing condition
				' therefore stops the group, and the later conditions stay unevaluated unless
				' another group needs them.
				bIfTest_1 = winInfo.CF_IsCasementAwningTransom
			End If
			If bIfTest_1 Then
				' Every group rejects loose-frame and loose-glass windows by negating the cached
				' flag. A True IsLooseFrame result makes the group fail.
				If winInfo.CFNotSet_IsLooseFrame Then
					winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseFrame = False
				End If
				bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
			End If
			If bIfTest_1 Then
				If winInfo.CFNotSet_IsLooseGlass Then
					winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseGlass = False
				End If
				bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
			End If
			' Every group requires IsStandardRoundTop. It sits last here and last in most other
			' groups, but before the transom test in the second group.
			If bIfTest_1 Then
				If winInfo.CFNotSet_IsStandardRoundTop Then
					winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
					winInfo.CFNotSet_IsStandardRoundTop = False
				End If
				bIfTest_1 = winInfo.CF_IsStandardRoundTop
			End If
			' Each later group runs only if every earlier group failed. The first matching group
			' wins, and the remaining groups are skipped.
			If (Not bIfTest_1) Then
				' Second group: Impact Missile D answer with a swinging-door transom. The loose
				' checks and round-top check usually come from the cache that the first group
				' filled.
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsSwingingDoorTransom Then
						winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsSwingingDoorTransom
				End If
			End If
			' Third group: Impact Missile D answer with a sliding-door transom.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsSlidingDoorTransom Then
						winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsSlidingDoorTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Fourth group: Impact Missile D answer with a single-hung transom.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsSingleHungTransom Then
						winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsSingleHungTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsSingleHungTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Fifth group: Impact Missile D answer, but the double-hung transom test comes first.
			' IsDoubleHungTransom is therefore evaluated before the loose-frame and loose-glass
			' checks.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsDoubleHungTransom Then
						winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHungTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsDoubleHungTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Sixth to tenth groups repeat the five transom kinds for the "High Velocity Hurricane
			' Zone - Not Rated" answer. A window with the Impact answer fails them all at the
			' string comparison, before any custom condition runs.
			If (Not bIfTest_1) Then
				' Example: a shape-18, series-37 window with this answer that is a sliding-door
				' standard round top, with no loose frame or glass. It fails groups one to five on
				' the answer. Here IsCasementAwningTransom is evaluated as False. The seventh
				' group evaluates IsLooseFrame, IsLooseGlass and IsStandardRoundTop, then fails on
				' IsSwingingDoorTransom. The eighth group reuses the three cached results and
				' matches on IsSlidingDoorTransom.
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsCasementAwningTransom Then
						winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsCasementAwningTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsCasementAwningTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Seventh group: hurricane-zone answer with a swinging-door transom.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsSwingingDoorTransom Then
						winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsSwingingDoorTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsSwingingDoorTransom
				End If
			End If
			' Eighth group: hurricane-zone answer with a sliding-door transom.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsSlidingDoorTransom Then
						winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsSlidingDoorTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsSlidingDoorTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Ninth group: hurricane-zone answer with a single-hung transom.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsSingleHungTransom Then
						winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsSingleHungTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsSingleHungTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' Tenth group: hurricane-zone answer, with the double-hung transom test placed before
			' the loose checks, as in the fifth group.
			If (Not bIfTest_1) Then
				bIfTest_1 = winInfo.iShape = CType(18, WeltaRia.WindowTypes) AndAlso winInfo.iSeriesID = 37 AndAlso (winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso (Me.IsVisible(winInfo.Q26_Performance_Performance))
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsDoubleHungTransom Then
						winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsDoubleHungTransom = False
					End If
					bIfTest_1 = winInfo.CF_IsDoubleHungTransom
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseFrame)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsLooseGlass Then
						winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseGlass = False
					End If
					bIfTest_1 = Not (winInfo.CF_IsLooseGlass)
				End If
				If bIfTest_1 Then
					If winInfo.CFNotSet_IsStandardRoundTop Then
						winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceMod, m_iPriceBookID))
						winInfo.CFNotSet_IsStandardRoundTop = False
					End If
					bIfTest_1 = winInfo.CF_IsStandardRoundTop
				End If
			End If
			' bIfTest_1 is True here only if one of the ten groups passed every step.
			If bIfTest_1 Then
				' Looks up the price for the unit that holds this modifier from the named price
				' table. Dimension set 1 and rounding mode 1 are passed as-is, with no sub-unit
				' and a final argument of 0.
				result = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, CType(1, DimensionSets), False, CType(1, RoundFirst), "WindquestTransomHalfCircleBasePrices IPD", 0)
				factor = result
				' Overwrites the modifier's "Base Price" value with the looked-up amount. Windows
				' that do not match keep whatever value they already had.
				priceMod.SetPriceModValue("Base Price", result)
				' Records the assignment with "=" as the operation and the window index stored as
				' a Single. The sub-unit type and the two numeric slots are -1, and 87966 and the
				' factor are passed through unchanged.
				AddPricingHistory("Base Price", CSng(result), CSng(idx), -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87966, CSng(factor), False)
			End If
		Next

	End Sub


End Class
