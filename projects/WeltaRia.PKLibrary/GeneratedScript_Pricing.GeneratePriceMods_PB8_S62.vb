Imports WeltaRia.PKLibrary.MathParsing


Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
#Region "Pricing Script"
	
	
	''' <summary>
	''' Sets per-window surcharges for non-standard sizes and jambliners, and records a pricing
	''' history entry for each charge applied. It works on one window at a time, so
	''' m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least iWindowCount entries
	''' with matching indexes. When iWindowCount is zero, nothing is priced.
	''' </summary>
	<JitInPKCaching()>  _
	Private Sub GeneratePriceMods_PB8_S62(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' fltPriceModValue always holds the same number as fltTempPriceModValue when
		' AddPricingHistory runs, so the history entry receives the same figure twice.
		Dim fltPriceModValue As Single
		Dim fltTempPriceModValue As Single
		Dim oWsInfo As WindowSetInfo_PB8 = Nothing
		Dim oGrAppInfo As GrilleAppInfo_PB8
		Dim sLookupValue1, sLookupValue2, sPricingAttr As String
		Dim bPriceCondition As Boolean
		Dim oCurrentPriceMod As PriceModContainer
		Dim oWinInfo As WindowInfo_PB8
		Dim iWin As Integer
		Dim iWs As Integer
		For iWin = 0 To iWindowCount - 1
			' The price mod, window info and grille info are all taken at the same index iWin,
			' so those arrays must keep their entries in the same window order.
			oCurrentPriceMod = m_lUnitPriceMods(iWin)
			oWinInfo = lWinInfos(iWin)
			oGrAppInfo = lGaInfos(iWin)
			For iWs = 0 To iWindowsetCount - 1
				If (lWsInfos(iWs).windowSet.Windows.Contains(oWinInfo.oWindow)) Then
					oWsInfo = lWsInfos(iWs)
					Exit For
				End If
			Next
		
			'Non-Standard Size
			bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
			' The nominal size check does not depend on the question being visible. Any answer
			' other than "Oversized", including one from a hidden question, passes.
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsLooseSash Then
					' The CFNotSet_ flag stops CustomCondition from running more than once per
					' window here. After the first evaluation, every later branch and section
					' in this method reads the stored CF_ result instead of evaluating it
					' again. If the flag is set back to False without also storing
					' CF_IsLooseSash, later checks will read a stale or default value.
					oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseSash = False
				End If
				bPriceCondition = oWinInfo.CF_IsLooseSash
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsMagnum Then
					oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsMagnum = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsMagnum
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsOWClassic Then
					oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsOWClassic = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsOWClassic
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsSingleHung Then
					oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsSingleHung = False
				End If
				bPriceCondition = oWinInfo.CF_IsSingleHung
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsVinyl
			End If
			' This starts a fallback chain. Each further branch runs only when everything
			' before it failed, and the charge is applied at most once. For example, a window
			' with iCustomSizing 3 that fails the vinyl test goes on to the mode 4 branch.
			' That branch fails at once on the sizing mode, so the mode 2 branch then decides
			' the result.
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsOWClassic Then
						oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsOWClassic = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsOWClassic
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsSingleHung Then
						oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleHung = False
					End If
					bPriceCondition = oWinInfo.CF_IsSingleHung
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsVinyl
				End If
			End If
			' Sizing mode 2 is tried last, and only for the non-standard size charge. The
			' jambliner sections never match mode 2.
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsOWClassic Then
						oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsOWClassic = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsOWClassic
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsSingleHung Then
						oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleHung = False
					End If
					bPriceCondition = oWinInfo.CF_IsSingleHung
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsVinyl
				End If
			End If
			' Only one of the three sizing-mode branches needs to pass for the charge to
			' apply. The charge comes from the "ReturnNonStandardSizeCharge" custom value and
			' is computed against this window's price mod and the current price book.
			If bPriceCondition Then
				fltTempPriceModValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oCurrentPriceMod, m_iPriceBookID))
				fltPriceModValue = fltTempPriceModValue
				oCurrentPriceMod.SetPriceModValue("Non-Standard Size", fltTempPriceModValue)
				AddPricingHistory("Non-Standard Size", fltTempPriceModValue, iWin, -1, -1, -1, "=", 88097, fltPriceModValue, False)
			End If
		
			'Custom Jambliner for Non-Standard Size DH
			bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
			bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
			If bPriceCondition Then
				' The checks stop at the first failing condition, so the custom conditions
				' after it are not evaluated here. They stay unset until a later section needs
				' them. Changing the order changes which CustomCondition calls run, but not
				' the result.
				If oWinInfo.CFNotSet_IsLooseGlass Then
					oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseGlass = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsLooseGlass
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsLooseGrille Then
					oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseGrille = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsLooseGrille
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsMagnum Then
					oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsMagnum = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsMagnum
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsSashKit Then
					oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsSashKit = False
				End If
				' A charge requires the window to be a sash kit that has no loose glass and no
				' loose grille and is not Magnum.
				bPriceCondition = oWinInfo.CF_IsSashKit
			End If
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsLooseGlass
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseGrille Then
						oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGrille = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsLooseGrille
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsSashKit Then
						oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSashKit = False
					End If
					bPriceCondition = oWinInfo.CF_IsSashKit
				End If
			End If
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				' The frame height question must be visible, and its value must differ from
				' all thirteen listed heights: 34, 38, 46, 50, 54, 58, 62, 66, 70, 74, 78, 86
				' and 90. For example, a height of 60 or 42 passes, while 62 fails. The order
				' of the tests does not matter because every one must hold.
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 46 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 70 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 58 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 86 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 50 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 34 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 38 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 90 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 54 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 78 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 74 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 62 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				' This pair of branches requires a non-even sash split, and both IsLooseGlass
				' and IsLooseGrille must be true. The first pair in this section requires an
				' even split and both conditions false, so the two pairs cannot both match one
				' window.
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseGlass
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseGrille Then
						oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGrille = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseGrille
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsSashKit Then
						oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSashKit = False
					End If
					bPriceCondition = oWinInfo.CF_IsSashKit
				End If
			End If
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				' This is the mode 4 version of the height test above. It rejects the same
				' thirteen heights, listed in a different order.
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 90 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 74 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 62 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 46 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 86 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 70 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 34 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 54 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 50 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 58 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 78 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 38 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseGlass Then
						oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGlass = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseGlass
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseGrille Then
						oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseGrille = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseGrille
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsSashKit Then
						oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSashKit = False
					End If
					bPriceCondition = oWinInfo.CF_IsSashKit
				End If
			End If
			' The jambliner charge is looked up by this window's unit pricing lookup answer,
			' with an empty second lookup key and "0" as the second argument. History id 88103
			' marks the charge as coming from this section.
			If bPriceCondition Then
				sLookupValue1 = oWinInfo.QV16_Unit_PricingLookupAnswer
				sLookupValue2 = String.Empty
				sPricingAttr = "Non-std size DH Jambliner 2017"
				fltTempPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
				fltPriceModValue = fltTempPriceModValue
				' Each of the three jambliner sections may call SetPriceModValue with the name
				' "Non-Standard Jambliner" for the same window. The sections are evaluated
				' independently, in the order they appear.
				oCurrentPriceMod.SetPriceModValue("Non-Standard Jambliner", fltTempPriceModValue)
				AddPricingHistory("Non-Standard Jambliner", fltTempPriceModValue, iWin, -1, -1, -1, "=", 88103, fltPriceModValue, False)
			End If
		
			'<; Non-Standard Jambliner for Non-Standard Size DH;>
			bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
			bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
			If bPriceCondition Then
				' IsDoubleHung is checked first in this section, so for windows that are not
				' double hung, IsLooseSash and IsMagnum are not evaluated here.
				If oWinInfo.CFNotSet_IsDoubleHung Then
					oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsDoubleHung = False
				End If
				bPriceCondition = oWinInfo.CF_IsDoubleHung
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsLooseSash Then
					oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseSash = False
				End If
				bPriceCondition = oWinInfo.CF_IsLooseSash
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsMagnum Then
					oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsMagnum = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsMagnum
			End If
			' The fallback order is sizing mode 3 and then 4, each with the bevel question
			' visible, and then 3 and 4 again as the branches below set out. Each branch runs
			' only when the previous one failed.
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bPriceCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
			End If
			' This branch and the next require the same custom conditions as the branches
			' above: double hung, loose sash, and not Magnum.
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bPriceCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
			End If
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsDoubleHung Then
						oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsDoubleHung = False
					End If
					bPriceCondition = oWinInfo.CF_IsDoubleHung
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
			End If
			' This uses the same lookup as the first jambliner section, but history id 88104
			' identifies this section as the source of the charge.
			If bPriceCondition Then
				sLookupValue1 = oWinInfo.QV16_Unit_PricingLookupAnswer
				sLookupValue2 = String.Empty
				sPricingAttr = "Non-std size DH Jambliner 2017"
				fltTempPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
				fltPriceModValue = fltTempPriceModValue
				oCurrentPriceMod.SetPriceModValue("Non-Standard Jambliner", fltTempPriceModValue)
				AddPricingHistory("Non-Standard Jambliner", fltTempPriceModValue, iWin, -1, -1, -1, "=", 88104, fltPriceModValue, False)
			End If
		
			'<; Non-Standard Jambliner for Non-Standard Size Even DH;>
			bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
			bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
			bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsLooseSash Then
					oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseSash = False
				End If
				bPriceCondition = oWinInfo.CF_IsLooseSash
			End If
			If bPriceCondition Then
				If oWinInfo.CFNotSet_IsMagnum Then
					oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
					oWinInfo.CFNotSet_IsMagnum = False
				End If
				bPriceCondition = Not oWinInfo.CF_IsMagnum
			End If
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
			End If
			' The fallback branches in this section accept only a non-even sash split, and the
			' frame height must avoid the same thirteen values as in the second jambliner
			' section.
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 78 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 34 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 58 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 62 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 70 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 46 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 74 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 90 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 38 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 50 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 86 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 54 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
			End If
			' The heights are listed in a different order than in the branch above, but the
			' set is the same. Both branches reject the same thirteen values.
			If Not bPriceCondition Then
				bPriceCondition = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV78_BottomBevelAnswer = "Standard Bevel" AndAlso IsVisible(oWinInfo.D78_BottomBevel)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 62 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 46 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 70 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 74 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 86 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 58 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 38 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 34 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 78 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 54 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 90 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV27_FrameHeightValue <> 50 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
				bPriceCondition = bPriceCondition AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bPriceCondition = oWinInfo.CF_IsLooseSash
				End If
				If bPriceCondition Then
					If oWinInfo.CFNotSet_IsMagnum Then
						oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMagnum = False
					End If
					bPriceCondition = Not oWinInfo.CF_IsMagnum
				End If
			End If
			' History id 88105 identifies this section. The lookup key and the pricing
			' attribute are the same as in the other two jambliner sections.
			If bPriceCondition Then
				sLookupValue1 = oWinInfo.QV16_Unit_PricingLookupAnswer
				sLookupValue2 = String.Empty
				sPricingAttr = "Non-std size DH Jambliner 2017"
				fltTempPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
				fltPriceModValue = fltTempPriceModValue
				oCurrentPriceMod.SetPriceModValue("Non-Standard Jambliner", fltTempPriceModValue)
				AddPricingHistory("Non-Standard Jambliner", fltTempPriceModValue, iWin, -1, -1, -1, "=", 88105, fltPriceModValue, False)
			End If
		Next
	End Sub
#End Region
End Class
