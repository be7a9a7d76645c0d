' Adds door-hardware surcharges to each window's "Hardware" price modifier for the current price
' book. For each window index it pairs the window info with the modifier at the same index in
' m_lUnitPriceMods, then runs two independent rules. The first rule tries nine alternative
' condition groups, the second tries three, and each rule adds one looked-up price when any of its
' groups holds. Custom conditions are computed through CustomCondition only when a group reaches
' them, and are cached on the window info through CF_/CFNotSet_ field pairs. The two rules need
' opposite handle-type answers, so a window never receives both additions, and every addition is
' logged through AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Callers must supply lWinInfos, lGaInfos and m_lUnitPriceMods with at least iWindowCount
    ''' entries, and lWsInfos with at least iWindowsetCount entries, because each is indexed
    ''' directly without a bounds check.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S94(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
' Prices are kept in Single: dBasePrice holds the raw lookup result and dAdjustedPrice holds that
' value plus the modifier's existing "Hardware" amount.
Dim dBasePrice, dAdjustedPrice As Single
Dim ga As GrilleAppInfo_PB7
' These three strings are the arguments handed to DataAccess.LookupPricingAttr, refilled
' separately by each rule before its lookup.
Dim sPricingAnswer, sSecondaryAnswer, sPricingMatrix As String
' Reused flag for every condition group; each group either reassigns it outright or ANDs more
' tests onto it, so the order of the statements below decides which result survives.
Dim bApply As Boolean
Dim unitpricemod As PriceModContainer
Dim owindow As WindowInfo_PB7
Dim owindowSet As WindowSetInfo_PB7 = Nothing

' With iWindowCount of zero the loop body never runs and no modifier or history entry changes; w
' also becomes the window index recorded in the pricing history.
For w As Integer = 0 To iWindowCount - 1
' The modifier, window info and grille info are matched purely by position, so index w in each
' array must describe the same window.
unitpricemod = m_lUnitPriceMods(w)
owindow = lWinInfos(w)
ga = lGaInfos(w)
'Get Window Set for this window
For ws As Integer = 0 To iWindowsetCount - 1
' The first window set whose Windows collection contains this window's oWindow is taken, and Exit
' For stops the search there.
If lWsInfos(ws).windowSet.Windows.Contains(owindow.oWindow) Then
	owindowSet = lWsInfos(ws)
	Exit For
End If
Next

' Rule one, group one: an answer counts only while its question is visible, so a value left on a
' hidden question cannot trigger the charge.
bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
' AndAlso short-circuits, so the handle answer and its visibility are read only when the
' door-hardware test already passed.
bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
If bApply Then
    ' CFNotSet_ marks a condition not yet computed; the first group that reaches it calls
    ' CustomCondition once, stores the result in CF_ and clears the flag, so later groups read the
    ' cached value instead of evaluating again.
    If owindow.CFNotSet_IsExteriorDoor Then
        owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsExteriorDoor = False
    End If
    ' Group one requires the exterior-door condition to be true; if it is false, none of the
    ' conditions after it are evaluated for this group.
    bApply = owindow.CF_IsExteriorDoor
End If
If bApply Then
    If owindow.CFNotSet_IsFrenchHinged Then
        owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsFrenchHinged = False
    End If
    ' Here the French-hinged condition must be false, which is the opposite of the second rule
    ' below, where it must be true.
    bApply = Not (owindow.CF_IsFrenchHinged)
End If
If bApply Then
    If owindow.CFNotSet_IsLooseFrame Then
        owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsLooseFrame = False
    End If
    ' The loose-frame, loose-sill and vinyl checks follow the same negated pattern: any one of
    ' them being true stops the group.
    bApply = Not (owindow.CF_IsLooseFrame)
End If
If bApply Then
    If owindow.CFNotSet_IsLooseSill Then
        owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsLooseSill = False
    End If
    bApply = Not (owindow.CF_IsLooseSill)
End If
If bApply Then
    If owindow.CFNotSet_IsVinyl Then
        owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsVinyl = False
    End If
    bApply = Not (owindow.CF_IsVinyl)
End If

' Group two runs only when group one failed, with the same condition chain but matching
' "Multi-Point Lock w/ Dummy Set" as the hardware answer; its first assignment overwrites the
' false result.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        ' If group one already computed the exterior-door condition, it is reused here without
        ' another CustomCondition call.
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = Not (owindow.CF_IsFrenchHinged)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Group three repeats the chain for the "Multi-Point Lock w/ 2 Point Flush Bolt" hardware answer.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = Not (owindow.CF_IsFrenchHinged)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Group four matches the same answers as group one but swaps the exterior-door and French-hinged
' tests for a folding-door-or-window test. For example, a French-hinged exterior door with
' "Multi-Point Lock" and "No Handle - Guts Only" fails group one, then passes here if the folding
' condition is true and loose frame, loose sill and vinyl are all false.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsFoldingDoorOrWindow Then
            owindow.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFoldingDoorOrWindow = False
        End If
        ' Unlike the negated checks around it, the folding condition must be true for this group
        ' to continue.
        bApply = owindow.CF_IsFoldingDoorOrWindow
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Groups five to seven mirror groups one to three, but require the handle answer "No Handle - Guts
' Only - No Prep - Stat. Appearance".
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = Not (owindow.CF_IsFrenchHinged)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Group six: the Dummy Set hardware answer combined with the No Prep handle answer.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = Not (owindow.CF_IsFrenchHinged)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Group seven: the 2 Point Flush Bolt hardware answer combined with the No Prep handle answer.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = Not (owindow.CF_IsFrenchHinged)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Group eight is the folding-door variant of group four, for the No Prep handle answer.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsFoldingDoorOrWindow Then
            owindow.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFoldingDoorOrWindow = False
        End If
        bApply = owindow.CF_IsFoldingDoorOrWindow
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' Group nine is the last fallback for "Multi-Point Lock" with "No Handle - Guts Only". It tests
' loose frame and loose sill before the pivot-door condition, so the pivot condition is computed
' only for windows that pass both.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsPivotDoor Then
            owindow.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsPivotDoor = False
        End If
        ' The pivot-door condition must be true, while the vinyl and VistaLuxeAL conditions after
        ' it must be false.
        bApply = owindow.CF_IsPivotDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
    If bApply Then
        ' The VistaLuxeAL condition is evaluated only in this group, so it is computed only for
        ' windows that reach this point.
        If owindow.CFNotSet_IsVistaLuxeAL Then
            owindow.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVistaLuxeAL = False
        End If
        bApply = Not (owindow.CF_IsVistaLuxeAL)
    End If
End If

' The rule-one charge is applied once, however many of the nine groups could have matched, because
' the chain stops trying further groups as soon as one succeeds.
If bApply Then
    sPricingAnswer = owindow.QV16_Unit_PricingLookupAnswer
    sSecondaryAnswer = String.Empty
    sPricingMatrix = "Hardware - Swing Door 3-pt Multi-Pt Guts Only 2017"
    ' The lookup uses the named matrix with "0" as the second argument, the unit pricing-lookup
    ' answer as the key, and an empty secondary answer.
    dAdjustedPrice = DataAccess.LookupPricingAttr(sPricingMatrix, "0", sPricingAnswer, sSecondaryAnswer, m_iPriceBookID)
    dBasePrice = dAdjustedPrice
    ' The charge accumulates onto whatever "Hardware" amount earlier rules left in the modifier.
    ' For example, a lookup of 45 with an existing 120 stores 165, while dBasePrice keeps 45.
    dAdjustedPrice = dAdjustedPrice + unitpricemod.GetPriceModValue("Hardware")
    unitpricemod.SetPriceModValue("Hardware", dAdjustedPrice)
    ' The history entry records the new total, this window's index, the "+" operation and the
    ' lookup value, tagged 86060, which the rule-two entry replaces with 86061.
    AddPricingHistory("Hardware", dAdjustedPrice, w, -1, -1, -1, "+", 86060, dBasePrice, False)
End If

' Rule two starts with a plain assignment, so the result of rule one does not carry over, and this
' rule is evaluated for every window.
bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
' The handle answer must differ from both No Handle answers that rule one requires, and the
' question must be visible. Any window that reaches a rule-one charge therefore fails here.
bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
' Because the visibility test is ANDed, a hidden handle question fails this rule even though its
' answer would pass both inequalities.
bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
If bApply Then
    If owindow.CFNotSet_IsExteriorDoor Then
        owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsExteriorDoor = False
    End If
    bApply = owindow.CF_IsExteriorDoor
End If
If bApply Then
    If owindow.CFNotSet_IsFrenchHinged Then
        owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsFrenchHinged = False
    End If
    ' Rule two needs the French-hinged condition to be true, whereas every rule-one group that
    ' tests it needs false; the cached value is shared by both rules.
    bApply = owindow.CF_IsFrenchHinged
End If
If bApply Then
    If owindow.CFNotSet_IsLooseFrame Then
        owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsLooseFrame = False
    End If
    ' The loose-frame, loose-sill and vinyl conditions must all be false here, the same as in rule
    ' one.
    bApply = Not (owindow.CF_IsLooseFrame)
End If
If bApply Then
    If owindow.CFNotSet_IsLooseSill Then
        owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsLooseSill = False
    End If
    bApply = Not (owindow.CF_IsLooseSill)
End If
If bApply Then
    If owindow.CFNotSet_IsVinyl Then
        owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
        owindow.CFNotSet_IsVinyl = False
    End If
    bApply = Not (owindow.CF_IsVinyl)
End If

' The second alternative for rule two is tried only if the first failed, and matches "Multi-Point
' Lock w/ Dummy Set" with the same handle and condition tests.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = owindow.CF_IsFrenchHinged
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' The third alternative matches "Multi-Point Lock w/ 2 Point Flush Bolt"; its two handle
' inequalities appear in the other order, which gives the same result.
If Not bApply Then
    bApply = (owindow.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(owindow.Q112_HardwareAccessories_DoorHardware))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    bApply = (bApply AndAlso owindow.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(owindow.Q113_HardwareAccessories_DoorHandleType))
    If bApply Then
        If owindow.CFNotSet_IsExteriorDoor Then
            owindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsExteriorDoor = False
        End If
        bApply = owindow.CF_IsExteriorDoor
    End If
    If bApply Then
        If owindow.CFNotSet_IsFrenchHinged Then
            owindow.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsFrenchHinged = False
        End If
        bApply = owindow.CF_IsFrenchHinged
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseFrame Then
            owindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseFrame = False
        End If
        bApply = Not (owindow.CF_IsLooseFrame)
    End If
    If bApply Then
        If owindow.CFNotSet_IsLooseSill Then
            owindow.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsLooseSill = False
        End If
        bApply = Not (owindow.CF_IsLooseSill)
    End If
    If bApply Then
        If owindow.CFNotSet_IsVinyl Then
            owindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitpricemod, m_iPriceBookID))
            owindow.CFNotSet_IsVinyl = False
        End If
        bApply = Not (owindow.CF_IsVinyl)
    End If
