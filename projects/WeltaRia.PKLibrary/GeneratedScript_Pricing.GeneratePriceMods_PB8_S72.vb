' Adds window-level and sub-unit-level price modifiers for each window being priced. It writes
' them into the PriceModContainer objects held in m_lUnitPriceMods and logs every change through
' AddPricingHistory. For each window it runs a fixed sequence of rule blocks: a non-standard size
' surcharge, glazing bead charges for each glass and wood-panel sub-unit, and then sash height,
' frame height and screen size surcharges. Each rule is a chain of question-answer checks plus
' named custom conditions whose results are cached on the per-window or per-sub-unit info objects
' through paired CFNotSet_ and CF_ fields, so a condition resolved by an earlier rule is reused
' rather than evaluated again. Amounts come from CustomValue formulas or from a pricing table read
' through DataAccess.LookupPricingAttr, both keyed by m_iPriceBookID. With Option Strict Off, any
' wider numeric result assigned to the Single temporaries is narrowed implicitly.
Option Strict Off

Imports WeltaRia


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must each
    ''' hold at least that many entries in the same order. For window w, lGlassInfos(w) and
    ''' lWoodPanelInfos(w) must line up index for index with the GLASS and WOODPANEL sub-unit lists
    ''' of that window's container, or an index error is raised. An iWindowCount of zero or less
    ''' leaves every container untouched.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S72(ByVal iWindowCount As Integer, _
                                          ByVal iMullCount As Integer, _
                                          ByVal iWindowsetCount As Integer, _
                                          ByVal oWrap As AVSAWrapping, _
                                          ByVal wrapProps As WrapInfo_PB8, _
                                          ByVal lWsInfos() As WindowSetInfo_PB8, _
                                          ByVal lMullInfos() As MullInfo_PB8, _
                                          ByVal lWinInfos() As WindowInfo_PB8, _
                                          ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                          ByVal lGlassInfos()() As GlassInfo_PB8, _
                                          ByVal lSlabInfos()() As SlabInfo_PB8, _
                                          ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Amount written into a price mod and logged as the history value; shared by every rule
        ' block and overwritten before each use.
        Dim dTempValue As Single
        ' Raw amount returned by a formula or table lookup, logged as the basis; it equals
        ' dTempValue everywhere except the non-standard size block, where the existing modifier is
        ' added on top.
        Dim dTempBasis As Single
        Dim tWndFilt As GrilleAppInfo_PB8
        Dim tBaseTable As String
        Dim oPriceMod As PriceModContainer
        ' True here means the rule's conditions passed and its charge is applied. Each rule block
        ' recomputes it from scratch, and an If Not bSkipBlock section tries an alternative set of
        ' conditions, so consecutive sections act as an OR of AND-chains.
        Dim bSkipBlock As Boolean
        Dim oUnitPM As PriceModContainer

        ' Declared outside the window loop and never reset, so when no window set contains the
        ' current window it still holds the set found for an earlier window, or Nothing if none
        ' has matched yet.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
        Dim oWinInfo As WindowInfo_PB8
        For w As Integer = 0 To iWindowCount - 1  'step is set to 1 for unit price mods
            ' The unit price mod for window w comes from m_lUnitPriceMods by the same index used
            ' for lWinInfos and lGaInfos. All condition checks and formulas at window level are
            ' evaluated against this container.
            oUnitPM = m_lUnitPriceMods.Item(w)
            oWinInfo = lWinInfos(w)
            tWndFilt = lGaInfos(w)

            For ws As Integer = 0 To iWindowsetCount - 1
                ' Takes the first window set whose Windows collection contains this window's
                ' oWindow and stops searching, so if a window appears in more than one set only
                ' the earliest is picked.
                If lWsInfos(ws).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(ws)
                    Exit For
                End If
            Next

            ' Non-standard size rule: the nominal size answer must be exactly "Oversized", and
            ' then the IsCasement, IsCustomSizeUnit, IsVistaLuxe, RunNewCSBase and
            ' UseFormulaBasedPricing conditions must all hold. A window that is not "Oversized"
            ' skips all five condition evaluations, since each later check runs only while
            ' bSkipBlock is True.
            bSkipBlock = oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bSkipBlock Then
                ' Lazy cache pattern used throughout. While CFNotSet_ is True, the named condition
                ' has not yet been evaluated for this info object, so CustomCondition is called
                ' once, its answer is stored in CF_, and the flag is cleared. Any later block in
                ' this method that needs the same condition reads CF_ directly. Because each check
                ' sits inside If bSkipBlock, a condition is only evaluated when every earlier
                ' check in its chain passed.
                If oWinInfo.CFNotSet_IsCasement Then
                    oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasement = False
                End If
                bSkipBlock = oWinInfo.CF_IsCasement
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                    oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bSkipBlock = oWinInfo.CF_IsCustomSizeUnit
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsVistaLuxe Then
                    oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bSkipBlock = oWinInfo.CF_IsVistaLuxe
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_RunNewCSBase Then
                    oWinInfo.CF_RunNewCSBase = CustomCondition("RunNewCSBase", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_RunNewCSBase = False
                End If
                bSkipBlock = oWinInfo.CF_RunNewCSBase
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_UseFormulaBasedPricing Then
                    oWinInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseFormulaBasedPricing = False
                End If
                bSkipBlock = oWinInfo.CF_UseFormulaBasedPricing
            End If
            If bSkipBlock Then
                ' Formula amount for the surcharge, evaluated against the whole unit's price mod
                ' container.
                dTempBasis = CustomValue("ReturnNonStandardSizeChargeByFormula", New CustomPricingValueParam(oUnitPM, m_iPriceBookID))
                dTempValue = dTempBasis
                ' Unlike the other blocks, this one accumulates: the formula amount is added to
                ' whatever "Non-Standard Size" already holds. For example, with 40 already present
                ' and a formula result of 25, the modifier becomes 65, and the history records
                ' value 65, basis 25 and operator "+".
                dTempValue += oUnitPM.GetPriceModValue("Non-Standard Size")
                oUnitPM.SetPriceModValue("Non-Standard Size", dTempValue)
                ' Window-level history entries pass -1 for the sub-unit index and sub-unit type.
                AddPricingHistory("Non-Standard Size", dTempValue, w, -1, -1, -1, "+", 87264, dTempBasis, False)
            End If

            'Sub Units
            'Glass
            For g As Integer = 0 To oUnitPM.lSubUnits.Item(SubUnitTypes.GLASS).Count - 1
                ' Each glass sub-unit's price mod is paired by position with lGlassInfos(w)(g),
                ' which holds that sub-unit's answers and its own condition cache.
                oPriceMod = oUnitPM.lSubUnits.Item(SubUnitTypes.GLASS).Item(g)

                'Square Glazing Bead
                Dim oGlaInfo As GlassInfo_PB8 = lGlassInfos(w)(g)
                ' First way to qualify for the square glazing bead charge: a series ID other than
                ' 39, a visible model question whose answer is not "Craftsman", and a visible
                ' glazing bead answer of "Square (S4S)". After that, IsCornerSection must be False
                ' while IsExteriorDoor and IsSubUnitIncludedSash must be True.
                bSkipBlock = oGlaInfo.iSeriesID <> 39 AndAlso _
                     oGlaInfo.QV80_Unit_ModelAnswer <> "Craftsman" AndAlso IsVisible(oGlaInfo.Q80_Unit_Model)
                ' AndAlso short-circuits, so once bSkipBlock is False the bead answer and its
                ' visibility are not checked.
                bSkipBlock = bSkipBlock AndAlso oGlaInfo.QV82_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(oGlaInfo.Q82_Glass_GlazingBead)
                If bSkipBlock Then
                    If oGlaInfo.CFNotSet_IsCornerSection Then
                        oGlaInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oGlaInfo.CFNotSet_IsCornerSection = False
                    End If
                    ' Negated: the cached IsCornerSection result must be False for this chain to
                    ' continue.
                    bSkipBlock = Not oGlaInfo.CF_IsCornerSection
                End If
                If bSkipBlock Then
                    If oGlaInfo.CFNotSet_IsExteriorDoor Then
                        oGlaInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oGlaInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipBlock = oGlaInfo.CF_IsExteriorDoor
                End If
                If bSkipBlock Then
                    If oGlaInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oGlaInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oGlaInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = oGlaInfo.CF_IsSubUnitIncludedSash
                End If
                ' Second way to qualify, tried only when the first chain failed. It needs a series
                ' ID other than 39 and a visible "Square (S4S)" bead with no model restriction,
                ' IsExteriorDoor False, and an included sash. If the first chain already evaluated
                ' IsExteriorDoor or IsSubUnitIncludedSash, the cached answers are reused here.
                If Not bSkipBlock Then
                    bSkipBlock = oGlaInfo.iSeriesID <> 39 AndAlso _
                         oGlaInfo.QV82_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(oGlaInfo.Q82_Glass_GlazingBead)
                    If bSkipBlock Then
                        If oGlaInfo.CFNotSet_IsExteriorDoor Then
                            oGlaInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oGlaInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        ' Negated here but not in the first chain, so between them the two chains
                        ' cover both outcomes of IsExteriorDoor.
                        bSkipBlock = Not oGlaInfo.CF_IsExteriorDoor
                    End If
                    If bSkipBlock Then
                        If oGlaInfo.CFNotSet_IsSubUnitIncludedSash Then
                            oGlaInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oGlaInfo.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bSkipBlock = oGlaInfo.CF_IsSubUnitIncludedSash
                    End If
                End If
                ' The table charge here and the formula charge in the later sash loop cannot both
                ' fire for one glass sub-unit. The first chain needs IsCornerSection False, the
                ' second needs IsExteriorDoor False, and the sash loop needs both True.
                If bSkipBlock Then
                    ' The sub-unit's pricing lookup answer and the fixed string "0" are passed as
                    ' lookup keys, together with the table name and the price book ID.
                    Dim tVal = oGlaInfo.QV83_Unit_PricingLookupAnswer
                    ' Reset to an empty string before every lookup call.
                    Dim tManBasis = String.Empty
                    tBaseTable = "Glazing Bead - Square S4S per sash charge 2017"
                    ' DirectCast requires this instance to be a VSAPKLibrary at run time;
                    ' otherwise it throws InvalidCastException rather than returning Nothing.
                    dTempBasis = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(tBaseTable, "0", tVal, tManBasis, m_iPriceBookID)
                    dTempValue = dTempBasis
                    ' Set, not added: any earlier "Square Glazing Bead" value on this sub-unit is
                    ' replaced, matching the "=" operator logged below.
                    oPriceMod.SetPriceModValue("Square Glazing Bead", dTempValue)
                    ' Sub-unit entries log the glass index g and SubUnitTypes.GLASS, so the
                    ' history entry is tied to this specific sub-unit of window w.
                    AddPricingHistory("Square Glazing Bead", dTempValue, w, g, SubUnitTypes.GLASS, -1, "=", 86874, dTempBasis, False)
                End If
            Next g

            'Fixed Panel
            For fp As Integer = 0 To oUnitPM.lSubUnits.Item(SubUnitTypes.WOODPANEL).Count - 1
                ' Wood panel sub-units pair by position with lWoodPanelInfos(w)(fp), in the same
                ' way as glass sub-units.
                oPriceMod = oUnitPM.lSubUnits.Item(SubUnitTypes.WOODPANEL).Item(fp)

                'Square Glazing Bead
                Dim oWPInfo As WoodPanelInfo_PB8 = lWoodPanelInfos(w)(fp)
                ' The first chain needs a visible fixed-panel bead answer of "Square (S4S)". The
                ' second, tried only if the first fails, needs a visible glass bead answer of
                ' "Square (S4S)". Both share one cached IsSubUnitIncludedSash result, so together
                ' they mean: at least one of the two bead answers is a visible "Square (S4S)", and
                ' IsSubUnitIncludedSash holds. For example, a fixed-panel answer of "Custom" with
                ' a visible square glass bead and an included sash still gets the charge.
                bSkipBlock = oWPInfo.QV85_Unit_FixedPanelGlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(oWPInfo.Q85_Unit_FixedPanelGlazingBead)
                If bSkipBlock Then
                    If oWPInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWPInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWPInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = oWPInfo.CF_IsSubUnitIncludedSash
                End If
                If Not bSkipBlock Then
                    ' If the first chain had already found IsSubUnitIncludedSash False, this chain
                    ' fails at the same cached value without calling CustomCondition again.
                    bSkipBlock = oWPInfo.QV87_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(oWPInfo.Q87_Glass_GlazingBead)
                    If bSkipBlock Then
                        If oWPInfo.CFNotSet_IsSubUnitIncludedSash Then
                            oWPInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oWPInfo.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bSkipBlock = oWPInfo.CF_IsSubUnitIncludedSash
                    End If
                End If
                If bSkipBlock Then
                    Dim tVal = oWPInfo.QV88_Unit_PricingLookupAnswer
                    Dim tManBasis = String.Empty
                    tBaseTable = "Glazing Bead - Square S4S per sash charge 2017"
                    ' Same table as the glass charge, keyed by this panel's own pricing lookup
                    ' answer.
                    dTempBasis = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(tBaseTable, "0", tVal, tManBasis, m_iPriceBookID)
                    dTempValue = dTempBasis
                    ' Replaces any existing value on the panel's price mod, as logged with "="
                    ' under the wood panel sub-unit type and index fp.
                    oPriceMod.SetPriceModValue("Square Fixed Panel Glazing Bead", dTempValue)
                    AddPricingHistory("Square Fixed Panel Glazing Bead", dTempValue, w, fp, SubUnitTypes.WOODPANEL, -1, "=", 86875, dTempBasis, False)
                End If
            Next fp

            'Sash
            For s As Integer = 0 To oUnitPM.lSubUnits.Item(SubUnitTypes.GLASS).Count - 1
                ' Walks the GLASS sub-units a second time, after the first glass loop and the wood
                ' panel loop, so conditions cached there are reused here.
                oPriceMod = oUnitPM.lSubUnits.Item(SubUnitTypes.GLASS).Item(s)
                Dim tSubInfo As GlassInfo_PB8 = lGlassInfos(w)(s)

                ' Requires a visible "Square (S4S)" bead and IsCornerSection, IsExteriorDoor and
                ' IsSubUnitIncludedSash all True. Unlike the first glass loop, it has no series or
                ' model check, and the amount comes from a formula instead of the table.
                bSkipBlock = tSubInfo.QV82_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso Me.IsVisible(tSubInfo.Q82_Glass_GlazingBead)
                If bSkipBlock Then
                    If tSubInfo.CFNotSet_IsCornerSection Then
                        tSubInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        tSubInfo.CFNotSet_IsCornerSection = False
                    End If
                    bSkipBlock = tSubInfo.CF_IsCornerSection
                End If
                If bSkipBlock Then
                    If tSubInfo.CFNotSet_IsExteriorDoor Then
                        tSubInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        tSubInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipBlock = tSubInfo.CF_IsExteriorDoor
                End If
                If bSkipBlock Then
                    If tSubInfo.CFNotSet_IsSubUnitIncludedSash Then
                        tSubInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        tSubInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = tSubInfo.CF_IsSubUnitIncludedSash
                End If
                If bSkipBlock Then
                    ' The formula is evaluated against the sub-unit's own price mod, not the
                    ' unit's.
                    dTempBasis = CustomValue("ReturnGlazingBeadPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    dTempValue = dTempBasis
                    oPriceMod.SetPriceModValue("Square Glazing Bead", dTempValue)
                    AddPricingHistory("Square Glazing Bead", dTempValue, w, s, SubUnitTypes.GLASS, -1, "=", 86876, dTempBasis, False)
                End If
                ' bSkipBlock is reassigned outright, so a visible "Custom" bead answer alone
                ' triggers the custom bead add-on, whatever the square bead result was. Since the
                ' answer cannot equal both "Square (S4S)" and "Custom", this loop sets at most one
                ' of the two bead charges per sub-unit.
                bSkipBlock = tSubInfo.QV82_Glass_GlazingBeadAnswer = "Custom" AndAlso Me.IsVisible(tSubInfo.Q82_Glass_GlazingBead)
                If bSkipBlock Then
                    dTempBasis = CustomValue("ReturnCustomGlazingBeadAddonPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    dTempValue = dTempBasis
                    oPriceMod.SetPriceModValue("Custom Glazing Bead", dTempValue)
                    AddPricingHistory("Custom Glazing Bead", dTempValue, w, s, SubUnitTypes.GLASS, -1, "=", 86877, dTempBasis, False)
                End If
            Next

            ' Non-standard sash height rule: the charge applies if any one of five chains passes,
            ' each tried only when all the ones before it failed. Every chain requires a visible
            ' sash split other than "Even" (two of them require exactly "Custom"). Every chain
            ' also requires a visible model answer other than "Magnum", "Majesta" and "Old World
            ' Classic".
            bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            ' Each excluded model is paired with its own IsVisible check, so a hidden model
            ' question fails the chain even though the answer comparisons would pass.
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            ' Chain one: IsCustomHeightUnit, IsDHGroup and IsSubUnitIncludedSash, checked in that
            ' order.
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                    oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomHeightUnit = False
                End If
                bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsDHGroup Then
                    oWinInfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDHGroup = False
                End If
                bSkipBlock = oWinInfo.CF_IsDHGroup
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bSkipBlock = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            ' Chain two repeats the split and model gate in a different order, which gives the
            ' same result, then needs IsCustomHeightUnit, IsSHGroup and an included sash.
            ' IsCustomHeightUnit is read from the cache if chain one reached it.
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                        oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSHGroup Then
                        oWinInfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSHGroup = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSHGroup
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSubUnitIncludedSash
                End If
            End If
            ' Chain three needs a split of exactly "Custom" plus IsDHGroup and an included sash,
            ' with no custom height requirement. Example: split "Custom", IsCustomHeightUnit
            ' False, IsDHGroup True, IsSubUnitIncludedSash True. Chains one and two stop at the
            ' custom height check, chain three passes, and chains four and five are skipped.
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsDHGroup Then
                        oWinInfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDHGroup = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsDHGroup
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSubUnitIncludedSash
                End If
            End If
            ' Chain four needs a split of exactly "Custom" plus IsSHGroup and an included sash.
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSHGroup Then
                        oWinInfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSHGroup = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSHGroup
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSubUnitIncludedSash
                End If
            End If
            ' Chain five needs IsCustomHeightUnit, IsSashKit, IsSubUnitIncludedSash and TurnedOff
            ' all True; it is the only chain that checks the last two.
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                        oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSashKit
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSubUnitIncludedSash
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_TurnedOff Then
                        oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_TurnedOff = False
                    End If
                    bSkipBlock = oWinInfo.CF_TurnedOff
                End If
            End If
            ' Replaces the unit's "Non-Standard Sash Height" value with the formula amount, which
            ' is evaluated on the unit container.
            If bSkipBlock Then
                dTempBasis = CustomValue("ReturnCottageStyleNonStdSashAdd", New CustomPricingValueParam(oUnitPM, m_iPriceBookID))
                dTempValue = dTempBasis
                oUnitPM.SetPriceModValue("Non-Standard Sash Height", dTempValue)
                AddPricingHistory("Non-Standard Sash Height", dTempValue, w, -1, -1, -1, "=", 86878, dTempBasis, False)
            End If

            ' Non-standard frame height rule: same split and model gate as the sash rule. It then
            ' needs IsDHGroup in the first chain, or IsSHGroup in the second, together with
            ' IsCustomHeightUnit and IsSubUnitIncludedFrame.
            bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsDHGroup Then
                    oWinInfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDHGroup = False
                End If
                bSkipBlock = oWinInfo.CF_IsDHGroup
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                    oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomHeightUnit = False
                End If
                bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
            End If
            ' IsSubUnitIncludedFrame is cached per window, so if the first chain reached it and
            ' found it False, the second chain fails on the same cached value.
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bSkipBlock = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSHGroup Then
                        oWinInfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSHGroup = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSHGroup
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                        oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' The frame amount comes from its own formula and replaces any earlier "Non-Standard
            ' Frame Height" value on the unit.
            If bSkipBlock Then
                dTempBasis = CustomValue("ReturnCottageStyleNonStdFrameAdd", New CustomPricingValueParam(oUnitPM, m_iPriceBookID))
                dTempValue = dTempBasis
                oUnitPM.SetPriceModValue("Non-Standard Frame Height", dTempValue)
                AddPricingHistory("Non-Standard Frame Height", dTempValue, w, -1, -1, -1, "=", 86879, dTempBasis, False)
            End If

            ' Full screen rule: same split and model gate, plus a visible screen answer of exactly
            ' "Full Screen". It then needs either IsCustomSizeUnit with IsDHGroup, or, tried
            ' second, IsSHGroup with IsCustomHeightUnit. The two chains check different size
            ' conditions.
            bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                    oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bSkipBlock = oWinInfo.CF_IsCustomSizeUnit
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsDHGroup Then
                    oWinInfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDHGroup = False
                End If
                bSkipBlock = oWinInfo.CF_IsDHGroup
            End If
            ' Reached whenever the first chain failed, including when the gate itself failed; the
            ' gate is then recomputed and fails the same way.
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSHGroup Then
                        oWinInfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSHGroup = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSHGroup
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                        oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
                End If
            End If
            If bSkipBlock Then
                ' The full formula amount is stored unchanged.
                dTempBasis = CustomValue("ReturnCottageStyleNonStdScreenAdd", New CustomPricingValueParam(oUnitPM, m_iPriceBookID))
                dTempValue = dTempBasis
                oUnitPM.SetPriceModValue("Non-Standard Screen Size", dTempValue)
                AddPricingHistory("Non-Standard Screen Size", dTempValue, w, -1, -1, -1, "=", 86880, dTempBasis, False)
            End If

            ' The half screen rule mirrors the full screen rule but matches "Half Screen". Because
            ' the screen answer cannot be both values, at most one of the two blocks writes
            ' "Non-Standard Screen Size" for a window.
            bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bSkipBlock = bSkipBlock AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Half Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                    oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bSkipBlock = oWinInfo.CF_IsCustomSizeUnit
            End If
            If bSkipBlock Then
                If oWinInfo.CFNotSet_IsDHGroup Then
                    oWinInfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDHGroup = False
                End If
                bSkipBlock = oWinInfo.CF_IsDHGroup
            End If
            ' The second chain checks IsCustomHeightUnit before IsSHGroup, the reverse of the full
            ' screen rule; the result is the same, only the order in which uncached conditions are
            ' evaluated differs.
            If Not bSkipBlock Then
                bSkipBlock = oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bSkipBlock = bSkipBlock AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Half Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsCustomHeightUnit Then
                        oWinInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsCustomHeightUnit
                End If
                If bSkipBlock Then
                    If oWinInfo.CFNotSet_IsSHGroup Then
                        oWinInfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSHGroup = False
                    End If
                    bSkipBlock = oWinInfo.CF_IsSHGroup
                End If
            End If
            If bSkipBlock Then
                dTempBasis = CustomValue("ReturnCottageStyleNonStdScreenAdd", New CustomPricingValueParam(oUnitPM, m_iPriceBookID))
                ' Halved before it is stored and logged, so value and basis in the history are
                ' equal: a formula result of 80 gives 40 for both.
                dTempBasis *= 0.5
                dTempValue = dTempBasis
                oUnitPM.SetPriceModValue("Non-Standard Screen Size", dTempValue)
                ' Logged with "=", replacing rather than adding to any earlier screen size value
                ' on the unit.
                AddPricingHistory("Non-Standard Screen Size", dTempValue, w, -1, -1, -1, "=", 86881, dTempBasis, False)
            End If

        Next w
    End Sub
End Class
