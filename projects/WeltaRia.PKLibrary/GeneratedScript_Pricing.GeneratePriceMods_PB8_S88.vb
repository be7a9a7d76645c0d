' Applies a fixed run of price-book 8 rules to every window in the order, writing results into
' that window's price-mod container and logging each change to the pricing history. For each
' window index it takes the matching container, window info and grille info from parallel
' collections, finds the first window set holding the window, then walks the rules from top to
' bottom. Each rule tests question answers, counted only when the question is visible, and custom
' conditions, which are evaluated lazily and cached on the window info so later rules reuse them.
' A value comes from a pricing-attribute lookup, a named custom value or earlier mods. Rule order
' matters because later rules read or overwrite mods set by earlier ones.
Imports System
Imports System.Math
Imports WeltaRia.PKLibrary.PriceModCogsHelper
Imports WeltaRia.PKLibrary.Pricing_Helpers
Imports WeltaRia.PKLibrary.Pricing_GenHelpers
Imports WeltaRia.PKLibrary.Pricing_Bossard
Imports WeltaRia.PKLibrary.Pricing_PricingLookup


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "PriceBook 8 (PBID-XD2014)"

    ' Handles Rules: 86965-88253 
    <WeltaRia.JitInPKCachingAttribute()>
    Private Sub GeneratePriceMods_PB8_S88(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB8, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB8, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB8, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB8, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB8, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB8, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB8, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB8)
        
        ' Holds the base recorded in the history entry: the looked-up rate for multiply rules, the
        ' prior Sill PF for the add rule, and the written value itself for assignment rules.
        Dim fOriginal As Single
        ' Working value that each rule builds and finally writes to the container with
        ' SetPriceModValue.
        Dim fNew As Single
        
        ' Question answer passed as the attribute value to DataAccess.LookupPricingAttr; it is
        ' reassigned before each lookup, so it never carries over between rules.
        Dim sAttributeValue As String
        ' Every lookup in this method passes an empty key, so only the attribute value and the
        ' lookup name or id select the row.
        Dim sAttributeKey As String
        ' Named lookup table; it is empty for the Jambliner rules, which pass an id string as the
        ' second lookup argument instead.
        Dim sLookupText As String
        Dim bHasValue As Boolean
        ' Container of the window being priced; each rule reads and writes it by mod name, so
        ' amounts stay separate per window.
        Dim oPMC As NonCS_Pricing.PriceModContainer
        Dim oWi As GeneratedScript_Pricing.WindowInfo_PB8
        Dim oGa As GeneratedScript_Pricing.GrilleAppInfo_PB8
        ' Set to the first window set whose Windows contains the current window; it starts as
        ' Nothing and is only assigned on a match.
        Dim oWsi As GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing
        
        'Go thru all windows - for each window, perform the pricing calc and set the price mod
        For iIndex As Integer = 0 To iWindowCount - 1
            ' The containers, lWinInfos and lGaInfos are read at the same index, so all three must
            ' list windows in the same order and hold at least iWindowCount entries, or the array
            ' reads go out of range.
            oPMC = m_lUnitPriceMods.Item(iIndex)
            oWi = lWinInfos(iIndex)
            oGa = lGaInfos(iIndex)
            
            'Window is in a set (if it is in a set)
            
            For iLoopIndex As Integer = 0 To iWindowsetCount - 1
                ' Scans the sets in order, and Exit For keeps the first hit, so a window listed in
                ' two sets is tied to the earlier one; with iWindowsetCount of zero the scan does
                ' nothing.
                If lWsInfos(iLoopIndex).windowSet.Windows.Contains(oWi.oWindow) Then
                    oWsi = lWsInfos(iLoopIndex)
                    Exit For
                End If
            Next iLoopIndex
            
            '
            'PRICEMOD: Sill PF
            '
            ' Sill PF
            If (oWi.CFNotSet_IsComponentPartsSillOnly) Then oWi.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsComponentPartsSillOnly = false
            ' A CFNotSet flag stays true until its condition is computed; once CustomCondition
            ' runs, the result is cached in CF_ and the flag cleared, so each condition is
            ' evaluated at most once per window info, even across later rules that test it again.
            ' IsExteriorDoor is asked only for sill-only windows, because the final test needs
            ' nothing else otherwise.
            If oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CFNotSet_IsExteriorDoor) Then oWi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsExteriorDoor = false
            ' IsFoldingDoorOrWindow is needed only when the window is sill-only and not an
            ' exterior door, since an exterior door already satisfies the rule; this mirrors the
            ' OrElse short-circuit in the test below.
            If Not (oWi.CF_IsComponentPartsSillOnly AndAlso oWi.CF_IsExteriorDoor) AndAlso oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CFNotSet_IsFoldingDoorOrWindow) Then oWi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsFoldingDoorOrWindow = false
            ' Reduces to sill-only and (exterior door or folding door/window).
            If oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CF_IsExteriorDoor OrElse (oWi.CF_IsComponentPartsSillOnly AndAlso oWi.CF_IsFoldingDoorOrWindow)) Then
                ' The unit operation answer chooses the row in the named lookup, with "0" as the
                ' id argument because a lookup name is given.
                sAttributeValue = oWi.QV24_Unit_OperationAnswer
                sAttributeKey = String.Empty
                sLookupText = "XD Sill Only Per Ft 2017"
                fNew = DataAccess.LookupPricingAttr(sLookupText, "0", sAttributeValue, sAttributeKey, m_iPriceBookID)
                ' fOriginal keeps the looked-up rate, so the history shows the factor applied
                ' rather than the product.
                fOriginal = fNew
                ' Multiplies the rate by the Sill PF value already in the container; for example,
                ' a rate of 2.40 and a current Sill PF of 6 give 14.40. If the sliding-door rule
                ' below also fires, it multiplies this result again.
                fNew = fNew * oPMC.GetPriceModValue("Sill PF")
                ' Round from the helper library, with a 0.05 step and the Closest direction; under
                ' that reading, 14.43 would become 14.45.
                fNew = Round(fNew, 0.05, RoundingDirections.Closest)
                oPMC.SetPriceModValue("Sill PF", fNew)
                ' Logs the mod name, the new value, the window index, operator "x" and rule id
                ' 86965, with the rate as the base; the final True is passed only by the two
                ' multiply rules here, and every other rule passes False.
                AddPricingHistory("Sill PF", fNew, iIndex, , , , "x", 86965, fOriginal, True)
            End If
            
            '
            'PRICEMOD: Sill PF
            '
            ' Sill PF
            If (oWi.CFNotSet_IsComponentPartsSillOnly) Then oWi.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsComponentPartsSillOnly = false
            ' Reuses the sill-only result cached by the rule above and asks IsSlidingDoor only for
            ' sill-only windows.
            If oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CFNotSet_IsSlidingDoor) Then oWi.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsSlidingDoor = false
            If oWi.CF_IsComponentPartsSillOnly AndAlso oWi.CF_IsSlidingDoor Then
                ' Sliding doors key the lookup on the pricing lookup answer instead of the
                ' operation answer, against a separate table.
                sAttributeValue = oWi.QV16_Unit_PricingLookupAnswer
                sAttributeKey = String.Empty
                sLookupText = "GA Sill Only Per Ft 2017"
                fNew = DataAccess.LookupPricingAttr(sLookupText, "0", sAttributeValue, sAttributeKey, m_iPriceBookID)
                fOriginal = fNew
                ' Same multiply-then-round scheme as rule 86965, acting on whatever Sill PF holds
                ' now, including that rule's output.
                fNew = fNew * oPMC.GetPriceModValue("Sill PF")
                fNew = Round(fNew, 0.05, RoundingDirections.Closest)
                oPMC.SetPriceModValue("Sill PF", fNew)
                ' Rule 86966, logged as a multiply with the looked-up rate as the base.
                AddPricingHistory("Sill PF", fNew, iIndex, , , , "x", 86966, fOriginal, True)
            End If
            
            '
            'PRICEMOD: Sill
            '
            ' Sill
            If (oWi.CFNotSet_IsComponentPartsSillOnly) Then oWi.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsComponentPartsSillOnly = false
            ' Same lazy pattern; exterior door is asked only for sill-only windows, and the cache
            ' from the Sill PF rules often means nothing is recomputed here.
            If oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CFNotSet_IsExteriorDoor) Then oWi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsExteriorDoor = false
            ' IsSlidingDoor is needed only when the window is not an exterior door.
            If Not (oWi.CF_IsComponentPartsSillOnly AndAlso oWi.CF_IsExteriorDoor) AndAlso oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CFNotSet_IsSlidingDoor) Then oWi.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsSlidingDoor = false
            ' IsFoldingDoorOrWindow is needed only when neither exterior door nor sliding door
            ' holds.
            If Not (oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CF_IsExteriorDoor OrElse oWi.CF_IsSlidingDoor)) AndAlso oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CFNotSet_IsFoldingDoorOrWindow) Then oWi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsFoldingDoorOrWindow = false
            ' Reduces to sill-only and any of exterior door, sliding door or folding door/window,
            ' which is the union of the two Sill PF rules above.
            If oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CF_IsExteriorDoor OrElse (oWi.CF_IsComponentPartsSillOnly AndAlso (oWi.CF_IsSlidingDoor OrElse (oWi.CF_IsComponentPartsSillOnly AndAlso oWi.CF_IsFoldingDoorOrWindow)))) Then
                ' Reads Sill PF after both Sill PF rules have run, so this rule must stay below
                ' them or Sill would pick up an unscaled value.
                fNew = oPMC.GetPriceModValue("Sill PF")
                fOriginal = fNew
                ' Adds the existing Sill value; for example, Sill PF 14.40 plus Sill 20.00 gives
                ' 34.40, which the rounding leaves unchanged because it is already on a 0.05 step.
                fNew = fNew + oPMC.GetPriceModValue("Sill")
                fNew = Round(fNew, 0.05, RoundingDirections.Closest)
                oPMC.SetPriceModValue("Sill", fNew)
                ' Logged with operator "+" and the Sill PF amount as the base.
                AddPricingHistory("Sill", fNew, iIndex, , , , "+", 86967, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Sill
            '
            ' Sill
            If (oWi.CFNotSet_IsExteriorDoor) Then oWi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsExteriorDoor = false
            ' IsCornerSection is asked only for exterior doors, reusing the exterior-door result
            ' if an earlier rule computed it.
            If oWi.CF_IsExteriorDoor AndAlso (oWi.CFNotSet_IsCornerSection) Then oWi.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsCornerSection = false
            If oWi.CF_IsExteriorDoor AndAlso oWi.CF_IsCornerSection Then
                ' Exterior-door corner sections get no sill charge; because this rule runs after
                ' rule 86967, its zero replaces any amount that rule wrote into Sill.
                fNew = 0
                fOriginal = fNew
                oPMC.SetPriceModValue("Sill", fNew)
                AddPricingHistory("Sill", fNew, iIndex, , , , "=", 86968, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Sill Cover
            '
            ' Sill Cover
            If ((oWi.QV28_Unit_SashMaterialAnswer = "Fiberglass") AndAlso IsVisible(oWi.Q28_Unit_SashMaterial)) AndAlso ((oWi.QV102_HardwareAccessories_ProtectiveSillCoverAnswer = "Yes") AndAlso IsVisible(oWi.Q102_HardwareAccessories_ProtectiveSillCover)) Then
                ' Applies only when the sash material is Fiberglass and a protective sill cover is
                ' chosen, with both questions visible; the visibility checks keep the answers of
                ' hidden questions from matching.
                fNew = CustomValue("ReturnSillCoverPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                ' An assignment rule: the custom value replaces any prior Sill Cover amount rather
                ' than scaling it, and fOriginal equals the value written.
                oPMC.SetPriceModValue("Sill Cover", fNew)
                AddPricingHistory("Sill Cover", fNew, iIndex, , , , "=", 86969, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Floor Sill on Window
            '
            ' Floor Sill on Window
            If (oWi.CFNotSet_IsVistaLuxe) Then oWi.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsVistaLuxe = false
            ' Only the cached IsVistaLuxe result decides this rule; no question answer is checked.
            If oWi.CF_IsVistaLuxe Then
                ' Named custom value computed from the container and price book, assigned straight
                ' to the mod.
                fNew = CustomValue("ReturnDoorSillOnWindowPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                oPMC.SetPriceModValue("Floor Sill on Window", fNew)
                AddPricingHistory("Floor Sill on Window", fNew, iIndex, , , , "=", 86970, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Square Stops
            '
            ' Square Stops
            If ((oWi.QV103_Unit_StopProfileAnswer = "Square") AndAlso IsVisible(oWi.Q103_Unit_StopProfile)) AndAlso (oWi.CFNotSet_IsSubUnitIncludedFrame) Then oWi.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsSubUnitIncludedFrame = false
            ' The guard above evaluates IsSubUnitIncludedFrame only for a visible Square stop
            ' profile, so other profiles never trigger that condition.
            If (oWi.QV103_Unit_StopProfileAnswer = "Square") AndAlso IsVisible(oWi.Q103_Unit_StopProfile) AndAlso oWi.CF_IsSubUnitIncludedFrame Then
                ' Square stops are priced from the named custom value, which replaces the mod.
                fNew = CustomValue("ReturnSquareStopsPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                oPMC.SetPriceModValue("Square Stops", fNew)
                AddPricingHistory("Square Stops", fNew, iIndex, , , , "=", 86971, fOriginal, False)
            End If
            
            '
            'PRICEMOD: PTAC Louver
            '
            ' PTAC Louver
            If ((oWi.QV105_PTAC_PTACLouverAnswer <> "No") AndAlso IsVisible(oWi.Q105_PTAC_PTACLouver)) AndAlso (oWi.CFNotSet_Is4500) Then oWi.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_Is4500 = false
            ' Any visible louver answer other than "No" qualifies, so a new louver option would be
            ' charged here without a code change; Is4500 is also required.
            If (oWi.QV105_PTAC_PTACLouverAnswer <> "No") AndAlso IsVisible(oWi.Q105_PTAC_PTACLouver) AndAlso oWi.CF_Is4500 Then
                ' Priced through the named custom value and assigned to the mod.
                fNew = CustomValue("ReturnPTACUnitAddon", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                oPMC.SetPriceModValue("PTAC Louver", fNew)
                AddPricingHistory("PTAC Louver", fNew, iIndex, , , , "=", 86972, fOriginal, False)
            End If
            
            '
            'PRICEMOD: 12 Bottom Rail
            '
            ' 12 Bottom Rail
            If ((oWi.QV106_Unit_12BottomRailAnswer = "Yes") AndAlso IsVisible(oWi.Q106_Unit_12BottomRail)) AndAlso (oWi.CFNotSet_Is4500) Then oWi.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_Is4500 = false
            ' Is4500 may already be cached by the louver rule, in which case the guard above finds
            ' the flag cleared and skips the call.
            If (oWi.QV106_Unit_12BottomRailAnswer = "Yes") AndAlso IsVisible(oWi.Q106_Unit_12BottomRail) AndAlso oWi.CF_Is4500 Then
                ' Assigned from the named custom value when the 12 bottom rail is chosen on a
                ' window that passes Is4500.
                fNew = CustomValue("ReturnBottomRail12Price", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                oPMC.SetPriceModValue("12 Bottom Rail", fNew)
                AddPricingHistory("12 Bottom Rail", fNew, iIndex, , , , "=", 86973, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Hardware Color
            '
            ' Hardware Color
            If ((oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor)) AndAlso (oWi.CFNotSet_IsComponentPartsHardware) Then oWi.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsComponentPartsHardware = false
            ' Component-parts hardware is asked only when the color question is visible and not
            ' custom; tilt-turn is asked only if that component test was false, again matching the
            ' short-circuit of the final test.
            If ((oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor)) AndAlso Not (oWi.CF_IsComponentPartsHardware) AndAlso (oWi.CFNotSet_IsTiltTurn) Then oWi.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsTiltTurn = false
            ' If the first branch of the final test is not already true, IsCompleteUnit is needed
            ' for the second branch.
            If Not (((oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor)) AndAlso Not (oWi.CF_IsComponentPartsHardware) AndAlso Not (oWi.CF_IsTiltTurn)) AndAlso (oWi.CFNotSet_IsCompleteUnit) Then oWi.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsCompleteUnit = false
            ' For a complete unit whose first branch was skipped because the color was custom or
            ' hidden, IsTiltTurn may still be unset, so it is evaluated here.
            If Not (((oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor)) AndAlso Not (oWi.CF_IsComponentPartsHardware) AndAlso Not (oWi.CF_IsTiltTurn)) AndAlso oWi.CF_IsCompleteUnit AndAlso (oWi.CFNotSet_IsTiltTurn) Then oWi.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsTiltTurn = false
            ' IsLooseSash is needed only when neither the first nor the second branch holds.
            If Not (((oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor)) AndAlso Not (oWi.CF_IsComponentPartsHardware) AndAlso Not (oWi.CF_IsTiltTurn)) AndAlso Not (oWi.CF_IsCompleteUnit AndAlso oWi.CF_IsTiltTurn) AndAlso (oWi.CFNotSet_IsLooseSash) Then oWi.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsLooseSash = false
            ' Same late tilt-turn evaluation for loose-sash windows.
            If Not (((oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor)) AndAlso Not (oWi.CF_IsComponentPartsHardware) AndAlso Not (oWi.CF_IsTiltTurn)) AndAlso Not (oWi.CF_IsCompleteUnit AndAlso oWi.CF_IsTiltTurn) AndAlso oWi.CF_IsLooseSash AndAlso (oWi.CFNotSet_IsTiltTurn) Then oWi.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsTiltTurn = false
            ' AndAlso binds tighter than OrElse, so this reads as (visible non-custom color and
            ' not component hardware and not tilt-turn) or (complete unit and tilt-turn) or (loose
            ' sash and tilt-turn); tilt-turn units are therefore charged even with a custom color.
            If (oWi.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso IsVisible(oWi.Q107_HardwareAccessories_HardwareColor) AndAlso Not (oWi.CF_IsComponentPartsHardware) AndAlso Not (oWi.CF_IsTiltTurn) OrElse (oWi.CF_IsCompleteUnit) AndAlso (oWi.CF_IsTiltTurn) OrElse (oWi.CF_IsLooseSash) AndAlso (oWi.CF_IsTiltTurn) Then
                ' Assigned from the named custom value.
                fNew = CustomValue("ReturnHardwareColorPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                oPMC.SetPriceModValue("Hardware Color", fNew)
                AddPricingHistory("Hardware Color", fNew, iIndex, , , , "=", 86974, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Lock Type
            '
            ' Lock Type
            If ((oWi.iSeriesID = 27) AndAlso (oWi.QV108_HardwareAccessories_HandleStyleAnswer = "Dirigent Keyed") AndAlso IsVisible(oWi.Q108_HardwareAccessories_HandleStyle)) AndAlso ((oWi.QV109_HardwareAccessories_LockTypeAnswer = "Lock Out") AndAlso IsVisible(oWi.Q109_HardwareAccessories_LockType)) AndAlso (oWi.CFNotSet_IsTiltTurn) Then oWi.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsTiltTurn = false
            ' The two guards differ only in lock type, and an answer cannot be both, so at most
            ' one calls IsTiltTurn; both require series ID 27 with a visible Dirigent Keyed handle
            ' style.
            If ((oWi.iSeriesID = 27) AndAlso (oWi.QV108_HardwareAccessories_HandleStyleAnswer = "Dirigent Keyed") AndAlso IsVisible(oWi.Q108_HardwareAccessories_HandleStyle)) AndAlso ((oWi.QV109_HardwareAccessories_LockTypeAnswer = "Turn Lock") AndAlso IsVisible(oWi.Q109_HardwareAccessories_LockType)) AndAlso (oWi.CFNotSet_IsTiltTurn) Then oWi.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsTiltTurn = false
            ' Requires tilt-turn on top of series 27, Dirigent Keyed and a visible Lock Out or
            ' Turn Lock answer.
            If ((oWi.iSeriesID = 27) AndAlso (oWi.QV108_HardwareAccessories_HandleStyleAnswer = "Dirigent Keyed") AndAlso IsVisible(oWi.Q108_HardwareAccessories_HandleStyle)) AndAlso ((oWi.QV109_HardwareAccessories_LockTypeAnswer = "Lock Out") AndAlso IsVisible(oWi.Q109_HardwareAccessories_LockType) AndAlso (oWi.CF_IsTiltTurn) OrElse (oWi.QV109_HardwareAccessories_LockTypeAnswer = "Turn Lock") AndAlso IsVisible(oWi.Q109_HardwareAccessories_LockType) AndAlso (oWi.CF_IsTiltTurn)) Then
                ' The lock type answer itself picks the row in the named lock-type table.
                sAttributeValue = oWi.QV109_HardwareAccessories_LockTypeAnswer
                sAttributeKey = String.Empty
                sLookupText = "Hardware - T-T Ultra Lock Type 2017"
                fNew = DataAccess.LookupPricingAttr(sLookupText, "0", sAttributeValue, sAttributeKey, m_iPriceBookID)
                fOriginal = fNew
                ' Assigned directly, with no multiply or rounding, unlike the sill rules.
                oPMC.SetPriceModValue("Lock Type", fNew)
                AddPricingHistory("Lock Type", fNew, iIndex, , , , "=", 86975, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Hinges
            '
            ' Hinges
            If ((oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Arm w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Multi-Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard Ashlar Handle w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Ashlar Handle Single Arm w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware)) AndAlso (oWi.CFNotSet_IsCompleteUnit) Then oWi.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsCompleteUnit = false
            ' All six Euro-hinge answers trigger IsCompleteUnit; the next guard asks IsLooseSash
            ' only for the first four answers, and only when the unit is not complete.
            If ((oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Arm w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Multi-Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware)) AndAlso Not (oWi.CF_IsCompleteUnit) AndAlso (oWi.CFNotSet_IsLooseSash) Then oWi.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsLooseSash = false
            ' The four plain Euro-hinge answers qualify with complete unit or loose sash; the two
            ' Ashlar answers qualify only with complete unit.
            If ((oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware)) AndAlso (oWi.CF_IsCompleteUnit) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Arm w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsCompleteUnit) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Multi-Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsCompleteUnit) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsCompleteUnit) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsLooseSash) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Arm w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsLooseSash) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Multi-Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsLooseSash) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Point Lock w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsLooseSash) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard Ashlar Handle w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsCompleteUnit) OrElse (oWi.QV110_HardwareAccessories_WindowHardwareAnswer = "Ashlar Handle Single Arm w/ Euro Hinges") AndAlso IsVisible(oWi.Q110_HardwareAccessories_WindowHardware) AndAlso (oWi.CF_IsCompleteUnit) Then
                ' The hinge price comes from the named custom value and replaces the mod.
                fNew = CustomValue("ReturnCSAWHingesPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                fOriginal = fNew
                oPMC.SetPriceModValue("Hinges", fNew)
                AddPricingHistory("Hinges", fNew, iIndex, , , , "=", 86976, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Jambliner Color
            '
            ' Jambliner Color
            If ((oWi.QV39_Unit_UnitTypeAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q39_Unit_UnitType) OrElse (oWi.QV39_Unit_UnitTypeAnswer = "Frame Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType) OrElse (oWi.QV39_Unit_UnitTypeAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType) OrElse (oWi.QV111_Unit_ReplacementItemAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem) OrElse (oWi.QV111_Unit_ReplacementItemAnswer = "Frame Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem) OrElse (oWi.QV111_Unit_ReplacementItemAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CFNotSet_IsFieldService) Then oWi.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsFieldService = false
            ' The guard above evaluates IsFieldService only for a visible Sterling model with a
            ' Beige jambliner and one of the listed unit type or replacement item answers. Here,
            ' unit type answers count only when IsFieldService is false, and replacement item
            ' answers only when it is true.
            If ((oWi.QV39_Unit_UnitTypeAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q39_Unit_UnitType)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso Not (oWi.CF_IsFieldService) OrElse ((oWi.QV39_Unit_UnitTypeAnswer = "Frame Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso Not (oWi.CF_IsFieldService) OrElse ((oWi.QV39_Unit_UnitTypeAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso Not (oWi.CF_IsFieldService) OrElse ((oWi.QV111_Unit_ReplacementItemAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CF_IsFieldService) OrElse ((oWi.QV111_Unit_ReplacementItemAnswer = "Frame Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CF_IsFieldService) OrElse ((oWi.QV111_Unit_ReplacementItemAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CF_IsFieldService) Then
                ' The Beige answer is the attribute value; the lookup goes by the id string with
                ' an empty lookup name.
                sAttributeValue = oWi.QV37_HardwareAccessories_JamblinerAnswer
                sAttributeKey = String.Empty
                sLookupText = String.Empty
                fNew = DataAccess.LookupPricingAttr(sLookupText, "1811", sAttributeValue, sAttributeKey, m_iPriceBookID)
                fOriginal = fNew
                oPMC.SetPriceModValue("Jambliner Color", fNew)
                ' Rule 86977, covering the Sterling model.
                AddPricingHistory("Jambliner Color", fNew, iIndex, , , , "=", 86977, fOriginal, False)
            End If
            
            '
            'PRICEMOD: Jambliner Color
            '
            ' Jambliner Color
            If ((oWi.QV39_Unit_UnitTypeAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q39_Unit_UnitType) OrElse (oWi.QV39_Unit_UnitTypeAnswer = "Frame Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType) OrElse (oWi.QV39_Unit_UnitTypeAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType) OrElse (oWi.QV111_Unit_ReplacementItemAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem) OrElse (oWi.QV111_Unit_ReplacementItemAnswer = "Frame Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem) OrElse (oWi.QV111_Unit_ReplacementItemAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CFNotSet_IsFieldService) Then oWi.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWi.CFNotSet_IsFieldService = false
            ' Same test as the Sterling rule but for the XL Sterling model; a window has one model
            ' answer, so at most one of the two rules writes Jambliner Color.
            If ((oWi.QV39_Unit_UnitTypeAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q39_Unit_UnitType)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso Not (oWi.CF_IsFieldService) OrElse ((oWi.QV39_Unit_UnitTypeAnswer = "Frame Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso Not (oWi.CF_IsFieldService) OrElse ((oWi.QV39_Unit_UnitTypeAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q39_Unit_UnitType)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso Not (oWi.CF_IsFieldService) OrElse ((oWi.QV111_Unit_ReplacementItemAnswer = "Complete Unit") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CF_IsFieldService) OrElse ((oWi.QV111_Unit_ReplacementItemAnswer = "Frame Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CF_IsFieldService) OrElse ((oWi.QV111_Unit_ReplacementItemAnswer = "Jambliner Only") AndAlso IsVisible(oWi.Q111_Unit_ReplacementItem)) AndAlso ((oWi.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso IsVisible(oWi.Q35_Unit_Model)) AndAlso ((oWi.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso IsVisible(oWi.Q37_HardwareAccessories_Jambliner)) AndAlso (oWi.CF_IsFieldService) Then
                sAttributeValue = oWi.QV37_HardwareAccessories_JamblinerAnswer
                sAttributeKey = String.Empty
                sLookupText = String.Empty
                fNew = DataAccess.LookupPricingAttr(sLookupText, "1811", sAttributeValue, sAttributeKey, m_iPriceBookID)
                fOriginal = fNew
                oPMC.SetPriceModValue("Jambliner Color", fNew)
                ' Logged under rule id 88253 although it sits beside 86977, so the history tells
                ' the two models apart by this id.
                AddPricingHistory("Jambliner Color", fNew, iIndex, , , , "=", 88253, fOriginal, False)
            End If
        Next iIndex
    End Sub

#End Region
End Class