End If

' The rule-two charge prices by hardware color rather than by the unit lookup answer used in rule
' one.
If bApply Then
    sPricingAnswer = owindow.QV107_HardwareAccessories_HardwareColorAnswer
    sSecondaryAnswer = owindow.QV112_HardwareAccessories_DoorHardwareAnswer
    sPricingMatrix = String.Empty
    ' The matrix name is empty and "1737" is passed as the second argument, with the color answer
    ' as the key and the door-hardware answer as the secondary answer, so each hardware variant
    ' can return its own price.
    dAdjustedPrice = DataAccess.LookupPricingAttr(sPricingMatrix, "1737", sPricingAnswer, sSecondaryAnswer, m_iPriceBookID)
    dBasePrice = dAdjustedPrice
    ' As in rule one, the looked-up value is added to the current "Hardware" amount rather than
    ' replacing it.
    dAdjustedPrice = dAdjustedPrice + unitpricemod.GetPriceModValue("Hardware")
    unitpricemod.SetPriceModValue("Hardware", dAdjustedPrice)
    ' Logged like the rule-one entry, with 86061 and this lookup's raw value as the base price.
    AddPricingHistory("Hardware", dAdjustedPrice, w, -1, -1, -1, "+", 86061, dBasePrice, False)
End If
Next w
End Sub
End Class
