' Prices swing-door multi-point lock hardware for every window in a PB8 order by updating the
' "Hardware" value in that window's unit price-mod container. For each window it runs two ordered
' groups of eligibility rules, built from the door hardware and handle type answers plus custom
' conditions that are computed through CustomCondition at most once per window in this method and
' cached on the WindowInfo_PB8 object. A match in the first group adds a looked-up amount to the
' existing "Hardware" value; a match in the second group replaces that value. Each change is
' logged through AddPricingHistory, with lookups and history keyed by the class-level
' m_iPriceBookID.
Imports WeltaRia.VSAAPILibrary
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKLibrary.PKShared

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

#Region "GeneratePriceMods Next"

#Region "PB8"

	''' <summary>
	''' Walks windows 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must each
	''' hold at least iWindowCount entries, and lWsInfos at least iWindowsetCount; a count of zero
	''' skips the matching loop and changes nothing.
	''' </summary>
	<Global.WeltaRia.JitInPKCachingAttribute()> _
	Private Sub GeneratePriceMods_PB8_S94(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
		' fPreBasePrice keeps the raw looked-up amount for the history entry, while fBasePrice
		' holds the value actually written to the container; both are Single, hence the CSng on
		' each lookup result.
		Dim fPreBasePrice, fBasePrice As Single
		Dim ic_gai As GrilleAppInfo_PB8
		' These three strings become the handle type, color and door hardware arguments of
		' LookupPricingAttr, and each group sets them differently.
		Dim strColorAnsToLkFor, strPLAnsToLkFor, strHandleTypeAnsToLkFor As String
		' bCondition is shared by all rules in a group: a rule is tried only while the previous
		' one left it False, so the first rule that matches wins and its True value decides
		' whether the group applies a price.
		Dim bCondition As Boolean
		Dim pmc_unit As PriceModContainer
		Dim ic_win As WindowInfo_PB8
		' Receives the window set that contains the current window.
		Dim ic_ws As WindowSetInfo_PB8 = Nothing

		For iWindowLoop As Integer = 0 To iWindowCount - 1
			' The three per-window lists are read by the same index, so entry i of each must
			' describe the same window.
			pmc_unit = m_lUnitPriceMods(iWindowLoop)
			ic_win = lWinInfos(iWindowLoop)
			ic_gai = lGaInfos(iWindowLoop)

			' Checks window sets in list order; Exit For keeps the first set whose Windows
			' collection contains this window.
			For iWindowsetLoop As Integer = 0 To iWindowsetCount - 1
				If lWsInfos(iWindowsetLoop).windowSet.Windows.Contains(ic_win.oWindow) Then
					ic_ws = lWsInfos(iWindowsetLoop)
					Exit For
				End If
			Next

			#Region "Hardware - Swing Door 3-pt Multi-Pt Dallas and Handle Guts 2013"
			' 8. 3 Point Multi-Pt Dallas (Dallas) and No Handle - Guts Only
			' Labor
			bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
			' Rule 8 requires a visible "Multi-Point Lock" answer and excludes both guts-only
			' handle answers; the remaining checks run only while the rule is still true.
			bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
			bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
			If bCondition Then
				' Cache pattern used for every custom condition: in a single-line If the
				' colon-joined statements all depend on the test, so CustomCondition runs only
				' when the CFNotSet flag is still True, and clearing the flag makes later rules,
				' and the second group, reuse the stored answer.
				If ic_win.CFNotSet_IsExteriorDoor Then ic_win.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsExteriorDoor = False
				' Rules 8 to 10 require an exterior door; the French-hinged, loose-frame,
				' loose-sill and vinyl checks that follow must all be False.
				bCondition = ic_win.CF_IsExteriorDoor
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsFrenchHinged Then ic_win.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFrenchHinged = False
				bCondition = Not ic_win.CF_IsFrenchHinged
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
				bCondition = Not ic_win.CF_IsLooseFrame
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
				bCondition = Not ic_win.CF_IsLooseSill
			End If
			' Vinyl is checked last, so it is never evaluated when an earlier check already failed
			' and may first be computed in a later rule.
			If bCondition Then
				If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
				bCondition = Not ic_win.CF_IsVinyl
			End If
			' Rule 9 runs only when rule 8 failed, and it repeats rule 8's checks for the "w/
			' Dummy Set" answer. For example, an exterior Multi-Point Lock door that is vinyl
			' fails rule 8 at the vinyl check; rules 9 and 10 then fail at the hardware answer,
			' and rules 11 and 12 decide.
			If Not bCondition Then
				' 9. 3 Point Multi-Pt w/ Dummy Set Dallas (Dallas) and No Handle - Guts
				' Labor
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				' Same two exclusions as rule 8, tested in the opposite order, which gives the
				' same result.
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
				If bCondition Then
					' If rule 8 already reached this check, the cached value is reused and
					' CustomCondition is not called again.
					If ic_win.CFNotSet_IsExteriorDoor Then ic_win.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsExteriorDoor = False
					bCondition = ic_win.CF_IsExteriorDoor
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsFrenchHinged Then ic_win.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFrenchHinged = False
					bCondition = Not ic_win.CF_IsFrenchHinged
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
			End If

			' Rule 10 is the flush-bolt version of rules 8 and 9, with the same custom checks in
			' the same order.
			If Not bCondition Then
				' 10. 3 Point Multi-Pt w/ 2 Point Flush Bolt Dallas (Dallas) and No Handle - Guts
				' Labor
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
				If bCondition Then
					If ic_win.CFNotSet_IsExteriorDoor Then ic_win.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsExteriorDoor = False
					bCondition = ic_win.CF_IsExteriorDoor
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsFrenchHinged Then ic_win.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFrenchHinged = False
					bCondition = Not ic_win.CF_IsFrenchHinged
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
			End If

			' Rule 11 drops the exterior and French-hinged checks and requires a folding door or
			' window instead, still rejecting loose frame, loose sill and vinyl.
			If Not bCondition Then
				' 11. Not Applicable
				' Labor
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
				If bCondition Then
					' IsFoldingDoorOrWindow is only computed when a rule reaches it, so for most
					' windows it stays unset after this group.
					If ic_win.CFNotSet_IsFoldingDoorOrWindow Then ic_win.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFoldingDoorOrWindow = False
					bCondition = ic_win.CF_IsFoldingDoorOrWindow
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
			End If
			' Rule 12 excludes only the plain "No Handle - Guts Only" answer, so a "No Handle -
			' Guts Only - No Prep - Stat. Appearance" handle can still pass here when the other
			' checks hold.
			If Not bCondition Then
				' 12. Not Applicable
				' Labor
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					' Unlike the negated checks around it, this one requires a pivot door; rule 12
					' then also rejects the IsVistaLuxeAL condition.
					If ic_win.CFNotSet_IsPivotDoor Then ic_win.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsPivotDoor = False
					bCondition = ic_win.CF_IsPivotDoor
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVistaLuxeAL Then ic_win.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVistaLuxeAL = False
					bCondition = Not ic_win.CF_IsVistaLuxeAL
				End If
			End If
			' Reached with True only when one of rules 8 to 12 matched; the charge is added on top
			' of whatever "Hardware" already holds.
			If bCondition Then
				strColorAnsToLkFor = ic_win.QV107_HardwareAccessories_HardwareColorAnswer
				strPLAnsToLkFor = ic_win.QV112_HardwareAccessories_DoorHardwareAnswer
				' This group passes an empty handle type and "1778" as the second lookup key, so
				' the price depends only on the color, the door hardware answer and the price
				' book.
				strHandleTypeAnsToLkFor = String.Empty

				' DataAccess is reached through the VSAPKLibrary type of this object; the lookup
				' result is converted to Single.
				fBasePrice = CSng(DirectCast(Me, Global.WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(strHandleTypeAnsToLkFor, "1778", strColorAnsToLkFor, strPLAnsToLkFor, m_iPriceBookID))
				fPreBasePrice = fBasePrice

				' Adds the existing value: with a lookup of 25 and a current "Hardware" of 100,
				' the container ends at 125.
				fBasePrice += pmc_unit.GetPriceModValue("Hardware")
				pmc_unit.SetPriceModValue("Hardware", fBasePrice)
				' Logs an additive entry ("+") with the new total and the looked-up amount, so in
				' the example above it records 125 and 25.
				AddPricingHistory("Hardware", fBasePrice, iWindowLoop, , , , "+", 87336, fPreBasePrice)
			End If

			#End Region '"Hardware - Swing Door 3-pt Multi-Pt Dallas and Handle Guts 2013"

			#Region "Hardware - Swing Door 3-pt Multi-Pt Dallas 2017"
			' 5) 3pt Multi-Pt Dallas Base - Add Generate Add if CF_Dallas 
			bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
			' The second group reassigns bCondition from scratch, so the first group's result has
			' no effect here; rule 5 requires a visible "Multi-Point Lock" answer with a handle
			' type of exactly "Dallas", then the same exterior, French-hinged, loose-frame,
			' loose-sill and vinyl checks as rule 8.
			bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
			If bCondition Then
				' Flags cached during the first group are reused, so for most windows these checks
				' call CustomCondition only for conditions the first group never reached.
				If ic_win.CFNotSet_IsExteriorDoor Then ic_win.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsExteriorDoor = False
				bCondition = ic_win.CF_IsExteriorDoor
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsFrenchHinged Then ic_win.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFrenchHinged = False
				bCondition = Not ic_win.CF_IsFrenchHinged
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
				bCondition = Not ic_win.CF_IsLooseFrame
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
				bCondition = Not ic_win.CF_IsLooseSill
			End If
			If bCondition Then
				If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
				bCondition = Not ic_win.CF_IsVinyl
			End If
			' Rule 10 applies rule 5's checks to the "w/ Dummy Set" hardware answer and runs only
			' when rule 5 failed.
			If Not bCondition Then
				' 10) 3pt Multi-Pt w/ Dummy Set Dallas Base - Add
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
				If bCondition Then
					If ic_win.CFNotSet_IsExteriorDoor Then ic_win.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsExteriorDoor = False
					bCondition = ic_win.CF_IsExteriorDoor
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsFrenchHinged Then ic_win.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFrenchHinged = False
					bCondition = Not ic_win.CF_IsFrenchHinged
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
			End If
			' Rule 11 applies the same checks to the "w/ 2 Point Flush Bolt" answer.
			If Not bCondition Then
				' 11) 3pt Multi-Pt w/ 2 Point Flush Bolt Dallas Base - Add
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
				If bCondition Then
					If ic_win.CFNotSet_IsExteriorDoor Then ic_win.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsExteriorDoor = False
					bCondition = ic_win.CF_IsExteriorDoor
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsFrenchHinged Then ic_win.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFrenchHinged = False
					bCondition = Not ic_win.CF_IsFrenchHinged
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
			End If
			' Rule 16 mirrors the first group's rule 11: a folding door or window, with no
			' exterior or French-hinged check.
			If Not bCondition Then
				' 16) 3pt Multi-Pt Dallas Base - Add
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
				If bCondition Then
					If ic_win.CFNotSet_IsFoldingDoorOrWindow Then ic_win.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsFoldingDoorOrWindow = False
					bCondition = ic_win.CF_IsFoldingDoorOrWindow
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
			End If
			' Rule 17 mirrors the first group's rule 12 but also rejects vinyl, checking it after
			' the pivot-door test and before IsVistaLuxeAL.
			If Not bCondition Then
				' 17) 3pt Multi-Pt Dallas Base - Add
				bCondition = (ic_win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(ic_win.Q112_HardwareAccessories_DoorHardware))
				bCondition = (bCondition AndAlso ic_win.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
				If bCondition Then
					If ic_win.CFNotSet_IsLooseFrame Then ic_win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseFrame = False
					bCondition = Not ic_win.CF_IsLooseFrame
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsLooseSill Then ic_win.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsLooseSill = False
					bCondition = Not ic_win.CF_IsLooseSill
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsPivotDoor Then ic_win.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsPivotDoor = False
					bCondition = ic_win.CF_IsPivotDoor
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVinyl Then ic_win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVinyl = False
					bCondition = Not ic_win.CF_IsVinyl
				End If
				If bCondition Then
					If ic_win.CFNotSet_IsVistaLuxeAL Then ic_win.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pmc_unit, m_iPriceBookID)) : ic_win.CFNotSet_IsVistaLuxeAL = False
					bCondition = Not ic_win.CF_IsVistaLuxeAL
				End If
			End If
			' Reached with True only when one of rules 5, 10, 11, 16 or 17 matched; this group's
			' price replaces the "Hardware" value rather than adding to it.
			If bCondition Then
				strColorAnsToLkFor = ic_win.QV107_HardwareAccessories_HardwareColorAnswer
				strPLAnsToLkFor = ic_win.QV112_HardwareAccessories_DoorHardwareAnswer
				' The region title is passed as the handle-type key and "0" as the second key, so
				' this lookup reads a different pricing row from the first group's.
				strHandleTypeAnsToLkFor = "Hardware - Swing Door 3-pt Multi-Pt Dallas 2017"

				fBasePrice = CSng(DirectCast(Me, Global.WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(strHandleTypeAnsToLkFor, "0", strColorAnsToLkFor, strPLAnsToLkFor, m_iPriceBookID))
				' No amount is added here, so both values match and the history entry shows the
				' looked-up amount twice.
				fPreBasePrice = fBasePrice

				' Because this assignment overwrites, a Dallas handle that also matched the first
				' group keeps only this price; the first group's addition, and any earlier
				' "Hardware" value, are replaced, so swapping the order of the two regions would
				' change the final price.
				pmc_unit.SetPriceModValue("Hardware", fBasePrice)
				' The "=" marker records this as an assignment rather than an addition.
				AddPricingHistory("Hardware", fBasePrice, iWindowLoop, , , , "=", 87337, fPreBasePrice)
			End If
			#End Region '"Hardware - Swing Door 3-pt Multi-Pt Dallas 2017"

		Next
	End Sub

	#End Region '"PB8"

#End Region '"GeneratePriceMods Next"

End Class
