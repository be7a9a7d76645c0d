' PKLibrary.GeneratedScript_Pricing
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
	''' <summary>
	''' Each window is run through nine sill rules in a fixed order, and every rule that passes
	''' writes into that window's "Sill" price mod. Each rule first tests answers on the window and
	''' on wrapProps, then custom conditions, and may try alternative branches. Seven rules add a
	''' looked-up amount to the current Sill value, and the last two replace it. Custom condition
	''' results are cached on the WindowInfo_PB7 objects, so within this method each one is computed
	''' at most once per window object and reused by every later rule.
	''' </summary>
	<JitInPKCaching()>  _
	Private Sub GeneratePriceMods_PB7_S83(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
		'********************* PROLOG ****************************
		'This code is generated at runtime. Please see the ZALDETIA Customer Engineering Team (CET) if changes are required.
		Dim bApplied As Boolean		'Required to determine if the formula was applied
		' Reassigned for each window to the container at the same index of m_lUnitPriceMods. Every
		' GetPriceModValue, SetPriceModValue and CustomCondition parameter in the loop body goes
		' through it, so each window's sill rules only ever touch that window's own mods.
		Dim oPriceMods As PriceModContainer		'Contains the Price Mods
		' Declared outside the loop and never cleared per window. When no window set contains the
		' current window, it still holds the set found for an earlier window, or Nothing for the
		' first window.
		Dim oCurrentWindowSet As WindowSetInfo_PB7 = Nothing
		Dim oCurrentWindow As WindowInfo_PB7
		Dim oCurrentGrille As GrilleAppInfo_PB7
		Dim dFormulaApplied As Single	'Composite result of a formula
		' Overwritten by each rule that applies, just before that rule writes its history entry.
		' It holds only that rule's own looked-up amount, never a running total.
		Dim dIndividualFormulaApplied As Single	'Individual formula result
		'The following variables contain information you provide to PriceModContainer Class to obtain
		'the cost of an item.
		Dim sWindowAnswer As String
		' These three lookup inputs are shared by all rules and set afresh right before each
		' lookup. No rule reads a value left behind by an earlier rule, so rules can be reordered
		' without changing what is looked up.
		Dim sWindowOptionAnswer As String
		Dim sWindowAttributeSet As String
		Dim bReturnNonLocalizedMods As Boolean
		
		'This is used to loop through all windows.
		For iWinIdx As Integer = 0 To iWindowCount - 1	
			'get the price mods for the current window
			oPriceMods = m_lUnitPriceMods(iWinIdx)
			' lWinInfos, lGaInfos and m_lUnitPriceMods are all read at iWinIdx. Each must
			' therefore hold at least iWindowCount entries, in the same window order; a shorter
			' array throws IndexOutOfRangeException.
			oCurrentWindow = lWinInfos(iWinIdx)
			oCurrentGrille = lGaInfos(iWinIdx)
			' loop to find the window set that this window belongs to 
			For iWSIdx As Integer = 0 To iWindowsetCount - 1
				' A window set matches when its Windows collection reports that it contains the
				' window's oWindow. The first match wins and Exit For ends the search, so a window
				' listed in several sets takes the lowest index.
				If lWsInfos(iWSIdx).windowSet.Windows.Contains(oCurrentWindow.oWindow) Then
					oCurrentWindowSet = lWsInfos(iWSIdx)
					Exit For
				End If
			Next
		
		'********************* BODY *******************************
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide A	LU	85210	*	Formula	84		(("XD Handicap Sill Inswing 2WideA 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideA 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue <= 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			' Jamb depth is tested without a paired IsVisible check. The 5.1875 limit splits the A
			' rules (at most 5.1875) from the B rules further down (greater than 5.1875).
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
			If bApplied Then
				' A true CFNotSet_ flag means the custom condition has not been evaluated for this
				' window yet. The first rule to reach it calls CustomCondition, stores the result
				' in the matching CF_ field and clears the flag; later rules and branches read the
				' stored value. Because the call happens only after all earlier tests pass, a
				' condition may never be evaluated for a given window.
				If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
					' The condition receives only its name plus a new CustomPricingConditionParam
					' built from this window's price mods and the price book ID.
					oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
				End If
				' Copying the cached result into bApplied lets the following If blocks skip their
				' own conditions as soon as one fails.
				bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				' After IsExteriorDoor has been computed once here, every later rule for this
				' window, including the No Sill rules, reuses the same cached answer.
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			' Alternative branch, tried only when the first branch fails. It raises the width
			' limit to 110.75 and requires IsThreeWide instead of IsTwoWide; the other tests are
			' unchanged. Example: width 90, Inswing, ADA sill and depth 5 fail the first branch
			' because 90 > 74.1875. They pass here if the window is component-parts-sill-only, an
			' exterior door and three wide.
			If Not bApplied Then
				' 74.1875 (74 + 3/16) and 110.75 (110 + 3/4) are exact in Single. A width equal to
				' either limit therefore falls cleanly on the <= side, and the matching > tests in
				' the Over60 rules reject it.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue <= 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
				If bApplied Then
					' If the first branch got this far, these checks read the values it cached, so
					' no condition is computed twice for the window.
					If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
						oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
					End If
					bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					' IsThreeWide is the only custom condition this alternative adds. The first
					' branch may already have cached IsComponentPartsSillOnly and IsExteriorDoor.
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
			End If
			' At this point bApplied is true when either branch passed: the first branch's result
			' when it passed, otherwise the alternative's.
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				' The lookup key is the attribute set, the literal "0", the Unit operation answer
				' and an empty option answer. The operation answer is always "Inswing" here, since
				' the rule requires it.
				sWindowOptionAnswer = String.Empty
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideA 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				' The amount this rule contributes on its own is kept apart from the running total
				' so the history entry can record both.
				dIndividualFormulaApplied = dPrice
				' Additive rule: the looked-up amount is added to whatever Sill already holds.
				' That includes amounts added by earlier rules in this loop for the same window
				' and any value set before this method ran. Example: Sill at 12 plus a lookup of
				' 30 leaves Sill at 42.
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				' The history entry records the cumulative Sill value, the window index,
				' SubUnitTypes.None, the "+" operator, rule number 85210 and the individual amount
				' from the lookup.
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85210, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide A OV60	LU	85211	*	Formula	84		(("XD Handicap Sill Inswing 2WideA Over60 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideA Over60 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			If bApplied Then
				' IsSubUnitIncludedFrame is first needed in this rule. Its cache is filled here
				' only when the window has already passed IsExteriorDoor and IsTwoWide; otherwise
				' a later rule may compute it.
				If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
					oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
			End If
			If Not bApplied Then
				' Example: a three-wide window of width 100 fails this limit, so this alternative
				' never gives it an Over60 amount. In the A rules, only 85210's alternative, which
				' uses <= 110.75, can price it.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
						oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
				End If
			End If
			' Rules do not check whether an earlier rule applied. Each rule that passes adds its
			' own amount on top of whatever Sill holds.
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				sWindowOptionAnswer = String.Empty
				' The Over60 attribute set is the one difference in the lookup from 85210. The key
				' still uses "0", the Inswing operation answer and an empty option.
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideA Over60 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				' Same additive step as in 85210, so the Over60 amount stacks on the current Sill
				' value.
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				' Rule number 85211 in the history tells this entry apart from 85212, which looks
				' up the same attribute set.
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85211, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide A OV60	LU	85212	*	Formula	84		(("XD Handicap Sill Inswing 2WideA Over60 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideA Over60 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
			If bApplied Then
				' IsComponentPartsSillOnly is usually cached by now when 85210 reached it for this
				' window. This only holds if 85210 got past its width and answer tests, which here
				' would have needed the alternative's 110.75 limit.
				If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
					oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
				End If
				bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			If Not bApplied Then
				' Alternative for units wider than 110.75 that are three wide. It reuses any
				' cached IsComponentPartsSillOnly and IsExteriorDoor results and computes
				' IsThreeWide only if no earlier rule did.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
						oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
					End If
					bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
			End If
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				sWindowOptionAnswer = String.Empty
				' Same Over60 attribute set and key as 85211, so both rules add the same looked-up
				' amount when both pass.
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideA Over60 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				' Additive: with Sill at 42 and an Over60 lookup of 18, Sill becomes 60.
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85212, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide B	LU	85213	*	Formula	84		(("XD Handicap Sill Inswing 2WideB 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideB 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue <= 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			' A depth of exactly 5.1875 fails here and can match only the A rules, since 5.1875 (5
			' + 3/16) is exact in Single. Any single depth therefore passes either every A depth
			' test or every B depth test, never both.
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
					oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
			End If
			If Not bApplied Then
				' Alternative: up to 110.75 wide, three wide, exterior door and sub-unit frame,
				' with the same deep-jamb test.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue <= 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
						oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
				End If
			End If
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				sWindowOptionAnswer = String.Empty
				' The 2WideB attribute set is priced by two rules, 85213 and 85214, which differ
				' only in their custom conditions.
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideB 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				' Additive step: the 2WideB amount stacks on the current Sill value.
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85213, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide B	LU	85214	*	Formula	84		(("XD Handicap Sill Inswing 2WideB 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideB 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue <= 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			' The deep-jamb test makes this rule and 85210 exclusive for the same window, since
			' 85210 needs depth at most 5.1875.
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
					oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
				End If
				bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			If Not bApplied Then
				' Three-wide alternative up to 110.75; its custom conditions are usually read from
				' the cache filled by earlier rules.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue <= 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
						oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
					End If
					bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
			End If
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				sWindowOptionAnswer = String.Empty
				' Same attribute set and key as 85213, so a window passing both gets the 2WideB
				' amount twice.
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideB 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				' History entry for rule 85214, with "+" because this rule adds to the running
				' Sill value.
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85214, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide B OV60	LU	85215	*	Formula	84		(("XD Handicap Sill Inswing 2WideB Over60 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideB Over60 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
					oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
			End If
			If Not bApplied Then
				' The alternative needs width greater than 110.75, so a three-wide window between
				' 74.1875 and 110.75 cannot pass this rule. Such a window can be priced only by
				' the B rules' <= 110.75 alternatives.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
						oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
				End If
			End If
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				sWindowOptionAnswer = String.Empty
				' The lookup key is the 2WideB Over60 attribute set with "0", the Inswing answer
				' and an empty option.
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideB Over60 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				' Additive step: the Over60 amount is added to the current Sill value.
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85215, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	XD Handicap Sill Inswing 2Wide B OV60	LU	85216	*	Formula	84		(("XD Handicap Sill Inswing 2WideB Over60 2017", "0")) 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = (("XD Handicap Sill Inswing 2WideB Over60 2017", "0")) 
			bApplied = (oCurrentWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
			bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
					oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
				End If
				bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsTwoWide Then
					oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsTwoWide = False
				End If
				bApplied = oCurrentWindow.CF_IsTwoWide
			End If
			If Not bApplied Then
				' Alternative for three-wide units wider than 110.75 with deep jambs.
				bApplied = (oCurrentWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oCurrentWindow.D19_FrameWidthFree))
				bApplied = bApplied AndAlso oCurrentWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oCurrentWindow.Q24_Unit_Operation)
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				bApplied = bApplied AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsComponentPartsSillOnly Then
						oCurrentWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsComponentPartsSillOnly = False
					End If
					bApplied = oCurrentWindow.CF_IsComponentPartsSillOnly
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
			End If
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV24_Unit_OperationAnswer
				sWindowOptionAnswer = String.Empty
				' Same attribute set and key as 85215, so a window passing both rules gets this
				' amount added twice.
				sWindowAttributeSet = "XD Handicap Sill Inswing 2WideB Over60 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				dPrice += oPriceMods.GetPriceModValue("Sill")
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				' History entry for rule 85216, with "+" because this rule adds to the running
				' Sill value.
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "+", 85216, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	* *	PD	L	No Sill Deduct 1 Wide	LU	85217	*	Formula	84		("XD No Sill Deduct 1Wide 2017",) 			((Q2899 <> "Fiberglass")) And ((Q8999 = "No Sill")) Then 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = "XD No Sill Deduct 1Wide 2017" 
			bApplied = (oCurrentWindow.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oCurrentWindow.Q28_Unit_SashMaterial))
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			' All three branches of this rule need IsExteriorDoor, and each reads it from the
			' cache once the first branch has computed it.
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				' The first branch needs one wide. The two alternatives below try three wide, then
				' two wide, and each still needs the sub-unit frame.
				If oCurrentWindow.CFNotSet_IsOneWide Then
					oCurrentWindow.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsOneWide = False
				End If
				bApplied = oCurrentWindow.CF_IsOneWide
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
					oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
			End If
			' First alternative, tried only when the one-wide branch fails. It differs from that
			' branch only in requiring IsThreeWide.
			If Not bApplied Then
				bApplied = (oCurrentWindow.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oCurrentWindow.Q28_Unit_SashMaterial))
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsThreeWide Then
						oCurrentWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsThreeWide = False
					End If
					bApplied = oCurrentWindow.CF_IsThreeWide
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
						oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
				End If
			End If
			' Second alternative, reached only when both branches above fail; it differs only in
			' requiring IsTwoWide. Example: a two-wide exterior door with a sub-unit frame fails
			' the one-wide and three-wide branches, then passes here.
			If Not bApplied Then
				bApplied = (oCurrentWindow.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oCurrentWindow.Q28_Unit_SashMaterial))
				bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsExteriorDoor Then
						oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsExteriorDoor = False
					End If
					bApplied = oCurrentWindow.CF_IsExteriorDoor
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsTwoWide Then
						oCurrentWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsTwoWide = False
					End If
					bApplied = oCurrentWindow.CF_IsTwoWide
				End If
				If bApplied Then
					If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
						oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
						oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
					End If
					bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
				End If
			End If
			' bApplied is true when any of the three width branches passed.
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV17_Unit_NominalSizeAnswer
				' The lookup answer here is the nominal size rather than the operation answer used
				' by the handicap rules. The literal "0" and the empty option are the same.
				sWindowOptionAnswer = String.Empty
				sWindowAttributeSet = "XD No Sill Deduct 1Wide 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				' With no addition step, the individual amount and the final Sill value are always
				' equal for this rule.
				dIndividualFormulaApplied = dPrice
				'
				'Replace the price here.
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				' Replacement: SetPriceModValue receives only the lookup, so any Sill value from
				' before this rule is dropped, and the history entry uses "=". Example: Sill at 42
				' with a lookup of 25 leaves Sill at 25, not 67.
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "=", 85217, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		'********************* BODY ******************************* 
'		Sill	*	PD	L	No Sill Deduct 1 Wide	LU	85218	*	Formula	84		("XD No Sill Deduct 1Wide 2017",) 			((Q2899 = "Fiberglass")) And ((Q8999 = "No Sill")) Then 	Unit Price Window Graph.m_ {WindowName}.Price_Mods.Sill = "XD No Sill Deduct 1Wide 2017" 
			bApplied = (oCurrentWindow.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oCurrentWindow.Q28_Unit_SashMaterial))
			bApplied = bApplied AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsExteriorDoor Then
					oCurrentWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsExteriorDoor = False
				End If
				bApplied = oCurrentWindow.CF_IsExteriorDoor
			End If
			If bApplied Then
				' When 85217 failed on the sash test, no width condition was computed there, so
				' IsOneWide may be evaluated here for the first time.
				If oCurrentWindow.CFNotSet_IsOneWide Then
					oCurrentWindow.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsOneWide = False
				End If
				bApplied = oCurrentWindow.CF_IsOneWide
			End If
			If bApplied Then
				If oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame Then
					oCurrentWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
					oCurrentWindow.CFNotSet_IsSubUnitIncludedFrame = False
				End If
				bApplied = oCurrentWindow.CF_IsSubUnitIncludedFrame
			End If
			' With only one branch, bApplied is just the result of the chain above.
			If bApplied Then
				'******** Variables Used by Pricing functions ********
				Dim dPrice As Single	'Stores Price from dAccess
				Dim dBasePrice As Single	'Stores the base price
				Dim sCode As String	'Stores Code from dAccess
				Dim sOption As String	'Stores Option Answer
				Dim sAttSet As String	'Stores Attribute set
				'******************** FORMULA ********************************
				'Variables required for PriceModContainer Object
				sWindowAnswer = oCurrentWindow.QV17_Unit_NominalSizeAnswer
				sWindowOptionAnswer = String.Empty
				' Same attribute set and nominal-size key as 85217, so both rules yield the same
				' amount for a window with the same answers.
				sWindowAttributeSet = "XD No Sill Deduct 1Wide 2017"
				'Calculate Price
				dPrice = Me.DataAccess.LookupPricingAttr(sWindowAttributeSet, "0", sWindowAnswer, sWindowOptionAnswer, m_iPriceBookID)
				dBasePrice = dPrice
				dIndividualFormulaApplied = dPrice
				'
				'Replace the price here.
				' Set the Price Mod.
				oPriceMods.SetPriceModValue("Sill", dPrice)
				' Rule 85218 also replaces the value, so after this loop iteration Sill holds only
				' this lookup for the window.
				Me.AddPricingHistory("Sill", dPrice, iWinIdx, -1, SubUnitTypes.None, -1, "=", 85218, dIndividualFormulaApplied, False)
			End If	' End of the IF condition
		Next
	End Sub
End Class
