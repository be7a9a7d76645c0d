' Applies one price book's hardware and accessory pricing rules to every unit in a configuration.
' Results are written as named price modifiers into each unit's PriceModContainer, and into its
' slab sub-unit containers. For each unit the rules run in a fixed order, and each one records a
' pricing history entry when it fires. Each rule tests visible question answers and custom
' conditions, then sets, adds to or multiplies one named modifier. Custom condition results are
' cached on the info objects through paired CF_ and CFNotSet_ members, so each condition is
' evaluated at most once per info object. Rules that multiply or overwrite rely on earlier rules
' having already written the same modifier name.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Price Book Scripts"

    ''' <summary>
    ''' Runs every rule for units 0 to iWindowCount - 1, so iWindowCount must not exceed the length
    ''' of m_lUnitPriceMods, lWinInfos or lGaInfos; a count of zero makes the method do nothing.
    ''' Each rule builds bLogic as a chain. An "If bLogic Then" step is an AND term, and an "If Not
    ''' bLogic Then" block starts an alternative ORed with what came before. Later terms are skipped
    ''' once bLogic is False, so a custom condition is only evaluated and cached when a rule
    ''' actually reaches it.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S101(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        Dim dResult As Single 'value returned by data engine
        Dim dDelta As Single 'Delta value of pricemod, used for aggregating price history
        Dim oGaInfo As GrilleAppInfo_PB7
        Dim sLookupValue As String
        ' Second key for LookupPricingAttr; rules that look up by a single answer set it to
        ' String.Empty.
        Dim sSecondLookupValue As String
        ' Table name for LookupPricingAttr; one rule leaves it empty and passes a different second
        ' argument instead of "0".
        Dim sLookupTable As String
        ' Slab sub-unit container being priced inside the slab loops; slab rules read conditions
        ' from it and write their modifiers to it instead of the unit container.
        Dim oPriceMod As PriceModContainer
        Dim bLogic As Boolean 'value for logic blocks
        ' Unit-level container for the current window, taken from m_lUnitPriceMods at the same
        ' index as the window info; every unit rule reads and writes its modifiers here.
        Dim oUnitMod As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        ' Set by the window-set search inside the loop; the search leaves it untouched when no set
        ' contains the current window.
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        For iWinIndex As Integer = 0 To iWindowCount - 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are all read with the same window index, so
            ' their orders must match.
            oUnitMod = m_lUnitPriceMods.Item(iWinIndex)
            oWinInfo = lWinInfos(iWinIndex)
            oGaInfo = lGaInfos(iWinIndex)
            ' Linear search over the window sets; the first set whose Windows collection contains
            ' this window is chosen, and Exit For stops the search there.
            For iWsIndex As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWsIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWsIndex)
                    Exit For
                End If
            Next


            ' Mortise prep rule with four ORed alternatives, each needing a visible mortise answer
            ' of one of two sizes. The first two also need an exterior door that is not vinyl. The
            ' last two need a non-vinyl pivot door that also fails a further custom condition.
            bLogic = oWinInfo.QV117_HardwareAccessories_MortiseAnswer = "1"" x 2-1/4""" AndAlso IsVisible(oWinInfo.Q117_HardwareAccessories_Mortise)
            If bLogic Then
                ' Lazy cache: CFNotSet_IsExteriorDoor stays True until the condition is computed
                ' for this window. CustomCondition then runs once, its result goes into
                ' CF_IsExteriorDoor and the flag is cleared, so every later rule reads the stored
                ' value. Without clearing the flag, CustomCondition would run again on each check.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' IsExteriorDoor is only computed here once the mortise answer has matched; for
                ' other windows the cache stays unset for a later rule to fill.
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' bLogic takes the negation of the cached result, so a vinyl window ends this
                ' alternative False and falls through to the next one.
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            ' Second alternative; it only runs when the first left bLogic False, which is what
            ' makes these blocks an OR of AND-chains.
            If Not bLogic Then
                bLogic = oWinInfo.QV117_HardwareAccessories_MortiseAnswer = "1-1/8"" x 2-1/4""" AndAlso IsVisible(oWinInfo.Q117_HardwareAccessories_Mortise)
                If bLogic Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bLogic = oWinInfo.CF_IsExteriorDoor
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Third alternative: the same mortise size as the first, but for pivot doors instead
            ' of exterior doors.
            If Not bLogic Then
                bLogic = oWinInfo.QV117_HardwareAccessories_MortiseAnswer = "1"" x 2-1/4""" AndAlso IsVisible(oWinInfo.Q117_HardwareAccessories_Mortise)
                If bLogic Then
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bLogic = oWinInfo.CF_IsPivotDoor
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVinyl
                End If
                If bLogic Then
                    ' Only reached for a non-vinyl pivot door with this mortise size; a True
                    ' result here excludes the window.
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVistaLuxeAL
                End If
            End If
            ' Fourth alternative: the second mortise size combined with the same pivot-door chain.
            If Not bLogic Then
                bLogic = oWinInfo.QV117_HardwareAccessories_MortiseAnswer = "1-1/8"" x 2-1/4""" AndAlso IsVisible(oWinInfo.Q117_HardwareAccessories_Mortise)
                If bLogic Then
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bLogic = oWinInfo.CF_IsPivotDoor
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVinyl
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVistaLuxeAL
                End If
            End If
            ' Looks up the mortise price keyed on the chosen size alone and adds it to whatever
            ' "Mortise" already holds. dDelta keeps the looked-up amount while dResult becomes the
            ' running total, and both go into the history entry marked "+". For example, an
            ' existing 0 plus a lookup of 25 stores 25 with a delta of 25.
            If bLogic Then
                sLookupValue = oWinInfo.QV117_HardwareAccessories_MortiseAnswer
                sSecondLookupValue = String.Empty
                sLookupTable = "Hardware - Swing Door Mortise Prep 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                dResult += oUnitMod.GetPriceModValue("Mortise")
                oUnitMod.SetPriceModValue("Mortise", dResult)
                ' Each rule passes its own number to AddPricingHistory, rising from 86102 in the
                ' order the rules appear.
                AddPricingHistory("Mortise", dResult, iWinIndex, -1, -1, -1, "+", 86102, dDelta, False)
            End If
            ' This chain starts without an answer test, so every window is checked for vinyl here,
            ' which fills the IsVinyl cache if no earlier rule did.
            If oWinInfo.CFNotSet_IsVinyl Then
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                oWinInfo.CFNotSet_IsVinyl = False
            End If
            bLogic = Not oWinInfo.CF_IsVinyl
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            ' Only non-vinyl exterior doors that fail the IsFrenchHinged condition reach the
            ' mortise scaling below.
            If bLogic Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                bLogic = Not oWinInfo.CF_IsFrenchHinged
            End If
            ' Multiplies the current "Mortise" value by the ReturnNumberVenting result, so it must
            ' run after the additive mortise rule. Continuing the example, 25 with a value of 2
            ' becomes 50, recorded with operator "x" and delta 2. If the additive rule did not
            ' fire, whatever "Mortise" already held is scaled instead.
            If bLogic Then
                dResult = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                dResult *= oUnitMod.GetPriceModValue("Mortise")
                oUnitMod.SetPriceModValue("Mortise", dResult)
                AddPricingHistory("Mortise", dResult, iWinIndex, -1, -1, -1, "x", 86103, dDelta, False)
            End If
            ' Electronic lock hardware rule. It needs the electronic multi-point lock answer and a
            ' handle type that is neither of the two "guts only" answers. The door must also pass
            ' a further custom condition, be an exterior door and not be vinyl.
            bLogic = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            If bLogic Then
                ' The two inequality tests are ANDed so both excluded handle answers are rejected;
                ' each also requires the handle question to be visible, so a hidden handle
                ' question fails the rule.
                bLogic = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            End If
            If bLogic Then
                bLogic = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsBaldwin Then
                    oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsBaldwin = False
                End If
                bLogic = oWinInfo.CF_IsBaldwin
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            ' Overwrites "Hardware" with a lookup keyed on the hardware colour and door hardware
            ' answers. Unlike the other lookups here, it passes an empty table name and a
            ' different value in the second argument.
            If bLogic Then
                sLookupValue = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sSecondLookupValue = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sLookupTable = String.Empty
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "1736", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                oUnitMod.SetPriceModValue("Hardware", dResult)
                AddPricingHistory("Hardware", dResult, iWinIndex, -1, -1, -1, "=", 86104, dDelta, False)
            End If
            ' Second "Hardware" rule for the same lock answer, with one specific handle answer. It
            ' also writes with "=", so when both rules fire for a window, this later value is the
            ' one kept.
            bLogic = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            If bLogic Then
                bLogic = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            ' Table lookup keyed on colour and door hardware answer; it replaces any "Hardware"
            ' value the previous rule set.
            If bLogic Then
                sLookupValue = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sSecondLookupValue = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sLookupTable = "Hardware - Swing Door 3-pt Multi-Pt Dallas 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                oUnitMod.SetPriceModValue("Hardware", dResult)
                AddPricingHistory("Hardware", dResult, iWinIndex, -1, -1, -1, "=", 86105, dDelta, False)
            End If
            ' Electronic hardware rule: the door hardware answer must be one of four electronic
            ' lock or prep answers, and each alternative is ANDed with exterior door and not
            ' vinyl.
            bLogic = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            If Not bLogic Then
                bLogic = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bLogic Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bLogic = oWinInfo.CF_IsExteriorDoor
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bLogic Then
                bLogic = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Prep Apply Guts" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bLogic Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bLogic = oWinInfo.CF_IsExteriorDoor
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bLogic Then
                bLogic = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Prep Apply Strikes" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bLogic Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bLogic = oWinInfo.CF_IsExteriorDoor
                End If
                If bLogic Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bLogic = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' The whole price comes from ReturnElectronicMultiPointLockPrice and replaces
            ' "Electronic Hardware"; which of the four answers matched only decides whether the
            ' rule fires.
            If bLogic Then
                dResult = CustomValue("ReturnElectronicMultiPointLockPrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Electronic Hardware", dResult)
                AddPricingHistory("Electronic Hardware", dResult, iWinIndex, -1, -1, -1, "=", 86106, dDelta, False)
            End If
            ' A visible top or bottom flush bolt answer of either listed length triggers the flush
            ' bolt price; the four tests are ORed.
            bLogic = oWinInfo.QV156_HardwareAccessories_TopFlushBoltsAnswer = "6""" AndAlso IsVisible(oWinInfo.Q156_HardwareAccessories_TopFlushBolts)
            If Not bLogic Then
                bLogic = oWinInfo.QV156_HardwareAccessories_TopFlushBoltsAnswer = "12""" AndAlso IsVisible(oWinInfo.Q156_HardwareAccessories_TopFlushBolts)
            End If
            If Not bLogic Then
                bLogic = oWinInfo.QV157_HardwareAccessories_BottomFlushBoltsAnswer = "6""" AndAlso IsVisible(oWinInfo.Q157_HardwareAccessories_BottomFlushBolts)
            End If
            If Not bLogic Then
                bLogic = oWinInfo.QV157_HardwareAccessories_BottomFlushBoltsAnswer = "12""" AndAlso IsVisible(oWinInfo.Q157_HardwareAccessories_BottomFlushBolts)
            End If
            ' The price is computed by ReturnFlushboltsPrice from the container, not from the
            ' matched answer, so having both top and bottom bolts still fires this rule once per
            ' window.
            If bLogic Then
                dResult = CustomValue("ReturnFlushboltsPrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Flushbolts", dResult)
                AddPricingHistory("Flushbolts", dResult, iWinIndex, -1, -1, -1, "=", 86107, dDelta, False)
            End If
            ' Hinge prep rule: an exterior door with a loose astragal that is not vinyl.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bLogic = oWinInfo.CF_IsExteriorDoor
            If bLogic Then
                If oWinInfo.CFNotSet_IsLooseAstragal Then
                    oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseAstragal = False
                End If
                bLogic = oWinInfo.CF_IsLooseAstragal
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            ' Uses the same ReturnHingesPrice as the "Hinges" rule below but stores it under
            ' "Hinge Prep". The two rules test the cached loose-astragal result in opposite ways,
            ' so a window meets at most one of them.
            If bLogic Then
                dResult = CustomValue("ReturnHingesPrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Hinge Prep", dResult)
                AddPricingHistory("Hinge Prep", dResult, iWinIndex, -1, -1, -1, "=", 86108, dDelta, False)
            End If
            ' Hinges rule: a window meeting this custom condition is excluded; otherwise it needs
            ' an exterior, non-loose-astragal, non-vinyl door.
            If oWinInfo.CFNotSet_IsCGIMyQ Then
                oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCGIMyQ = False
            End If
            ' Negated so that windows meeting the condition skip the rule, while all others go on
            ' to the door checks.
            bLogic = Not oWinInfo.CF_IsCGIMyQ
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsLooseAstragal Then
                    oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseAstragal = False
                End If
                bLogic = Not oWinInfo.CF_IsLooseAstragal
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            If bLogic Then
                dResult = CustomValue("ReturnHingesPrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Hinges", dResult)
                AddPricingHistory("Hinges", dResult, iWinIndex, -1, -1, -1, "=", 86109, dDelta, False)
            End If
            ' Scales "Hinges" by ReturnNumberVenting for exterior, non-loose-astragal, non-vinyl
            ' doors, so it must run after the rule that sets "Hinges". For example, 40 with a
            ' value of 3 becomes 120.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bLogic = oWinInfo.CF_IsExteriorDoor
            If bLogic Then
                If oWinInfo.CFNotSet_IsLooseAstragal Then
                    oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseAstragal = False
                End If
                bLogic = Not oWinInfo.CF_IsLooseAstragal
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            If bLogic Then
                dResult = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                dResult *= oUnitMod.GetPriceModValue("Hinges")
                oUnitMod.SetPriceModValue("Hinges", dResult)
                AddPricingHistory("Hinges", dResult, iWinIndex, -1, -1, -1, "x", 86110, dDelta, False)
            End If
            ' Last hinges rule, for exterior doors meeting the Is4500 condition.
            If oWinInfo.CFNotSet_Is4500 Then
                oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                oWinInfo.CFNotSet_Is4500 = False
            End If
            bLogic = oWinInfo.CF_Is4500
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            ' Writes "Hinges" with "=", discarding any value from the two previous hinge rules, so
            ' only this price is kept for these doors.
            If bLogic Then
                dResult = CustomValue("ReturnTeutonicDoorHingesPrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Hinges", dResult)
                AddPricingHistory("Hinges", dResult, iWinIndex, -1, -1, -1, "=", 86111, dDelta, False)
            End If
            ' Walks the unit's slab sub-units; lSlabInfos(iWinIndex) must hold at least as many
            ' entries as this list, in the same order.
            For iSubIndex As Integer = 0 To oUnitMod.lSubUnits.Item(SubUnitTypes.SLAB).Count - 1
                oPriceMod = oUnitMod.lSubUnits.Item(SubUnitTypes.SLAB).Item(iSubIndex)
                Dim oSlabInfo As SlabInfo_PB7 = lSlabInfos(iWinIndex)(iSubIndex)
                ' Slab conditions are evaluated with the slab's own container and cached on the
                ' slab info, separately from the unit-level cache on oWinInfo.
                bLogic = oSlabInfo.QV159_HardwareAccessories_BeveledPanelEdgeAnswer = "Yes" AndAlso IsVisible(oSlabInfo.Q159_HardwareAccessories_BeveledPanelEdge)
                If bLogic Then
                    If oSlabInfo.CFNotSet_IsExteriorDoor Then
                        oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bLogic = oSlabInfo.CF_IsExteriorDoor
                End If
                ' The second alternative repeats the beveled-edge answer test. It differs only by
                ' requiring a pivot door that fails a further condition, instead of an exterior
                ' door.
                If Not bLogic Then
                    bLogic = oSlabInfo.QV159_HardwareAccessories_BeveledPanelEdgeAnswer = "Yes" AndAlso IsVisible(oSlabInfo.Q159_HardwareAccessories_BeveledPanelEdge)
                    If bLogic Then
                        If oSlabInfo.CFNotSet_IsPivotDoor Then
                            oSlabInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsPivotDoor = False
                        End If
                        bLogic = oSlabInfo.CF_IsPivotDoor
                    End If
                    If bLogic Then
                        If oSlabInfo.CFNotSet_IsVistaLuxeAL Then
                            oSlabInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsVistaLuxeAL = False
                        End If
                        bLogic = Not oSlabInfo.CF_IsVistaLuxeAL
                    End If
                End If
                ' Slab history entries pass iSubIndex and 3 where unit-level rules pass -1, so
                ' they carry the slab's position.
                If bLogic Then
                    dResult = CustomValue("ReturnBeveledPanelEdgePrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    dDelta = dResult
                    oPriceMod.SetPriceModValue("Beveled Panel Edge", dResult)
                    AddPricingHistory("Beveled Panel Edge", dResult, iWinIndex, iSubIndex, 3, -1, "=", 86112, dDelta, False)
                End If
            Next
            ' Radius edge prep rule: a visible "Yes" answer on an exterior door.
            bLogic = oWinInfo.QV160_HardwareAccessories_RadiusEdgePrepAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q160_HardwareAccessories_RadiusEdgePrep)
            If bLogic Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bLogic = oWinInfo.CF_IsExteriorDoor
            End If
            ' The price is looked up by the unit's pricing lookup answer, not by the radius answer
            ' itself.
            If bLogic Then
                sLookupValue = oWinInfo.QV16_Unit_PricingLookupAnswer
                sSecondLookupValue = String.Empty
                sLookupTable = "Hardware - Radius Edge Prep 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                oUnitMod.SetPriceModValue("Radius Edge Prep", dResult)
                AddPricingHistory("Radius Edge Prep", dResult, iWinIndex, -1, -1, -1, "=", 86113, dDelta, False)
            End If
            ' Peep site rule: a fiberglass sash, or one particular model answer, with a visible
            ' peep site answer other than the no-prep value.
            bLogic = oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial)
            If bLogic Then
                bLogic = oWinInfo.QV161_HardwareAccessories_PeepSiteAnswer <> "No Peep Site Prep" AndAlso IsVisible(oWinInfo.Q161_HardwareAccessories_PeepSite)
            End If
            If Not bLogic Then
                ' This alternative lets that model qualify whatever its sash material; the peep
                ' site test is repeated because the first alternative's result was discarded.
                bLogic = oWinInfo.QV35_Unit_ModelAnswer = "Craftsman" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                If bLogic Then
                    bLogic = oWinInfo.QV161_HardwareAccessories_PeepSiteAnswer <> "No Peep Site Prep" AndAlso IsVisible(oWinInfo.Q161_HardwareAccessories_PeepSite)
                End If
            End If
            If bLogic Then
                sLookupValue = oWinInfo.QV161_HardwareAccessories_PeepSiteAnswer
                sSecondLookupValue = String.Empty
                sLookupTable = "Hardware - Swing FG Door Peep Site 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                ' Adding keeps any amount already in "Peep Site"; e.g. an existing 10 plus a
                ' lookup of 15 records delta 15 and stores 25.
                dResult += oUnitMod.GetPriceModValue("Peep Site")
                oUnitMod.SetPriceModValue("Peep Site", dResult)
                AddPricingHistory("Peep Site", dResult, iWinIndex, -1, -1, -1, "+", 86114, dDelta, False)
            End If
            ' Deadlock bore rule: only a fire-rated steel sash whose bore answer is not "No
            ' Deadlock Bore"; the price itself comes from ReturnDeadlockBorePrice.
            bLogic = oWinInfo.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial)
            If bLogic Then
                bLogic = oWinInfo.QV115_HardwareAccessories_DeadlockBoreAnswer <> "No Deadlock Bore" AndAlso IsVisible(oWinInfo.Q115_HardwareAccessories_DeadlockBore)
            End If
            If bLogic Then
                dResult = CustomValue("ReturnDeadlockBorePrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Deadlock Bore", dResult)
                AddPricingHistory("Deadlock Bore", dResult, iWinIndex, -1, -1, -1, "=", 86115, dDelta, False)
            End If
            ' Mail slot prep for fiberglass sashes answering "Yes"; the lookup key is that answer,
            ' so it is always "Yes" when the lookup runs.
            bLogic = oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial)
            If bLogic Then
                bLogic = oWinInfo.QV162_HardwareAccessories_MailslotPrepAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q162_HardwareAccessories_MailslotPrep)
            End If
            If bLogic Then
                sLookupValue = oWinInfo.QV162_HardwareAccessories_MailslotPrepAnswer
                sSecondLookupValue = String.Empty
                sLookupTable = "Hardware - Swing FG Door Mail Slot Prep 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                dResult += oUnitMod.GetPriceModValue("Mail Slot")
                oUnitMod.SetPriceModValue("Mail Slot", dResult)
                AddPricingHistory("Mail Slot", dResult, iWinIndex, -1, -1, -1, "+", 86116, dDelta, False)
            End If
            ' Any visible jamb plate answer except "None" prices the plate, keyed on the answer.
            ' No door-type or material condition applies.
            bLogic = oWinInfo.QV163_HardwareAccessories_JambReinforcementPlateAnswer <> "None" AndAlso IsVisible(oWinInfo.Q163_HardwareAccessories_JambReinforcementPlate)
            If bLogic Then
                sLookupValue = oWinInfo.QV163_HardwareAccessories_JambReinforcementPlateAnswer
                sSecondLookupValue = String.Empty
                sLookupTable = "Hardware - Swing FG Door Jamb Reinf. Plate 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                ' Same additive pattern as the other "+" lookups: the amount is added to any
                ' earlier "Jamb Reinforcement Plate" value.
                dResult += oUnitMod.GetPriceModValue("Jamb Reinforcement Plate")
                oUnitMod.SetPriceModValue("Jamb Reinforcement Plate", dResult)
                AddPricingHistory("Jamb Reinforcement Plate", dResult, iWinIndex, -1, -1, -1, "+", 86117, dDelta, False)
            End If
            ' Second slab loop, for mantel pricing, with the same alignment requirement between
            ' sub-units and lSlabInfos.
            For iSubIndex As Integer = 0 To oUnitMod.lSubUnits.Item(SubUnitTypes.SLAB).Count - 1
                oPriceMod = oUnitMod.lSubUnits.Item(SubUnitTypes.SLAB).Item(iSubIndex)
                Dim oSlabInfo As SlabInfo_PB7 = lSlabInfos(iWinIndex)(iSubIndex)
                ' Any of the three mantel answers fires the rule; the matched answer is not passed
                ' on, as the price comes from ReturnMantelPrice on the slab container.
                bLogic = oSlabInfo.QV164_HardwareAccessories_MantelAnswer = "Mantel on Interior and Exterior" AndAlso IsVisible(oSlabInfo.Q164_HardwareAccessories_Mantel)
                If Not bLogic Then
                    bLogic = oSlabInfo.QV164_HardwareAccessories_MantelAnswer = "Mantel on Exterior" AndAlso IsVisible(oSlabInfo.Q164_HardwareAccessories_Mantel)
                End If
                If Not bLogic Then
                    bLogic = oSlabInfo.QV164_HardwareAccessories_MantelAnswer = "Mantel on Interior" AndAlso IsVisible(oSlabInfo.Q164_HardwareAccessories_Mantel)
                End If
                If bLogic Then
                    dResult = CustomValue("ReturnMantelPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    dDelta = dResult
                    oPriceMod.SetPriceModValue("Mantel", dResult)
                    AddPricingHistory("Mantel", dResult, iWinIndex, iSubIndex, 3, -1, "=", 86118, dDelta, False)
                End If
            Next
            ' Full cylinder rule: fires when the half-cylinder answer is "No", and uses that
            ' answer as the lookup key.
            bLogic = oWinInfo.QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer = "No" AndAlso IsVisible(oWinInfo.Q153_HardwareAccessories_HalfCylinderonInactivePanel)
            If bLogic Then
                sLookupValue = oWinInfo.QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer
                sSecondLookupValue = String.Empty
                sLookupTable = "Hardware - Full Key Cylinder for Ext Doors 2017"
                dResult = DataAccess.LookupPricingAttr(sLookupTable, "0", sLookupValue, sSecondLookupValue, m_iPriceBookID)
                dDelta = dResult
                ' Overwrites "Full Cylinder" rather than adding to it.
                oUnitMod.SetPriceModValue("Full Cylinder", dResult)
                AddPricingHistory("Full Cylinder", dResult, iWinIndex, -1, -1, -1, "=", 86119, dDelta, False)
            End If
            '''Note: Since PB Scripts are generated in versions that do not support Applying Resolvers.  There will be
            '''      no Else clauses for the Resolve Conflict portion of this script.  To see how a particular script returns
            '''      resolver information, see step 4 of the generation script.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                ' Astragal rule: exterior doors meeting neither loose astragal condition and not
                ' vinyl. Earlier rules may already have cleared these flags, in which case the
                ' stored results are reused.
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bLogic = oWinInfo.CF_IsExteriorDoor
            If bLogic Then
                If oWinInfo.CFNotSet_IsLooseAstragal Then
                    oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseAstragal = False
                End If
                bLogic = Not oWinInfo.CF_IsLooseAstragal
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsLooseStationaryAstragal Then
                    oWinInfo.CF_IsLooseStationaryAstragal = CustomCondition("IsLooseStationaryAstragal", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseStationaryAstragal = False
                End If
                bLogic = Not oWinInfo.CF_IsLooseStationaryAstragal
            End If
            If bLogic Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bLogic = Not oWinInfo.CF_IsVinyl
            End If
            ' Overwrites "Astragal" with ReturnAstragalGapPrice; as in every "=" rule here,
            ' dResult and dDelta are equal because no prior value is combined.
            If bLogic Then
                dResult = CustomValue("ReturnAstragalGapPrice", New CustomPricingValueParam(oUnitMod, m_iPriceBookID))
                dDelta = dResult
                oUnitMod.SetPriceModValue("Astragal", dResult)
                AddPricingHistory("Astragal", dResult, iWinIndex, -1, -1, -1, "=", 86120, dDelta, False)
            End If
        Next
    End Sub
#End Region

End Class
