' Prices a set of per-window add-ons by running a fixed sequence of rules over every window in
' turn. For each window it takes that window's price mod container and looks up the first window
' set that holds the window. It then evaluates each rule from question answers, question
' visibility, the series id and custom conditions. The custom condition results are cached on the
' window info, so later rules reuse values computed by earlier ones. A matching rule gets its
' amount from a pricing attribute lookup, a CustomValue call or arithmetic on mods already in the
' container, then writes the mod and records a history entry. Rules run strictly in order because
' later Sill steps read values that earlier steps have just written.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia



Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
#Region " Generated Code "
    ''' <summary>
    ''' Works out add-on price mods for each window in a fixed order: sill, sill cover, floor sill,
    ''' square stops, louver, bottom rail, hardware color, lock type, hinges and jambliner color.
    ''' Each matching rule writes its price mod into the window's container. It then adds one
    ''' pricing history entry carrying the operator used and the step's input amount.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
 Private Sub GeneratePriceMods_PB7_S87(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)

        ' sPrice holds the amount fed into a step and is logged as the history input.
        ' sPriceBeforeFactor ends as the value stored in the price mod.
        Dim sPrice As Single
        Dim sPriceBeforeFactor As Single
        Dim oGaInfo As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' Holds the question answer passed to DataAccess.LookupPricingAttr as its lookup key. It
        ' is reassigned just before every lookup, so no key carries over from one rule to the
        ' next.
        Dim sLookupAnswer As String
        ' Every lookup in this method sets this to String.Empty just before the call, so no rule
        ' here supplies a grid answer.
        Dim sGridAnswer As String
        ' Holds a named pricing attribute for the sill and lock type lookups. The two jambliner
        ' lookups set it to String.Empty and pass "1812" as the second argument instead of "0".
        Dim sAttrName As String
        ' Holds the running result of whichever rule is being built. Every rule starts by
        ' assigning it, either from a cached condition or from an answer comparison, so a rule
        ' never inherits the previous rule's outcome.
        Dim bCustomConditionResult As Boolean
        ' Reassigned at the top of each window iteration. Every price mod read or write, and every
        ' container passed to CustomCondition or CustomValue in that iteration, goes through this
        ' variable.
        Dim m_prms As PriceModContainer
        ' Supplies the question answers, the question objects checked by IsVisible, the series id
        ' and the CF/CFNotSet pairs that cache custom condition results for one window.
        Dim oWinInfo As GeneratedScript_Pricing.WindowInfo_PB7
        ' Starts as Nothing and changes only when a window set containing the current window is
        ' found. A window that belongs to no set therefore leaves it holding the previous window's
        ' set, or Nothing for the first window.
        Dim oWsInfo As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing

        ' The index iWindow is shared by m_lUnitPriceMods, lWinInfos and lGaInfos, so each must
        ' hold at least iWindowCount entries. A count of zero skips all pricing.
        For iWindow As Integer = 0 To iWindowCount - 1
            ' All Get and Set calls below act on this window's own container, so rules never read
            ' another window's values.
            m_prms = m_lUnitPriceMods.Item(iWindow)
            ' The window info at the same index supplies every answer and every cached condition
            ' used by the rules below.
            oWinInfo = lWinInfos(iWindow)
            ' Taken from lGaInfos at the window's index, so that array must be at least as long as
            ' iWindowCount.
            oGaInfo = lGaInfos(iWindow)

            ' Scans the window sets in index order, which requires lWsInfos to hold at least
            ' iWindowsetCount entries.
            For iLoopWs As Integer = 0 To iWindowsetCount - 1
                ' Tests whether this window's object is in the set's Windows collection. Exit For
                ' stops at the first hit, so when several sets contain the window, the
                ' lowest-indexed one is chosen.
                If lWsInfos(iLoopWs).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iLoopWs)
                    Exit For
                End If
            Next

            ' Each CustomCondition result is cached on the window info behind its CFNotSet flag,
            ' so a condition is evaluated at most once per window however many rules test it. The
            ' cached value reflects m_prms as it stood at that first call, and price mods set by
            ' later steps do not change it. Keep the flag cleared right after the assignment, or
            ' the condition runs again on every check.
            If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                ' Runs only the first time this window tests the condition. At this point the
                ' method has not yet written any price mod for the window, so the condition sees
                ' the container exactly as it arrived.
                oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
            End If
            ' Reads the cached value whether or not it was computed just now. Every later test of
            ' this condition reuses this stored result.
            bCustomConditionResult = oWinInfo.CF_IsComponentPartsSillOnly
            ' Rules are built from AND chains. A nested If narrows the current result, and a
            ' following "If Not" block starts an alternative that is tried only when the terms so
            ' far are false. This first rule therefore matches sill-only parts that are an
            ' exterior door or a folding door or window.
            If bCustomConditionResult Then
                ' Runs only for sill-only windows because of the enclosing If. For a window that
                ' is not sill only, IsExteriorDoor is first evaluated by the corner-section rule
                ' further down.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsExteriorDoor
            End If
            ' Example: a sill-only exterior door is True at this point, so this block is skipped
            ' and the rule matches. A sill-only window that is not an exterior door is False, so
            ' this block retests sill only (True) and then tests folding.
            If Not bCustomConditionResult Then
                ' By this point IsComponentPartsSillOnly is always cached from the first check
                ' above, so this only reads the stored value.
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsComponentPartsSillOnly
                If bCustomConditionResult Then
                    ' Like IsExteriorDoor above, this condition is reached only for sill-only
                    ' windows, because the enclosing If requires the cached sill-only result to be
                    ' True.
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            ' Sill PF is multiplied by the per-foot lookup keyed on the operation answer, then
            ' rounded to the nearest 0.05. Example: a lookup of 12.37 with Sill PF 6 gives 74.22,
            ' which is stored as 74.20. The history entry logs the raw lookup as the input and the
            ' rounded product as the result.
            If bCustomConditionResult Then
                ' The operation answer is the row key for the named per-foot attribute. "0" is the
                ' second argument, as in every lookup in this method that uses a named attribute.
                sLookupAnswer = oWinInfo.QV24_Unit_OperationAnswer
                sGridAnswer = String.Empty
                sAttrName = "XD Sill Only Per Ft 2017"
                ' The lookup result is first held raw in sPriceBeforeFactor, and sPrice copies it
                ' on the next line. This happens before scaling, which is how the history entry
                ' gets the unscaled lookup as its input.
                sPriceBeforeFactor = DataAccess.LookupPricingAttr(sAttrName, "0", sLookupAnswer, sGridAnswer, m_iPriceBookID)
                sPrice = sPriceBeforeFactor
                ' Multiplies by whatever Sill PF the container holds at this moment. If Sill PF is
                ' 0, the product, the rounded value and the stored Sill PF are all 0, whatever the
                ' lookup returned.
                sPriceBeforeFactor = sPriceBeforeFactor * m_prms.GetPriceModValue("Sill PF")
                sPriceBeforeFactor = Round(sPriceBeforeFactor, 0.05F, RoundingDirections.Nearest) 'Round to 0.05
                ' Overwrites Sill PF with the scaled value. The sliding-door rule below and the
                ' Sill addition both read this new value, not the one the window arrived with.
                m_prms.SetPriceModValue("Sill PF", sPriceBeforeFactor)
                ' Logged with the "x" operator and True as the last argument. The two Sill PF
                ' multiply steps are the only calls here that pass True; every "=" and "+" step
                ' passes False.
                AddPricingHistory("Sill PF", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "x", 85236, sPrice, True)

            End If
            ' By now sill only has been cached for this window, so this block and the matching
            ' blocks below only read the stored flag.
            If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
            End If
            bCustomConditionResult = oWinInfo.CF_IsComponentPartsSillOnly
            If bCustomConditionResult Then
                ' For a sill-only window this is the first evaluation of IsSlidingDoor. If the
                ' first Sill PF rule matched, the container passed here already holds the scaled
                ' Sill PF.
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsSlidingDoor
            End If
            ' This is the same scaling as the rule above, keyed on the pricing lookup answer, for
            ' sill-only sliding doors. The two rules are tested independently. A window meeting
            ' both conditions has Sill PF multiplied by both lookups, in this order.
            If bCustomConditionResult Then
                ' This rule uses the pricing lookup answer as its key, where the previous rule
                ' used the operation answer, with a different named attribute.
                sLookupAnswer = oWinInfo.QV16_Unit_PricingLookupAnswer
                sGridAnswer = String.Empty
                sAttrName = "GA Sill Only Per Ft 2017"
                sPriceBeforeFactor = DataAccess.LookupPricingAttr(sAttrName, "0", sLookupAnswer, sGridAnswer, m_iPriceBookID)
                sPrice = sPriceBeforeFactor
                ' Worked example continuing from 74.20: a lookup of 8.15 gives 8.15 × 74.20 =
                ' 604.73, which rounds to 604.75 on the next line and is stored as the new Sill
                ' PF.
                sPriceBeforeFactor = sPriceBeforeFactor * m_prms.GetPriceModValue("Sill PF")
                sPriceBeforeFactor = Round(sPriceBeforeFactor, 0.05F, RoundingDirections.Nearest) 'Round to 0.05
                m_prms.SetPriceModValue("Sill PF", sPriceBeforeFactor)
                ' Uses the same operator and flags as the previous Sill PF entry. Only the history
                ' number differs, so the two scaling steps can be told apart in the history.
                AddPricingHistory("Sill PF", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "x", 85237, sPrice, True)

            End If
            ' Rebuilds the union of the two Sill PF conditions from cached values.
            ' IsFoldingDoorOrWindow can still be uncached for a sill-only exterior door, but in
            ' that case the chain is True here and the folding branch is never reached.
            If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
            End If
            bCustomConditionResult = oWinInfo.CF_IsComponentPartsSillOnly
            If bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsExteriorDoor
            End If
            ' Sliding door alternative: tried only when sill only plus exterior door failed, and
            ' it reads IsSlidingDoor as cached by the rule above.
            If Not bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsComponentPartsSillOnly
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Folding alternative: tried only when both earlier alternatives failed. A window that
            ' is not sill only fails all three and reaches the Sill step with False.
            If Not bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsComponentPartsSillOnly
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            ' This condition is the union of the two Sill PF rules above: sill only, with exterior
            ' door, sliding door, or folding door or window. So whenever Sill is raised here, Sill
            ' PF has already been scaled by at least one of those lookups. Example: Sill PF 74.20
            ' added to Sill 30.00 gives 104.20. Moving this step above them would add the unscaled
            ' Sill PF.
            If bCustomConditionResult Then
                ' Read after both scaling rules have run. The input logged in history is therefore
                ' the scaled Sill PF, not the raw per-foot lookup.
                sPriceBeforeFactor = m_prms.GetPriceModValue("Sill PF")
                sPrice = sPriceBeforeFactor
                ' The existing Sill value is added before rounding, so the stored sum is snapped
                ' to the 0.05 grid as a whole, including any odd cents already in Sill.
                sPriceBeforeFactor = sPriceBeforeFactor + m_prms.GetPriceModValue("Sill")
                sPriceBeforeFactor = Round(sPriceBeforeFactor, 0.05F, RoundingDirections.Nearest) 'Round to 0.05
                m_prms.SetPriceModValue("Sill", sPriceBeforeFactor)
                ' Logged with "+", with the Sill PF as the input and the rounded sum as the
                ' result.
                AddPricingHistory("Sill", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "+", 85238, sPrice, False)

            End If
            ' For windows that are not sill only, this is the first evaluation of IsExteriorDoor.
            ' For sill-only windows it reads the value cached by the first Sill PF rule.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bCustomConditionResult = oWinInfo.CF_IsExteriorDoor
            If bCustomConditionResult Then
                ' IsCornerSection is evaluated only for exterior doors, so it stays uncached on
                ' every other window.
                If oWinInfo.CFNotSet_IsCornerSection Then
                    oWinInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCornerSection = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsCornerSection
            End If
            ' Exterior-door corner sections get Sill set to zero whatever the addition above
            ' produced, so this step must stay after it to take effect. Sill PF keeps its value.
            If bCustomConditionResult Then
                ' The value is a fixed zero, not a lookup. Both the input and the result in the
                ' history entry are therefore 0.
                sPriceBeforeFactor = 0
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Sill", sPriceBeforeFactor)
                AddPricingHistory("Sill", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85239, sPrice, False)

            End If
            ' Both answers must match and both questions must be visible. An answer left on a
            ' hidden question does not count.
            bCustomConditionResult = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass") AndAlso (IsVisible(oWinInfo.Q28_Unit_SashMaterial))
            ' AndAlso short-circuits, so the sill cover answer and its visibility are not read
            ' unless the material test passed. Example: Fiberglass, visible, with sill cover "Yes"
            ' on a hidden question, yields False and no Sill Cover is set.
            bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV102_HardwareAccessories_ProtectiveSillCoverAnswer = "Yes") AndAlso (IsVisible(oWinInfo.Q102_HardwareAccessories_ProtectiveSillCover))
            If bCustomConditionResult Then
                ' This replaces any earlier Sill Cover value rather than adding to it, as the "="
                ' in the history entry records.
                sPriceBeforeFactor = CustomValue("ReturnSillCoverPrice", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Sill Cover", sPriceBeforeFactor)
                AddPricingHistory("Sill Cover", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85240, sPrice, False)

            End If
            ' Evaluated for every window and cached. It is the only condition this rule tests.
            If oWinInfo.CFNotSet_IsVistaLuxe Then
                oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                oWinInfo.CFNotSet_IsVistaLuxe = False
            End If
            bCustomConditionResult = oWinInfo.CF_IsVistaLuxe
            If bCustomConditionResult Then
                ' The floor sill price replaces any earlier value for this item. It depends only
                ' on the cached condition, not on any question answer.
                sPriceBeforeFactor = CustomValue("ReturnDoorSillOnWindowPrice", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Floor Sill on Window", sPriceBeforeFactor)
                AddPricingHistory("Floor Sill on Window", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85241, sPrice, False)

            End If
            ' Both the stops answer and its visibility must hold before the frame condition is
            ' considered.
            bCustomConditionResult = (oWinInfo.QV103_Unit_StopProfileAnswer = "Square") AndAlso (IsVisible(oWinInfo.Q103_Unit_StopProfile))
            If bCustomConditionResult Then
                ' IsSubUnitIncludedFrame is evaluated only when the square stops answer passed, so
                ' windows with another stop profile never call it.
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCustomConditionResult Then
                ' The custom value replaces any earlier Square Stops mod, as the "=" operator in
                ' the history entry shows.
                sPriceBeforeFactor = CustomValue("ReturnSquareStopsPrice", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Square Stops", sPriceBeforeFactor)
                AddPricingHistory("Square Stops", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85242, sPrice, False)

            End If
            ' Any louver answer other than "No" passes, including an empty one, as long as the
            ' question is visible. Is4500 must also hold.
            bCustomConditionResult = (oWinInfo.QV105_PTAC_PTACLouverAnswer <> "No") AndAlso (IsVisible(oWinInfo.Q105_PTAC_PTACLouver))
            If bCustomConditionResult Then
                ' Is4500 is evaluated here only when the louver test passed. Otherwise the bottom
                ' rail rule may be the first to call it.
                If oWinInfo.CFNotSet_Is4500 Then
                    oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_Is4500 = False
                End If
                bCustomConditionResult = oWinInfo.CF_Is4500
            End If
            If bCustomConditionResult Then
                ' The value comes from ReturnPTACUnitAddon but is stored and logged under "PTAC
                ' Louver".
                sPriceBeforeFactor = CustomValue("ReturnPTACUnitAddon", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("PTAC Louver", sPriceBeforeFactor)
                AddPricingHistory("PTAC Louver", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85243, sPrice, False)

            End If
            ' The bottom rail needs a visible "Yes" answer and Is4500. The Is4500 result cached by
            ' the louver rule is reused here.
            bCustomConditionResult = (oWinInfo.QV106_Unit_12BottomRailAnswer = "Yes") AndAlso (IsVisible(oWinInfo.Q106_Unit_12BottomRail))
            If bCustomConditionResult Then
                ' This call runs only if the louver rule never reached Is4500. By then the
                ' container may hold the mods written by the earlier rules for this window.
                If oWinInfo.CFNotSet_Is4500 Then
                    oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_Is4500 = False
                End If
                bCustomConditionResult = oWinInfo.CF_Is4500
            End If
            If bCustomConditionResult Then
                ' The bottom rail price replaces any earlier value for this mod.
                sPriceBeforeFactor = CustomValue("ReturnBottomRail12Price", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("12 Bottom Rail", sPriceBeforeFactor)
                AddPricingHistory("12 Bottom Rail", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85244, sPrice, False)

            End If
            ' Hardware color matches when the answer is anything but the custom color, with the
            ' question visible and the unit neither component-parts hardware nor tilt-turn. An
            ' empty answer also passes the inequality. Failing that, a tilt-turn complete unit or
            ' a tilt-turn loose sash matches regardless of the color answer.
            bCustomConditionResult = (oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer <> "Custom Hardware Color") AndAlso (IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor))
            If bCustomConditionResult Then
                ' IsComponentPartsHardware is evaluated only when the color answer passed, so
                ' windows with the custom color never call it.
                If oWinInfo.CFNotSet_IsComponentPartsHardware Then
                    oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' Negated: the first alternative needs the window not to be component-parts
                ' hardware.
                bCustomConditionResult = Not oWinInfo.CF_IsComponentPartsHardware
            End If
            If bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsTiltTurn Then
                    oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsTiltTurn = False
                End If
                ' Negated again: a tilt-turn unit fails this first alternative and falls through
                ' to the tilt-turn alternatives below.
                bCustomConditionResult = Not oWinInfo.CF_IsTiltTurn
            End If
            ' Example: "Custom Hardware Color" on a tilt-turn complete unit is False above, then
            ' True here. Another: a non-custom visible color on a unit that is neither
            ' component-parts hardware nor tilt-turn is already True, so both alternatives are
            ' skipped.
            If Not bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                ' IsCompleteUnit is cached here for windows that reach this branch. The hinge and
                ' jambliner rules below then read the stored value.
                bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsTiltTurn Then
                        oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTiltTurn = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsTiltTurn
                End If
            End If
            ' Tried only when the color alternative and the complete-unit tilt-turn alternative
            ' both failed. IsTiltTurn is read from the cache when it was set above.
            If Not bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsLooseSash
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsTiltTurn Then
                        oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTiltTurn = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsTiltTurn
                End If
            End If
            If bCustomConditionResult Then
                ' The hardware color price replaces any earlier value for this mod.
                sPriceBeforeFactor = CustomValue("ReturnHardwareColorPrice", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Hardware Color", sPriceBeforeFactor)
                AddPricingHistory("Hardware Color", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85245, sPrice, False)

            End If
            ' Lock type is priced only for series 27 with the keyed handle answer and one of the
            ' two lock answers, and only on a tilt-turn unit. The lock type answer itself is the
            ' lookup key, so the two answers can price differently.
            bCustomConditionResult = (oWinInfo.iSeriesID = 27) AndAlso (oWinInfo.QV108_HardwareAccessories_HandleStyleAnswer = "Dirigent Keyed") AndAlso (IsVisible(oWinInfo.Q108_HardwareAccessories_HandleStyle))
            bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV109_HardwareAccessories_LockTypeAnswer = "Lock Out") AndAlso (IsVisible(oWinInfo.Q109_HardwareAccessories_LockType))
            If bCustomConditionResult Then
                ' If the hardware color rule already evaluated IsTiltTurn for this window, this
                ' only reads the stored result.
                If oWinInfo.CFNotSet_IsTiltTurn Then
                    oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsTiltTurn = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsTiltTurn
            End If
            If Not bCustomConditionResult Then
                ' Repeats the series and handle checks and differs only in the lock answer. A
                ' window whose answer is "Lock Out" but that is not tilt-turn therefore fails here
                ' on the string.
                bCustomConditionResult = (oWinInfo.iSeriesID = 27) AndAlso (oWinInfo.QV108_HardwareAccessories_HandleStyleAnswer = "Dirigent Keyed") AndAlso (IsVisible(oWinInfo.Q108_HardwareAccessories_HandleStyle))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV109_HardwareAccessories_LockTypeAnswer = "Turn Lock") AndAlso (IsVisible(oWinInfo.Q109_HardwareAccessories_LockType))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsTiltTurn Then
                        oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTiltTurn = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsTiltTurn
                End If
            End If
            If bCustomConditionResult Then
                ' The lock type answer is the key. The result is stored as looked up, with no
                ' scaling or rounding, unlike the Sill PF steps.
                sLookupAnswer = oWinInfo.QV109_HardwareAccessories_LockTypeAnswer
                sGridAnswer = String.Empty
                sAttrName = "Hardware - T-T Ultra Lock Type 2017"
                sPriceBeforeFactor = DataAccess.LookupPricingAttr(sAttrName, "0", sLookupAnswer, sGridAnswer, m_iPriceBookID)
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Lock Type", sPriceBeforeFactor)
                AddPricingHistory("Lock Type", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85246, sPrice, False)

            End If
            ' Hinges are priced for the four Euro-hinge hardware answers on a complete unit or a
            ' loose sash. The two handle hinge answers are priced on a complete unit only. Once
            ' IsCompleteUnit or IsLooseSash is cached as false, the remaining alternatives fail on
            ' the stored value without another condition call.
            bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
            ' IsCompleteUnit is evaluated only when the hardware answer matched. The later
            ' alternatives reuse that cached value.
            If bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
            End If
            ' Example: "Single Arm w/ Euro Hinges" on a loose sash that is not a complete unit
            ' fails here on IsCompleteUnit. It then fails the later complete-unit strings and the
            ' first loose-sash string, and matches at the loose-sash single-arm alternative.
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Arm w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Multi-Point Lock w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Point Lock w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            ' The loose-sash alternatives begin here. They repeat the four Euro-hinge strings but
            ' test IsLooseSash, which may already be cached by the hardware color rule.
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Arm w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Multi-Point Lock w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Single Point Lock w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsLooseSash
                End If
            End If
            ' The two Ashlar handle strings are tried last and only against IsCompleteUnit, so a
            ' loose sash with these answers gets no Hinges mod.
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Standard Ashlar Handle w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer = "Ashlar Handle Single Arm w/ Euro Hinges") AndAlso (IsVisible(oWinInfo.Q110_HardwareAccessories_WindowHardware))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If bCustomConditionResult Then
                ' ReturnCSAWHingesPrice replaces any earlier Hinges value.
                sPriceBeforeFactor = CustomValue("ReturnCSAWHingesPrice", New CustomPricingValueParam(m_prms, m_iPriceBookID))
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Hinges", sPriceBeforeFactor)
                AddPricingHistory("Hinges", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85247, sPrice, False)

            End If
            ' Jambliner color for this model answer with a beige jambliner. Outside field service
            ' the unit type answer decides: complete unit, frame only or jambliner only. In field
            ' service the replacement item answer decides among the same three. Each alternative
            ' checks question visibility, so an answer on a hidden question never matches.
            bCustomConditionResult = (oWinInfo.QV39_Unit_UnitTypeAnswer = "Complete Unit") AndAlso (IsVisible(oWinInfo.Q39_Unit_UnitType))
            bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
            bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
            If bCustomConditionResult Then
                ' IsFieldService is evaluated only when model, jambliner and unit type all
                ' matched. Otherwise a later alternative may be the first to call it.
                If oWinInfo.CFNotSet_IsFieldService Then
                    oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFieldService = False
                End If
                ' Negated: the unit type alternatives match only outside field service.
                bCustomConditionResult = Not oWinInfo.CF_IsFieldService
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV39_Unit_UnitTypeAnswer = "Frame Only") AndAlso (IsVisible(oWinInfo.Q39_Unit_UnitType))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = Not oWinInfo.CF_IsFieldService
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV39_Unit_UnitTypeAnswer = "Jambliner Only") AndAlso (IsVisible(oWinInfo.Q39_Unit_UnitType))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = Not oWinInfo.CF_IsFieldService
                End If
            End If
            ' The replacement item alternatives use IsFieldService without negation, so they match
            ' only in field service. The two halves can never both pass on the same cached value.
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV111_Unit_ReplacementItemAnswer = "Complete Unit") AndAlso (IsVisible(oWinInfo.Q111_Unit_ReplacementItem))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    ' Example: a field service window with replacement item "Complete Unit", model
                    ' "Sterling" and a visible "Beige" jambliner fails the unit type alternatives
                    ' at the Not test. It then matches here.
                    bCustomConditionResult = oWinInfo.CF_IsFieldService
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV111_Unit_ReplacementItemAnswer = "Frame Only") AndAlso (IsVisible(oWinInfo.Q111_Unit_ReplacementItem))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFieldService
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV111_Unit_ReplacementItemAnswer = "Jambliner Only") AndAlso (IsVisible(oWinInfo.Q111_Unit_ReplacementItem))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFieldService
                End If
            End If
            If bCustomConditionResult Then
                ' Every alternative of this rule requires the jambliner answer to equal "Beige",
                ' so this key is "Beige" whenever the lookup runs.
                sLookupAnswer = oWinInfo.QV37_HardwareAccessories_JamblinerAnswer
                sGridAnswer = String.Empty
                sAttrName = String.Empty
                ' Unlike the named lookups, this call passes an empty attribute name and a
                ' non-zero second argument. The jambliner answer is the lookup key.
                sPriceBeforeFactor = DataAccess.LookupPricingAttr(sAttrName, "1812", sLookupAnswer, sGridAnswer, m_iPriceBookID)
                sPrice = sPriceBeforeFactor
                ' The looked-up value is stored without rounding and replaces any earlier
                ' Jambliner Color.
                m_prms.SetPriceModValue("Jambliner Color", sPriceBeforeFactor)
                ' Only the history number distinguishes this Jambliner Color entry from the one
                ' written by the following block.
                AddPricingHistory("Jambliner Color", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 85248, sPrice, False)

            End If
            ' This block has the same structure for the other model answer. The model answer
            ' cannot equal both strings, so at most one of the two jambliner blocks sets the item
            ' for a given window. They differ only in the model string and the history number.
            bCustomConditionResult = (oWinInfo.QV39_Unit_UnitTypeAnswer = "Complete Unit") AndAlso (IsVisible(oWinInfo.Q39_Unit_UnitType))
            bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
            bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
            If bCustomConditionResult Then
                If oWinInfo.CFNotSet_IsFieldService Then
                    oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFieldService = False
                End If
                ' The same Not IsFieldService test as in the first jambliner block, read from the
                ' cache when that block already set it.
                bCustomConditionResult = Not oWinInfo.CF_IsFieldService
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV39_Unit_UnitTypeAnswer = "Frame Only") AndAlso (IsVisible(oWinInfo.Q39_Unit_UnitType))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = Not oWinInfo.CF_IsFieldService
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV39_Unit_UnitTypeAnswer = "Jambliner Only") AndAlso (IsVisible(oWinInfo.Q39_Unit_UnitType))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = Not oWinInfo.CF_IsFieldService
                End If
            End If
            ' As in the first block, the replacement item alternatives require field service and
            ' the unit type ones exclude it.
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV111_Unit_ReplacementItemAnswer = "Complete Unit") AndAlso (IsVisible(oWinInfo.Q111_Unit_ReplacementItem))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFieldService
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV111_Unit_ReplacementItemAnswer = "Frame Only") AndAlso (IsVisible(oWinInfo.Q111_Unit_ReplacementItem))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFieldService
                End If
            End If
            If Not bCustomConditionResult Then
                bCustomConditionResult = (oWinInfo.QV111_Unit_ReplacementItemAnswer = "Jambliner Only") AndAlso (IsVisible(oWinInfo.Q111_Unit_ReplacementItem))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "XL Sterling") AndAlso (IsVisible(oWinInfo.Q35_Unit_Model))
                bCustomConditionResult = bCustomConditionResult AndAlso (oWinInfo.QV37_HardwareAccessories_JamblinerAnswer = "Beige") AndAlso (IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner))
                If bCustomConditionResult Then
                    If oWinInfo.CFNotSet_IsFieldService Then
                        oWinInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(m_prms, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFieldService = False
                    End If
                    bCustomConditionResult = oWinInfo.CF_IsFieldService
                End If
            End If
            If bCustomConditionResult Then
                ' As above, every alternative requires the "Beige" answer, so this is the key
                ' whenever the lookup runs.
                sLookupAnswer = oWinInfo.QV37_HardwareAccessories_JamblinerAnswer
                sGridAnswer = String.Empty
                sAttrName = String.Empty
                ' The arguments are identical to the first jambliner block's lookup. Only the
                ' model answer tested and the history number separate the two blocks.
                sPriceBeforeFactor = DataAccess.LookupPricingAttr(sAttrName, "1812", sLookupAnswer, sGridAnswer, m_iPriceBookID)
                sPrice = sPriceBeforeFactor
                m_prms.SetPriceModValue("Jambliner Color", sPriceBeforeFactor)
                ' This entry carries its own history number, so a Jambliner Color set by this
                ' block can be told apart from one set by the first block.
                AddPricingHistory("Jambliner Color", sPriceBeforeFactor, iWindow, -1, SubUnitTypes.None, -1, "=", 88252, sPrice, False)

            End If
        Next
    End Sub

#End Region ' Generated Code

End Class
