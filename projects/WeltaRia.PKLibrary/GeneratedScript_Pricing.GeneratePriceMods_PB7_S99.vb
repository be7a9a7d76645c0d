' Computes the "Handle Extension" price mod for each unit position by running three rule groups in
' a fixed order. The first two groups each chain alternative answer-and-visibility rules. When a
' group's chain holds, it looks up a charge by hardware colour in its own table, writes it into
' that unit's PriceModContainer from m_lUnitPriceMods and adds a history row, so a later match in
' the second group overwrites the first. The third group then multiplies whatever value is stored
' by a venting count from CustomValue. Custom conditions are evaluated lazily and cached on each
' WindowInfo_PB7 through paired CF_ and CFNotSet_ members, so none runs more than once per unit
' here. Every lookup and custom call is scoped by m_iPriceBookID.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Constructor "

#End Region

#Region " Enums "

#End Region

#Region " Variables "

#End Region

#Region " Methods "

#Region " Generated Interface Methods "

#Region " Generated PB7 Pricing "

    ''' <summary>
    ''' Prices the handle extension for each unit. Non-French door units get one table and
    ''' French-hinged door units another, both keyed on hardware colour. For exterior non-French
    ''' doors the charge is then multiplied by the number of venting panels. Units that match no
    ''' rule keep whatever "Handle Extension" value they already had.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S99(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' After a table lookup these two are equal. They differ only in the multiplier step at the
        ' end, where fValue holds the product and fOriginalValue holds the factor.
        Dim fOriginalValue, fValue As Single
        Dim oGaInfo As GrilleAppInfo_PB7
        Dim sAttr1, sAttr2, sTableName As String
        Dim bCondition As Boolean
        Dim oPriceMods As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        Dim iWin, iWs As Integer

        ' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by the same unit position, so each
        ' needs at least iWindowCount entries.
        For iWin = 0 To iWindowCount - 1
            ' This one container receives every SetPriceModValue write for the unit and is also
            ' passed into each CustomCondition and CustomValue call. Custom logic therefore sees
            ' the mods as they stand at the moment it is first invoked for this unit.
            oPriceMods = m_lUnitPriceMods(iWin)
            ' Every rule below reads this object: its answer strings, its question objects for
            ' IsVisible, and its cached custom-condition flags.
            oWinInfo = lWinInfos(iWin)
            oGaInfo = lGaInfos(iWin)
            ' Window sets are scanned in order, and Exit For keeps the first set whose Windows
            ' collection contains this unit's window object, even if the window belongs to more
            ' than one set.
            For iWs = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWs)
                    Exit For
                End If
            Next

            ' Every rule checks both the answer and IsVisible on its question. A hidden question
            ' fails the rule even for the "<>" handle-type tests, so a hidden handle type never
            ' qualifies. Answers are compared to these literals as written, and a reworded option
            ' in the data stops matching without any error.
            bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
            ' Each following line joins on AndAlso, so once a test fails, the remaining answer
            ' comparisons and IsVisible calls are not evaluated. Because = and <> bind tighter
            ' than AndAlso, each line reads as the previous result AND the answer test AND the
            ' visibility test.
            bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            ' Both handle-type exclusions must hold, meaning the answer must differ from each of
            ' the two no-handle options. The rules list the two in varying order, which changes
            ' nothing because both are ANDed.
            bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            ' The question tests run first, so CustomCondition is only called for units that
            ' already pass them. The CFNotSet_ flag keeps the result on the unit, so later rules
            ' and blocks reuse it instead of calling CustomCondition again.
            If bCondition Then
                ' A CFNotSet_IsExteriorDoor value of True means no result is cached yet. If an
                ' earlier step, in this method or before it, already cleared the flag for this
                ' unit, the stored CF_IsExteriorDoor is read without a new call.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    ' The cached result reflects the unit's mods at this first call. Later
                    ' SetPriceModValue writes in this method never refresh it.
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' When the answer tests have already failed, this branch is skipped and bCondition
                ' stays False, so a unit with the wrong answers never triggers IsExteriorDoor
                ' through this rule.
                bCondition = oWinInfo.CF_IsExteriorDoor
            End If
            ' For example, take a visible 2 1/4" Multi-Point Lock unit with any other visible
            ' handle type that is exterior and French-hinged. bCondition is True here, turns False
            ' at the hinge test below, and the unit falls through to the next rule.
            If bCondition Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' Rule one thus holds only for a 2 1/4" multi-point unit whose handle question is
                ' visible and not a no-handle option, and which is exterior and not French-hinged.
                bCondition = Not oWinInfo.CF_IsFrenchHinged
            End If
            ' Each "If Not bCondition" block is one more alternative rule. Once any rule is true,
            ' the rest are skipped and bCondition stays true, so together they act as an OR. The
            ' order only changes which custom conditions get evaluated, not the result.
            If Not bCondition Then
                ' Every alternative recomputes bCondition from scratch, so partial results from
                ' the failed rule above do not leak into this one.
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                ' This flush-bolt rule needs a French-hinged exterior unit (see the test below),
                ' unlike the plain and dummy-set multi-point rules, which need a non-French one.
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' Dummy-set multi-point units follow the same exterior, non-French path as rule one.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' This rule repeats rule one's answer tests but swaps its exterior and hinge checks
            ' for a folding test. A multi-point unit that failed rule one for being interior or
            ' French-hinged can therefore still match here if it is folding.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    ' Folding units qualify for this table regardless of the exterior or
                    ' French-hinged tests.
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        ' IsFoldingDoorOrWindow has its own cache pair. It is evaluated at most
                        ' once per unit, and only when a folding rule's answer tests pass.
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCondition = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            ' The single-point rules follow, in this order: plain, dummy set, 2 point flush bolt,
            ' 2 pt flush bolt with dummy set, then folding.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' For example, a visible 2 1/4" "Single Point Lock w/ Dummy Set" unit that is exterior
            ' and not French-hinged fails every earlier rule on its hardware answer without any
            ' CustomCondition call. It passes here, which computes and caches both IsExteriorDoor
            ' and IsFrenchHinged for the blocks below.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not oWinInfo.CF_IsFrenchHinged
                End If
            End If
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                ' Like the multi-point flush-bolt rule, this one needs a French-hinged exterior
                ' unit.
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' This combined flush-bolt and dummy-set answer requires a non-French unit here, in
            ' contrast to the plain 2 Point Flush Bolt rule above. The French block has its own
            ' rule for this same answer.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' Single-point folding units qualify regardless of exterior or hinge, the same as in
            ' the multi-point folding rule.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCondition = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            ' The 2 3/4" rules exclude only "No Handle - Guts Only". The "No Prep - Stat.
            ' Appearance" answer still qualifies here. The unit must be a pivot door that is not
            ' VistaLuxeAL.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 3/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    ' Neither 2 3/4" rule calls IsExteriorDoor, IsFrenchHinged or
                    ' IsFoldingDoorOrWindow. A matching pivot unit can be interior or
                    ' French-hinged and still be priced from this first table.
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsPivotDoor
                End If
                If bCondition Then
                    ' IsVistaLuxeAL is asked only after the unit is known to be a pivot door, so
                    ' non-pivot units never evaluate it.
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVistaLuxeAL
                End If
            End If
            ' This repeats the rule above for "Single Point Lock". No dummy-set or flush-bolt
            ' answer is tested at 2 3/4".
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 3/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsPivotDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVistaLuxeAL
                End If
            End If
            ' The table is chosen by its exact name and must match the pricing data for this price
            ' book. The charge is looked up by hardware colour alone, so sAttr2 stays empty.
            If bCondition Then
                ' Only the colour answer is read from the unit at this point. Thickness, lock and
                ' handle type served only to decide whether some rule matched.
                sAttr1 = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sAttr2 = String.Empty
                sTableName = "Hardware - 2.25 Door Mpt Handle Ext Non-Frnch 2017"
                ' DirectCast requires the running instance to really be a VSAPKLibrary and throws
                ' InvalidCastException otherwise. The lookup is scoped by the same m_iPriceBookID
                ' passed to each custom condition.
                fValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sTableName, "0", sAttr1, sAttr2, m_iPriceBookID)
                fOriginalValue = fValue
                ' This assigns the charge ("=" in the history) and replaces any earlier value for
                ' this unit.
                oPriceMods.SetPriceModValue("Handle Extension", fValue)
                ' The history row is tied to unit position iWin and carries the number 86090. The
                ' French-table row uses 86091 and the multiplier row uses 86092.
                AddPricingHistory("Handle Extension", fValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 86090, fOriginalValue, False)
            End If

            ' French-table rules. These need a French-hinged exterior unit, or, unlike the first
            ' block, nothing else: no folding or 2 3/4" rules here. The same CF_ results are
            ' reused, so CustomCondition is not called again for this unit.
            bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
            ' The French block has five rules, all at 2 1/4": Multi-Point Lock, Multi-Point Lock
            ' w/ Dummy Set, Single Point Lock, Single Point Lock w/ Dummy Set, and Single Point
            ' Lock w/ 2 Pt Flush Bolt & Dummy Set.
            bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            If bCondition Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' The hinge test is the reverse of the first block's matching rule. A unit passing
                ' the same answer and exterior tests therefore lands in exactly one of the two
                ' blocks' rules for that answer.
                bCondition = oWinInfo.CF_IsFrenchHinged
            End If
            ' bCondition is reassigned above, so the outcome of the non-French block never carries
            ' into this one.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' For example, an exterior, French-hinged, visible 2 1/4" Single Point Lock unit with
            ' a usable handle failed the first block's single-point rule at the hinge test and
            ' matches here instead, reading both flags from the cache.
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWinInfo.CF_IsFrenchHinged
                End If
            End If
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWinInfo.CF_IsFrenchHinged
                End If
            End If
            If Not bCondition Then
                bCondition = oWinInfo.QV155_Unit_PanelThicknessAnswer = "2 1/4""" AndAlso IsVisible(oWinInfo.Q155_Unit_PanelThickness)
                ' The first block's rule for this answer required a non-French unit, so a given
                ' unit can match it in only one of the two blocks.
                bCondition = bCondition AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bCondition Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWinInfo.CF_IsFrenchHinged
                End If
            End If
            ' This writes the same "Handle Extension" mod as the non-French block. If both blocks
            ' match, for example a folding unit that is also French-hinged and exterior, this
            ' later value replaces the first.
            If bCondition Then
                ' As in the first block, only the colour selects the charge. The table name is the
                ' sole difference between the two lookups.
                sAttr1 = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sAttr2 = String.Empty
                sTableName = "Hardware - 2.25 Door Mpt Handle Ext French 2017"
                fValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sTableName, "0", sAttr1, sAttr2, m_iPriceBookID)
                fOriginalValue = fValue
                oPriceMods.SetPriceModValue("Handle Extension", fValue)
                ' Apart from its number, this history row has the same shape as the non-French
                ' row: an "=" operation whose value equals its original value.
                AddPricingHistory("Handle Extension", fValue, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 86091, fOriginalValue, False)
            End If

            ' The multiplier rule does not check panel thickness or lock type, only the handle
            ' type and the exterior and non-French tests. It must run after both lookups so that
            ' it scales the charge set for this unit.
            bCondition = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            ' A unit that matched no table rule can still pass this group, because thickness and
            ' lock answers are not checked. All it needs is a visible handle question without a
            ' no-handle answer, an exterior result, and a non-French result.
            bCondition = bCondition AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            If bCondition Then
                ' For a unit that reached no earlier CustomCondition call, for instance one with a
                ' different panel thickness, this can be the first time IsExteriorDoor is
                ' evaluated and cached.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' A unit priced from the French table is always French-hinged, so this test keeps
                ' the multiplier from ever scaling a French-table charge.
                bCondition = Not oWinInfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                ' The value returned here is the venting count, and it is what gets kept as
                ' fOriginalValue. The history entry therefore records the factor, not the table
                ' charge.
                fValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oPriceMods, m_iPriceBookID))
                fOriginalValue = fValue
                ' For example, a 45 charge on a unit with 2 venting panels becomes 90. A count of
                ' 0 makes the charge 0. If neither lookup matched, the existing "Handle Extension"
                ' value is the one multiplied.
                fValue *= oPriceMods.GetPriceModValue("Handle Extension")
                ' After this write, the mods hold only the product. The table charge itself
                ' survives only in the earlier history row.
                oPriceMods.SetPriceModValue("Handle Extension", fValue)
                ' The "x" operation marks this row as a multiplication, in contrast to the "="
                ' rows written by the two lookups.
                AddPricingHistory("Handle Extension", fValue, iWin, -1, CType(-1, SubUnitTypes), -1, "x", 86092, fOriginalValue, False)
            End If
        Next
    End Sub

#End Region 'End Generated PB7 Pricing

#End Region

#End Region

#Region " Properties "

#End Region

End Class
