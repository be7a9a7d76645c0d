' Adds unit-level price modifiers. For each window it decides which add-ons, deducts and screen
' charges apply, writes them into that window's entry in m_lUnitPriceMods, and logs each write
' with AddPricingHistory. Decisions combine stored question answers, usually checked together with
' IsVisible on the matching question, with named CustomCondition results. Amounts come from named
' CustomValue calls or, for the laminate mod, from a DataAccess lookup factor. Each
' CustomCondition result is cached on the WindowInfo_PB8 object through a CF_ value and a
' CFNotSet_ flag, so within this method a condition is evaluated at most once per window object
' and later blocks reuse it. m_iPriceBookID goes into every custom call and lookup, and the blocks
' run in a fixed order that some later reads depend on.
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

#Region "Custom Pricing Code"

	''' <summary>
	''' The loop runs over windows 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and
	''' lGaInfos must hold at least that many entries, lWsInfos at least iWindowsetCount, and a
	''' window count of zero does nothing. When a block's test holds, it calls SetPriceModValue on
	''' the window's container and then AddPricingHistory with the same name and value, the window
	''' index, -1 for the three other positions, an operator string and the block's own constant id.
	''' </summary>
	<JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB8_S51(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' fPriceVal and fDefaultPriceVal are shared by every block, but each block assigns both
		' before writing, so no amount carries over from one block into the next.
		Dim fPriceVal, fDefaultPriceVal As Single
		Dim specInfo As GrilleAppInfo_PB8
		Dim PL54Lookup, PL54Answer, PL54Type As String
		' In the screen blocks bCond holds an OR of AND groups. A later group starts only while
		' bCond is still False, and within a group each further step runs only while bCond is
		' still True.
		Dim bCond As Boolean
		Dim lModCont As PriceModContainer

		Dim oWinInfo As WindowInfo_PB8, oWsInfo As WindowSetInfo_PB8 = Nothing
		Dim iIndex As Integer, iWsIndex As Integer, iMullIndex As Integer
		Dim iIndex2 As Integer
		' Each pass prices one window, and the window index is what each history entry records.
		For iIndex = 0 To iWindowCount - 1
			' All mod writes for window iIndex go to this container, and it is passed into every
			' condition and value parameter object built for this window.
			lModCont = m_lUnitPriceMods(iIndex)
			oWinInfo = lWinInfos(iIndex)
			specInfo = lGaInfos(iIndex)
			' Picks the first window set whose Windows collection contains this window; Exit For
			' stops the scan at that first match.
			For iWsIndex = 0 To iWindowsetCount - 1
				If lWsInfos(iWsIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then
					oWsInfo = lWsInfos(iWsIndex)
					Exit For
				End If
			Next
			' Caching pattern used throughout. While a CFNotSet_ flag is True, its CF_ value has
			' not been computed for this window, so the condition is evaluated, stored and the
			' flag cleared. Any later check, in this block or another, reads the stored CF_ value
			' without calling CustomCondition again.
			If oWinInfo.CFNotSet_ComplementaryItems5Selected Then
				oWinInfo.CF_ComplementaryItems5Selected = CustomCondition("ComplementaryItems5Selected", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_ComplementaryItems5Selected = False
			End If
			' IsStandAloneComponentParts is evaluated only when item 5 is selected, and the
			' AndAlso test below reads CF_IsStandAloneComponentParts only in that same case, so it
			' is never read before this guard has filled it.
			If oWinInfo.CF_ComplementaryItems5Selected Then
				If oWinInfo.CFNotSet_IsStandAloneComponentParts Then
					oWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentParts = False
				End If
			End If
			If oWinInfo.CF_ComplementaryItems5Selected AndAlso oWinInfo.CF_IsStandAloneComponentParts Then
				' fDefaultPriceVal is set to the same amount, so the "=" history entry records
				' identical value and default.
				fPriceVal = CustomValue("ReturnStandAloneComplementaryPartsPrice5", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Complementary Part 5", fPriceVal)
				AddPricingHistory("Complementary Part 5", fPriceVal, iIndex, -1, -1, -1, "=", 86811, fDefaultPriceVal, False)
			End If
			' Items 6 through 10 repeat the item 5 pattern with their own condition, value name,
			' mod name and id. Because IsStandAloneComponentParts is cached, the first selected
			' item computes it. For example, with only items 7 and 9 selected, it is evaluated in
			' the item 7 block and item 9 reuses the stored result.
			If oWinInfo.CFNotSet_ComplementaryItems6Selected Then
				oWinInfo.CF_ComplementaryItems6Selected = CustomCondition("ComplementaryItems6Selected", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_ComplementaryItems6Selected = False
			End If
			If oWinInfo.CF_ComplementaryItems6Selected Then
				If oWinInfo.CFNotSet_IsStandAloneComponentParts Then
					oWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentParts = False
				End If
			End If
			If oWinInfo.CF_ComplementaryItems6Selected AndAlso oWinInfo.CF_IsStandAloneComponentParts Then
				fPriceVal = CustomValue("ReturnStandAloneComplementaryPartsPrice6", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Complementary Part 6", fPriceVal)
				AddPricingHistory("Complementary Part 6", fPriceVal, iIndex, -1, -1, -1, "=", 86812, fDefaultPriceVal, False)
			End If
			If oWinInfo.CFNotSet_ComplementaryItems7Selected Then
				oWinInfo.CF_ComplementaryItems7Selected = CustomCondition("ComplementaryItems7Selected", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_ComplementaryItems7Selected = False
			End If
			If oWinInfo.CF_ComplementaryItems7Selected Then
				If oWinInfo.CFNotSet_IsStandAloneComponentParts Then
					oWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentParts = False
				End If
			End If
			If oWinInfo.CF_ComplementaryItems7Selected AndAlso oWinInfo.CF_IsStandAloneComponentParts Then
				fPriceVal = CustomValue("ReturnStandAloneComplementaryPartsPrice7", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Complementary Part 7", fPriceVal)
				AddPricingHistory("Complementary Part 7", fPriceVal, iIndex, -1, -1, -1, "=", 86813, fDefaultPriceVal, False)
			End If
			If oWinInfo.CFNotSet_ComplementaryItems8Selected Then
				oWinInfo.CF_ComplementaryItems8Selected = CustomCondition("ComplementaryItems8Selected", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_ComplementaryItems8Selected = False
			End If
			If oWinInfo.CF_ComplementaryItems8Selected Then
				If oWinInfo.CFNotSet_IsStandAloneComponentParts Then
					oWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentParts = False
				End If
			End If
			If oWinInfo.CF_ComplementaryItems8Selected AndAlso oWinInfo.CF_IsStandAloneComponentParts Then
				fPriceVal = CustomValue("ReturnStandAloneComplementaryPartsPrice8", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Complementary Part 8", fPriceVal)
				AddPricingHistory("Complementary Part 8", fPriceVal, iIndex, -1, -1, -1, "=", 86814, fDefaultPriceVal, False)
			End If
			If oWinInfo.CFNotSet_ComplementaryItems9Selected Then
				oWinInfo.CF_ComplementaryItems9Selected = CustomCondition("ComplementaryItems9Selected", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_ComplementaryItems9Selected = False
			End If
			If oWinInfo.CF_ComplementaryItems9Selected Then
				If oWinInfo.CFNotSet_IsStandAloneComponentParts Then
					oWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentParts = False
				End If
			End If
			If oWinInfo.CF_ComplementaryItems9Selected AndAlso oWinInfo.CF_IsStandAloneComponentParts Then
				fPriceVal = CustomValue("ReturnStandAloneComplementaryPartsPrice9", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Complementary Part 9", fPriceVal)
				AddPricingHistory("Complementary Part 9", fPriceVal, iIndex, -1, -1, -1, "=", 86815, fDefaultPriceVal, False)
			End If
			If oWinInfo.CFNotSet_ComplementaryItems10Selected Then
				oWinInfo.CF_ComplementaryItems10Selected = CustomCondition("ComplementaryItems10Selected", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_ComplementaryItems10Selected = False
			End If
			If oWinInfo.CF_ComplementaryItems10Selected Then
				If oWinInfo.CFNotSet_IsStandAloneComponentParts Then
					oWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentParts = False
				End If
			End If
			If oWinInfo.CF_ComplementaryItems10Selected AndAlso oWinInfo.CF_IsStandAloneComponentParts Then
				fPriceVal = CustomValue("ReturnStandAloneComplementaryPartsPrice10", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Complementary Part 10", fPriceVal)
				AddPricingHistory("Complementary Part 10", fPriceVal, iIndex, -1, -1, -1, "=", 86816, fDefaultPriceVal, False)
			End If
			' Applies when the wood panel insert profile answer is either "Custom - Raised" or
			' "Custom - Flat" and that question is visible; a matching answer on a hidden question
			' adds nothing.
			If (oWinInfo.QV63_ComponentParts_WoodPanelInsertProfileAnswer = "Custom - Raised" AndAlso IsVisible(oWinInfo.Q63_ComponentParts_WoodPanelInsertProfile)) OrElse (oWinInfo.QV63_ComponentParts_WoodPanelInsertProfileAnswer = "Custom - Flat" AndAlso IsVisible(oWinInfo.Q63_ComponentParts_WoodPanelInsertProfile)) Then
				fPriceVal = CustomValue("ReturnCustomWoodInsertAddonPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Custom Wood Insert", fPriceVal)
				AddPricingHistory("Custom Wood Insert", fPriceVal, iIndex, -1, -1, -1, "=", 86817, fDefaultPriceVal, False)
			End If
			' This test checks only the stored answer, with no IsVisible call, so a "Yes" counts
			' whatever the question's visibility.
			If oWinInfo.QV65_InternalUse_ApproveSizeLimitationsAnswer = "Yes" Then
				fPriceVal = CustomValue("ReturnSizeLimitationAddonPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Size Limitation", fPriceVal)
				AddPricingHistory("Size Limitation", fPriceVal, iIndex, -1, -1, -1, "=", 86818, fDefaultPriceVal, False)
			End If
			' IsCustomProcessUnit is computed here for every window. The contact block below
			' depends on this, because it reads CF_IsCustomProcessUnit with no CFNotSet_ check of
			' its own.
			If oWinInfo.CFNotSet_IsCustomProcessUnit Then
				oWinInfo.CF_IsCustomProcessUnit = CustomCondition("IsCustomProcessUnit", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_IsCustomProcessUnit = False
			End If
			If oWinInfo.CF_IsCustomProcessUnit Then
				fPriceVal = CustomValue("ReturnCustomUnitAddonPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Custom Unit", fPriceVal)
				AddPricingHistory("Custom Unit", fPriceVal, iIndex, -1, -1, -1, "=", 86819, fDefaultPriceVal, False)
			End If
			' Copper follows the same pattern: a cached condition first, then a CustomValue
			' amount.
			If oWinInfo.CFNotSet_IsCopperUnit Then
				oWinInfo.CF_IsCopperUnit = CustomCondition("IsCopperUnit", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_IsCopperUnit = False
			End If
			If oWinInfo.CF_IsCopperUnit Then
				fPriceVal = CustomValue("ReturnCopperUnitAddonPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Copper Addon", fPriceVal)
				AddPricingHistory("Copper Addon", fPriceVal, iIndex, -1, -1, -1, "=", 86820, fDefaultPriceVal, False)
			End If
			' Requires the custom unit approval answer "No", compared without an IsVisible check,
			' together with the custom-process result cached above.
			If oWinInfo.QV66_InternalUse_CustomUnitApprovalAnswer = "No" AndAlso oWinInfo.CF_IsCustomProcessUnit Then
				' The amount is a fixed 999998, built as 0 plus 999998, not a CustomValue result.
				fPriceVal = 0
				fPriceVal += 999998
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Custom Unit Contact Milenix Customer Service", fPriceVal)
				AddPricingHistory("Custom Unit Contact Milenix Customer Service", fPriceVal, iIndex, -1, -1, -1, "=", 86821, fDefaultPriceVal, False)
			End If

			' Screen deduct holds when the screen question is visible and one of two cases
			' applies. Either the answer is "No Screen - No Prep", "No Screen" or "Prep Only" and
			' IsScreenDeductRequired holds, or the answer is "Full Screen Prep Only" and both
			' IsPocketWindow and IsScreenDeductRequired hold. Only one answer string can match, so
			' at most one group can succeed.
			bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "No Screen - No Prep" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
			If bCond Then
				If oWinInfo.CFNotSet_IsScreenDeductRequired Then
					oWinInfo.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsScreenDeductRequired = False
				End If
				bCond = oWinInfo.CF_IsScreenDeductRequired
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "No Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsScreenDeductRequired Then
						oWinInfo.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsScreenDeductRequired = False
					End If
					bCond = oWinInfo.CF_IsScreenDeductRequired
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Prep Only" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsScreenDeductRequired Then
						oWinInfo.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsScreenDeductRequired = False
					End If
					bCond = oWinInfo.CF_IsScreenDeductRequired
				End If
			End If
			If Not bCond Then
				' In this group IsPocketWindow is checked first, so IsScreenDeductRequired is not
				' evaluated here for a window that is not a pocket window.
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen Prep Only" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsPocketWindow Then
						oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsPocketWindow = False
					End If
					bCond = oWinInfo.CF_IsPocketWindow
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsScreenDeductRequired Then
						oWinInfo.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsScreenDeductRequired = False
					End If
					bCond = oWinInfo.CF_IsScreenDeductRequired
				End If
			End If
			If bCond Then
				fPriceVal = CustomValue("ReturnScreenPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				' Negated so the mod lowers the price. For example, a ReturnScreenPrice of 45 is
				' written and logged as -45 for both value and default.
				fPriceVal = fPriceVal * -1
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Screen", fPriceVal)
				AddPricingHistory("Screen", fPriceVal, iIndex, -1, -1, -1, "=", 86822, fDefaultPriceVal, False)
			End If

			' Screen add starts when the screen question is visible and the answer is none of the
			' three no-screen values. IsScreenAddRequired must then hold and
			' IsStandAloneComponentPartsScreen must not. "Full Screen Prep Only" passes this first
			' test too, so this block can write "Screen" after the deduct block above has already
			' written it for the same window.
			bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer <> "No Screen - No Prep" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer <> "Prep Only" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer <> "No Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
			If bCond Then
				If oWinInfo.CFNotSet_IsScreenAddRequired Then
					oWinInfo.CF_IsScreenAddRequired = CustomCondition("IsScreenAddRequired", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsScreenAddRequired = False
				End If
				bCond = oWinInfo.CF_IsScreenAddRequired
			End If
			If bCond Then
				If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
					oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
				End If
				' Negated: the group continues only when IsStandAloneComponentPartsScreen is
				' False.
				bCond = Not oWinInfo.CF_IsStandAloneComponentPartsScreen
			End If
			If bCond Then
				fPriceVal = CustomValue("ReturnScreenPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Screen", fPriceVal)
				AddPricingHistory("Screen", fPriceVal, iIndex, -1, -1, -1, "=", 86823, fDefaultPriceVal, False)
			End If

			' Same visibility and answer test as the screen add block, then IsLooseScreen and
			' IsVistaLuxe must both hold. This block also writes "Screen", later in order than
			' both blocks above.
			bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer <> "No Screen - No Prep" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer <> "Prep Only" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer <> "No Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
			If bCond Then
				If oWinInfo.CFNotSet_IsLooseScreen Then
					oWinInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseScreen = False
				End If
				bCond = oWinInfo.CF_IsLooseScreen
			End If
			If bCond Then
				If oWinInfo.CFNotSet_IsVistaLuxe Then
					oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVistaLuxe = False
				End If
				bCond = oWinInfo.CF_IsVistaLuxe
			End If
			If bCond Then
				fPriceVal = CustomValue("ReturnScreenPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Screen", fPriceVal)
				AddPricingHistory("Screen", fPriceVal, iIndex, -1, -1, -1, "=", 86824, fDefaultPriceVal, False)
			End If

			' The six AND groups down to the final test reduce to this: answer "Pleated
			' Retractable Sliding Screen" with the question visible, and (IsCompleteUnit or
			' IsLooseFrame or IsLooseScreen), and (IsFoldingDoorOrWindow or IsMultiSlide). For
			' example, a unit that is loose frame and multi-slide but neither complete nor folding
			' fails the first three groups and matches the fourth.
			bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
			If bCond Then
				If oWinInfo.CFNotSet_IsCompleteUnit Then
					oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsCompleteUnit = False
				End If
				bCond = oWinInfo.CF_IsCompleteUnit
			End If
			If bCond Then
				If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
					oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
				End If
				bCond = oWinInfo.CF_IsFoldingDoorOrWindow
			End If
			' Later groups repeat the answer and condition checks, but these cost no further
			' CustomCondition calls once a value is cached; only conditions not reached so far are
			' evaluated.
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsCompleteUnit Then
						oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsCompleteUnit = False
					End If
					bCond = oWinInfo.CF_IsCompleteUnit
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsMultiSlide Then
						oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMultiSlide = False
					End If
					bCond = oWinInfo.CF_IsMultiSlide
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
						oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
					End If
					bCond = oWinInfo.CF_IsFoldingDoorOrWindow
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCond = oWinInfo.CF_IsLooseFrame
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsLooseFrame Then
						oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseFrame = False
					End If
					bCond = oWinInfo.CF_IsLooseFrame
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsMultiSlide Then
						oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMultiSlide = False
					End If
					bCond = oWinInfo.CF_IsMultiSlide
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
						oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
					End If
					bCond = oWinInfo.CF_IsFoldingDoorOrWindow
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsLooseScreen Then
						oWinInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseScreen = False
					End If
					bCond = oWinInfo.CF_IsLooseScreen
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsLooseScreen Then
						oWinInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseScreen = False
					End If
					bCond = oWinInfo.CF_IsLooseScreen
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsMultiSlide Then
						oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsMultiSlide = False
					End If
					bCond = oWinInfo.CF_IsMultiSlide
				End If
			End If
			' Uses ReturnFoldingDoorScreenPrice rather than ReturnScreenPrice, still under the
			' "Screen" mod name.
			If bCond Then
				fPriceVal = CustomValue("ReturnFoldingDoorScreenPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Screen", fPriceVal)
				AddPricingHistory("Screen", fPriceVal, iIndex, -1, -1, -1, "=", 86825, fDefaultPriceVal, False)
			End If

			' IsLaminateScreen is evaluated for every window, with no answer or visibility
			' precondition. IsLooseScreen is checked only if it holds.
			If oWinInfo.CFNotSet_IsLaminateScreen Then
				oWinInfo.CF_IsLaminateScreen = CustomCondition("IsLaminateScreen", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
				oWinInfo.CFNotSet_IsLaminateScreen = False
			End If
			bCond = oWinInfo.CF_IsLaminateScreen
			If bCond Then
				If oWinInfo.CFNotSet_IsLooseScreen Then
					oWinInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsLooseScreen = False
				End If
				bCond = oWinInfo.CF_IsLooseScreen
			End If
			If bCond Then
				fPriceVal = CustomValue("ReturnScreenPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				' The base ReturnScreenPrice is written first because the scaling step below reads
				' it back through GetPriceModValue.
				lModCont.SetPriceModValue("Screen Laminate", fPriceVal)
				AddPricingHistory("Screen Laminate", fPriceVal, iIndex, -1, -1, -1, "=", 86826, fDefaultPriceVal, False)
				'$UnitSpreadStart$
				'^UnitPL54
				'97=PL54
				PL54Lookup = oWinInfo.QV16_Unit_PricingLookupAnswer
				PL54Answer = String.Empty
				PL54Type = "Wood Laminate - AW-CS-PW-DHS-DHT-SP-SPT"
				' Fetches a multiplier for the laminate pricing type, keyed by the unit's pricing
				' lookup answer with "0" and an empty answer as the other keys. The factor itself
				' becomes the history default.
				fPriceVal = DataAccess.LookupPricingAttr(PL54Type, "0", PL54Lookup, PL54Answer, m_iPriceBookID)
				fDefaultPriceVal = fPriceVal
				' Scales the stored laminate base by the factor and rounds to the nearest 1.0,
				' then replaces the base. For example, a base of 40 with factor 1.13 gives 45.2,
				' rounded to 45, logged with operator "x".
				fPriceVal = fPriceVal * lModCont.GetPriceModValue("Screen Laminate")
				fPriceVal = Round(fPriceVal, 1.0F, RoundingDirections.Nearest)
				lModCont.SetPriceModValue("Screen Laminate", fPriceVal)
				AddPricingHistory("Screen Laminate", fPriceVal, iIndex, -1, -1, -1, "x", 86827, fDefaultPriceVal, False)
				'$UnitSpreadEnd$
			End If

			' Screen prep is True for any of five groups, and every group needs IsVinyl False. The
			' groups are: a visible non-Fiberglass sash with a visible "Sliding Screen" answer and
			' IsExteriorDoor; "Half Screen" or "Half Screen Prep Only" without IsSingleHung;
			' "Sliding Screen Prep" with IsExteriorDoor; or a visible non-Fiberglass sash with a
			' visible screen track answer of "Yes" and IsExteriorDoor.
			bCond = oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial) AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
			If bCond Then
				If oWinInfo.CFNotSet_IsVinyl Then
					oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsVinyl = False
				End If
				' Negated: the group continues only when IsVinyl is False.
				bCond = Not oWinInfo.CF_IsVinyl
			End If
			If bCond Then
				If oWinInfo.CFNotSet_IsExteriorDoor Then
					oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
					oWinInfo.CFNotSet_IsExteriorDoor = False
				End If
				bCond = oWinInfo.CF_IsExteriorDoor
			End If
			' The half-screen groups swap the exterior door requirement for IsSingleHung being
			' False.
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Half Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bCond = Not oWinInfo.CF_IsVinyl
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsSingleHung Then
						oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleHung = False
					End If
					bCond = Not oWinInfo.CF_IsSingleHung
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Half Screen Prep Only" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bCond = Not oWinInfo.CF_IsVinyl
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsSingleHung Then
						oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSingleHung = False
					End If
					bCond = Not oWinInfo.CF_IsSingleHung
				End If
			End If
			' Unlike the first and last groups, this group does not check sash material.
			If Not bCond Then
				bCond = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen Prep" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
				If bCond Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bCond = Not oWinInfo.CF_IsVinyl
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsExteriorDoor Then
						oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsExteriorDoor = False
					End If
					bCond = oWinInfo.CF_IsExteriorDoor
				End If
			End If
			If Not bCond Then
				bCond = oWinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial) AndAlso oWinInfo.QV68_HardwareAccessories_ScreenTrackAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q68_HardwareAccessories_ScreenTrack)
				If bCond Then
					If oWinInfo.CFNotSet_IsVinyl Then
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If
					bCond = Not oWinInfo.CF_IsVinyl
				End If
				If bCond Then
					If oWinInfo.CFNotSet_IsExteriorDoor Then
						oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lModCont, m_iPriceBookID))
						oWinInfo.CFNotSet_IsExteriorDoor = False
					End If
					bCond = oWinInfo.CF_IsExteriorDoor
				End If
			End If
			' Writes "Screen Prep" from ReturnScreenPrepPrice at most once per window, since the
			' chain stops at the first group that leaves bCond True.
			If bCond Then
				fPriceVal = CustomValue("ReturnScreenPrepPrice", New CustomPricingValueParam(lModCont, m_iPriceBookID))
				fDefaultPriceVal = fPriceVal
				lModCont.SetPriceModValue("Screen Prep", fPriceVal)
				AddPricingHistory("Screen Prep", fPriceVal, iIndex, -1, -1, -1, "=", 86828, fDefaultPriceVal, False)
			End If
		Next
	End Sub

#End Region

End Class
