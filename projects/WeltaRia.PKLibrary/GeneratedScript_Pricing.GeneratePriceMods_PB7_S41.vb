' Computes price modifications for each window and its slab sub-units, and records each applied
' value in the pricing history. For each window index it runs a fixed series of rules: Frame,
' three Frame Only rules, Panel per slab, Custom Panel Style, Panel Packaging per slab, and
' Astragal. Each rule combines questionnaire answers, which only count when their question is
' visible, with custom conditions. The result of each custom condition is cached on the window or
' slab info object through a CFNotSet_/CF_ flag pair, so later rules that read the same variable
' reuse it. When a rule holds, a value from CustomValue or from a negated and rounded DataAccess
' lookup is written with SetPriceModValue and then logged with AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Index preconditions: m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least
    ''' iWindowCount entries. lSlabInfos(i) must hold at least as many entries as the unit has slab
    ''' sub-units. With iWindowCount of 0 or less the outer loop body never runs and nothing is
    ''' priced. Rules within one window run in a fixed order, so a later rule that writes the same
    ''' price-mod name comes after an earlier one.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S41(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, _
        ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' fDefault is the value written to the container. fActual is the value before rounding and
        ' is passed to the history as its own argument. The two differ only in the lookup-based
        ' Frame Only rules, which round fDefault.
        Dim fDefault, fActual As Single
        Dim oGaInfo As GrilleAppInfo_PB7
        Dim strLookupTable As String
        Dim strCol1Value As String
        Dim strCol2Value As String
        ' Although it is a local, this holds the entry taken from the shared m_lUnitPriceMods list
        ' at the current window index. Every unit-level condition and value is evaluated against
        ' it.
        Dim m_pcUnit As NonCS_Pricing.PriceModContainer
        ' Every rule starts by assigning bCondition from its first test rather than combining with
        ' the old value. A previous rule's outcome therefore never carries into the next rule.
        Dim bCondition As Boolean
        ' In both slab loops this holds the current slab sub-unit container. Slab-level custom
        ' conditions and values are evaluated per slab against it, not against the unit.
        Dim m_pcGlass As NonCS_Pricing.PriceModContainer
        Dim WinInfo As WindowInfo_PB7
        Dim WsInfo As WindowSetInfo_PB7 = Nothing

        For i As Integer = 0 To iWindowCount - 1

            ' Positions in m_lUnitPriceMods, lWinInfos and lGaInfos are assumed to line up, so
            ' index i must refer to the same window in all three.
            m_pcUnit = m_lUnitPriceMods(i)
            WinInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(WinInfo.oWindow) Then
                    WsInfo = lWsInfos(j)
                    Exit For
                End If
            Next j

            ' Frame
            bCondition = WinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            ' Each answer test is paired with IsVisible on its question, so a hidden question
            ' makes the rule fail even for a not-equal test. For example, if Q28 is hidden, a sash
            ' material answer of anything gives False here.
            bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            If bCondition Then
                ' Lazy cache: while CFNotSet_Is4500 is True the condition has not been evaluated
                ' for this window. The first rule to reach this point calls CustomCondition,
                ' stores the answer in CF_Is4500 and clears the flag. Later reads through WinInfo
                ' skip the call.
                If WinInfo.CFNotSet_Is4500 Then
                    ' The condition is evaluated against the unit container and the current price
                    ' book ID. The same container and ID pair is used for every unit-level
                    ' condition in this method.
                    WinInfo.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_Is4500 = False
                End If
                ' A Not here means a cached True blocks the rule. A step without Not requires the
                ' condition to hold.
                bCondition = Not WinInfo.CF_Is4500
            End If
            ' Each step runs only while bCondition is still True. Once a step fails, the remaining
            ' custom conditions of this chain are not called, and their flags stay set for some
            ' later rule to evaluate.
            If bCondition Then
                If WinInfo.CFNotSet_IsCGIMyQ Then
                    WinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsCGIMyQ = False
                End If
                bCondition = Not WinInfo.CF_IsCGIMyQ
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsExteriorDoor Then
                    WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = WinInfo.CF_IsExteriorDoor
            End If
            ' In the first alternative, an exterior door also needs IsLooseFrame to be True to get
            ' the Frame price.
            If bCondition Then
                If WinInfo.CFNotSet_IsLooseFrame Then
                    WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = WinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVinyl Then
                    WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not WinInfo.CF_IsVinyl
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVistaLuxe Then
                    WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not WinInfo.CF_IsVistaLuxe
            End If
            ' If the first chain failed, a second chain is tried, which makes the rule an OR of
            ' two AND chains. Example: a non-vinyl, non-VistaLuxe exterior door that is not a
            ' loose frame but is a complete unit fails the first chain at IsLooseFrame and passes
            ' here at IsCompleteUnit.
            If Not bCondition Then
                bCondition = WinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
                bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
                If bCondition Then
                    If WinInfo.CFNotSet_Is4500 Then
                        WinInfo.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_Is4500 = False
                    End If
                    ' If the first chain already evaluated Is4500 or IsCGIMyQ, these steps only
                    ' read the cached values and make no new CustomCondition call.
                    bCondition = Not WinInfo.CF_Is4500
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsCGIMyQ Then
                        WinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsCGIMyQ = False
                    End If
                    bCondition = Not WinInfo.CF_IsCGIMyQ
                End If
                If bCondition Then
                    ' IsCompleteUnit takes the place of IsLooseFrame, and the rest of the chain
                    ' matches the first alternative.
                    If WinInfo.CFNotSet_IsCompleteUnit Then
                        WinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = WinInfo.CF_IsCompleteUnit
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsExteriorDoor Then
                        WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not WinInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsVistaLuxe Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' The Frame value comes straight from CustomValue and is not rounded, so fActual
            ' equals fDefault.
            If bCondition Then

                fDefault = CustomValue("ReturnExteriorDoorFramePrice", New NonCS_Pricing.CustomPricingValueParam(m_pcUnit, m_iPriceBookID))
                fActual = fDefault
                m_pcUnit.SetPriceModValue("Frame", fDefault)
                ' Unit-level history entries pass -1 in the sub-unit index and sub-unit type
                ' positions. Slab-level entries further down pass j and SubUnitTypes.Slab there
                ' instead.
                AddPricingHistory("Frame", fDefault, i, -1, -1, -1, "=", 85447, fActual, False)

            End If

            ' Frame Only, sidelite
            bCondition = WinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(WinInfo.Q20_Unit_Hinging)
            ' This is the sidelite Frame Only rule, selected by a visible hinging answer of SDLT.
            ' The single-unit rule below requires the opposite hinging answer. The double-unit
            ' rule tests hinging not at all.
            bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            ' The doubled quote is VB's escape for a literal quote character, so the answer
            ' compared is 2 1/4 followed by an inch mark. A visible frame thickness of exactly
            ' that value excludes all three Frame Only rules.
            bCondition = bCondition AndAlso WinInfo.QV29_Unit_FrameThicknessAnswer <> "2 1/4""" AndAlso IsVisible(WinInfo.Q29_Unit_FrameThickness)
            If bCondition Then
                If WinInfo.CFNotSet_IsExteriorDoor Then
                    WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = WinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                ' Frame Only needs both exterior door and loose frame, but unlike Frame it does
                ' not exclude Is4500, IsCGIMyQ or IsVistaLuxe.
                If WinInfo.CFNotSet_IsLooseFrame Then
                    WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = WinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVinyl Then
                    WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not WinInfo.CF_IsVinyl
            End If
            If bCondition Then
                ' The lookup is keyed only on the window's pricing lookup answer. The second
                ' column value is passed as an empty string.
                strCol1Value = WinInfo.QV16_Unit_PricingLookupAnswer
                strCol2Value = String.Empty
                strLookupTable = "XD Frame Only Deduct Sidelite 2017"
                ' This is the table for sidelites. The two other Frame Only rules use the same
                ' call shape with their own table names.
                fDefault = DataAccess.LookupPricingAttr(strLookupTable, "0", strCol1Value, strCol2Value, m_iPriceBookID)
                ' The looked-up amount is negated so it is applied as a deduction. For example, a
                ' lookup of 12.37 becomes -12.37, and fActual keeps that unrounded value.
                fDefault = fDefault * -1
                fActual = fDefault
                ' fDefault is rounded with a 0.05 step and the nearest direction, so -12.37 is
                ' stored as -12.35 while the history still receives -12.37 as the actual value.
                fDefault = Round(fDefault, 0.05, RoundingDirections.driNearest)
                ' All three Frame Only rules write the same "Frame Only" name on the unit
                ' container. When more than one rule matches, their SetPriceModValue calls run in
                ' the order sidelite, single, double.
                m_pcUnit.SetPriceModValue("Frame Only", fDefault)
                AddPricingHistory("Frame Only", fDefault, i, -1, -1, -1, "=", 85448, fActual, False)
            End If

            ' Frame Only, single unit
            bCondition = WinInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(WinInfo.Q20_Unit_Hinging)
            ' The single-unit rule requires a visible hinging answer other than SDLT. A hidden
            ' hinging question excludes both this rule and the sidelite rule.
            bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso WinInfo.QV29_Unit_FrameThicknessAnswer <> "2 1/4""" AndAlso IsVisible(WinInfo.Q29_Unit_FrameThickness)
            If bCondition Then
                If WinInfo.CFNotSet_IsExteriorDoor Then
                    WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = WinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsLooseFrame Then
                    WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = WinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                ' IsOneWide is the step that separates this rule from the double-unit rule, which
                ' asks IsTwoWide at the same point.
                If WinInfo.CFNotSet_IsOneWide Then
                    WinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsOneWide = False
                End If
                bCondition = WinInfo.CF_IsOneWide
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVinyl Then
                    WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not WinInfo.CF_IsVinyl
            End If
            If bCondition Then
                strCol1Value = WinInfo.QV16_Unit_PricingLookupAnswer
                strCol2Value = String.Empty
                strLookupTable = "XD Frame Only Deduct Single Unit 2017"
                fDefault = DataAccess.LookupPricingAttr(strLookupTable, "0", strCol1Value, strCol2Value, m_iPriceBookID)
                ' The negate, keep-actual, then round sequence matches the sidelite rule. Only the
                ' table name and the history number differ.
                fDefault = fDefault * -1
                fActual = fDefault
                fDefault = Round(fDefault, 0.05, RoundingDirections.driNearest)
                m_pcUnit.SetPriceModValue("Frame Only", fDefault)
                AddPricingHistory("Frame Only", fDefault, i, -1, -1, -1, "=", 85449, fActual, False)
            End If

            ' Frame Only, double unit
            bCondition = WinInfo.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            ' The double-unit rule has no hinging test. A visible SDLT sidelite that is also
            ' two-wide therefore satisfies both this rule and the sidelite rule, and this rule's
            ' write comes second.
            bCondition = bCondition AndAlso WinInfo.QV28_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso WinInfo.QV29_Unit_FrameThicknessAnswer <> "2 1/4""" AndAlso IsVisible(WinInfo.Q29_Unit_FrameThickness)
            If bCondition Then
                If WinInfo.CFNotSet_IsExteriorDoor Then
                    WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = WinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsLooseFrame Then
                    WinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = WinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                ' IsTwoWide is cached like the other conditions, but in this method only this rule
                ' asks for it.
                If WinInfo.CFNotSet_IsTwoWide Then
                    WinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsTwoWide = False
                End If
                bCondition = WinInfo.CF_IsTwoWide
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVinyl Then
                    WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not WinInfo.CF_IsVinyl
            End If
            If bCondition Then
                strCol1Value = WinInfo.QV16_Unit_PricingLookupAnswer
                strCol2Value = String.Empty
                strLookupTable = "XD Frame Only Deduct Double Unit 2017"
                fDefault = DataAccess.LookupPricingAttr(strLookupTable, "0", strCol1Value, strCol2Value, m_iPriceBookID)
                fDefault = fDefault * -1
                fActual = fDefault
                ' Same 0.05 nearest rounding as above, applied after negation. The unrounded
                ' negative value stays in fActual for the history.
                fDefault = Round(fDefault, 0.05, RoundingDirections.driNearest)
                m_pcUnit.SetPriceModValue("Frame Only", fDefault)
                AddPricingHistory("Frame Only", fDefault, i, -1, -1, -1, "=", 85450, fActual, False)
            End If

            ' The loop runs once per slab sub-unit of the current unit; a VB For loop evaluates
            ' its upper bound once at the start. With no slabs the body is skipped, and no Panel
            ' price is set for the window.
            For j As Integer = 0 To m_pcUnit.lSubUnits(WeltaRia.SubUnitTypes.Slab).Count - 1

                m_pcGlass = m_pcUnit.lSubUnits(WeltaRia.SubUnitTypes.Slab)(j)
                ' Slab info is addressed by window index then slab index, so lSlabInfos(i) must
                ' list slabs in the same order as the container's Slab sub-unit list. The cached
                ' condition flags read in this loop are per slab.
                Dim WPInfo As SlabInfo_PB7 = lSlabInfos(i)(j)

                ' Panel
                bCondition = WPInfo.QV6_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WPInfo.Q6_Unit_SashMaterial)
                ' The Panel rule excludes fiberglass and fire-rated steel sash, and both custom
                ' panel styles, using the slab's own questions Q6 and Q7. The unit's Q28 and Q30
                ' are not used here.
                bCondition = bCondition AndAlso WPInfo.QV6_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WPInfo.Q6_Unit_SashMaterial)
                bCondition = bCondition AndAlso WPInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" AndAlso IsVisible(WPInfo.Q7_Unit_PanelStyle)
                bCondition = bCondition AndAlso WPInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" AndAlso IsVisible(WPInfo.Q7_Unit_PanelStyle)
                If bCondition Then
                    If WPInfo.CFNotSet_Is4500 Then
                        ' Slab-level conditions are evaluated against the slab container, so the
                        ' same condition name can give a different answer here than at unit level.
                        WPInfo.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_Is4500 = False
                    End If
                    bCondition = Not WPInfo.CF_Is4500
                End If
                If bCondition Then
                    ' Both chains of this rule require IsCustomStileRailDoor to be False. The next
                    ' rule requires it to be True, so at most one of the two "Panel" rules can
                    ' match a given slab.
                    If WPInfo.CFNotSet_IsCustomStileRailDoor Then
                        WPInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsCustomStileRailDoor = False
                    End If
                    bCondition = Not WPInfo.CF_IsCustomStileRailDoor
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsExteriorDoor Then
                        WPInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WPInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    ' The first chain prices a loose sash that is included as a sub-unit. The
                    ' second chain below prices a complete unit instead.
                    If WPInfo.CFNotSet_IsLooseSash Then
                        WPInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = WPInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsSubUnitIncludedSash Then
                        WPInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = WPInfo.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsVinyl Then
                        WPInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not WPInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsVistaLuxe Then
                        WPInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not WPInfo.CF_IsVistaLuxe
                End If
                ' If the first chain failed, this second chain is tried, again an OR of two AND
                ' chains. Cached values for Is4500, IsCustomStileRailDoor, IsExteriorDoor, IsVinyl
                ' and IsVistaLuxe are reused if the first chain got far enough to compute them.
                If Not bCondition Then
                    bCondition = WPInfo.QV6_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WPInfo.Q6_Unit_SashMaterial)
                    bCondition = bCondition AndAlso WPInfo.QV6_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WPInfo.Q6_Unit_SashMaterial)
                    bCondition = bCondition AndAlso WPInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" AndAlso IsVisible(WPInfo.Q7_Unit_PanelStyle)
                    bCondition = bCondition AndAlso WPInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" AndAlso IsVisible(WPInfo.Q7_Unit_PanelStyle)
                    If bCondition Then
                        If WPInfo.CFNotSet_Is4500 Then
                            WPInfo.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                            WPInfo.CFNotSet_Is4500 = False
                        End If
                        bCondition = Not WPInfo.CF_Is4500
                    End If
                    If bCondition Then
                        ' IsCompleteUnit replaces the IsLooseSash and IsSubUnitIncludedSash pair
                        ' of the first chain.
                        If WPInfo.CFNotSet_IsCompleteUnit Then
                            WPInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                            WPInfo.CFNotSet_IsCompleteUnit = False
                        End If
                        bCondition = WPInfo.CF_IsCompleteUnit
                    End If
                    If bCondition Then
                        If WPInfo.CFNotSet_IsCustomStileRailDoor Then
                            WPInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                            WPInfo.CFNotSet_IsCustomStileRailDoor = False
                        End If
                        bCondition = Not WPInfo.CF_IsCustomStileRailDoor
                    End If
                    If bCondition Then
                        If WPInfo.CFNotSet_IsExteriorDoor Then
                            WPInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                            WPInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bCondition = WPInfo.CF_IsExteriorDoor
                    End If
                    If bCondition Then
                        If WPInfo.CFNotSet_IsVinyl Then
                            WPInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                            WPInfo.CFNotSet_IsVinyl = False
                        End If
                        bCondition = Not WPInfo.CF_IsVinyl
                    End If
                    If bCondition Then
                        If WPInfo.CFNotSet_IsVistaLuxe Then
                            WPInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                            WPInfo.CFNotSet_IsVistaLuxe = False
                        End If
                        bCondition = Not WPInfo.CF_IsVistaLuxe
                    End If
                End If
                If bCondition Then

                    ' The panel price comes from CustomValue evaluated on the slab container, not
                    ' the unit, and is written to that slab's own "Panel" price mod.
                    fDefault = CustomValue("ReturnExteriorDoorPanelPrice", New NonCS_Pricing.CustomPricingValueParam(m_pcGlass, m_iPriceBookID))
                    fActual = fDefault
                    m_pcGlass.SetPriceModValue("Panel", fDefault)
                    ' Slab-level history carries the window index i, the slab index j and the Slab
                    ' sub-unit type, so each entry can be traced to a specific slab.
                    AddPricingHistory("Panel", fDefault, i, j, WeltaRia.SubUnitTypes.Slab, -1, "=", 85451, fActual, False)

                End If

                ' Panel, custom stile and rail door
                bCondition = WPInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" AndAlso IsVisible(WPInfo.Q7_Unit_PanelStyle)
                ' The custom stile and rail rule has no sash material test, so fiberglass and
                ' fire-rated steel slabs can qualify here. It still excludes both custom panel
                ' styles.
                bCondition = bCondition AndAlso WPInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" AndAlso IsVisible(WPInfo.Q7_Unit_PanelStyle)
                If bCondition Then
                    If WPInfo.CFNotSet_Is4500 Then
                        WPInfo.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_Is4500 = False
                    End If
                    bCondition = Not WPInfo.CF_Is4500
                End If
                If bCondition Then
                    ' IsCGIMyQ is excluded in this rule but is not checked by the other Panel
                    ' rule.
                    If WPInfo.CFNotSet_IsCGIMyQ Then
                        WPInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsCGIMyQ = False
                    End If
                    bCondition = Not WPInfo.CF_IsCGIMyQ
                End If
                If bCondition Then
                    ' This step is the reverse of the other Panel rule, and it makes the two rules
                    ' mutually exclusive on each slab.
                    If WPInfo.CFNotSet_IsCustomStileRailDoor Then
                        WPInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsCustomStileRailDoor = False
                    End If
                    bCondition = WPInfo.CF_IsCustomStileRailDoor
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsExteriorDoor Then
                        WPInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WPInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsSubUnitIncludedSash Then
                        WPInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = WPInfo.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsVinyl Then
                        WPInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not WPInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsVistaLuxe Then
                        WPInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not WPInfo.CF_IsVistaLuxe
                End If
                If bCondition Then

                    ' This rule uses the same custom value and the same "Panel" name as the rule
                    ' above. Only the history number differs, which is how the history tells the
                    ' two rules apart.
                    fDefault = CustomValue("ReturnExteriorDoorPanelPrice", New NonCS_Pricing.CustomPricingValueParam(m_pcGlass, m_iPriceBookID))
                    fActual = fDefault
                    m_pcGlass.SetPriceModValue("Panel", fDefault)
                    AddPricingHistory("Panel", fDefault, i, j, WeltaRia.SubUnitTypes.Slab, -1, "=", 85453, fActual, False)

                End If

            Next j

            ' Custom Panel Style
            bCondition = WinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
            ' The Custom Panel Style rule is checked at unit level through Q30. It is an OR of six
            ' alternatives tried in turn, and each alternative is tried only while bCondition is
            ' False. The first alternative needs a visible Fiberglass sash, a Custom WoodGrain
            ' style, an exterior door and not VistaLuxe.
            bCondition = bCondition AndAlso WinInfo.QV30_Unit_PanelStyleAnswer = "Custom WoodGrain" AndAlso IsVisible(WinInfo.Q30_Unit_PanelStyle)
            If bCondition Then
                If WinInfo.CFNotSet_IsExteriorDoor Then
                    WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = WinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVistaLuxe Then
                    WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not WinInfo.CF_IsVistaLuxe
            End If
            If Not bCondition Then
                ' The second alternative is the same as the first but for a Custom Smooth style.
                bCondition = WinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(WinInfo.Q28_Unit_SashMaterial)
                bCondition = bCondition AndAlso WinInfo.QV30_Unit_PanelStyleAnswer = "Custom Smooth" AndAlso IsVisible(WinInfo.Q30_Unit_PanelStyle)
                If bCondition Then
                    If WinInfo.CFNotSet_IsExteriorDoor Then
                        WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsVistaLuxe Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            If Not bCondition Then
                ' The third alternative needs a visible "Custom Panel Style w/ Glass" answer, with
                ' no sash material test, plus an exterior door and not VistaLuxe.
                bCondition = WinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass" AndAlso IsVisible(WinInfo.Q30_Unit_PanelStyle)
                If bCondition Then
                    If WinInfo.CFNotSet_IsExteriorDoor Then
                        WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsVistaLuxe Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            If Not bCondition Then
                ' The fourth alternative is the same as the third for the "w/o Glass" style.
                bCondition = WinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/o Glass" AndAlso IsVisible(WinInfo.Q30_Unit_PanelStyle)
                If bCondition Then
                    If WinInfo.CFNotSet_IsExteriorDoor Then
                        WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WinInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If WinInfo.CFNotSet_IsVistaLuxe Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' The last two alternatives need only a visible w/ Glass or w/o Glass answer, with no
            ' custom condition. For example, a VistaLuxe unit with "Custom Panel Style w/ Glass"
            ' fails the third alternative at IsVistaLuxe but qualifies here.
            If Not bCondition Then
                bCondition = WinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass" AndAlso IsVisible(WinInfo.Q30_Unit_PanelStyle)
            End If
            If Not bCondition Then
                bCondition = WinInfo.QV30_Unit_PanelStyleAnswer = "Custom Panel Style w/o Glass" AndAlso IsVisible(WinInfo.Q30_Unit_PanelStyle)
            End If
            If bCondition Then

                ' The add-on amount comes from CustomValue on the unit container and is applied
                ' unrounded, so fActual equals fDefault.
                fDefault = CustomValue("ReturnCustomPanelStyleAddonPrice", New NonCS_Pricing.CustomPricingValueParam(m_pcUnit, m_iPriceBookID))
                fActual = fDefault
                m_pcUnit.SetPriceModValue("Custom Panel Style", fDefault)
                AddPricingHistory("Custom Panel Style", fDefault, i, -1, -1, -1, "=", 85454, fActual, False)

            End If

            ' This is a second pass over the same slabs, made after the unit-level Custom Panel
            ' Style rule. The pass re-reads each slab's info from lSlabInfos(i)(j).
            For j As Integer = 0 To m_pcUnit.lSubUnits(WeltaRia.SubUnitTypes.Slab).Count - 1

                m_pcGlass = m_pcUnit.lSubUnits(WeltaRia.SubUnitTypes.Slab)(j)
                Dim WPInfo As SlabInfo_PB7 = lSlabInfos(i)(j)

                ' Panel Packaging
                bCondition = WPInfo.QV6_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(WPInfo.Q6_Unit_SashMaterial)
                ' Panel Packaging excludes only fiberglass and fire-rated steel sash. Unlike the
                ' Panel rule, it has no panel-style test and no Is4500 or IsVistaLuxe checks.
                bCondition = bCondition AndAlso WPInfo.QV6_Unit_SashMaterialAnswer <> "Steel (Fire Rated)" AndAlso IsVisible(WPInfo.Q6_Unit_SashMaterial)
                If bCondition Then
                    If WPInfo.CFNotSet_IsExteriorDoor Then
                        WPInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = WPInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    ' This is the same loose, included sash requirement as the first Panel chain,
                    ' but without the complete-unit alternative.
                    If WPInfo.CFNotSet_IsLooseSash Then
                        WPInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = WPInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsSubUnitIncludedSash Then
                        WPInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = WPInfo.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If WPInfo.CFNotSet_IsVinyl Then
                        WPInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcGlass, m_iPriceBookID))
                        WPInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not WPInfo.CF_IsVinyl
                End If
                If bCondition Then

                    ' The packaging price is evaluated per slab, and each slab that passes gets
                    ' its own "Panel Packaging" value and history entry.
                    fDefault = CustomValue("ReturnPanelPackagePrice", New NonCS_Pricing.CustomPricingValueParam(m_pcGlass, m_iPriceBookID))
                    fActual = fDefault
                    m_pcGlass.SetPriceModValue("Panel Packaging", fDefault)
                    AddPricingHistory("Panel Packaging", fDefault, i, j, WeltaRia.SubUnitTypes.Slab, -1, "=", 85455, fActual, False)

                End If

            Next j

            ' Astragal
            If WinInfo.CFNotSet_IsExteriorDoor Then
                ' Astragal has no questionnaire test and starts directly with IsExteriorDoor. This
                ' condition is therefore evaluated for every window that has not yet cached it,
                ' even when every earlier rule failed before reaching that step.
                WinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                WinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bCondition = WinInfo.CF_IsExteriorDoor
            If bCondition Then
                If WinInfo.CFNotSet_IsLooseSash Then
                    ' These loose sash and included sash conditions are the unit-level cache on
                    ' WinInfo, evaluated against the unit container. They are separate from the
                    ' per-slab values cached on each slab's info.
                    WinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsLooseSash = False
                End If
                bCondition = WinInfo.CF_IsLooseSash
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    WinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bCondition = WinInfo.CF_IsSubUnitIncludedSash
            End If
            If bCondition Then
                If WinInfo.CFNotSet_IsVinyl Then
                    WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_pcUnit, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not WinInfo.CF_IsVinyl
            End If
            If bCondition Then

                ' The astragal price is set on the unit container, so it applies once per window
                ' however many slabs the window has.
                fDefault = CustomValue("ReturnAstragalPrice", New NonCS_Pricing.CustomPricingValueParam(m_pcUnit, m_iPriceBookID))
                fActual = fDefault
                m_pcUnit.SetPriceModValue("Astragal", fDefault)
                ' This is the last rule for the window. The outer loop then moves to the next
                ' index, and the cached conditions of this window are not consulted for any other
                ' window.
                AddPricingHistory("Astragal", fDefault, i, -1, -1, -1, "=", 85456, fActual, False)

            End If

        Next i

    End Sub

End Class
