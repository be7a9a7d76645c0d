' Prices the "Handle Extension" modifier for each unit in price book 8. For every window index it
' takes the unit's PriceModContainer and WindowInfo_PB8, then runs two ordered rule chains of
' door-hardware answers. Each chain ends, on a match, in a hardware-color pricing lookup, and a
' final rule then scales the result. Rules read question answers and whether those questions are
' visible. They also read custom conditions, which are computed through CustomCondition the first
' time a rule needs them and cached on the WindowInfo_PB8 in paired CF_ and CFNotSet_ fields.
' Every change to the modifier is also written through AddPricingHistory with the window index and
' whether the value was assigned or multiplied.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Price Book Specific Calculate: Pricebook 8"

#Region "GeneratePriceMods_PB8_S100"
	
	''' <summary>
	''' Index i must address the same unit in m_lUnitPriceMods, lWinInfos and lGaInfos, and each
	''' must hold at least iWindowCount entries or the indexing throws; lWsInfos must hold at least
	''' iWindowsetCount entries. For each unit the three rule groups run in a fixed order:
	''' non-French lookup, French lookup, then the multiplier, so the multiplier reads whatever the
	''' lookups left in the container.
	''' </summary>
	<JitInPKCaching()> _
	Private Sub GeneratePriceMods_PB8_S100(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
Dim i As Integer
Dim j As Integer
' Starts as Nothing and is only assigned when a window set containing the current window is found
' by the search below.
Dim wsInfo As WindowSetInfo_PB8 = Nothing
' Carries the outcome of the current rule chain; each "If Not cond1" step tries its alternative
' only while nothing earlier in the chain matched, so the first matching alternative wins and
' later ones are skipped.
Dim cond1 As Boolean
Dim priceMod As PriceModContainer
Dim winInfo As WindowInfo_PB8
Dim gaInfo As GrilleAppInfo_PB8
' Holds the hardware color answer, which is the row key of the pricing lookup, so the same
' hardware in two colors can be priced differently.
Dim dHardwareAccessoriesHardwareColor As String
' Price being written to "Handle Extension", either looked up or multiplied.
Dim dHardwareAccessoriesHardwareColorValue As Single
' Passed to AddPricingHistory as the old value; what it holds differs between the assignment and
' the multiplication steps.
Dim dHardwareAccessoriesHardwareColorOldValue As Single
' Stays empty for every lookup in this method.
Dim strFLMKey As String
Dim strGroupKey As String

' i is the unit position in m_lUnitPriceMods and lWinInfos, and, converted to Single, the unit
' identifier recorded in the pricing history.
For i = 0 To iWindowCount - 1
    ' CType requires m_lUnitPriceMods to really be a List(Of PriceModContainer) at run time; any
    ' other type makes the cast throw InvalidCastException.
    priceMod = CType(m_lUnitPriceMods, List(Of PriceModContainer))(i)
    winInfo = lWinInfos(i)
    gaInfo = lGaInfos(i)

    ' Linear search that takes the first window set, in lWsInfos order, whose Windows ArrayList
    ' contains this window object; ArrayList.Contains compares with Equals, so this matches by
    ' reference unless the window type overrides Equals.
    For j = 0 To iWindowsetCount - 1
        If (CType(lWsInfos(j).windowSet.Windows, ArrayList).Contains(winInfo.oWindow) = True) Then
            wsInfo = lWsInfos(j)
            Exit For
        End If
    Next

#Region "From Genesis"

    '2.25" width door
    cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

    ' First alternative of the non-French chain: a visible 2 1/4" panel, visible "Multi-Point
    ' Lock" hardware, and a visible handle type other than both "No Handle - Guts Only" answers. A
    ' hidden question fails the rule even when its stored answer matches.
    If cond1 Then
        ' CFNotSet_IsExteriorDoor stays True until the condition is computed for this window; the
        ' result goes into CF_IsExteriorDoor and the flag is cleared, so every later rule reuses
        ' it. Because this runs only after the question checks pass, a window that fails them
        ' never triggers the CustomCondition call here.
        If winInfo.CFNotSet_IsExteriorDoor Then
            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
            winInfo.CFNotSet_IsExteriorDoor = False
        End If
        ' From here on the alternative also requires an exterior door.
        cond1 = winInfo.CF_IsExteriorDoor
    End If

    ' Reached only for exterior doors; the French result is negated, so French-hinged doors leave
    ' this alternative and fall through to the next ones.
    If cond1 Then
        If winInfo.CFNotSet_IsFrenchHinged Then
            winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
            winInfo.CFNotSet_IsFrenchHinged = False
        End If
        cond1 = Not winInfo.CF_IsFrenchHinged
    End If

    ' Second alternative, "Multi-Point Lock w/ 2 Point Flush Bolt". Unlike most of this chain it
    ' requires French hinging, so this hardware is priced from the same group as the non-French
    ' cases.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            ' Not negated: this flush-bolt variant matches only French-hinged exterior doors.
            cond1 = winInfo.CF_IsFrenchHinged
        End If
    End If

    ' Third alternative: "Multi-Point Lock w/ Dummy Set" on an exterior, non-French door.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = Not winInfo.CF_IsFrenchHinged
        End If
    End If

    ' Fourth alternative: same questions as the first, but the exterior and French checks are
    ' replaced by the folding check, so a folding unit matches whatever its hinge style or
    ' exterior status.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            ' Same compute-once caching as the exterior flag, using the folding pair of fields.
            If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFoldingDoorOrWindow = False
            End If
            cond1 = winInfo.CF_IsFoldingDoorOrWindow
        End If
    End If

    ' Fifth alternative: "Single Point Lock" on an exterior, non-French door.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = Not winInfo.CF_IsFrenchHinged
        End If
    End If

    ' Sixth alternative: "Single Point Lock w/ Dummy Set" on an exterior, non-French door.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = Not winInfo.CF_IsFrenchHinged
        End If
    End If

    ' Seventh alternative: "Single Point Lock w/ 2 Point Flush Bolt", matching only French-hinged
    ' exterior doors, like the multi-point flush-bolt case.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            ' Not negated, so only French-hinged doors pass here.
            cond1 = winInfo.CF_IsFrenchHinged
        End If
    End If

    ' Eighth alternative: "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" on an exterior,
    ' non-French door; the answer text must match exactly, including "Pt" and "&".
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = Not winInfo.CF_IsFrenchHinged
        End If
    End If

    ' Ninth alternative: "Single Point Lock" on a folding unit, with no exterior or French check.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFoldingDoorOrWindow = False
            End If
            cond1 = winInfo.CF_IsFoldingDoorOrWindow
        End If
    End If

    ' 2 3/4" panels: only "No Handle - Guts Only" is excluded here, so "No Handle - Guts Only - No
    ' Prep - Stat. Appearance" passes the handle test for this thickness.
    If Not cond1 Then
        '2.75" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 3/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            ' Pivot result is cached with the same compute-once pattern.
            If winInfo.CFNotSet_IsPivotDoor Then
                winInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsPivotDoor = False
            End If
            cond1 = winInfo.CF_IsPivotDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsVistaLuxeAL Then
                winInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsVistaLuxeAL = False
            End If
            ' Pivot doors match only when the IsVistaLuxeAL condition is False.
            cond1 = Not winInfo.CF_IsVistaLuxeAL
        End If
    End If

    ' Last alternative: "Single Point Lock" on a 2 3/4" pivot door for which IsVistaLuxeAL is
    ' False; if this also fails, cond1 stays False and no lookup is made.
    If Not cond1 Then
        '2.75" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 3/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsPivotDoor Then
                winInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsPivotDoor = False
            End If
            cond1 = winInfo.CF_IsPivotDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsVistaLuxeAL Then
                winInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsVistaLuxeAL = False
            End If
            cond1 = Not winInfo.CF_IsVistaLuxeAL
        End If
    End If

    'Add cpt part
    If (cond1 = True) Then
        ' Reached only when some alternative in the chain above matched.
        dHardwareAccessoriesHardwareColor = winInfo.QV107_HardwareAccessories_HardwareColorAnswer
        strFLMKey = String.Empty
        strGroupKey = "Hardware - 2.25 Door Mpt Handle Ext Non-Frnch 2017"
        ' CType(Me, VSAPKLibrary) requires this object to derive from VSAPKLibrary; the lookup
        ' takes the group key, the fixed "0", the color answer, the empty strFLMKey and the price
        ' book ID, and returns a Single.
        dHardwareAccessoriesHardwareColorValue = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strGroupKey, "0", dHardwareAccessoriesHardwareColor, strFLMKey, m_iPriceBookID)
        ' For an assignment, the value given as old is the new value itself.
        dHardwareAccessoriesHardwareColorOldValue = dHardwareAccessoriesHardwareColorValue
        ' The container's "Handle Extension" entry is set to the looked-up price; the "=" passed
        ' to AddPricingHistory below records this as an assignment.
        priceMod.SetPriceModValue("Handle Extension", dHardwareAccessoriesHardwareColorValue)
        ' History entry: modifier name, new value, the window index as Single, fixed -1
        ' placeholders, the "=" operator, a fixed rule number and the old value.
        AddPricingHistory("Handle Extension", dHardwareAccessoriesHardwareColorValue, CType(i, Single), -1, CType(-1, SubUnitTypes), -1, "=", 87368, dHardwareAccessoriesHardwareColorOldValue, False)
    End If

#End Region

    '2.25" width door
    cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

    ' Second chain: the same question checks, but exterior French-hinged doors are required and
    ' the French group is used. A folding unit matched by the first chain's folding rules can also
    ' pass here; this block runs later, so its value replaces the first.
    If cond1 Then
        If winInfo.CFNotSet_IsExteriorDoor Then
            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
            winInfo.CFNotSet_IsExteriorDoor = False
        End If
        cond1 = winInfo.CF_IsExteriorDoor
    End If

    If cond1 Then
        If winInfo.CFNotSet_IsFrenchHinged Then
            winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
            winInfo.CFNotSet_IsFrenchHinged = False
        End If
        ' Not negated: this chain admits only French-hinged doors.
        cond1 = winInfo.CF_IsFrenchHinged
    End If

    ' "Multi-Point Lock w/ Dummy Set" on an exterior, French-hinged door; for example, such a door
    ' failed the first chain's dummy-set rule at the negated French check and is priced here
    ' instead.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = winInfo.CF_IsFrenchHinged
        End If
    End If

    ' "Single Point Lock" on an exterior, French-hinged door.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = winInfo.CF_IsFrenchHinged
        End If
    End If

    ' "Single Point Lock w/ Dummy Set" on an exterior, French-hinged door.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = winInfo.CF_IsFrenchHinged
        End If
    End If

    ' "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" on an exterior, French-hinged door; the
    ' first chain takes the same hardware only for non-French doors, so the two never both match
    ' it.
    If Not cond1 Then
        '2.25" width door
        cond1 = winInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(winInfo.Q155_Unit_PanelThickness) AndAlso winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

        If cond1 Then
            If winInfo.CFNotSet_IsExteriorDoor Then
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            cond1 = winInfo.CF_IsExteriorDoor
        End If

        If cond1 Then
            If winInfo.CFNotSet_IsFrenchHinged Then
                winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winInfo.CFNotSet_IsFrenchHinged = False
            End If
            cond1 = winInfo.CF_IsFrenchHinged
        End If
    End If

    'Add cpt part
    If (cond1 = True) Then
        ' Color answer is again the lookup row key, now in the French group.
        dHardwareAccessoriesHardwareColor = winInfo.QV107_HardwareAccessories_HardwareColorAnswer
        strFLMKey = String.Empty
        strGroupKey = "Hardware - 2.25 Door Mpt Handle Ext French 2017"
        dHardwareAccessoriesHardwareColorValue = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strGroupKey, "0", dHardwareAccessoriesHardwareColor, strFLMKey, m_iPriceBookID)
        dHardwareAccessoriesHardwareColorOldValue = dHardwareAccessoriesHardwareColorValue
        priceMod.SetPriceModValue("Handle Extension", dHardwareAccessoriesHardwareColorValue)
        ' Same history layout as the first lookup, with this rule's own fixed number.
        AddPricingHistory("Handle Extension", dHardwareAccessoriesHardwareColorValue, CType(i, Single), -1, CType(-1, SubUnitTypes), -1, "=", 87369, dHardwareAccessoriesHardwareColorOldValue, False)
    End If

    ' Multiplier rule: no thickness or hardware test, only a visible handle type other than both
    ' "No Handle" answers. It can therefore fire for a unit for which neither lookup matched, and
    ' then it scales whatever "Handle Extension" value the container already holds.
    cond1 = winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType) AndAlso winInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(winInfo.Q113_HardwareAccessories_DoorHandleType)

    ' The exterior flag is usually cached by the chains above; CustomCondition runs here only when
    ' no earlier rule reached that check for this window.
    If cond1 Then
        If winInfo.CFNotSet_IsExteriorDoor Then
            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
            winInfo.CFNotSet_IsExteriorDoor = False
        End If
        cond1 = winInfo.CF_IsExteriorDoor
    End If

    If cond1 Then
        If winInfo.CFNotSet_IsFrenchHinged Then
            winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
            winInfo.CFNotSet_IsFrenchHinged = False
        End If
        ' Negated, so French-hinged doors are never multiplied; a price set by the French chain is
        ' left as looked up.
        cond1 = Not winInfo.CF_IsFrenchHinged
    End If

    If (cond1 = True) Then
        '300890: Hardware Extension Pricing
        dHardwareAccessoriesHardwareColorValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(priceMod, m_iPriceBookID))
        ' Unlike the assignments above, the value given as old here is the factor, not the
        ' previous "Handle Extension" price.
        dHardwareAccessoriesHardwareColorOldValue = dHardwareAccessoriesHardwareColorValue
        ' Example: a stored "Handle Extension" of 35 with a factor of 2 gives 70; a factor of 0
        ' sets the modifier to 0.
        dHardwareAccessoriesHardwareColorValue = dHardwareAccessoriesHardwareColorValue * priceMod.GetPriceModValue("Handle Extension")
        priceMod.SetPriceModValue("Handle Extension", dHardwareAccessoriesHardwareColorValue)
        ' The "x" operator marks this history entry as a multiplication of the earlier value
        ' rather than an assignment.
        AddPricingHistory("Handle Extension", dHardwareAccessoriesHardwareColorValue, CType(i, Single), -1, CType(-1, SubUnitTypes), -1, "x", 87370, dHardwareAccessoriesHardwareColorOldValue, False)
    End If
Next

End Sub

#End Region

#End Region

End Class
