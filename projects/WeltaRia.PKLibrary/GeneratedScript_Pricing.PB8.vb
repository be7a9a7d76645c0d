' Adds a looked-up amount to the "Hardware" price mod of each window that meets one door hardware
' rule, as part of the partial GeneratedScript_Pricing class derived from NonCS_Pricing. For each
' window index it pairs the price mod container from m_lUnitPriceMods with the matching WindowInfo
' and locates the first window set that holds the window. It then walks a chain of answer blocks,
' each needing a visible matching answer plus five custom conditions cached on the WindowInfo. The
' first block that passes ends the chain, and the lookup result is then added to Hardware and
' logged. Cached flags and Hardware values are shared with other rules that use the same objects,
' so the order in which rules run matters.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Applies pricing rule 87417 once per window. A window qualifies when two things hold. First,
    ''' a listed door hardware answer, or the hardware colour answer "Guts Only", is chosen on a
    ''' visible question. Second, the unit is four-wide, loose sash, a sliding door, IsSUAll and not
    ''' vinyl. For a qualifying window, the price looked up under "1804" is added to that window's
    ''' "Hardware" price mod and logged. Windows that fail leave their mods untouched, and with
    ''' iWindowCount zero nothing runs.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S109(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Prices are Single, so the looked-up amount and the running Hardware total are added in
        ' single precision.
        Dim fNewUnitPrice As Single
        ' Assigned only inside the qualifying branch, just before it is read, so a value from an
        ' earlier window never reaches a later one. It serves as both the amount added and the
        ' delta argument of the history entry.
        Dim fOldUnitPrice As Single

		Dim oGAInfo As GrilleAppInfo_PB8
		' These strings live for the whole call, not per window. They are set only when a window
		' qualifies and are read right after, so a window that does not qualify never uses
		' leftovers from the previous one.
		Dim sQuestionName As String	= Nothing
		Dim sQuestionAnswer As String	= Nothing
		Dim sSubUnitDesign As String	= Nothing
		' Window position used for every per-window list read in the loop and passed to
		' AddPricingHistory as the unit index, so it must match the index that other rules use for
		' the same window.
		Dim w_index As Integer
		' Reused across windows without a reset at the top of the loop. That works because the
		' first answer block assigns it on both of its paths (False on a failed answer test, the
		' chain result otherwise) before any later block reads it.
		Dim bCondResult As Boolean

        ' Per-window container taken from m_lUnitPriceMods. It has two roles: it is wrapped into
        ' every CustomCondition parameter, and its Hardware entry is read and rewritten when the
        ' window qualifies.
        Dim oUnitPriceMod As PriceModContainer
		' Supplies the answers and question objects tested below and holds the CF_ and CFNotSet_
		' flag pairs that every block reads and writes.
		Dim oWinInfo As WindowInfo_PB8
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
		' Index into lWsInfos. Only the first iWindowSetCount entries are searched, so that count
		' must not exceed the array length.
		Dim ws_index As Integer

        '/// = = = = =  BEGIN SECTION - Design Based Custom Pricing Rules  = = = = = 

        '/// = = = = =  BEGIN Block - Default Custom Pricing Rules  = = = = = 

        '/// = = = = =  BEGIN Sub-Section - Options  = = = = = 
        '01 ===== Hardware - Pull - Non-Affected CS 72 - SHGFW98 =====
        '/// = = = = =  BEGIN Sub-Section - Options  = = = = = 
        '/// DEFAULT RULE
        '// If Pricing Condition selected, attach sub-unit level mods to Hardware of Non-Affected Contemporary Strik CS 72
        '/// = = = = =  BEGIN SubSection - if/then WIndow/NotWindow Part A - Switch/Case per-window (as opposed to per sub-unit) - if/then Name="Hardware - Pull - Non-Affected CS 72" ID="7,418" =====
		'/// = = =  BEGIN Window Loop for Hardware - Pull - Non-Affected CS 72 = = = 
        For w_index = 0 To iWindowCount - 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are read with the same index. Each must
            ' hold at least iWindowCount entries, in the same window order.
            oUnitPriceMod = m_lUnitPriceMods.item(w_index)
			oWinInfo = lWinInfos(w_index)
			oGAInfo = lGaInfos(w_index)

			'/// = = = = =  BEGIN SubSection - if/then WIndow/NotWindow Part A - Switch/Case per-window (as opposed to per sub-unit) - if/then Name="Hardware - Pull - Non-Affected CS 72" ID="7,418" =====
			For ws_index = 0 to iWindowSetCount - 1
				' Membership is tested with the window's oWindow object against each set's Windows
				' collection. The scan stops at the first hit, so when two sets list the same
				' window the lower index wins; with iWindowSetCount zero no set is searched.
				If lWsInfos(ws_index).windowSet.Windows.Contains(  oWinInfo.oWindow ) Then
                    oWsInfo = lWsInfos(ws_index)
                    ' Leaves only the window-set scan; the outer window loop and the pricing
                    ' checks below still run for this window.
                    Exit For
                End If
			Next 'ws_index

            ' IsVisible is evaluated only when the answer text matches. A hidden question counts
            ' as no match even if it still stores the listed answer. The whole expression is
            ' compared with False, so the Else branch runs only when both parts hold.
            If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
                ' Example: a window whose door hardware answer is "Single Point Prep" fails here,
                ' so bCondResult becomes False and no condition is evaluated in this block. The
                ' chain then moves on until the "Single Point Prep" block matches.
                bCondResult = False
            Else

				' Each CustomCondition is evaluated at most once per window. Its result is cached
				' on oWinInfo and the NotSet flag is cleared. Every later answer block, and any
				' other code reading these CF flags from the same WindowInfo, then reuses the
				' cached value. That value reflects the price mod and price book passed on this
				' first call.
				If oWinInfo.CFNotSet_IsFourWide Then
					' Only the key string changes between the five condition calls in each block.
					' Each call builds a fresh CustomPricingConditionParam from this window's
					' price mod and the current m_iPriceBookID, so the conditions see the Hardware
					' value as it stands before this rule adds to it.
					oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
					' The flag is cleared only after CustomCondition returns. If the call throws,
					' the flag stays set and a later block retries the condition instead of
					' reading a cached value that was never filled.
					oWinInfo.CFNotSet_IsFourWide = False
				End If

				bCondResult = oWinInfo.CF_IsFourWide

				' Each check runs only while all earlier ones passed. If IsFourWide fails,
				' IsLooseSash and the rest are never evaluated, and their NotSet flags stay set
				' for this window.
				If bCondResult Then
					' Reached only when IsFourWide is True for this window. After a four-wide
					' failure IsLooseSash is never asked for, so code reading CF_IsLooseSash has
					' to check CFNotSet_IsLooseSash first.
					If oWinInfo.CFNotSet_IsLooseSash Then
						oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsLooseSash = False
					End If

					bCondResult = oWinInfo.CF_IsLooseSash
				End If

				If bCondResult Then
					' Third check, reached only after IsFourWide and IsLooseSash both hold.
					If oWinInfo.CFNotSet_IsSlidingDoor Then
						oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSlidingDoor = False
					End If

					bCondResult = oWinInfo.CF_IsSlidingDoor
				End If

				If bCondResult Then
					If oWinInfo.CFNotSet_IsSUAll Then
						oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsSUAll = False
					End If

					' The four positive checks form a plain conjunction. For example, IsFourWide,
					' IsLooseSash and IsSlidingDoor True but IsSUAll False leaves bCondResult
					' False, and vinyl is never evaluated.
					bCondResult = oWinInfo.CF_IsSUAll
				End If

				If bCondResult Then
					If oWinInfo.CFNotSet_IsVinyl Then
						' Example trace: four-wide, loose sash, sliding door and IsSUAll all True
						' with vinyl True gives bCondResult False. With vinyl False it gives True,
						' and every later block is skipped.
						oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsVinyl = False
					End If

					' The first = assigns and the second compares, so this stores Not IsVinyl.
					' Vinyl units are excluded.
					bCondResult = oWinInfo.CF_IsVinyl = False
				End If
            End If

			' Each following block runs only while no earlier block has passed. Once one passes,
			' bCondResult stays True through the rest, so the price is added at most once per
			' window.
			If Not bCondResult Then 
				' Every block repeats the same five checks; only the answer text differs. Door
				' hardware holds a single answer, so at most one door hardware block gets past its
				' answer test. A check already made in an earlier block reads the cached flag
				' instead of calling CustomCondition again.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					' A hidden question or a different answer sets False here. A Nothing answer
					' also lands here, because VB string equality treats Nothing as an empty
					' string, so no exception is raised.
					bCondResult = False
				Else

					' When this block's answer matches, the earlier door hardware block cannot
					' have matched, so a flag is already cached here only if other code filled it
					' first.
					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			' Like every later block, this does nothing once bCondResult is True. A window that
			' passed in an earlier block skips this and all later tests, so no condition after the
			' passing block is evaluated.
			If Not bCondResult Then 
				' The answer must match the literal in full, including the "w/" abbreviation and
				' the spacing. A reworded answer makes every block fail, and the rule then adds
				' nothing without any error.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			' This block tests the hardware colour question instead of door hardware. A unit can
			' therefore qualify here whatever its door hardware answer is.
			If Not bCondResult Then 
				' Example: door hardware "Multi-Point Prep" and colour "Guts Only" are both
				' visible. If the Multi-Point Prep block failed on IsLooseSash, this block reuses
				' the cached True IsFourWide and False IsLooseSash, fails the same way, and makes
				' no new CustomCondition call. The chain result is therefore the same whichever of
				' the two blocks comes first.
				If (oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Guts Only" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)) = False Then
					bCondResult = False
				Else

					' When only the colour block matches, this can be the first evaluation of
					' IsFourWide for the window, since no door hardware block before it got past
					' its answer test. A later door hardware block that matches then reads the
					' flags cached here.
					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			' Door hardware blocks resume after the colour block. A window that qualified through
			' the colour block skips them even when one of their answers also matches.
			If Not bCondResult Then 
				' A Nothing or empty door hardware answer fails this test like any unlisted
				' answer, so a window with no door hardware chosen can qualify only through the
				' colour block.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				' The "#404" literal is compared as a whole string, not as a prefix or substring,
				' so this block and the "Pre-#404" blocks never match the same answer.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			' Whether this block runs depends only on bCondResult, not on the outcome of any
			' earlier answer test itself.
			If Not bCondResult Then 
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				' The colour question plays no part here. A window with this door hardware answer
				' but a hidden door hardware question can still pass through the colour block
				' earlier in the chain.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				' Example: answer "Single Point Prep" is visible, colour is not "Guts Only",
				' IsFourWide is True and IsLooseSash is False. This block caches IsLooseSash False
				' and sets bCondResult False. The remaining blocks fail their answer tests, so
				' Hardware is unchanged and no history entry is written.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				' Blocks from here to the end of the chain differ only in the literal. Adding
				' another answer means copying a whole block, with all five checks, and placing it
				' before the step that applies the price.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			' The pricing step reads only bCondResult and cannot tell which block set it, so every
			' block has to sit before that step.
			If Not bCondResult Then 
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				' Visibility is always checked on the door hardware question here, paired with its
				' own answer property; the colour question's visibility has no effect.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			' Removing a block only stops that answer from qualifying. The flags that block would
			' have computed can then stay unset for the window, which matters to any code that
			' reads the CF fields without checking their NotSet flags.
			If Not bCondResult Then 
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			If Not bCondResult Then 
				' This is the last answer block. If it fails too, bCondResult stays False and the
				' iteration ends with no price change and no history entry.
				If (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) = False Then
					bCondResult = False
				Else

					If oWinInfo.CFNotSet_IsFourWide Then
						oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
						oWinInfo.CFNotSet_IsFourWide = False
					End If

					bCondResult = oWinInfo.CF_IsFourWide

					If bCondResult Then
						If oWinInfo.CFNotSet_IsLooseSash Then
							oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsLooseSash = False
						End If

						bCondResult = oWinInfo.CF_IsLooseSash
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSlidingDoor Then
							oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSlidingDoor = False
						End If

						bCondResult = oWinInfo.CF_IsSlidingDoor
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsSUAll Then
							oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsSUAll = False
						End If

						bCondResult = oWinInfo.CF_IsSUAll
					End If

					If bCondResult Then
						If oWinInfo.CFNotSet_IsVinyl Then
							oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
							oWinInfo.CFNotSet_IsVinyl = False
						End If

						bCondResult = oWinInfo.CF_IsVinyl = False
					End If
				End If
			End If

			'// STEP 2
			If bCondResult Then
                ' Custom Price Rule( Hardware - Pull - Non-Affected CS 72)
				sSubUnitDesign = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
            
				' The design key for the lookup is the door hardware answer, even when the match
				' came from the hardware colour block. Question name and answer are passed as
				' empty strings, so only "1804", the design and the price book vary between
				' lookups.
				sQuestionAnswer = String.Empty
				' The lookup result is used as returned, with no check for zero or negative
				' amounts. A lookup of 0 leaves Hardware unchanged but still writes a history
				' entry, and a negative amount lowers Hardware.
				sQuestionName = String.Empty
				'// Step 3
				fOldUnitPrice = DataAccess.LookupPricingAttr(sQuestionName, "1804", sSubUnitDesign, sQuestionAnswer, m_iPriceBookID)

				'// Step 4 Multiply and set the list price
				fNewUnitPrice = fOldUnitPrice
                ' fOldUnitPrice holds the looked-up amount, not the previous Hardware value. That
                ' amount is added to whatever Hardware value earlier rules left, not substituted
                ' for it. Example: an existing Hardware of 25.00 plus a looked-up 40.00 gives
                ' 65.00. Running this rule again on the same mods adds the 40.00 a second time.
                fNewUnitPrice += oUnitPriceMod.GetPriceModValue("Hardware")
				' Only the Hardware key is written. Other price mod entries on this window keep
				' whatever values earlier rules left.
				oUnitPriceMod.SetPriceModValue("Hardware", fNewUnitPrice)
				' The history entry records the new total (65.00 in the example) and the looked-up
				' amount (40.00) with "+", under rule id 87417. Every sub-unit argument is -1, so
				' only w_index ties the entry to a unit.
				AddPricingHistory("Hardware", fNewUnitPrice, w_index, -1, CType(-1, SubUnitTypes), -1, "+", 87417, fOldUnitPrice, False)
            End If
			'// STEP 5 End of rules for this answer
		Next 'w_index
	End Sub
End Class 'GeneratedScript_Pricing
