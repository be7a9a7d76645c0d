' For each window of a unit, applies one price book's door-hardware rules to that window's price
' mod, adjusting its "Hardware" and "Guts Only" values. Each window is handled on its own. The
' loop takes the window's entries from m_lUnitPriceMods and lWinInfos by the same index and runs a
' fixed sequence of answer, visibility and custom-condition checks. For each rule that holds, it
' looks up a price grid value or a venting count, then adds to, multiplies or overwrites a named
' price mod value and records the step with AddPricingHistory. Custom conditions are computed at
' most once per window object and cached on it through paired CF_ and CFNotSet_ fields, so later
' rules reuse them. The rule order matters: a multiply scales whatever an earlier add or set left,
' and a later set discards what earlier rules built.
Imports WeltaRia.ClassLibrary
Imports WeltaRia.ClassLibrary.APSA
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.Interface
Imports WeltaRia.PKLibrary.Objects

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Private Functions - Generated from the ZALDETIA Scripting Interface - PB8"

' NOTES
' To help identify which private function goes with which script, it is suggested
' that the function names be unique to the part into which they are saved... ie...
' PB8 =  Price Book...
' etc.


    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S98(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)


        ' Running value written back to the price mod; it is a Single, so every result here is
        ' computed in single precision.
        Dim dNewVal As Single
        ' Operand of the most recent step, passed to AddPricingHistory next to the result so the
        ' history shows both what was applied and what it produced.
        Dim dHoldVal As Single
        Dim oGrilleApp As GrilleAppInfo_PB8
        ' Column attribute for a grid lookup; the color answer in the first rule, empty in all the
        ' others.
        Dim sVisAttr As String
        ' Name of the price grid to read; each rule that looks up a price sets its own grid name
        ' just before the lookup.
        Dim sGrdAttr As String
        ' Row key for a grid lookup: either the hardware and handle answers joined together, or
        ' the unit's pricing lookup answer.
        Dim sPBValueName As String
        ' Gate for the current rule; it is reassigned at the start of each rule, and its
        ' alternatives are tried only while it is still False.
        Dim bDoPrc As Boolean
        ' Price-mod container for the current window; the Get/SetPriceModValue calls below change
        ' it in place, so the results remain in m_lUnitPriceMods after this method returns.
        Dim oMod As NonCS_Pricing.PriceModContainer
        Dim oWindow As WindowInfo_PB8
        ' Starts as Nothing and is not reset inside the loop, so when no window set contains the
        ' current window it keeps the set found for an earlier window, or Nothing for the first
        ' one.
        Dim oWSI As WindowSetInfo_PB8 = Nothing

        ' Start index for the window loop; with 0, every window from 0 to iWindowCount - 1 is
        ' priced, and an iWindowCount of 0 runs no iterations.
        Dim jCurWindow As Integer = 0

        ' m_lUnitPriceMods and lWinInfos are read with the same index w, so both must list windows
        ' in the same order and hold at least iWindowCount entries.
        For w = jCurWindow To (iWindowCount - 1)
            ' get the price mod to which we'll be adding our values...
            oMod = m_lUnitPriceMods.Item(w)
            ' Cached condition results (CF_ fields) live on this window object, so any other
            ' pricing code that reads or writes them on the same object shares the values.
            oWindow = lWinInfos(w)
            oGrilleApp = lGaInfos(w)

            ' get the containing window set
            For k = 0 To iWindowsetCount - 1
                ' Matches by the underlying window object reference and checks only the first
                ' iWindowsetCount entries of lWsInfos.
                If lWsInfos(k).windowSet.Windows.Contains(oWindow.oWindow) Then
                    oWSI = lWsInfos(k)
                    ' Stops at the first set that contains the window, so if two sets list it, the
                    ' one earlier in lWsInfos wins.
                    Exit For
                End If
            Next

            ' Begin pricing calcs ====================================================================================================
            bDoPrc = (oWindow.iSeriesID = 32 AndAlso oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            ' Rule 1, first alternative: series 32 with a visible "Multi-Point Lock" answer. Every
            ' CF_ lookup in this method uses the same lazy cache: while the CFNotSet_ flag is
            ' True, CustomCondition is evaluated with this window's price mod and price book,
            ' stored in CF_, and the flag is cleared. Both statements after the colon belong to
            ' the inner If, so a cached answer is never recomputed. Because each line is guarded
            ' by If bDoPrc, a condition is evaluated only after the earlier checks have passed.
            If bDoPrc Then If oWindow.CFNotSet_IsComponentPartsHardware Then oWindow.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsComponentPartsHardware = False
            ' Component-parts hardware excludes the window from this rule.
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsComponentPartsHardware
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            ' Unlike the other conditions in this chain, this one must be True rather than False
            ' for the rule to continue.
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            If bDoPrc Then If oWindow.CFNotSet_IsLooseFrame Then oWindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseFrame = False
            ' A loose frame excludes the window.
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsLooseFrame
            If bDoPrc Then If oWindow.CFNotSet_IsLooseSill Then oWindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSill = False
            ' A loose sill excludes the window; after this line bDoPrc is True only if every check
            ' of the first alternative passed.
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsLooseSill
            ' Second alternative, reached only when the first failed. It repeats the same checks
            ' for "Multi-Point Lock w/ Dummy Set", so the two blocks together act as an OR over
            ' the two hardware answers.
            If Not bDoPrc Then
                bDoPrc = (oWindow.iSeriesID = 32 AndAlso oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                If bDoPrc Then If oWindow.CFNotSet_IsComponentPartsHardware Then oWindow.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsComponentPartsHardware = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsComponentPartsHardware
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
                If bDoPrc Then If oWindow.CFNotSet_IsLooseFrame Then oWindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseFrame = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsLooseFrame
                If bDoPrc Then If oWindow.CFNotSet_IsLooseSill Then oWindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSill = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsLooseSill
            End If
            ' Both alternatives lead to the same grid lookup, so the price depends on the answers
            ' themselves, not on which alternative matched.
            If bDoPrc Then
                ' The row key joins the hardware and handle answers with "||"; for example,
                ' "Multi-Point Lock" with handle answer "X" gives the key "Multi-Point Lock||X".
                sPBValueName = CStr(oWindow.QV112_HardwareAccessories_DoorHardwareAnswer + "||" + oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer)
                ' The hardware color answer selects the grid column, so the same hardware/handle
                ' pair can price differently by color.
                sVisAttr = oWindow.QV107_HardwareAccessories_HardwareColorAnswer
                sGrdAttr = "Hardware - Vinyl Swing Door Hardware Color 2014"

                ' Reads grid sGrdAttr in price book m_iPriceBookID at row sPBValueName and column
                ' sVisAttr; every lookup in this method passes the same "0" second argument.
                dNewVal = DataAccess.LookupPricingAttr(sGrdAttr, "0", sPBValueName, sVisAttr, m_iPriceBookID)

                dHoldVal = dNewVal
                ' Adds to the existing Hardware value instead of replacing it; for example, an
                ' existing 40 and a looked-up 85 give 125, and the history records 85 with "+".
                dNewVal += oMod.GetPriceModValue("Hardware")
                oMod.SetPriceModValue("Hardware", dNewVal)
                ' Every history call here passes the value name, the result, the window index w,
                ' three -1 values, the operator symbol, a constant that differs for each rule, the
                ' operand, and False.
                AddPricingHistory("Hardware", dNewVal, w, -1, -1, CSng(-1), "+", 87346, dHoldVal, False)
            End If
            ' Rule 2 starts by evaluating IsExteriorDoor without a gate, so that condition is
            ' cached here even for windows that failed Rule 1 before reaching it.
            If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            ' Exterior doors that are not French hinged, loose frame or loose sill have their
            ' Hardware value scaled; this does not depend on whether Rule 1 applied.
            bDoPrc = oWindow.CF_IsExteriorDoor
            If bDoPrc Then If oWindow.CFNotSet_IsFrenchHinged Then oWindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchHinged = False
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsFrenchHinged
            If bDoPrc Then If oWindow.CFNotSet_IsLooseFrame Then oWindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseFrame = False
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsLooseFrame
            If bDoPrc Then If oWindow.CFNotSet_IsLooseSill Then oWindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSill = False
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsLooseSill
            If bDoPrc Then
                ' The venting count comes from a custom value computed with this window's price
                ' mod and price book.
                dNewVal = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oMod, m_iPriceBookID))

                dHoldVal = dNewVal
                ' Multiplies whatever Hardware holds at this point, including Rule 1's addition;
                ' for example, 125 with a count of 2 gives 250, and a count of 0 zeroes Hardware.
                ' Keeping this after Rule 1 is what makes the looked-up hardware price scale too.
                dNewVal *= oMod.GetPriceModValue("Hardware")
                oMod.SetPriceModValue("Hardware", dNewVal)
                ' dHoldVal holds the venting count, so the "x" history entry shows the multiplier,
                ' not the prior Hardware value.
                AddPricingHistory("Hardware", dNewVal, w, -1, -1, CSng(-1), "x", 87347, dHoldVal, False)
            End If
            ' Rule 3 is a chain of alternatives joined by If Not bDoPrc, so the first one that
            ' passes ends the search. Each alternative needs both the hardware and handle answers
            ' to match and be visible. The first is "Multi-Point Lock" with "No Handle - Guts
            ' Only" on an exterior door.
            bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            ' Same as above, for "Multi-Point Lock w/ 2 Point Flush Bolt" on an exterior door.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Plain "Multi-Point Lock" with "No Handle - Guts Only" also qualifies on a folding
            ' door or window, with no exterior-door check.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsFoldingDoorOrWindow Then oWindow.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsFoldingDoorOrWindow = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsFoldingDoorOrWindow
            End If
            ' Electronic multi-point lock with "No Handle - Guts Only" on an exterior door.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' The next four alternatives repeat the earlier pattern with the "No Prep - Stat.
            ' Appearance" handle answer: multi-point lock and flush-bolt variant on exterior
            ' doors, plain multi-point on folding units, and electronic on exterior doors.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsFoldingDoorOrWindow Then oWindow.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsFoldingDoorOrWindow = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsFoldingDoorOrWindow
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Last alternative: plain "Multi-Point Lock" with "No Handle - Guts Only" on a pivot
            ' door, unless IsVistaLuxeAL is True. This path has no No Prep variant.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsPivotDoor Then oWindow.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsPivotDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsPivotDoor
                If bDoPrc Then If oWindow.CFNotSet_IsVistaLuxeAL Then oWindow.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxeAL = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsVistaLuxeAL
            End If
            ' All nine Rule 3 alternatives share one grid, so the hardware and handle answers
            ' decide only whether it applies, not the amount.
            If bDoPrc Then
                ' The row key is the unit's pricing lookup answer alone, and the empty column
                ' attribute means no column choice.
                sPBValueName = CStr(oWindow.QV16_Unit_PricingLookupAnswer)
                sVisAttr = CStr(String.Empty)
                sGrdAttr = "Hardware - Swing Door M-pt Guts Only 2017"

                dNewVal = DataAccess.LookupPricingAttr(sGrdAttr, "0", sPBValueName, sVisAttr, m_iPriceBookID)

                ' Negated so Guts Only becomes a credit; for example, a looked-up 85 gives -85.
                dNewVal *= -1
                dHoldVal = dNewVal
                ' Sets rather than adds, so any earlier Guts Only value is replaced. Because
                ' dHoldVal was taken after the negation, the "=" history entry shows the operand
                ' equal to the result.
                oMod.SetPriceModValue("Guts Only", dNewVal)
                AddPricingHistory("Guts Only", dNewVal, w, -1, -1, CSng(-1), "=", 87348, dHoldVal, False)
            End If
            ' Rule 4 mirrors Rule 3 for single-point answers. Four single-point hardware answers
            ' qualify on exterior doors with either guts-only handle, plain "Single Point Lock"
            ' also qualifies on folding units with either handle, and with "No Handle - Guts Only"
            ' on pivot doors that are not VistaLuxeAL. None of its hardware answers match Rule
            ' 3's, so at most one of the two rules fires for a window.
            bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            ' Flush-bolt variant with "No Handle - Guts Only" on an exterior door.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Dummy-set variant; unlike Rule 3, Rule 4 accepts dummy-set answers.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Folding door or window, with no exterior-door check.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsFoldingDoorOrWindow Then oWindow.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsFoldingDoorOrWindow = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsFoldingDoorOrWindow
            End If
            ' The combined flush-bolt and dummy-set answer, with "Pt" spelled short as the answer
            ' text requires.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' The following alternatives repeat the five above with the "No Prep - Stat.
            ' Appearance" handle answer.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsFoldingDoorOrWindow Then oWindow.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsFoldingDoorOrWindow = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsFoldingDoorOrWindow
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Pivot door that is not VistaLuxeAL, with "No Handle - Guts Only" only.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsPivotDoor Then oWindow.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsPivotDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsPivotDoor
                If bDoPrc Then If oWindow.CFNotSet_IsVistaLuxeAL Then oWindow.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxeAL = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsVistaLuxeAL
            End If
            If bDoPrc Then
                sPBValueName = CStr(oWindow.QV16_Unit_PricingLookupAnswer)
                sVisAttr = CStr(String.Empty)
                ' Single-point grid; otherwise the lookup, negation and overwrite are the same as
                ' Rule 3's.
                sGrdAttr = "Hardware - Swing Door Sgl-pt Guts Only 2017"

                dNewVal = DataAccess.LookupPricingAttr(sGrdAttr, "0", sPBValueName, sVisAttr, m_iPriceBookID)

                ' For example, a looked-up 60 sets Guts Only to -60.
                dNewVal *= -1
                dHoldVal = dNewVal
                oMod.SetPriceModValue("Guts Only", dNewVal)
                AddPricingHistory("Guts Only", dNewVal, w, -1, -1, CSng(-1), "=", 87349, dHoldVal, False)
            End If
            ' Rule 5 scales Guts Only by the venting count only for "Multi-Point Lock" and its 2
            ' Point Flush Bolt variant on exterior doors, with either guts-only handle.
            ' Electronic, folding, pivot and all single-point credits from Rules 3 and 4 are left
            ' unscaled.
            bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            ' Flush-bolt variant with "No Handle - Guts Only".
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' The next two alternatives are the same pair of hardware answers with the "No Prep -
            ' Stat. Appearance" handle.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If bDoPrc Then
                ' The venting count is re-evaluated here, not cached, so it reflects the price mod
                ' as it is now.
                dNewVal = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oMod, m_iPriceBookID))

                dHoldVal = dNewVal
                ' Multiplies the current Guts Only value; for example, -85 with a count of 2 gives
                ' -170. This must follow Rule 3's set, because that set would otherwise replace
                ' the scaled value.
                dNewVal *= oMod.GetPriceModValue("Guts Only")
                oMod.SetPriceModValue("Guts Only", dNewVal)
                AddPricingHistory("Guts Only", dNewVal, w, -1, -1, CSng(-1), "x", 87350, dHoldVal, False)
            End If
            ' Rule 6 applies only to the "No Prep - Stat. Appearance" handle on exterior doors,
            ' with multi-point or single-point lock and their 2 Point Flush Bolt variants.
            ' Dummy-set, electronic and folding cases do not get this charge.
            bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            ' Multi-point flush-bolt variant.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Plain single-point lock.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            ' Single-point flush-bolt variant.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                bDoPrc = bDoPrc AndAlso (oWindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindow.Q113_HardwareAccessories_DoorHandleType))
                If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            End If
            If bDoPrc Then
                sPBValueName = CStr(oWindow.QV16_Unit_PricingLookupAnswer)
                sVisAttr = CStr(String.Empty)
                ' A separate grid whose amount is not negated, so it reduces the credit built by
                ' Rules 3 to 5 (or raises Guts Only if no credit was set).
                sGrdAttr = "Hardware - Swing Door Guts Only No Prep Stat. Ap."

                dNewVal = DataAccess.LookupPricingAttr(sGrdAttr, "0", sPBValueName, sVisAttr, m_iPriceBookID)

                dHoldVal = dNewVal
                ' Adds after the Rule 5 scaling, so this charge is not multiplied by the venting
                ' count; for example, -170 plus 30 gives -140.
                dNewVal += oMod.GetPriceModValue("Guts Only")
                oMod.SetPriceModValue("Guts Only", dNewVal)
                AddPricingHistory("Guts Only", dNewVal, w, -1, -1, CSng(-1), "+", 87351, dHoldVal, False)
            End If
            ' Rule 7 needs a visible "Single Point Prep Apply Guts" answer and either an exterior
            ' door with a loose sash, or a loose-sash pivot door that is not VistaLuxeAL.
            bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep Apply Guts" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            If bDoPrc Then If oWindow.CFNotSet_IsLooseSash Then oWindow.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSash = False
            ' The loose-sash check must be True here; it is cached on the window, so the second
            ' path reuses it without calling CustomCondition again.
            If bDoPrc Then bDoPrc = oWindow.CF_IsLooseSash
            ' Second path: with the same hardware answer, a loose-sash pivot door qualifies
            ' whether or not it is exterior, unless IsVistaLuxeAL is True.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep Apply Guts" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                If bDoPrc Then If oWindow.CFNotSet_IsLooseSash Then oWindow.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSash = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsLooseSash
                If bDoPrc Then If oWindow.CFNotSet_IsPivotDoor Then oWindow.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsPivotDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsPivotDoor
                If bDoPrc Then If oWindow.CFNotSet_IsVistaLuxeAL Then oWindow.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxeAL = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsVistaLuxeAL
            End If
            If bDoPrc Then
                sPBValueName = CStr(oWindow.QV16_Unit_PricingLookupAnswer)
                sVisAttr = CStr(String.Empty)
                sGrdAttr = "Hardware - Swing Dr Sash Sgl Pt Guts 2017"

                ' Row key is the unit's pricing lookup answer with no column attribute, as in
                ' Rules 3, 4 and 6.
                dNewVal = DataAccess.LookupPricingAttr(sGrdAttr, "0", sPBValueName, sVisAttr, m_iPriceBookID)

                dHoldVal = dNewVal
                ' Sets rather than adds, so any Hardware value already on the price mod, including
                ' one scaled by Rule 2, is replaced by the looked-up amount.
                oMod.SetPriceModValue("Hardware", dNewVal)
                AddPricingHistory("Hardware", dNewVal, w, -1, -1, CSng(-1), "=", 87352, dHoldVal, False)
            End If
            ' Rule 8 matches Rule 7 for "Multi-Point Prep Apply Guts", but its exterior-door path
            ' also excludes inactive sashes; the pivot path has no inactive-sash check.
            bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep Apply Guts" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
            If bDoPrc Then If oWindow.CFNotSet_IsExteriorDoor Then oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsExteriorDoor = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsExteriorDoor
            If bDoPrc Then If oWindow.CFNotSet_IsInactiveSash Then oWindow.CF_IsInactiveSash = CustomCondition("IsInactiveSash", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsInactiveSash = False
            ' An inactive sash sends the window to the pivot-door alternative, which can still
            ' qualify it.
            If bDoPrc Then bDoPrc = Not oWindow.CF_IsInactiveSash
            If bDoPrc Then If oWindow.CFNotSet_IsLooseSash Then oWindow.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSash = False
            If bDoPrc Then bDoPrc = oWindow.CF_IsLooseSash
            ' Pivot path: loose sash, pivot door, and not VistaLuxeAL.
            If Not bDoPrc Then
                bDoPrc = (oWindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep Apply Guts" AndAlso IsVisible(oWindow.Q112_HardwareAccessories_DoorHardware))
                If bDoPrc Then If oWindow.CFNotSet_IsLooseSash Then oWindow.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsLooseSash = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsLooseSash
                If bDoPrc Then If oWindow.CFNotSet_IsPivotDoor Then oWindow.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsPivotDoor = False
                If bDoPrc Then bDoPrc = oWindow.CF_IsPivotDoor
                If bDoPrc Then If oWindow.CFNotSet_IsVistaLuxeAL Then oWindow.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oMod, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxeAL = False
                If bDoPrc Then bDoPrc = Not oWindow.CF_IsVistaLuxeAL
            End If
            If bDoPrc Then
                sPBValueName = CStr(oWindow.QV16_Unit_PricingLookupAnswer)
                sVisAttr = CStr(String.Empty)
                sGrdAttr = "Hardware - Swing Dr Sash Mpt Guts 2017"

                ' Multi-point sash grid. Rules 7 and 8 need different hardware answers, so at most
                ' one of them overwrites Hardware for a window.
                dNewVal = DataAccess.LookupPricingAttr(sGrdAttr, "0", sPBValueName, sVisAttr, m_iPriceBookID)

                dHoldVal = dNewVal
                ' Overwrites Hardware the same way as Rule 7; the history entry records "=" with
                ' the operand equal to the result.
                oMod.SetPriceModValue("Hardware", dNewVal)
                AddPricingHistory("Hardware", dNewVal, w, -1, -1, CSng(-1), "=", 87353, dHoldVal, False)
            End If
        Next

    End Sub


#End Region

End Class
