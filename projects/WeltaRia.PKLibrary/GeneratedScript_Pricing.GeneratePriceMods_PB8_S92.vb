' Adds door-hardware price modifiers to each unit's price-mod container by running two independent
' rule groups per window, one after the other. Each group is a chain of alternative rules tried in
' order. A rule tests the door hardware answer, the handle type answer and a sequence of custom
' conditions, and the next alternative runs only while the flag is still False, so a group passes
' if any one alternative passes. Custom conditions are computed at most once per unit and cached
' on its window info through paired CF_ and CFNotSet_ fields that every rule shares. The first
' group adds a looked-up amount to the "Hardware" value; the second group, run after it, replaces
' that value outright.
Imports System

Imports Microsoft.VisualBasic

Imports WeltaRia.Interfaces


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    
    ''' <summary>
    ''' Walks units 0 to iWindowCount - 1 and pairs m_lUnitPriceMods and lWinInfos by the same
    ''' index, so both must hold at least iWindowCount entries or the indexing throws; a count of
    ''' zero or less runs no iteration and changes nothing. Results are written into the per-unit
    ''' price-mod containers and into pricing history rather than returned. Within one unit, group
    ''' one's tests fill the custom-condition cache that group two then reads.
    ''' </summary>
    <JitInPKCachingAttribute()>  _
    Private Sub GeneratePriceMods_PB8_S92(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        
        ' Raw amount returned by the price lookup, kept apart from the running total so
        ' AddPricingHistory can be given both the amount looked up and the resulting value.
        Dim dHardware_Add_CR822 As Single
        ' Running "Hardware" value written back to the container; in group one it is the lookup
        ' plus the existing value, in group two it is the lookup alone.
        Dim dHardware_Add_CR823 As Single
        Dim oGrille As WeltaRia.PKLibrary.GeneratedScript_Pricing.GrilleAppInfo_PB8
        Dim sColor_CR823 As String
        Dim sHWType_CR823 As String
        Dim sPriceTableName_CR823 As String
        ' One flag is reused by every rule: each alternative either reassigns it from scratch or
        ' narrows it step by step, and the two price blocks read whatever value the last
        ' alternative left.
        Dim bCondition As Boolean
        ' The container for the unit being priced; it receives the "Hardware" modifier and is also
        ' handed to every CustomCondition call, so conditions are judged against this unit.
        Dim oPMC_CR823 As WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer
        ' Window info for the unit being priced; it supplies the questionnaire answers and holds
        ' the custom-condition cache that all twelve alternatives share during this iteration.
        Dim oWindInfo_CR823 As WeltaRia.PKLibrary.GeneratedScript_Pricing.WindowInfo_PB8
        Dim oWSInfo_CR822 As GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing

        For iWindowTypeIndex_CR823 As Integer = 0 To (iWindowCount - 1)
            ' m_lUnitPriceMods is indexed in step with lWinInfos, so container i and window info i
            ' must describe the same unit.
            oPMC_CR823 = m_lUnitPriceMods(iWindowTypeIndex_CR823)
            oWindInfo_CR823 = lWinInfos(iWindowTypeIndex_CR823)

            oGrille = lGaInfos(iWindowTypeIndex_CR823)
            For wsIndex As Integer = 0 To (iWindowsetCount - 1)
                If lWsInfos(wsIndex).windowSet.Windows.Contains(oWindInfo_CR823.oWindow) Then
                    oWSInfo_CR822 = lWsInfos(wsIndex)
                    Exit For
                End If
            Next

            ' Group one, first alternative: the "Single Point Lock" answer with its question
            ' visible. Because AndAlso short-circuits, IsVisible is called only when the answer
            ' string already matches.
            bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
            ' Either of the two "No Handle" answers excludes the unit from all six alternatives of
            ' this group; any other handle answer, including "Dallas", passes these two tests.
            bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
            bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
            ' Each following step runs only while the rule still holds, so within this alternative
            ' a custom condition is evaluated only if every earlier test in it passed; the order
            ' of the steps therefore also decides which conditions get computed and cached.
            If bCondition Then
                ' CFNotSet_IsBaldwin True means the value has not been computed; the block
                ' computes it once, stores it in CF_IsBaldwin and clears the flag, and every later
                ' Baldwin test for this unit reads the stored value instead of calling again.
                If oWindInfo_CR823.CFNotSet_IsBaldwin Then
                    ' The parameter carries this unit's price-mod container and the current price
                    ' book id, which is everything the shown code hands to the named condition.
                    oWindInfo_CR823.CF_IsBaldwin = CustomCondition("IsBaldwin", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    ' The flag is cleared only after the store, so a later reader never sees a
                    ' cleared flag paired with a value that was not computed.
                    oWindInfo_CR823.CFNotSet_IsBaldwin = False
                End If
                ' Baldwin units are excluded: this step passes only when IsBaldwin is False.
                bCondition = Not oWindInfo_CR823.CF_IsBaldwin
            End If
            If bCondition Then
                ' Same compute-once pattern as the Baldwin step, for the exterior-door condition.
                If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                    oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                End If
                ' Exterior door is a positive requirement here, unlike the negated tests that come
                ' before and after it.
                bCondition = oWindInfo_CR823.CF_IsExteriorDoor
            End If
            If bCondition Then
                ' Loose frame is computed once and then reused by every alternative in both
                ' groups.
                If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                    oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                End If
                ' A loose-frame unit fails this alternative.
                bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                    oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsLooseSill = False
                End If
                ' A loose-sill unit fails this alternative.
                bCondition = Not oWindInfo_CR823.CF_IsLooseSill
            End If
            If bCondition Then
                If oWindInfo_CR823.CFNotSet_IsVinyl Then
                    oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsVinyl = False
                End If
                ' A vinyl unit fails this alternative; when this step passes, the first
                ' alternative is met and the remaining alternatives of the group are skipped.
                bCondition = Not oWindInfo_CR823.CF_IsVinyl
            End If

            ' Second alternative, tried only when the first left the flag False. Reassigning
            ' bCondition here discards the earlier failure, which is what turns the chain of
            ' blocks into an OR. The tests match the first alternative, but for the Dummy Set
            ' answer.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                ' The two handle exclusions appear in the opposite order here; with AndAlso the
                ' result is the same.
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                If bCondition Then
                    ' If the first alternative already computed IsBaldwin, the flag is now False
                    ' and the cached value is reused with no second CustomCondition call.
                    If oWindInfo_CR823.CFNotSet_IsBaldwin Then
                        oWindInfo_CR823.CF_IsBaldwin = CustomCondition("IsBaldwin", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsBaldwin = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsBaldwin
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                        oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Third alternative: the "2 Point Flush Bolt" answer, with the same Baldwin,
            ' exterior-door, frame, sill and vinyl tests as the first.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsBaldwin Then
                        oWindInfo_CR823.CF_IsBaldwin = CustomCondition("IsBaldwin", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsBaldwin = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsBaldwin
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                        oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Fourth alternative repeats the plain "Single Point Lock" answer but requires a
            ' folding door or window in place of an exterior door, so a single-point-lock unit
            ' that failed the exterior-door test gets a second chance here.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsBaldwin Then
                        oWindInfo_CR823.CF_IsBaldwin = CustomCondition("IsBaldwin", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsBaldwin = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsBaldwin
                End If
                If bCondition Then
                    ' The folding condition is evaluated only in this alternative and its
                    ' group-two counterpart, and only once the answer, handle and Baldwin tests
                    ' have passed.
                    If oWindInfo_CR823.CFNotSet_IsFoldingDoorOrWindow Then
                        oWindInfo_CR823.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    ' Folding door or window is a positive requirement, like exterior door in the
                    ' other alternatives.
                    bCondition = oWindInfo_CR823.CF_IsFoldingDoorOrWindow
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Fifth alternative: the "2 Pt Flush Bolt & Dummy Set" answer. Its spelling "2 Pt"
            ' differs from the "2 Point" in the third alternative, and matching is by string
            ' equality, so each answer must match its own literal exactly.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsBaldwin Then
                        oWindInfo_CR823.CF_IsBaldwin = CustomCondition("IsBaldwin", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsBaldwin = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsBaldwin
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                        oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Sixth alternative: plain "Single Point Lock" without an exterior-door test,
            ' requiring a pivot door that is neither vinyl nor VistaLuxeAL. Trace: a non-Baldwin,
            ' non-exterior, non-folding pivot unit with an ordinary handle fails the first
            ' alternative at the exterior test, the fourth at the folding test, and the second,
            ' third and fifth on the answer string, then passes here.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsBaldwin Then
                        oWindInfo_CR823.CF_IsBaldwin = CustomCondition("IsBaldwin", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsBaldwin = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsBaldwin
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    ' Pivot door is evaluated only when the answer, handle, Baldwin, frame and
                    ' sill tests of this alternative have passed.
                    If oWindInfo_CR823.CFNotSet_IsPivotDoor Then
                        oWindInfo_CR823.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsPivotDoor = False
                    End If
                    ' Pivot door is the positive requirement of this alternative.
                    bCondition = oWindInfo_CR823.CF_IsPivotDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
                If bCondition Then
                    ' The VistaLuxeAL condition appears only in the pivot alternatives, so it is
                    ' computed only for pivot-door units that survived every earlier step.
                    If oWindInfo_CR823.CFNotSet_IsVistaLuxeAL Then
                        oWindInfo_CR823.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVistaLuxeAL = False
                    End If
                    ' Last step of group one; bCondition now holds the OR of all six alternatives.
                    bCondition = Not oWindInfo_CR823.CF_IsVistaLuxeAL
                End If
            End If

            ' Group one's price step runs when any alternative passed.
            If bCondition Then
                ' The hardware color and door hardware answers are the lookup keys, together with
                ' the price book.
                sColor_CR823 = oWindInfo_CR823.QV107_HardwareAccessories_HardwareColorAnswer
                sHWType_CR823 = oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The table name is set to an empty string and passed as is, unlike the group-two
                ' lookup, which names its table.
                sPriceTableName_CR823 = String.Empty
                ' Looks up the add amount under the key "1777" for this color and hardware answer
                ' in the current price book.
                dHardware_Add_CR823 = DataAccess.LookupPricingAttr(sPriceTableName_CR823, "1777", sColor_CR823, sHWType_CR823, m_iPriceBookID)
                ' The raw lookup is kept before the addition below so history can record it
                ' separately from the new total.
                dHardware_Add_CR822 = dHardware_Add_CR823
                ' Additive: an existing "Hardware" value of 40 and a lookup of 25 give 65, so
                ' earlier modifiers on this container are preserved.
                dHardware_Add_CR823 = dHardware_Add_CR823 + oPMC_CR823.GetPriceModValue("Hardware")
                ' The new total is written back to the same container that supplied the old value.
                oPMC_CR823.SetPriceModValue("Hardware", dHardware_Add_CR823)
                ' Records the new total, the unit index converted to Single, the "+" operator and
                ' the raw lookup amount, keeping the history in step with the container.
                AddPricingHistory("Hardware", dHardware_Add_CR823, CType(iWindowTypeIndex_CR823, Single), -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 87333, dHardware_Add_CR822, False)
            End If

            ' Group two starts by reassigning the flag, so its outcome does not depend on whether
            ' group one matched.
            bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
            ' Every group-two alternative requires the handle answer to be exactly "Dallas", and
            ' unlike group one none of them tests IsBaldwin.
            bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
            ' Exterior door is usually already cached by group one for this unit, so this read
            ' normally costs no CustomCondition call.
            If bCondition Then
                If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                    oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWindInfo_CR823.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                    oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                End If
                bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                    oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsLooseSill = False
                End If
                bCondition = Not oWindInfo_CR823.CF_IsLooseSill
            End If
            If bCondition Then
                If oWindInfo_CR823.CFNotSet_IsVinyl Then
                    oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                    oWindInfo_CR823.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindInfo_CR823.CF_IsVinyl
            End If

            ' Second Dallas alternative: the Dummy Set answer, same exterior, frame, sill and
            ' vinyl tests.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                        oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Third Dallas alternative: the "2 Point Flush Bolt" answer.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                        oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Fourth Dallas alternative: plain "Single Point Lock" on a folding door or window in
            ' place of an exterior door.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bCondition Then
                    ' Folding door or window is computed here only if it was not already computed
                    ' by group one.
                    If oWindInfo_CR823.CFNotSet_IsFoldingDoorOrWindow Then
                        oWindInfo_CR823.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsFoldingDoorOrWindow
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Fifth Dallas alternative: the "2 Pt Flush Bolt & Dummy Set" answer with the
            ' exterior-door requirement.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsExteriorDoor Then
                        oWindInfo_CR823.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
            End If

            ' Sixth Dallas alternative: a pivot door that is neither loose-framed, loose-silled,
            ' vinyl nor VistaLuxeAL, with no exterior-door test.
            If Not bCondition Then
                bCondition = (oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindInfo_CR823.Q112_HardwareAccessories_DoorHardware))
                bCondition = bCondition AndAlso oWindInfo_CR823.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseFrame Then
                        oWindInfo_CR823.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsLooseSill Then
                        oWindInfo_CR823.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsLooseSill = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsLooseSill
                End If
                If bCondition Then
                    ' Pivot door is the positive requirement; the frame and sill tests run before
                    ' it, as in group one.
                    If oWindInfo_CR823.CFNotSet_IsPivotDoor Then
                        oWindInfo_CR823.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsPivotDoor = False
                    End If
                    bCondition = oWindInfo_CR823.CF_IsPivotDoor
                End If
                If bCondition Then
                    If oWindInfo_CR823.CFNotSet_IsVinyl Then
                        oWindInfo_CR823.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVinyl
                End If
                If bCondition Then
                    ' VistaLuxeAL is excluded only in the pivot alternative of this group.
                    If oWindInfo_CR823.CFNotSet_IsVistaLuxeAL Then
                        oWindInfo_CR823.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(oPMC_CR823, m_iPriceBookID))
                        oWindInfo_CR823.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bCondition = Not oWindInfo_CR823.CF_IsVistaLuxeAL
                End If
            End If

            ' Group two's price step runs when any Dallas alternative passed.
            If bCondition Then
                sColor_CR823 = oWindInfo_CR823.QV107_HardwareAccessories_HardwareColorAnswer
                sHWType_CR823 = oWindInfo_CR823.QV112_HardwareAccessories_DoorHardwareAnswer
                ' Unlike group one, this lookup names its price table explicitly.
                sPriceTableName_CR823 = "Hardware - Swing Door Single-Pt Dallas Add 2017"
                ' Looks up the Dallas add amount under the key "0" for this color and hardware
                ' answer in the current price book.
                dHardware_Add_CR823 = DataAccess.LookupPricingAttr(sPriceTableName_CR823, "0", sColor_CR823, sHWType_CR823, m_iPriceBookID)
                ' Raw and final amounts are equal here because nothing is added to the lookup.
                dHardware_Add_CR822 = dHardware_Add_CR823
                ' Replaces rather than adds: if group one raised "Hardware" from 40 to 65 and this
                ' lookup returns 30, the value becomes 30. Because "Dallas" passes group one's
                ' handle exclusions, a unit can match both groups, and group one's sum is then
                ' overwritten.
                oPMC_CR823.SetPriceModValue("Hardware", dHardware_Add_CR823)
                ' History records the replacement with the "=" operator, and both amount arguments
                ' carry the same looked-up value.
                AddPricingHistory("Hardware", dHardware_Add_CR823, CType(iWindowTypeIndex_CR823, Single), -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87334, dHardware_Add_CR822, False)
            End If

        Next iWindowTypeIndex_CR823

    End Sub


End Class
