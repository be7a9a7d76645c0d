' Computes per-window hardware and option price modifiers for one price book. For each window it
' reads configuration question answers and their visibility, checks custom conditions, and writes
' named values into that window's PriceModContainer taken from m_lUnitPriceMods. Each priced item
' takes its start value either from DataAccess.LookupPricingAttr (keyed by a pricing table name, a
' question answer and m_iPriceBookID) or from a named CustomValue call. That value is then added
' to, multiplied into, or written over the existing modifier, and every change is logged through
' AddPricingHistory. Custom condition results are cached on the WindowInfo_PB7 in paired CF_ and
' CFNotSet_ fields, so each condition is evaluated at most once per window. Block order matters
' because later blocks read or overwrite modifiers that earlier blocks wrote.
Imports WeltaRia.DataAccessInterface
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

	''' <summary>
	''' Handles windows 0 to iWindowCount - 1 in order, one full pass of every pricing block per
	''' window. iWindowCount must not exceed the lengths of m_lUnitPriceMods, lWinInfos and
	''' lGaInfos, and iWindowsetCount must not exceed the length of lWsInfos, or the indexing
	''' throws. Every lookup and custom call is scoped to m_iPriceBookID, so results depend on the
	''' price book already set on the instance.
	''' </summary>
	<JitInPKCachingAttribute()> _
	Private Sub GeneratePriceMods_PB7_S112(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
		' These are scratch values shared by all blocks below. Each block assigns fStartValue,
		' fCalculatedValue, the lookup strings and bCondition before reading them, so no block
		' depends on another's scratch values; blocks interact only through the price modifiers
		' they write.
		Dim fStartValue As Single
		Dim fCalculatedValue As Single
		Dim winGa As GrilleAppInfo_PB7
		Dim sPricingLookupValue As String
		Dim sAttributeName As String
		Dim sPriceAttribute As String
		Dim bCondition As Boolean
		'the current unit
		Dim oUnitPriceMods As PriceModContainer
		Dim winInfo As WindowInfo_PB7
		' This is initialised once, outside the loop, so it is Nothing only until the first window
		' finds a matching set.
		Dim wsInfo As WindowSetInfo_PB7 = Nothing
		For indexWindow As Integer = 0 To iWindowCount - 1
			' The container at the same index as the window collects every modifier for that
			' window. Each CustomCondition and CustomValue call below is handed this container in
			' its parameter object, so those calls receive a container that already holds whatever
			' earlier blocks wrote.
			oUnitPriceMods = m_lUnitPriceMods(indexWindow)
			winInfo = lWinInfos(indexWindow)
			winGa = lGaInfos(indexWindow)
			For windowsetIndex As Integer = 0 To iWindowsetCount - 1
				' This finds the first window set whose Windows collection contains this window,
				' and Exit For stops at that match. If no set contains it, wsInfo keeps the value
				' from the previous window (Nothing for the first).
				If lWsInfos(windowsetIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
					wsInfo = lWsInfos(windowsetIndex)
					Exit For
				End If
			Next


			' This block is the additive part of the hinge price. The frame height test is
			' inclusive, so 97.75 qualifies and 97.74 does not. A "Satin Brass" answer or a hidden
			' hinge colour question skips it entirely.
			If winInfo.DV27_FrameHeightValue >= 97.75F AndAlso winInfo.QV121_HardwareAccessories_HingeColorAnswer <> "Satin Brass" AndAlso IsVisible(winInfo.Q121_HardwareAccessories_HingeColor) Then
				' This is the lazy cache used throughout: CFNotSet_ marks a flag as not yet
				' computed. The first block that needs the condition calls CustomCondition and
				' clears the marker, and every later test in this window reuses the cached CF_
				' value. Because this call sits inside the height and colour test, a window
				' failing that test has the condition computed by the next block instead.
				If winInfo.CFNotSet_IsInteriorSwingingDoor Then
					winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorSwingingDoor = False
				End If
				If winInfo.CF_IsInteriorSwingingDoor Then
					sAttributeName = winInfo.QV120_HardwareAccessories_HingeTypeAnswer 		'Q0120
					sPriceAttribute = winInfo.QV121_HardwareAccessories_HingeColorAnswer
					sPricingLookupValue = "Hardware - Swing Int. Door Hinges (8-0) 2017"
					' The table is keyed by hinge type as the attribute name and hinge colour as
					' the price attribute. Both are plain answer strings, so the answer text must
					' match the table rows exactly.
					fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
					fCalculatedValue = fStartValue
					Dim oPriceMod As PriceModContainer = oUnitPriceMods
					' Addition onto the current modifier: an existing Hinges value of 10 with a
					' lookup of 15 becomes 25. This is logged with "+" and 15 as the start value.
					fCalculatedValue += oPriceMod.GetPriceModValue("Hinges")
					oPriceMod.SetPriceModValue("Hinges", fCalculatedValue)
					'AddPricingHistory
					AddPricingHistory("Hinges", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86175, fStartValue, False)
				End If

			End If

			' This runs for every interior swinging door, whether or not the additive hinge block
			' above fired.
			If winInfo.CFNotSet_IsInteriorSwingingDoor Then
				winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
				winInfo.CFNotSet_IsInteriorSwingingDoor = False
			End If
			If winInfo.CF_IsInteriorSwingingDoor Then
				' ReturnNumberVenting scales the accumulated Hinges value, so it must stay after
				' the addition above. For example, Hinges 0 plus a lookup of 12 gives 12, and a
				' venting count of 3 makes it 36. If the addition had not fired, whatever Hinges
				' already held is scaled, and 0 stays 0.
				fCalculatedValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
				fStartValue = fCalculatedValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				fCalculatedValue *= oPriceMod.GetPriceModValue("Hinges")
				oPriceMod.SetPriceModValue("Hinges", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Hinges", fCalculatedValue, indexWindow, -1, -1, -1, "x", 86176, fStartValue, False)
			End If

			If winInfo.CFNotSet_IsInteriorSwingingDoor Then
				winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
				winInfo.CFNotSet_IsInteriorSwingingDoor = False
			End If

			If winInfo.CF_IsInteriorSwingingDoor Then
				' IsFrenchHinged is only evaluated for interior swinging doors, so for other
				' windows its cache stays unset after this method.
				If winInfo.CFNotSet_IsFrenchHinged Then
					winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsFrenchHinged = False
				End If
				If winInfo.CF_IsFrenchHinged Then
					' Flush bolts are keyed by the colour answer alone, with String.Empty as the
					' price attribute, as in most lookups below. The price is added onto any
					' existing Flushbolts value.
					sAttributeName = winInfo.QV180_HardwareAccessories_FlushBoltsColorAnswer 		'Q0180
					sPriceAttribute = String.Empty
					sPricingLookupValue = "Hardware - Swing Int. Door Flush Bolts 2017"
					fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
					fCalculatedValue = fStartValue
					Dim oPriceMod As PriceModContainer = oUnitPriceMods
					fCalculatedValue += oPriceMod.GetPriceModValue("Flushbolts")
					oPriceMod.SetPriceModValue("Flushbolts", fCalculatedValue)
					'AddPricingHistory
					AddPricingHistory("Flushbolts", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86177, fStartValue, False)
				End If
			End If

			' The roller catch charge depends on a hinging answer of exactly "B". This test
			' compares the answer only, with no IsVisible check, then requires an interior
			' swinging door.
			If winInfo.QV20_Unit_HingingAnswer = "B" Then   'Q0020
				If winInfo.CFNotSet_IsInteriorSwingingDoor Then
					winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorSwingingDoor = False
				End If
				If winInfo.CF_IsInteriorSwingingDoor Then
					sAttributeName = winInfo.QV181_HardwareAccessories_RollerCatchAnswer 		'Q0181
					sPriceAttribute = String.Empty
					sPricingLookupValue = "Hardware - Swing Int. Door Roller Catch 2017"
					fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
					fCalculatedValue = fStartValue
					Dim oPriceMod As PriceModContainer = oUnitPriceMods
					fCalculatedValue += oPriceMod.GetPriceModValue("Roller Catches")
					oPriceMod.SetPriceModValue("Roller Catches", fCalculatedValue)
					'AddPricingHistory
					AddPricingHistory("Roller Catches", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86178, fStartValue, False)
				End If
			End If

			' The IsInteriorByPassDoor cache set here is reused by the Bypass Hardware block
			' further down, so that block never calls CustomCondition again for this window.
			If winInfo.CFNotSet_IsInteriorByPassDoor Then
				winInfo.CF_IsInteriorByPassDoor = CustomCondition("IsInteriorByPassDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
				winInfo.CFNotSet_IsInteriorByPassDoor = False
			End If
			If winInfo.CF_IsInteriorByPassDoor Then
				' The finger pull price is keyed by the finger pull answer and added onto any
				' existing Finger Pull value.
				sAttributeName = winInfo.QV176_HardwareAccessories_FingerPullAnswer 		'Q0176
				sPriceAttribute = String.Empty
				sPricingLookupValue = "Hardware - By Pass Interior Door Finger Pull 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				fCalculatedValue += oPriceMod.GetPriceModValue("Finger Pull")
				oPriceMod.SetPriceModValue("Finger Pull", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Finger Pull", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86179, fStartValue, False)
			End If

			' This builds an OR in steps: the 1 3/8" panel is either hollow or solid core, and the
			' hardware kit answer is "Yes", with both questions visible, and the unit is a pocket
			' door. The pocket door condition is only evaluated once a thickness branch matches
			' the text, so a window failing both branches never triggers that custom call here.
			bCondition = winInfo.QV155_Unit_PanelThicknessAnswer = "1 3/8"" Hollow Core" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(winInfo.Q182_HardwareAccessories_HardwareKit)
			If bCondition Then
				If winInfo.CFNotSet_IsInteriorPocketDoor Then
					winInfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorPocketDoor = False
				End If
				' From here bCondition carries the pocket door result, so a false result falls
				' through to the solid core retry. That retry then fails on its text test, because
				' the thickness answer already equalled the hollow core string.
				bCondition = winInfo.CF_IsInteriorPocketDoor
			End If
			If Not bCondition Then
				bCondition = winInfo.QV155_Unit_PanelThicknessAnswer = "1 3/8"" Solid Core" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(winInfo.Q182_HardwareAccessories_HardwareKit)
				If bCondition Then
					If winInfo.CFNotSet_IsInteriorPocketDoor Then
						winInfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsInteriorPocketDoor = False
					End If
					bCondition = winInfo.CF_IsInteriorPocketDoor
				End If
			End If
			If bCondition Then
				' The kit price is keyed by the nominal size answer and added onto Hardware Kit.
				' The 1 3/4" block below adds to the same modifier, but a thickness answer equals
				' only one of the four strings, so at most one kit block adds per window.
				sAttributeName = winInfo.QV17_Unit_NominalSizeAnswer 		'Q0017
				sPriceAttribute = String.Empty
				sPricingLookupValue = "Hardware - Pocket Int Door 1.375 Hrdw Kit 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				fCalculatedValue += oPriceMod.GetPriceModValue("Hardware Kit")
				oPriceMod.SetPriceModValue("Hardware Kit", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Hardware Kit", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86180, fStartValue, False)
			End If

			' The astragal charge applies to "AL" or "AR" hinging (each with a visible question)
			' when the astragal answer is anything but "No" and the unit is an interior swinging
			' door.
			bCondition = winInfo.QV20_Unit_HingingAnswer = "AL" AndAlso IsVisible(winInfo.Q20_Unit_Hinging) AndAlso winInfo.QV183_HardwareAccessories_AstragalAnswer <> "No" AndAlso IsVisible(winInfo.Q183_HardwareAccessories_Astragal)
			If bCondition Then
				If winInfo.CFNotSet_IsInteriorSwingingDoor Then
					winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorSwingingDoor = False
				End If
				bCondition = winInfo.CF_IsInteriorSwingingDoor
			End If
			If Not bCondition Then
				bCondition = winInfo.QV20_Unit_HingingAnswer = "AR" AndAlso IsVisible(winInfo.Q20_Unit_Hinging) AndAlso winInfo.QV183_HardwareAccessories_AstragalAnswer <> "No" AndAlso IsVisible(winInfo.Q183_HardwareAccessories_Astragal)
				If bCondition Then
					If winInfo.CFNotSet_IsInteriorSwingingDoor Then
						winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsInteriorSwingingDoor = False
					End If
					bCondition = winInfo.CF_IsInteriorSwingingDoor
				End If
			End If
			If bCondition Then
				' This is an assignment rather than an addition: GetInteriorDoorAstragalPrice
				' replaces any existing Astragal value. It is logged with "=" and the same number
				' as both start and result.
				fCalculatedValue = CustomValue("GetInteriorDoorAstragalPrice", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
				fStartValue = fCalculatedValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				oPriceMod.SetPriceModValue("Astragal", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Astragal", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86181, fStartValue, False)
			End If

			If winInfo.CFNotSet_IsInteriorByPassDoor Then
				winInfo.CF_IsInteriorByPassDoor = CustomCondition("IsInteriorByPassDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
				winInfo.CFNotSet_IsInteriorByPassDoor = False
			End If
			If winInfo.CF_IsInteriorByPassDoor Then
				' Bypass Hardware is written over, not accumulated, using the IsInteriorByPassDoor
				' flag already cached by the finger pull block.
				fCalculatedValue = CustomValue("GetBypassHardwarePrice", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
				fStartValue = fCalculatedValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				oPriceMod.SetPriceModValue("Bypass Hardware", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Bypass Hardware", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86182, fStartValue, False)
			End If

			' This is the same stepwise OR as the 1 3/8" kit, for 1 3/4" hollow or solid core
			' panels with a visible "Yes" kit answer on a pocket door.
			bCondition = winInfo.QV155_Unit_PanelThicknessAnswer = "1 3/4"" Hollow Core" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(winInfo.Q182_HardwareAccessories_HardwareKit)
			If bCondition Then
				If winInfo.CFNotSet_IsInteriorPocketDoor Then
					winInfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorPocketDoor = False
				End If
				bCondition = winInfo.CF_IsInteriorPocketDoor
			End If
			If Not bCondition Then
				bCondition = winInfo.QV155_Unit_PanelThicknessAnswer = "1 3/4"" Solid Core" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(winInfo.Q182_HardwareAccessories_HardwareKit)
				If bCondition Then
					If winInfo.CFNotSet_IsInteriorPocketDoor Then
						winInfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsInteriorPocketDoor = False
					End If
					bCondition = winInfo.CF_IsInteriorPocketDoor
				End If
			End If
			If bCondition Then
				sAttributeName = winInfo.QV17_Unit_NominalSizeAnswer 		'Q0017
				sPriceAttribute = String.Empty
				' This uses a separate table for the thicker panel but the same nominal size key
				' and the same additive Hardware Kit modifier.
				sPricingLookupValue = "Hardware - Pocket Int Door 1.75 Hrdw Kit 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				fCalculatedValue += oPriceMod.GetPriceModValue("Hardware Kit")
				oPriceMod.SetPriceModValue("Hardware Kit", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Hardware Kit", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86183, fStartValue, False)
			End If

			' The boring charge applies only to this exact face and backset answer on a visible
			' boring question, and only for pocket doors.
			If winInfo.QV114_HardwareAccessories_BoringAnswer = "2-1/8"" Face with 2-3/8"" Backset" AndAlso IsVisible(winInfo.Q114_HardwareAccessories_Boring) Then
				If winInfo.CFNotSet_IsInteriorPocketDoor Then
					winInfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorPocketDoor = False
				End If
				If winInfo.CF_IsInteriorPocketDoor Then
					' Unlike the answer-keyed lookups, the machining charge table is keyed by the
					' window's series ID. The Machining block below reads the same table and key
					' but writes to a different modifier.
					sAttributeName = winInfo.iSeriesID
					sPriceAttribute = String.Empty
					sPricingLookupValue = "Hardware - Int. Door Machining Charge 2017"
					fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
					fCalculatedValue = fStartValue
					Dim oPriceMod As PriceModContainer = oUnitPriceMods
					fCalculatedValue += oPriceMod.GetPriceModValue("Boring")
					oPriceMod.SetPriceModValue("Boring", fCalculatedValue)
					'AddPricingHistory
					AddPricingHistory("Boring", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86184, fStartValue, False)
				End If
			End If

			' This chain reduces to (boring answer not "None" OR hinge type not "No Hinges or
			' Prep", each with its question visible) AND interior swinging door AND loose sash AND
			' NOT IsSUAll. For example, boring "None" with a visible hinge type of any other value
			' still reaches the charge through the retry branch.
			bCondition = winInfo.QV114_HardwareAccessories_BoringAnswer <> "None" AndAlso IsVisible(winInfo.Q114_HardwareAccessories_Boring)
			If bCondition Then
				If winInfo.CFNotSet_IsInteriorSwingingDoor Then
					winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsInteriorSwingingDoor = False
				End If
				bCondition = winInfo.CF_IsInteriorSwingingDoor
			End If
			If bCondition Then
				' IsLooseSash is only evaluated after the swinging door test passes, so it is not
				' computed for other windows.
				If winInfo.CFNotSet_IsLooseSash Then
					winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseSash = False
				End If
				bCondition = winInfo.CF_IsLooseSash
			End If
			If bCondition Then
				If winInfo.CFNotSet_IsSUAll Then
					winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsSUAll = False
				End If
				' The charge is blocked when IsSUAll holds: a true cached flag makes bCondition
				' false.
				bCondition = Not winInfo.CF_IsSUAll
			End If
			' The retry repeats the same swinging door, loose sash and IsSUAll tests. These read
			' the flags cached by the first branch, so no custom condition runs twice.
			If Not bCondition Then
				bCondition = winInfo.QV120_HardwareAccessories_HingeTypeAnswer <> "No Hinges or Prep" AndAlso IsVisible(winInfo.Q120_HardwareAccessories_HingeType)
				If bCondition Then
					If winInfo.CFNotSet_IsInteriorSwingingDoor Then
						winInfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsInteriorSwingingDoor = False
					End If
					bCondition = winInfo.CF_IsInteriorSwingingDoor
				End If
				If bCondition Then
					If winInfo.CFNotSet_IsLooseSash Then
						winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseSash = False
					End If
					bCondition = winInfo.CF_IsLooseSash
				End If
				If bCondition Then
					If winInfo.CFNotSet_IsSUAll Then
						winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsSUAll = False
					End If
					bCondition = Not winInfo.CF_IsSUAll
				End If
			End If
			If bCondition Then
				sAttributeName = winInfo.iSeriesID
				sPriceAttribute = String.Empty
				sPricingLookupValue = "Hardware - Int. Door Machining Charge 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				' The charge is added onto Machining, so any earlier Machining value for this
				' window is kept and increased.
				fCalculatedValue += oPriceMod.GetPriceModValue("Machining")
				oPriceMod.SetPriceModValue("Machining", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Machining", fCalculatedValue, indexWindow, -1, -1, -1, "+", 86185, fStartValue, False)
			End If

			' Multi-slide hardware is skipped for sill-only component parts. IsMultiSlide may
			' still be evaluated by later blocks for such windows.
			If winInfo.CFNotSet_IsComponentPartsSillOnly Then
				winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
				winInfo.CFNotSet_IsComponentPartsSillOnly = False
			End If
			If Not winInfo.CF_IsComponentPartsSillOnly Then
				If winInfo.CFNotSet_IsMultiSlide Then
					winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsMultiSlide = False
				End If
				If winInfo.CF_IsMultiSlide Then
					' ReturnMultiSlideHardwarePrice replaces Hardware outright rather than adding
					' to it.
					fCalculatedValue = CustomValue("ReturnMultiSlideHardwarePrice", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
					fStartValue = fCalculatedValue
					Dim oPriceMod As PriceModContainer = oUnitPriceMods
					oPriceMod.SetPriceModValue("Hardware", fCalculatedValue)
					'AddPricingHistory
					AddPricingHistory("Hardware", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86186, fStartValue, False)
				End If
			End If

			' A visible door hardware answer other than "Single Point Lock" and "Single Point
			' Prep" prices Multi-PT Hardware. If the question is hidden, neither this block nor
			' the single point block below fires.
			If winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) Then
				If winInfo.CFNotSet_IsMultiSlide Then
					winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsMultiSlide = False
				End If
				If winInfo.CF_IsMultiSlide Then
					' The same ReturnMultiSlideHandlePrice value feeds both handle modifiers. The
					' door hardware answer picks the target, so a multi-slide window with a
					' visible question gets exactly one of Multi-PT Hardware or Single Point
					' Hardware.
					fCalculatedValue = CustomValue("ReturnMultiSlideHandlePrice", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
					fStartValue = fCalculatedValue
					Dim oPriceMod As PriceModContainer = oUnitPriceMods
					oPriceMod.SetPriceModValue("Multi-PT Hardware", fCalculatedValue)
					'AddPricingHistory
					AddPricingHistory("Multi-PT Hardware", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86187, fStartValue, False)
				End If
			End If

			' This is the OR of "Single Point Lock" and "Single Point Prep" on a visible question,
			' each combined with IsMultiSlide, and it is the complement of the test above.
			bCondition = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
			If bCondition Then
				If winInfo.CFNotSet_IsMultiSlide Then
					winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsMultiSlide = False
				End If
				bCondition = winInfo.CF_IsMultiSlide
			End If
			If Not bCondition Then
				bCondition = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
				If bCondition Then
					If winInfo.CFNotSet_IsMultiSlide Then
						winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsMultiSlide = False
					End If
					bCondition = winInfo.CF_IsMultiSlide
				End If
			End If
			If bCondition Then
				fCalculatedValue = CustomValue("ReturnMultiSlideHandlePrice", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
				fStartValue = fCalculatedValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				oPriceMod.SetPriceModValue("Single Point Hardware", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Single Point Hardware", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86188, fStartValue, False)
			End If

			If winInfo.CFNotSet_IsMultiSlide Then
				winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
				winInfo.CFNotSet_IsMultiSlide = False
			End If
			' The edge pull is set for every multi-slide window. Unlike the Hardware block, there
			' is no sill-only exclusion here.
			If winInfo.CF_IsMultiSlide Then
				fCalculatedValue = CustomValue("ReturnMultiSlideEdgePullPrice", New CustomPricingValueParam(oUnitPriceMods, m_iPriceBookID))
				fStartValue = fCalculatedValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				oPriceMod.SetPriceModValue("Edge Pull", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Edge Pull", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86189, fStartValue, False)
			End If

			' Reverse operation on a complete, non-vinyl unit is priced from the unit table, keyed
			' by the pricing lookup answer. IsVinyl is only evaluated once IsCompleteUnit holds.
			If winInfo.QV184_Unit_ReverseOperationAnswer = "Yes" AndAlso IsVisible(winInfo.Q184_Unit_ReverseOperation) Then
				If winInfo.CFNotSet_IsCompleteUnit Then
					winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsCompleteUnit = False
				End If
				If winInfo.CF_IsCompleteUnit Then
					If winInfo.CFNotSet_IsVinyl Then
						winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsVinyl = False
					End If
					If Not winInfo.CF_IsVinyl Then
						sAttributeName = winInfo.QV16_Unit_PricingLookupAnswer 		'Q0016
						sPriceAttribute = String.Empty
						sPricingLookupValue = "Slider Reverse Operation - Unit 2017"
						fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
						fCalculatedValue = fStartValue
						Dim oPriceMod As PriceModContainer = oUnitPriceMods
						oPriceMod.SetPriceModValue("Reverse Operation", fCalculatedValue)
						'AddPricingHistory
						AddPricingHistory("Reverse Operation", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86215, fStartValue, False)
					End If
				End If
			End If

			' This is the loose combination counterpart of the block above. Both blocks write
			' "Reverse Operation" with "=", so if both conditions held for a non-vinyl window, the
			' combination price would replace the unit price while both history entries remain.
			If winInfo.QV184_Unit_ReverseOperationAnswer = "Yes" AndAlso IsVisible(winInfo.Q184_Unit_ReverseOperation) Then
				If winInfo.CFNotSet_IsLooseCombination Then
					winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseCombination = False
				End If
				If winInfo.CF_IsLooseCombination Then
					If winInfo.CFNotSet_IsVinyl Then
						winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsVinyl = False
					End If
					If Not winInfo.CF_IsVinyl Then
						sAttributeName = winInfo.QV16_Unit_PricingLookupAnswer 		'Q0016
						sPriceAttribute = String.Empty
						sPricingLookupValue = "Slider Reverse Operation - Combination 2017"
						fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
						fCalculatedValue = fStartValue
						Dim oPriceMod As PriceModContainer = oUnitPriceMods
						oPriceMod.SetPriceModValue("Reverse Operation", fCalculatedValue)
						'AddPricingHistory
						AddPricingHistory("Reverse Operation", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86216, fStartValue, False)
					End If
				End If
			End If

			' The three push-out blocks below all write "Push-Out (Venting)" with "=", each keyed
			' by the window hardware answer. When more than one scope condition holds, the later
			' block's price wins, in the order complete unit, then loose sash, then loose frame.
			bCondition = winInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(winInfo.Q35_Unit_Model)
			If bCondition Then
				If winInfo.CFNotSet_IsCompleteUnit Then
					winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsCompleteUnit = False
				End If
				bCondition = winInfo.CF_IsCompleteUnit
			End If
			If Not bCondition Then
				' "EP Push Out" is the alternative model answer, tried only when the "Push Out"
				' branch failed on its text or on IsCompleteUnit.
				bCondition = winInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(winInfo.Q35_Unit_Model)
				If bCondition Then
					If winInfo.CFNotSet_IsCompleteUnit Then
						winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsCompleteUnit = False
					End If
					bCondition = winInfo.CF_IsCompleteUnit
				End If
			End If
			If bCondition Then
				' This is the complete unit price for push-out venting, taken from its own table.
				sAttributeName = winInfo.QV110_HardwareAccessories_WindowHardwareAnswer 		'Q0110
				sPriceAttribute = String.Empty
				sPricingLookupValue = "CS Pushout Add - Venting - Complete Unit 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				oPriceMod.SetPriceModValue("Push-Out (Venting)", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Push-Out (Venting)", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86218, fStartValue, False)
			End If

			' This is the same model test as above, but scoped by IsLooseSash, whose flag may
			' already be cached from the machining block.
			bCondition = winInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(winInfo.Q35_Unit_Model)
			If bCondition Then
				If winInfo.CFNotSet_IsLooseSash Then
					winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseSash = False
				End If
				bCondition = winInfo.CF_IsLooseSash
			End If
			If Not bCondition Then
				bCondition = winInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(winInfo.Q35_Unit_Model)
				If bCondition Then
					If winInfo.CFNotSet_IsLooseSash Then
						winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseSash = False
					End If
					bCondition = winInfo.CF_IsLooseSash
				End If
			End If
			If bCondition Then
				sAttributeName = winInfo.QV110_HardwareAccessories_WindowHardwareAnswer 		'Q0110
				sPriceAttribute = String.Empty
				' This is the sash-only price, which overwrites any complete unit value written
				' just above.
				sPricingLookupValue = "CS Pushout Add - Venting - Sash Only 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				oPriceMod.SetPriceModValue("Push-Out (Venting)", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Push-Out (Venting)", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86219, fStartValue, False)
			End If

			' This is the same model test scoped by IsLooseFrame, which is evaluated here for the
			' first time in this method.
			bCondition = winInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(winInfo.Q35_Unit_Model)
			If bCondition Then
				If winInfo.CFNotSet_IsLooseFrame Then
					winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
					winInfo.CFNotSet_IsLooseFrame = False
				End If
				bCondition = winInfo.CF_IsLooseFrame
			End If
			If Not bCondition Then
				bCondition = winInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(winInfo.Q35_Unit_Model)
				If bCondition Then
					If winInfo.CFNotSet_IsLooseFrame Then
						winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
						winInfo.CFNotSet_IsLooseFrame = False
					End If
					bCondition = winInfo.CF_IsLooseFrame
				End If
			End If
			If bCondition Then
				sAttributeName = winInfo.QV110_HardwareAccessories_WindowHardwareAnswer 		'Q0110
				sPriceAttribute = String.Empty
				sPricingLookupValue = "CS Pushout Add - Venting - Frame Only 2017"
				fStartValue = DataAccess.LookupPricingAttr(sPricingLookupValue, "0", sAttributeName, sPriceAttribute, m_iPriceBookID)
				fCalculatedValue = fStartValue
				Dim oPriceMod As PriceModContainer = oUnitPriceMods
				' This is the last write to this modifier for the window. A frame-only match
				' therefore takes precedence over the complete unit and sash-only prices before
				' the loop moves to the next window.
				oPriceMod.SetPriceModValue("Push-Out (Venting)", fCalculatedValue)
				'AddPricingHistory
				AddPricingHistory("Push-Out (Venting)", fCalculatedValue, indexWindow, -1, -1, -1, "=", 86220, fStartValue, False)
			End If
		Next 'indexWindow
	End Sub

End Class
