' Adds a single "Hardware" price modification to each window being priced, when that window
' qualifies. A window qualifies when a visible door hardware answer is one of the listed texts, or
' a visible hardware color answer is "Guts Only", and the window is also a loose sash, a sliding
' door and not vinyl. For each window index the loop takes the price mod container, the window
' info and the grille info at that index. It then runs a chain of answer blocks that share one
' Boolean and a per-window cache of custom condition results. A passing window has the price book
' looked up by its door hardware answer, and the amount is written to both the container and the
' pricing history.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class GeneratedScript_Pricing
	Inherits WeltaRia.PKLibrary.NonCS_Pricing

	''' <summary>
	''' Adds a "Hardware" price modification to each window in index order. The window must be a
	''' loose sash, a sliding door and not vinyl, and one of the listed door hardware answers, or
	''' the "Guts Only" hardware color, must be chosen on a visible question. Each window gets at
	''' most one such charge from this method.
	''' </summary>
	<JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB7_S107(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
		' ValueX is set only inside the charged branch. It fills the value slot of the history
		' entry.
		Dim ValueX As Single
		' PriceValue holds the Single that LookupPricingAttr returns. That one number goes to both
		' the price mod and the history, so the two always agree for a charged window.
		Dim PriceValue As Single
		Dim oGrilleInfo As GeneratedScript_Pricing.GrilleAppInfo_PB7
		' sPartNumSingleColor, sPartNumSingleColorAns and TempValue are assigned inside the
		' charged branch just before the lookup. Keys from an earlier window therefore never reach
		' a later window's lookup.
		Dim sPartNumSingleColor As String
		Dim sPartNumSingleColorAns As String
		Dim TempValue As String
		' bConditionTrue is assigned in both branches of the first answer block for every window.
		' A True left over from the previous window cannot carry into the next one.
		Dim bConditionTrue As Boolean
		Dim oPriceMod As PriceModContainer
		Dim oWinInfo As GeneratedScript_Pricing.WindowInfo_PB7
		' oWindowSet is declared outside the window loop and set only when a containing set is
		' found. If no set contains the current window, it keeps whatever the previous window
		' found, or Nothing for the first window.
		Dim oWindowSet As WindowSetInfo_PB7 = Nothing
		' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by the same iCtr, so each needs at
		' least iWindowCount entries. When iWindowCount is zero, nothing is priced.
		For iCtr As Integer = 0 To (iWindowCount - 1)
			' The same container receives the charge and is passed into every CustomCondition call
			' for this window. Condition results and the charge therefore both belong to the
			' window at index iCtr.
			oPriceMod = m_lUnitPriceMods(iCtr)
			' oWinInfo supplies the answer texts and the question objects given to IsVisible. It
			' also holds the CF_/CFNotSet_ cache, so its state persists beyond this method.
			oWinInfo = lWinInfos(iCtr)
			oGrilleInfo = lGaInfos(iCtr)
			' When iWindowsetCount is zero this search does not run. lWsInfos needs at least
			' iWindowsetCount entries.
			For iwsctr As Integer = 0 To (iWindowsetCount - 1)
				' The first window set whose Windows contains this window is taken. Later sets are
				' not searched.
				If lWsInfos(iwsctr).windowSet.Windows.Contains(oWinInfo.oWindow) Then
					' Contains tests membership of the window object itself in the set's Windows
					' collection.
					oWindowSet = lWsInfos(iwsctr)
					Exit For
				End If
			Next
			' Every block has the same shape. It needs the exact answer text and a visible
			' question, then loose sash, sliding door and not vinyl. Each check runs only if the
			' one before it passed, so IsSlidingDoor and IsVinyl are never evaluated for a window
			' that is not a loose sash.
			If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
				' Each custom condition is evaluated at most once per WindowInfo and then cached
				' in CF_ with its CFNotSet_ flag cleared. Later blocks, and any other code reading
				' the same WindowInfo, reuse the stored result. The value must be stored before
				' the flag is cleared, or a reader could see the flag cleared with no result set.
				If oWinInfo.CFNotSet_IsLooseSash Then
					' The condition is passed by name with a parameter wrapping this window's
					' price mod and the current price book ID. The cached result is therefore
					' specific to this window.
					oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseSash = False
				End If
				' If other code already filled the cache for this WindowInfo, no CustomCondition
				' call is made here, and that earlier result is used unchanged.
				bConditionTrue = oWinInfo.CF_IsLooseSash
			Else
				' A text mismatch or a hidden question gives False straight away. AndAlso skips
				' IsVisible when the text differs, and no custom condition is evaluated.
				bConditionTrue = False
			End If
			' The three steps form an AND. Each step overwrites bConditionTrue with the next
			' condition only while it is still True, so the first False stays to the end of the
			' block.
			If bConditionTrue Then
				If oWinInfo.CFNotSet_IsSlidingDoor Then
					oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
					oWinInfo.CFNotSet_IsSlidingDoor = False
				End If
				bConditionTrue = oWinInfo.CF_IsSlidingDoor
			End If
			' IsVinyl is reached only when the window is both a loose sash and a sliding door. The
			' vinyl cache may stay unset for windows that fail earlier.
			If bConditionTrue Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				' The condition is inverted, so vinyl doors never receive this charge.
				bConditionTrue = Not oWinInfo.CF_IsVinyl
			End If
			' Each later block runs only while no earlier block has passed. All blocks but the
			' hardware color one compare the same door hardware answer to different strings, so at
			' most one of them can match. The first block that passes ends the chain.
			If Not bConditionTrue Then
				' Worked example: the answer is "Multi-Point Prep" and visible, and the window is
				' a loose sash, a sliding door and not vinyl. The first block fails on its text
				' with no calls. This block matches and computes and caches the three conditions,
				' ending True. No later block runs, and the lookup uses "Multi-Point Prep".
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' Worked example: the answer is "Single Point Lock w/ Guts Only" but the window is
				' not a loose sash. The first two blocks fail on text. This one computes
				' IsLooseSash as False and caches it. Later blocks only compare text, and the
				' window gets no charge.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' This block tests the hardware color question, not the door hardware question, so
				' it can match together with any door answer. The lookup below still keys on the
				' door hardware answer, even when this block is the one that matched.
				If oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Guts Only" AndAlso Me.IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor) Then
					' Because the three results are cached on first use, every block reads the
					' same three values. A window that fails a condition in one block fails it in
					' all. The chain therefore reduces to: listed visible door answer or visible
					' "Guts Only" color, and loose sash, and sliding door, and not vinyl.
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' The = operator compares whole strings, not substrings. "C Handle Single Point
				' Lock w/ Guts Only" is caught only by this block and not by the earlier "Single
				' Point Lock w/ Guts Only" block.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' "#404 Multi-Point Lock w/ Guts Only" and "Multi-Point Lock w/ Guts Only" are
				' separate whole-text matches. Each chosen text also becomes its own price book
				' key.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' Prep answers without "Guts Only" in their text qualify on the same three
				' conditions as the Guts Only answers.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' The "Pre-#404" texts differ from the "#404" texts by prefix only. Under
				' whole-string comparison each still needs its own block to qualify.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' A matching text on a question that IsVisible reports as hidden fails here the
				' same way a non-matching text does. The window can still qualify through the
				' hardware color block if that block has not yet run, but it has already run by
				' this point in the chain.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' Block order affects only how many comparisons run, not which windows are charged
				' or the amount. Every door text is distinct, the conditions are shared, and the
				' lookup always keys on the door answer whichever block passed.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' To charge a new option, add a block of the same shape with its exact text
				' anywhere in the chain. The price book then needs an entry for that same text, or
				' the lookup has nothing to find.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' Once any block has set bConditionTrue to True, the guard skips every remaining
				' block, including its IsVisible call.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' A Nothing door answer compares equal to empty text under VB string equality. It
				' matches none of these texts, so such a window can qualify only through the
				' hardware color block.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' A window whose door answer is unlisted and whose color is not a visible "Guts
				' Only" passes through every block with only string comparisons. No
				' CustomCondition or IsVisible call is made for it.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' For a qualifying window, CustomCondition runs at most three times per WindowInfo
				' across the whole chain, whichever block first matches.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' The three CFNotSet_ flags change only from True to False here. A cached result
				' stays fixed for this WindowInfo even if the answers change later, unless other
				' code sets the flag back.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' A loose sash that is not a sliding door fails at the second step. IsVinyl is
				' then never evaluated for it here.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' "No Lock - No Prep" still qualifies. The amount charged is whatever the price
				' book returns for that answer.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' By the time a window reaches this block, the conditions have been computed only
				' if some earlier text or the color block matched. Otherwise the cache is still
				' untouched.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' Worked example: the color is "Guts Only" and visible, and the door answer is
				' "Square Single Point Lock w/ Guts Only". The color block passes first, so this
				' block is skipped. The lookup still keys on the square lock answer.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			If Not bConditionTrue Then
				' The final block. If it also leaves bConditionTrue False, the window keeps
				' whatever Hardware value its container already had, because nothing is written
				' for it here.
				If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso Me.IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If
					bConditionTrue = oWinInfo.CF_IsLooseSash
				Else
					bConditionTrue = False
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If
					bConditionTrue = oWinInfo.CF_IsSlidingDoor
				End If
				If bConditionTrue Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bConditionTrue = Not oWinInfo.CF_IsVinyl
				End If
			End If
			' bConditionTrue is True here only if some block passed all three conditions. A window
			' with no listed answer, or one that fails a condition, gets no Hardware value from
			' this method.
			If bConditionTrue Then
				' The price book is keyed on the door hardware answer text exactly as chosen.
				' Renaming an option, here or in the price book, silently stops the charge from
				' being found.
				sPartNumSingleColorAns = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
				sPartNumSingleColor = String.Empty
				TempValue = String.Empty
				' Only the answer and the price book ID vary per window. The other key and the
				' color key are passed as empty strings.
				PriceValue = Me.DataAccess.LookupPricingAttr(TempValue, "1744", sPartNumSingleColorAns, sPartNumSingleColor, Me.m_iPriceBookID)
				' ValueX is the same as PriceValue, so the history entry records the looked-up
				' amount twice.
				ValueX = PriceValue
				' The name "Hardware" here matches the name in the history entry below. Rename
				' both together.
				oPriceMod.SetPriceModValue("Hardware", PriceValue)
				' iCtr ties the history entry to this window's index, the same index used for
				' oPriceMod.
				Me.AddPricingHistory("Hardware", PriceValue, iCtr, -1, WeltaRia.SubUnitTypes.NOTSET, -1, "=", 86137, ValueX, False)
			End If
		Next
	End Sub

End Class
