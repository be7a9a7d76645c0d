' Sets the "Base Price" value on each window's price mod container by running the window through a
' fixed sequence of table rules, each ending in a dimensional lookup when it passes. One method
' does the work: for each window index it pairs the entry of m_lUnitPriceMods with the same
' entries of lWinInfos and lGaInfos, finds the first window set holding the window, then evaluates
' the rules top to bottom. Rules are not exclusive, so the last passing rule makes the final call
' for the key, while each passing rule adds its own history entry. Custom conditions are cached
' per window in CF_ and CFNotSet_ field pairs.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia.PKLibrary.PK
Imports WeltaRia.Interop
Imports WeltaRia.Data
Imports WeltaRia.Business.DBXMLConverter
Imports WeltaRia.Lookups


Imports WeltaRia
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
	
	
#Region "Scripts"
#Region "PB7 Script Methods"
#Region "PB7_Script_Methods"		
	''' <summary>
	''' Sets a base price for each window from one of eight price tables, chosen by series, product
	''' type, hinging, frame type, operation, performance answer and cached custom conditions. Entry
	''' iWin of m_lUnitPriceMods, lWinInfos and lGaInfos must all describe the same unit, and each
	''' must hold at least iWindowCount entries, or the indexing below goes out of range. With
	''' iWindowCount = 0 nothing is priced or recorded.
	''' </summary>
	<JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S13(iWindowCount as Integer, iMullCount as Integer, iWindowsetCount as Integer, oWrap as AVSAWrapping,wrapProps as GeneratedScript_Pricing.WrapInfo_PB7, lWsInfos() as GeneratedScript_Pricing.WindowSetInfo_PB7, lMullInfos() as GeneratedScript_Pricing.MullInfo_PB7, lWinInfos() as GeneratedScript_Pricing.WindowInfo_PB7, lGaInfos() as GeneratedScript_Pricing.GrilleAppInfo_PB7, lGlassInfos()() as GeneratedScript_Pricing.GlassInfo_PB7, lSlabInfos()() as GeneratedScript_Pricing.SlabInfo_PB7, lWoodPanelInfos()() as GeneratedScript_Pricing.WoodPanelInfo_PB7)
        ' baseValue receives each lookup result and curValue is copied from it just before the
        ' history call, so the two values passed to AddPricingHistory are equal in every block of
        ' this method. With Option Strict Off, any narrowing from the lookup's result to Single
        ' compiles without an explicit cast.
        Dim curValue As Single, baseValue As Single
        Dim oGA As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' passCheck is the one flag shared by all rule blocks and all custom conditions of a
        ' window. Each rule block begins by assigning it, and the price call that closes a block
        ' reads only the value left by that block's own tests and alternatives.
        Dim passCheck As Boolean, iPMC As NonCS_Pricing.PriceModContainer, oWin As GeneratedScript_Pricing.WindowInfo_PB7
        ' oWS is set to Nothing once, before the window loop, and the set search below assigns it
        ' only on a match. When no window set contains the current window, oWS keeps the set found
        ' for an earlier window, or stays Nothing if none has been found yet.
        Dim oWS As WindowSetInfo_PB7 = Nothing

		' iWin is the index shared by m_lUnitPriceMods, lWinInfos and lGaInfos, and it is also
		' passed to every AddPricingHistory call made in that iteration.
		Dim iWin As Integer = 0
        ' ----------- WINDOW LOOP [open] -------------
        For iWin = 0 To iWindowCount - 1
            ' The price mods for this window come from m_lUnitPriceMods by the same index as
            ' lWinInfos, and SetPriceModValue and the conditions below act on this iPMC.
            iPMC = m_lUnitPriceMods.Item(iWin)
            oWin = lWinInfos(iWin)
            oGA = lGaInfos(iWin)
            Dim iWinSet As Integer
            ' Window sets are scanned in array order and the scan stops at the first set whose
            ' Windows collection contains this window object, so a window listed in two sets takes
            ' the earlier one. iWindowsetCount must not exceed the length of lWsInfos, or the
            ' indexing goes out of range.
            For iWinSet = 0 To iWindowsetCount - 1
                If lWsInfos(iWinSet).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWS = lWsInfos(iWinSet)
                    ' Exit For leaves only the inner window-set search; the outer loop goes on to
                    ' the price rules for the same window.
                    Exit For
                End If
            Next
            ' ----------- Base Price [open] -------------
            passCheck = (oWin.iPType = 31 AndAlso oWin.iBasePType = 30 AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV20_Unit_HingingAnswer = "ASR" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
            ' The custom condition is consulted only after the cheap field comparisons have
            ' passed, so units of other series or types never cause a CustomCondition call in this
            ' block.
            If passCheck Then
                ' CustomCondition runs at most once per window for each condition. Its result is
                ' kept in CF_IsLooseGlass and CFNotSet_IsLooseGlass is cleared, so every later
                ' block reads the kept value. That value is the one seen before any Base Price was
                ' set in this method, even though the condition is given iPMC, which the blocks
                ' below write to. IsExteriorDoor, IsAwning, IsLooseFrame, IsOversized, IsCasement
                ' and UseStandardVinylBasePrice follow the same pattern.
                If (oWin.CFNotSet_IsLooseGlass) Then
                    ' Each evaluation builds a new CustomPricingConditionParam from this window's
                    ' iPMC and the current m_iPriceBookID, so the condition is judged for this
                    ' window's container under the price book in use.
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                passCheck = Not oWin.CF_IsLooseGlass
            End If
            ' A unit rejected for loose glass under one hinging answer cannot pass a later
            ' alternative. Each alternative needs a different hinging answer, and the loose-glass
            ' result is cached.
            If Not passCheck Then
                passCheck = (oWin.iPType = 31 AndAlso oWin.iBasePType = 30 AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV20_Unit_HingingAnswer = "SAL" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseGlass) Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    passCheck = Not oWin.CF_IsLooseGlass
                End If
            End If
            If Not passCheck Then
                passCheck = (oWin.iPType = 31 AndAlso oWin.iBasePType = 30 AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV20_Unit_HingingAnswer = "SS" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseGlass) Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    passCheck = Not oWin.CF_IsLooseGlass
                End If
            End If
            ' No Else separates the table blocks. Every block that passes calls SetPriceModValue
            ' on the same "Base Price" key and adds its own history entry, so when two blocks
            ' pass, the one lower in this method is called last. If no block passes, nothing is
            ' set or recorded for this window.
            If passCheck Then
                ' Every price block calls DimensionalLookup in the same form: the unit is
                ' iPMC.ContainingUnit, the second argument is Nothing, the dimension set is
                ' DimSetOne, the flag is False and the last argument is 0. Apart from one block's
                ' rounding option, only the table name changes, so the table chosen by the rule
                ' decides the price for a given unit.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "LatitudeSWBasePrices2", 0)
                curValue = baseValue
                ' The looked-up value is stored under the "Base Price" key of this window's
                ' container, and any later block that passes for the same window calls
                ' SetPriceModValue again with the same key.
                iPMC.SetPriceModValue("Base Price", baseValue)
                ' The history entry carries the operator "=", the window index iWin and a number
                ' that differs for each block, 85712 here, so each block's entry is marked with
                ' its own number. The remaining arguments, including the three -1 values and the
                ' final False, are identical in every block.
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85712, curValue, False)
            End If
            ' passCheck is reassigned at the start of each table block, so a result from the block
            ' above never carries into this one.
            passCheck = (oWin.iPType = 31 AndAlso oWin.iBasePType = 30 AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV20_Unit_HingingAnswer = "AL" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
            ' If an earlier block already evaluated IsLooseGlass for this window, this reads the
            ' cached value. For an "AL" or "AR" unit the earlier hinging tests failed first, so
            ' the condition is evaluated here unless its CFNotSet_ flag was already cleared.
            If passCheck Then
                If (oWin.CFNotSet_IsLooseGlass) Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                passCheck = Not oWin.CF_IsLooseGlass
            End If
            If Not passCheck Then
                passCheck = (oWin.iPType = 31 AndAlso oWin.iBasePType = 30 AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV20_Unit_HingingAnswer = "AR" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseGlass) Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    passCheck = Not oWin.CF_IsLooseGlass
                End If
            End If
            If passCheck Then
                ' The two iPType 31 Latitude blocks accept disjoint hinging answers, "ASR", "SAL"
                ' and "SS" above and "AL" or "AR" here. One answer cannot equal a literal from
                ' both groups, so the two tables never both set a price for one window.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "LatitudeSWBasePrices2 - French", 0)
                curValue = baseValue
                iPMC.SetPriceModValue("Base Price", baseValue)
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85713, curValue, False)
            End If
            ' iPType 30 rules out both iPType 31 blocks above. No hinging answer is checked here,
            ' so any hinging, visible or not, reaches this table.
            passCheck = (oWin.iPType = 30 AndAlso oWin.iBasePType = 30 AndAlso oWin.iSeriesID = 32)
            ' For an iPType 30 unit none of the earlier tests reached IsLooseGlass, so unless its
            ' flag was already cleared it is evaluated here, and the Sash Set and Direct Set
            ' blocks below reuse the cached answer.
            If passCheck Then
                If (oWin.CFNotSet_IsLooseGlass) Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                passCheck = Not oWin.CF_IsLooseGlass
            End If
            If passCheck Then
                ' Example: iPType 30, iBasePType 30, iSeriesID 32 and IsLooseGlass False. The two
                ' blocks above fail on iPType, and this block sets the LatitudeSWBasePrices1 price
                ' with 85714 in its history entry.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "LatitudeSWBasePrices1", 0)
                curValue = baseValue
                iPMC.SetPriceModValue("Base Price", baseValue)
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85714, curValue, False)
            End If
            ' This block checks neither series nor product type. A series 32 unit with iPType 30
            ' that is also a Sash Set, Inswing, SDLT exterior door passes both the
            ' LatitudeSWBasePrices1 block and this one, and this block's call comes last.
            passCheck = (oWin.QV3_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(oWin.Q3_Unit_FrameType))
            ' Once an earlier line has made passCheck False it stays False, and AndAlso then skips
            ' the question tests. IsVisible on the operation question therefore runs only for a
            ' visible "Sash Set" frame type, and the hinging check only after "Inswing" matched as
            ' well.
            passCheck = passCheck AndAlso (oWin.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
            passCheck = passCheck AndAlso (oWin.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
            ' This block tests two custom conditions in sequence, and only the three question
            ' answers guard them, with no series or type field, so the conditions can be evaluated
            ' here for units of any series.
            If passCheck Then
                ' IsExteriorDoor is tested before IsLooseGlass. A unit that is not an exterior
                ' door therefore never triggers the loose-glass CustomCondition here.
                If (oWin.CFNotSet_IsExteriorDoor) Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                ' IsExteriorDoor must be True to continue, the opposite sense of the loose-glass
                ' test that follows, where True rejects the unit.
                passCheck = oWin.CF_IsExteriorDoor
            End If
            If passCheck Then
                If (oWin.CFNotSet_IsLooseGlass) Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                passCheck = Not oWin.CF_IsLooseGlass
            End If
            If passCheck Then
                ' Example: visible "Sash Set" frame type, visible "Inswing" operation, visible
                ' "SDLT" hinging, IsExteriorDoor True and IsLooseGlass False. This sets the
                ' LatitudeSWBasePricesSSSdlt price, and the Direct Set block below then fails on
                ' its frame type test.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "LatitudeSWBasePricesSSSdlt", 0)
                curValue = baseValue
                iPMC.SetPriceModValue("Base Price", baseValue)
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85715, curValue, False)
            End If
            ' ----------- Base Price [close] -------------

            passCheck = (oWin.QV3_Unit_FrameTypeAnswer = "Direct Set" AndAlso IsVisible(oWin.Q3_Unit_FrameType))
            passCheck = passCheck AndAlso (oWin.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
            passCheck = passCheck AndAlso (oWin.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWin.Q20_Unit_Hinging))
            ' As in the Sash Set block, a unit that is not an exterior door stops here before the
            ' loose-glass condition is reached.
            If passCheck Then
                If (oWin.CFNotSet_IsExteriorDoor) Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                passCheck = oWin.CF_IsExteriorDoor
            End If
            If passCheck Then
                If (oWin.CFNotSet_IsLooseGlass) Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                passCheck = Not oWin.CF_IsLooseGlass
            End If
            If passCheck Then
                ' Like the Sash Set block, this one checks no series, so it can also apply to a
                ' series 37 unit. A Windquest block below that passes for the same window then
                ' makes the later Base Price call.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "LatitudeSWBasePricesDSSdlt", 0)
                curValue = baseValue
                iPMC.SetPriceModValue("Base Price", baseValue)
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85716, curValue, False)
            End If
            ' ----------- Base Price [close] -------------
            passCheck = (oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance))
            ' When series or answer fails, passCheck is False and the whole condition chain is
            ' skipped, so no custom condition is evaluated for the first alternative.
            If passCheck Then
                If (oWin.CFNotSet_IsAwning) Then
                    oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsAwning = False
                End If
                ' Conditions run in a fixed order: awning, loose frame, loose glass, oversized,
                ' standard vinyl. Each CustomCondition is reached only while every earlier test
                ' still passes, so a non-awning never evaluates the other four here.
                passCheck = oWin.CF_IsAwning
                If passCheck Then
                    ' For an awning, IsLooseFrame is first consulted here, and the CS IPD blocks
                    ' further down read whatever value this step caches for the window.
                    If (oWin.CFNotSet_IsLooseFrame) Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    passCheck = Not oWin.CF_IsLooseFrame
                End If
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseGlass) Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    passCheck = Not oWin.CF_IsLooseGlass
                End If
                If passCheck Then
                    If (oWin.CFNotSet_IsOversized) Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    passCheck = Not oWin.CF_IsOversized
                End If
                If passCheck Then
                    If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                        oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    ' Unlike the other custom conditions, UseStandardVinylBasePrice must be True
                    ' to pass; the rest must be False.
                    passCheck = oWin.CF_UseStandardVinylBasePrice
                End If
            End If
            ' In the alternative branches below, passCheck is only written inside the inner If.
            ' When the performance answer does not match, passCheck keeps the False it had on
            ' entry, so the chain moves on to the next alternative. Moving an assignment outside
            ' that If would change which table is chosen.
            If Not (passCheck) Then
                ' This outer If compares the performance answer with a different literal from the
                ' test at the top of the block, so at most one of the four outer tests in this
                ' chain holds for a window. When the first alternative matched but a condition
                ' failed, this test and the next two fail on the answer, and no condition runs
                ' again.
                If oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance) Then
                    If (oWin.CFNotSet_IsAwning) Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    passCheck = oWin.CF_IsAwning
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            If Not (passCheck) Then
                ' Same inner chain for the "High Velocity Hurricane Zone" answer. Every CF_ field
                ' is cached once evaluated, so repeating the chain in each alternative costs no
                ' further CustomCondition calls for conditions already evaluated for this window.
                If oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance) Then
                    If (oWin.CFNotSet_IsAwning) Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    passCheck = oWin.CF_IsAwning
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            If Not (passCheck) Then
                ' This last alternative covers the "Not Rated" hurricane answer. If it also fails,
                ' passCheck stays False and the AW IPD lookup below is skipped.
                If oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance) Then
                    If (oWin.CFNotSet_IsAwning) Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    passCheck = oWin.CF_IsAwning
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            If passCheck Then
                ' Example: series 37, visible answer "Impact Missile D - Zone 4", IsAwning True,
                ' IsLooseFrame False, IsLooseGlass False, IsOversized False and
                ' UseStandardVinylBasePrice True. This sets the AW IPD price. The NI-EP block
                ' rejects the same unit on its performance answer, and the CS IPD block needs
                ' IsCasement.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "WindquestAWBasePrices IPD", 0)
                curValue = baseValue
                ' For a series 37 unit that also passed a Latitude SDLT block, this call comes
                ' after that block's call for the same key, and both history entries remain.
                iPMC.SetPriceModValue("Base Price", baseValue)
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85717, curValue, False)
            End If
            ' This test needs the performance question to be visible, and so do the four equality
            ' tests used for the IPD tables. A series 37 awning whose performance question is
            ' hidden therefore gets no Windquest awning base price here. Any visible answer other
            ' than the four listed passes, including an empty one.
            passCheck = (oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance))
            ' Example: a visible answer outside the four listed passes all four inequality lines
            ' and the chain goes on to IsAwning, while a visible "High Velocity Hurricane Zone"
            ' fails the first line and AndAlso skips the rest. The four excluded answers are
            ' exactly those the AW IPD chain accepts, so the two tests never both pass on the
            ' performance answer.
            passCheck = passCheck AndAlso (oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance))
            passCheck = passCheck AndAlso (oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance))
            passCheck = passCheck AndAlso (oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance))
            ' This first chain does not consult IsLooseFrame, so a loose-frame awning that meets
            ' the other conditions still gets the NI-EP table. The second chain below repeats the
            ' same performance exclusions in a different order and adds the loose-frame test.
            If passCheck Then
                If (oWin.CFNotSet_IsAwning) Then
                    oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsAwning = False
                End If
                ' The first NI-EP chain tests awning, loose glass, oversized and standard vinyl,
                ' in that order, and reads any value already cached for this window instead of
                ' calling CustomCondition again.
                passCheck = oWin.CF_IsAwning
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseGlass) Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    passCheck = Not oWin.CF_IsLooseGlass
                End If
                If passCheck Then
                    If (oWin.CFNotSet_IsOversized) Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    passCheck = Not oWin.CF_IsOversized
                End If
                If passCheck Then
                    If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                        oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    ' As in the AW IPD chain, UseStandardVinylBasePrice must be True here, so an
                    ' awning for which it is False gets no NI-EP price from this chain.
                    passCheck = oWin.CF_UseStandardVinylBasePrice
                End If
            End If
            ' This second chain repeats the first one's performance exclusions and conditions and
            ' adds IsLooseFrame. It runs only when the first chain left passCheck False.
            If Not (passCheck) Then
                ' The same four exclusions appear here in another order. With AndAlso, the first
                ' exclusion that fails ends the test and leaves the remaining lines unevaluated.
                passCheck = (oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance))
                passCheck = passCheck AndAlso (oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance))
                passCheck = passCheck AndAlso (oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance))
                passCheck = passCheck AndAlso (oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance))
                If passCheck Then
                    If (oWin.CFNotSet_IsAwning) Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    passCheck = oWin.CF_IsAwning
                    If passCheck Then
                        ' For an awning that failed the first chain on loose glass, oversizing or
                        ' standard vinyl, this can be the first evaluation of IsLooseFrame for the
                        ' window, and the cached value is what the CS IPD blocks read later.
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            If passCheck Then
                ' Only this lookup passes RoundFirst.fiXToNearestYOnly. Every other table in this
                ' method uses NoRoundFirst, so a rounding change made to one lookup does not carry
                ' over to the others.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.fiXToNearestYOnly, "WindquestAWBasePrices NI-EP", 0)
                curValue = baseValue
                iPMC.SetPriceModValue("Base Price", baseValue)
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85718, curValue, False)
            End If
            ' ----------- Base Price [close] -------------
            passCheck = (oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance))
            ' A series 37 unit whose visible performance answer is not "Impact Missile D - Zone 4"
            ' skips this chain, and the alternatives below take the other three answers in turn.
            If passCheck Then
                If (oWin.CFNotSet_IsCasement) Then
                    oWin.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsCasement = False
                End If
                ' IsCasement must be True to continue. A unit that fails it here falls to the next
                ' alternative, whose different performance literal then fails, so the chain ends
                ' without the CS IPD price.
                passCheck = oWin.CF_IsCasement
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseFrame) Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    passCheck = Not oWin.CF_IsLooseFrame
                End If
                If passCheck Then
                    If (oWin.CFNotSet_IsLooseGlass) Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    passCheck = Not oWin.CF_IsLooseGlass
                End If
                If passCheck Then
                    If (oWin.CFNotSet_IsOversized) Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    passCheck = Not oWin.CF_IsOversized
                End If
                If passCheck Then
                    If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                        oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    passCheck = oWin.CF_UseStandardVinylBasePrice
                End If
            End If
            If Not (passCheck) Then
                ' Same chain for the "Not Rated" missile answer; as in the AW IPD chain, only one
                ' of the four outer tests can match a given answer.
                If oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance) Then
                    If (oWin.CFNotSet_IsCasement) Then
                        oWin.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasement = False
                    End If
                    passCheck = oWin.CF_IsCasement
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            If Not (passCheck) Then
                If oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance) Then
                    If (oWin.CFNotSet_IsCasement) Then
                        oWin.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasement = False
                    End If
                    passCheck = oWin.CF_IsCasement
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            If Not (passCheck) Then
                ' Last CS IPD alternative, for the "Not Rated" hurricane answer; if its outer test
                ' fails, passCheck keeps the False left by the alternatives above.
                If oWin.iSeriesID = 37 AndAlso oWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance) Then
                    If (oWin.CFNotSet_IsCasement) Then
                        oWin.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasement = False
                    End If
                    passCheck = oWin.CF_IsCasement
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseFrame) Then
                            oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseFrame = False
                        End If
                        passCheck = Not oWin.CF_IsLooseFrame
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsLooseGlass) Then
                            oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseGlass = False
                        End If
                        passCheck = Not oWin.CF_IsLooseGlass
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_IsOversized) Then
                            oWin.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_IsOversized = False
                        End If
                        passCheck = Not oWin.CF_IsOversized
                    End If
                    If passCheck Then
                        If (oWin.CFNotSet_UseStandardVinylBasePrice) Then
                            oWin.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(iPMC, m_iPriceBookID))
                            oWin.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        passCheck = oWin.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
            ' The CS IPD table is used only when one of the four impact or hurricane answers
            ' matched and all five conditions above held. Series 37 casements with any other
            ' performance answer get no base price from this method.
            If passCheck Then
                ' Example: series 37, visible "High Velocity Hurricane Zone", IsCasement True,
                ' IsLooseFrame, IsLooseGlass and IsOversized False, and UseStandardVinylBasePrice
                ' True. The first two alternatives fail on the answer, the third passes, and this
                ' sets the WindquestCSBasePrices IPD price.
                baseValue = DimensionalLookup(iPMC.ContainingUnit, Nothing, DimensionSets.DimSetOne, False, RoundFirst.NoRoundFirst, "WindquestCSBasePrices IPD", 0)
                curValue = baseValue
                iPMC.SetPriceModValue("Base Price", baseValue)
                ' This is the last Base Price call of the iteration. For a window that passed this
                ' block, no later call in this method sets "Base Price" again before the loop
                ' moves to the next window.
                AddPricingHistory("Base Price", baseValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 85719, curValue, False)
            End If
            ' ----------- Base Price [close] -------------

        Next ' Window
        ' ----------- WINDOW LOOP [close] -------------
    
End Sub
#End Region
#End Region
#End Region
	
End Class
