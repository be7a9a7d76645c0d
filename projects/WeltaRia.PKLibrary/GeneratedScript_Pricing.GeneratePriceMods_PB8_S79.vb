' Builds the price modifiers for every window unit and its slab and glass sub-units in price book
' 8. Each pass of the outer loop takes the unit's modifier container and its WindowInfo_PB8
' record, then runs a fixed sequence of rules. Each rule combines question answers, series IDs and
' question visibility with custom conditions. Those conditions are evaluated lazily and cached on
' the info record, so later rules reuse earlier results. A rule that passes gets its amount from a
' pricing table, a dimension table or a named custom value, writes it into the unit or sub-unit
' container, and records a pricing history entry.
Imports System.Math
Imports WeltaRia.PKLibrary.VSATools
Imports WeltaRia.PKLibrary.Callback

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs once per pricing pass over all units. Every unit index i must be valid for
    ''' m_lUnitPriceMods and for lWinInfos, lGaInfos, lSlabInfos and lGlassInfos, because the loop
    ''' indexes them all by i without bounds checks. The inner slab and glass arrays must have at
    ''' least as many entries as the container's Slabs and Glass sub-unit lists. The method's only
    ''' effects are on the price modifier containers, the pricing history and the cached condition
    ''' flags on the info records.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S79(ByVal iWindowCount As Integer, _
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
        ' oPriceMod is the unit-level container for the current window and receives the unit-level
        ' modifiers. oSubPriceMod is reassigned per slab or glass pane and receives the sub-unit
        ' ones. The condition and value callbacks receive whichever container matches the level
        ' being priced.
        Dim oPriceMod As PriceModContainer
        Dim oSubPriceMod As PriceModContainer
        ' Declared outside the loop, so it is not reset between windows; it only changes when a
        ' matching window set is found.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim gaInfo As GrilleAppInfo_PB8

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        ' bIsPriced is rebuilt from scratch at the start of each rule and narrowed step by step; a
        ' rule writes its modifier only if it is still True after the last step.
        Dim bCalcValue As Boolean
        Dim bIsPriced As Boolean
        Dim sLookupKey As String
        Dim sLookupKey2 As String
        Dim sTableName As String

        ' fStationaryPrice always holds the rule's own contribution before any accumulation or
        ' rounding, and is passed to AddPricingHistory next to the final stored value so both can
        ' be recorded.
        Dim fPriceValue As Single
        Dim dblPriceModValue As Single
        Dim fStationaryPrice As Single

        Dim fDimDepth As Single
        Dim iDimDirection As Single

        'Start of unit level pricing

        For i = 0 To iWindowCount - 1

            ' The unit container at index i corresponds to lWinInfos(i), lGaInfos(i),
            ' lSlabInfos(i) and lGlassInfos(i); all four collections must be in the same order.
            oPriceMod = m_lUnitPriceMods.Item(i)

            ' Inside this block a leading dot refers to the window's info record, except within
            ' the nested With blocks for slabs and glass, where it refers to the sub-unit's record
            ' instead.
            With lWinInfos(i)

                gaInfo = lGaInfos(i)

                ' Picks the first window set whose Windows collection contains this window and
                ' stops searching; later sets that also contain it are ignored.
                For j = 0 To iWindowsetCount - 1
                    If lWsInfos(j).windowSet.Windows.Contains(lWinInfos(i).oWindow) Then
                        wsInfo = lWsInfos(j)
                        Exit For
                    End If
                Next

                ' Screen rule: series 32, hinging answer "FF" and a visible hinging question. All
                ' three are cheap field checks, and AndAlso short-circuits, so the custom
                ' conditions below are evaluated only when these pass.
                bIsPriced = (.iSeriesID = 32 AndAlso "FF" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                If bIsPriced Then
                    ' Each custom condition is evaluated at most once per info record. The
                    ' CFNotSet flag starts set, the first rule that needs the condition calls
                    ' CustomCondition and stores the result in the matching CF field, then clears
                    ' the flag. Every later rule for this record reads the cached CF value. The
                    ' flag must be cleared after the store, or the callback would run again on
                    ' every rule.
                    If (.CFNotSet_IsSlidingDoor) Then
                        .CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSlidingDoor = False
                    End If
                    bIsPriced = .CF_IsSlidingDoor
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsSubUnitIncludedFrame) Then
                        .CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bIsPriced = .CF_IsSubUnitIncludedFrame
                End If
                If bIsPriced Then
                    ' The table is keyed only by the nominal size answer; the second key is empty
                    ' for this lookup.
                    sLookupKey = .QV17_Unit_NominalSizeAnswer
                    sLookupKey2 = String.Empty
                    sTableName = "Screen - Vinyl Latitude Sliding Patio (2wd) 2014"
                    dblPriceModValue = Me.DataAccess.LookupPricingAttr(sTableName, "0", sLookupKey, sLookupKey2, m_iPriceBookID)
                    ' The table amount is turned into a deduction. For example, a lookup result of
                    ' 25 is stored as -25. fStationaryPrice then records the same -25, because
                    ' nothing else is added.
                    dblPriceModValue *= -1
                    fStationaryPrice = dblPriceModValue
                    oPriceMod.SetPriceModValue("Screen", dblPriceModValue)
                    ' The "=" operator marks that the value replaced any earlier "Screen" value.
                    ' The unit index is given, and -1 fills the sub-unit index and sub-unit type
                    ' because this is a unit-level modifier.
                    AddPricingHistory("Screen", dblPriceModValue, i, -1, -1, -1, "=", 86903, fStationaryPrice, False)
                End If
                ' Runs once per slab sub-unit in the unit container. lSlabInfos(i)(k) must exist
                ' for each k, because the count comes from the container and not from the info
                ' array.
                For k = 0 To oPriceMod.lSubUnits.Item(SubUnitTypes.Slabs).Count - 1
                    oSubPriceMod = oPriceMod.lSubUnits.Item(SubUnitTypes.Slabs).Item(k)
                    ' Within this block .iSeriesID, the hinging answers and the CF caches belong
                    ' to the slab record. Conditions are therefore cached separately from the
                    ' window's own flags of the same name, and are evaluated against the slab
                    ' container oSubPriceMod.
                    With lSlabInfos(i)(k)
                        ' First alternative: slab series other than 39, hinging answer "S" and a
                        ' visible hinging question. Together with the checks below, the slab must
                        ' be a complete unit and an exterior door, and must be neither a remodel
                        ' size nor vinyl.
                        bIsPriced = (.iSeriesID <> 39 AndAlso "S" = .QV89_Unit_HingingAnswer AndAlso IsVisible(.Q89_Unit_Hinging))
                        If bIsPriced Then
                            If (.CFNotSet_IsCompleteUnit) Then
                                .CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                .CFNotSet_IsCompleteUnit = False
                            End If
                            bIsPriced = .CF_IsCompleteUnit
                        End If
                        If bIsPriced Then
                            If (.CFNotSet_IsExteriorDoor) Then
                                .CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                .CFNotSet_IsExteriorDoor = False
                            End If
                            bIsPriced = .CF_IsExteriorDoor
                        End If
                        If bIsPriced Then
                            If (.CFNotSet_IsRemodSize) Then
                                .CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                .CFNotSet_IsRemodSize = False
                            End If
                            bIsPriced = Not .CF_IsRemodSize
                        End If
                        If bIsPriced Then
                            If (.CFNotSet_IsVinyl) Then
                                .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                .CFNotSet_IsVinyl = False
                            End If
                            bIsPriced = Not .CF_IsVinyl
                        End If
                        ' Second alternative, tried only if the first failed: the same checks with
                        ' hinging answer "SS". If the first failed on a condition rather than on
                        ' the answer, the cached values are reused here and give the same result.
                        ' So in practice this branch can pass only when the answer was "SS" rather
                        ' than "S".
                        If Not bIsPriced Then
                            bIsPriced = (.iSeriesID <> 39 AndAlso "SS" = .QV89_Unit_HingingAnswer AndAlso IsVisible(.Q89_Unit_Hinging))
                            If bIsPriced Then
                                If (.CFNotSet_IsCompleteUnit) Then
                                    .CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                    .CFNotSet_IsCompleteUnit = False
                                End If
                                bIsPriced = .CF_IsCompleteUnit
                            End If
                            If bIsPriced Then
                                If (.CFNotSet_IsExteriorDoor) Then
                                    .CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                    .CFNotSet_IsExteriorDoor = False
                                End If
                                bIsPriced = .CF_IsExteriorDoor
                            End If
                            If bIsPriced Then
                                If (.CFNotSet_IsRemodSize) Then
                                    .CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                    .CFNotSet_IsRemodSize = False
                                End If
                                bIsPriced = Not .CF_IsRemodSize
                            End If
                            If bIsPriced Then
                                If (.CFNotSet_IsVinyl) Then
                                    .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                    .CFNotSet_IsVinyl = False
                                End If
                                bIsPriced = Not .CF_IsVinyl
                            End If
                        End If
                        If bIsPriced Then
                            ' Unlike the unit-level deductions, this lookup keeps the table's
                            ' sign, so the slab gets an addition keyed by the slab's pricing
                            ' lookup answer.
                            sLookupKey = .QV34_Unit_PricingLookupAnswer
                            sLookupKey2 = String.Empty
                            sTableName = "XD Stat Add 2017"
                            dblPriceModValue = Me.DataAccess.LookupPricingAttr(sTableName, "0", sLookupKey, sLookupKey2, m_iPriceBookID)
                            fStationaryPrice = dblPriceModValue
                            oSubPriceMod.SetPriceModValue("Stationary", dblPriceModValue)
                            ' The history entry carries both the unit index i and the slab index k
                            ' with SubUnitTypes.Slabs, so it can be traced to the exact slab.
                            AddPricingHistory("Stationary", dblPriceModValue, i, k, SubUnitTypes.Slabs, -1, "=", 86904, fStationaryPrice, False)
                        End If
                    End With
                Next
                ' Unit-level stationary rule: hinging "S" and visible, a complete unit and an
                ' exterior door. This rule requires IsVinyl to be True, the opposite of the slab
                ' rule above. The window's own cached flags are used here, evaluated against
                ' oPriceMod.
                bIsPriced = ("S" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                If bIsPriced Then
                    If (.CFNotSet_IsCompleteUnit) Then
                        .CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsCompleteUnit = False
                    End If
                    bIsPriced = .CF_IsCompleteUnit
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsExteriorDoor) Then
                        .CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsExteriorDoor = False
                    End If
                    bIsPriced = .CF_IsExteriorDoor
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsVinyl) Then
                        .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsVinyl = False
                    End If
                    bIsPriced = .CF_IsVinyl
                End If
                ' Same checks for hinging "SS", reached only when the "S" path did not price the
                ' unit.
                If Not bIsPriced Then
                    bIsPriced = ("SS" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                    If bIsPriced Then
                        If (.CFNotSet_IsCompleteUnit) Then
                            .CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsCompleteUnit = False
                        End If
                        bIsPriced = .CF_IsCompleteUnit
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsExteriorDoor) Then
                            .CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsExteriorDoor = False
                        End If
                        bIsPriced = .CF_IsExteriorDoor
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = .CF_IsVinyl
                    End If
                End If
                If bIsPriced Then
                    ' The lookup key is the hinging answer itself, so the "S" and "SS" cases read
                    ' different rows of the same table.
                    sLookupKey = .QV20_Unit_HingingAnswer
                    sLookupKey2 = String.Empty
                    sTableName = "XD Stat Deduct Vinyl"
                    dblPriceModValue = Me.DataAccess.LookupPricingAttr(sTableName, "0", sLookupKey, sLookupKey2, m_iPriceBookID)
                    ' Negated like the screen rule, so a table amount of 40 becomes -40 on
                    ' "Stationary Unit".
                    dblPriceModValue *= -1
                    fStationaryPrice = dblPriceModValue
                    oPriceMod.SetPriceModValue("Stationary Unit", dblPriceModValue)
                    AddPricingHistory("Stationary Unit", dblPriceModValue, i, -1, -1, -1, "=", 86905, fStationaryPrice, False)
                End If

                ' Series 38 units that are also tilt-turn get their hinging price from the named
                ' custom value instead of a table lookup.
                bIsPriced = (.iSeriesID = 38)
                If bIsPriced Then
                    If (.CFNotSet_IsTiltTurn) Then
                        .CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsTiltTurn = False
                    End If
                    bIsPriced = .CF_IsTiltTurn
                End If
                If bIsPriced Then
                    ' CustomValue receives the unit container and price book ID. Its result is
                    ' stored as is, with no sign change or rounding.
                    dblPriceModValue = CustomValue("ReturnTiltTurnHingingPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    fStationaryPrice = dblPriceModValue
                    oPriceMod.SetPriceModValue("Hinging", dblPriceModValue)
                    AddPricingHistory("Hinging", dblPriceModValue, i, -1, -1, -1, "=", 86909, fStationaryPrice, False)
                End If
                ' First stationary-hardware rule. For hinging "S" the unit must not be oversized
                ' and not vinyl, must be an inswing casement, not a special radius, must include
                ' the sub-unit frame, and must not be priced as a picture unit.
                bIsPriced = ("S" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                ' The oversized exclusion is a plain string comparison on the nominal size answer;
                ' it is applied before any custom condition is evaluated.
                bIsPriced = bIsPriced AndAlso "Oversized" <> .QV17_Unit_NominalSizeAnswer
                If bIsPriced Then
                    If (.CFNotSet_IsVinyl) Then
                        .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsVinyl = False
                    End If
                    bIsPriced = Not .CF_IsVinyl
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsInswingCasement) Then
                        .CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsInswingCasement = False
                    End If
                    bIsPriced = .CF_IsInswingCasement
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsSpecialRadius) Then
                        .CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSpecialRadius = False
                    End If
                    bIsPriced = Not .CF_IsSpecialRadius
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsSubUnitIncludedFrame) Then
                        .CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bIsPriced = .CF_IsSubUnitIncludedFrame
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsStatInswgCSpricedAsPict) Then
                        .CF_IsStatInswgCSpricedAsPict = CustomCondition("IsStatInswgCSpricedAsPict", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsStatInswgCSpricedAsPict = False
                    End If
                    bIsPriced = Not .CF_IsStatInswgCSpricedAsPict
                End If
                ' Alternative for hinging "SS", tried only when the "S" path failed. It has the
                ' same shape, except it checks IsInswingFrenchCasement where the "S" path checks
                ' IsInswingCasement.
                If Not bIsPriced Then
                    bIsPriced = ("SS" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                    bIsPriced = bIsPriced AndAlso "Oversized" <> .QV17_Unit_NominalSizeAnswer
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsInswingFrenchCasement) Then
                            .CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsInswingFrenchCasement = False
                        End If
                        bIsPriced = .CF_IsInswingFrenchCasement
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsSpecialRadius) Then
                            .CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsSpecialRadius = False
                        End If
                        bIsPriced = Not .CF_IsSpecialRadius
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsSubUnitIncludedFrame) Then
                            .CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bIsPriced = .CF_IsSubUnitIncludedFrame
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsStatInswgCSpricedAsPict) Then
                            .CF_IsStatInswgCSpricedAsPict = CustomCondition("IsStatInswgCSpricedAsPict", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsStatInswgCSpricedAsPict = False
                        End If
                        bIsPriced = Not .CF_IsStatInswgCSpricedAsPict
                    End If
                End If
                If bIsPriced Then
                    ' The deduction is read from a dimension table using the containing unit's
                    ' height as the lookup dimension; the other two dimensions are passed as 0.
                    fDimDepth = oPriceMod.ContainingUnit.Height
                    dblPriceModValue = Me.DataAccess.LookupPricingDim("IC\IFC Stat Hinge Deduct 2014", "0", fDimDepth, 0, 0, m_iPriceBookID)
                    dblPriceModValue *= -1
                    fStationaryPrice = dblPriceModValue
                    ' This rule and the next two add to "Stationary Hardware" instead of replacing
                    ' it, so their order and any earlier value matter. For example, with an
                    ' existing value of 5 and a lookup of 12, fStationaryPrice is -12 and the
                    ' stored value is -7. The "+" in the history entry records the accumulation.
                    dblPriceModValue += oPriceMod.GetPriceModValue("Stationary Hardware")
                    oPriceMod.SetPriceModValue("Stationary Hardware", dblPriceModValue)
                    AddPricingHistory("Stationary Hardware", dblPriceModValue, i, -1, -1, -1, "+", 86910, fStationaryPrice, False)
                End If
                ' Second stationary-hardware rule: hinging "SS", not vinyl, inswing French
                ' casement, not a special radius, and the sub-unit frame included. It has neither
                ' the oversized check nor the priced-as-picture check. Because the conditions
                ' overlap, an "SS" unit that also passed the previous rule gets both deductions
                ' accumulated. For example, two lookups of 12 add -24 in total.
                bIsPriced = ("SS" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                If bIsPriced Then
                    If (.CFNotSet_IsVinyl) Then
                        .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsVinyl = False
                    End If
                    bIsPriced = Not .CF_IsVinyl
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsInswingFrenchCasement) Then
                        .CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bIsPriced = .CF_IsInswingFrenchCasement
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsSpecialRadius) Then
                        .CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSpecialRadius = False
                    End If
                    bIsPriced = Not .CF_IsSpecialRadius
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsSubUnitIncludedFrame) Then
                        .CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bIsPriced = .CF_IsSubUnitIncludedFrame
                End If
                If bIsPriced Then
                    ' Same height-based lookup and table as the previous rule, so when both rules
                    ' pass, the same amount is deducted twice.
                    fDimDepth = oPriceMod.ContainingUnit.Height
                    dblPriceModValue = Me.DataAccess.LookupPricingDim("IC\IFC Stat Hinge Deduct 2014", "0", fDimDepth, 0, 0, m_iPriceBookID)
                    dblPriceModValue *= -1
                    fStationaryPrice = dblPriceModValue
                    dblPriceModValue += oPriceMod.GetPriceModValue("Stationary Hardware")
                    oPriceMod.SetPriceModValue("Stationary Hardware", dblPriceModValue)
                    AddPricingHistory("Stationary Hardware", dblPriceModValue, i, -1, -1, -1, "+", 86911, fStationaryPrice, False)
                End If
                ' Third stationary-hardware rule: hinging "SS", French casement and the sub-unit
                ' frame included. Its amount comes from an attribute table keyed by the unit's
                ' QV16 pricing lookup answer.
                bIsPriced = ("SS" = .QV20_Unit_HingingAnswer AndAlso IsVisible(.Q20_Unit_Hinging))
                If bIsPriced Then
                    If (.CFNotSet_IsFrenchCasement) Then
                        .CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsFrenchCasement = False
                    End If
                    bIsPriced = .CF_IsFrenchCasement
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsSubUnitIncludedFrame) Then
                        .CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bIsPriced = .CF_IsSubUnitIncludedFrame
                End If
                If bIsPriced Then
                    sLookupKey = .QV16_Unit_PricingLookupAnswer
                    sLookupKey2 = String.Empty
                    sTableName = "FrenchCS Stat Hrdw 2017"
                    dblPriceModValue = Me.DataAccess.LookupPricingAttr(sTableName, "0", sLookupKey, sLookupKey2, m_iPriceBookID)
                    dblPriceModValue *= -1
                    fStationaryPrice = dblPriceModValue
                    ' Adds onto whatever the two height-based rules left in "Stationary Hardware".
                    ' For example, -7 from those rules and a lookup of 3 give -10.
                    dblPriceModValue += oPriceMod.GetPriceModValue("Stationary Hardware")
                    oPriceMod.SetPriceModValue("Stationary Hardware", dblPriceModValue)
                    AddPricingHistory("Stationary Hardware", dblPriceModValue, i, -1, -1, -1, "+", 86912, fStationaryPrice, False)
                End If

                ' Performance rule: the series must be neither 37 nor 38, and the performance
                ' question must be visible. The answer must be something other than standard
                ' performance or any of the listed impact and hurricane-zone values. Each step
                ' repeats the visibility test, so a hidden question fails the rule whatever its
                ' answer.
                bIsPriced = .iSeriesID <> 37
                bIsPriced = (bIsPriced AndAlso .iSeriesID <> 38 AndAlso "Standard Performance" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 3" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 3 - Not Rated" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 4" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 4 - Dade County" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 4 - Not Rated" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "High Velocity Hurricane Zone" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                bIsPriced = (bIsPriced AndAlso "High Velocity Hurricane Zone - Not Rated" <> .QV26_Performance_PerformanceAnswer) AndAlso IsVisible(.Q26_Performance_Performance)
                ' Component-part units are excluded; the condition is cached on the window record
                ' and reused by the impact and secure-glaze rules below.
                If bIsPriced Then
                    If (.CFNotSet_IsComponentParts) Then
                        .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsComponentParts = False
                    End If
                    bIsPriced = Not .CF_IsComponentParts
                End If
                If bIsPriced Then
                    ' The performance amount comes entirely from the named custom value, evaluated
                    ' against the unit container.
                    dblPriceModValue = CustomValue("ReturnPerformancePrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    fStationaryPrice = dblPriceModValue
                    oPriceMod.SetPriceModValue("Performance", dblPriceModValue)
                    AddPricingHistory("Performance", dblPriceModValue, i, -1, -1, -1, "=", 86917, fStationaryPrice, False)
                End If

                ' Reuses j, which held the window set index, as the glass pane index; the earlier
                ' search has finished by now. lGlassInfos(i)(j) must exist for every glass
                ' sub-unit in the container.
                For j = 0 To oPriceMod.lSubUnits.Item(SubUnitTypes.Glass).Count - 1
                    oSubPriceMod = oPriceMod.lSubUnits.Item(SubUnitTypes.Glass).Item(j)
                    With lGlassInfos(i)(j)
                        ' Glass panes use their own QV91 performance answer with the same
                        ' exclusion list as the unit. Only series 37 is excluded here, so a series
                        ' 38 pane is not excluded by series as the unit is.
                        bIsPriced = (.iSeriesID <> 37 AndAlso "Standard Performance" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 3" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 3 - Not Rated" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 4" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 4 - Dade County" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "Impact Missile D - Zone 4 - Not Rated" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "High Velocity Hurricane Zone" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        bIsPriced = (bIsPriced AndAlso "High Velocity Hurricane Zone - Not Rated" <> .QV91_Performance_PerformanceAnswer) AndAlso IsVisible(.Q91_Performance_Performance)
                        If bIsPriced Then
                            If (.CFNotSet_IsComponentParts) Then
                                ' IsComponentParts is evaluated against the glass container and
                                ' cached on the glass record, separately from the unit's cached
                                ' flag.
                                .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oSubPriceMod, m_iPriceBookID))
                                .CFNotSet_IsComponentParts = False
                            End If
                            bIsPriced = Not .CF_IsComponentParts
                        End If
                        If bIsPriced Then
                            dblPriceModValue = CustomValue("ReturnHighPerformanceGlassPrice", New CustomPricingValueParam(oSubPriceMod, m_iPriceBookID))
                            fStationaryPrice = dblPriceModValue
                            oSubPriceMod.SetPriceModValue("High Performance Glass", dblPriceModValue)
                            ' Recorded with the pane index j and SubUnitTypes.Glass so the history
                            ' identifies the pane.
                            AddPricingHistory("High Performance Glass", dblPriceModValue, i, j, SubUnitTypes.Glass, -1, "=", 86918, fStationaryPrice, False)
                        End If
                    End With
                Next
                ' Impact rule: a chain of alternatives, one per impact or hurricane-zone answer,
                ' each also requiring a visible question, not component parts and not vinyl. Each
                ' branch runs only while bIsPriced is still False. The answer can equal at most
                ' one of the strings, so at most one branch can pass its answer check. The
                ' condition results are cached, so later branches repeat no callbacks.
                bIsPriced = ("Impact Missile D - Zone 3" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                If bIsPriced Then
                    If (.CFNotSet_IsComponentParts) Then
                        .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsComponentParts = False
                    End If
                    bIsPriced = Not .CF_IsComponentParts
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsVinyl) Then
                        .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsVinyl = False
                    End If
                    bIsPriced = Not .CF_IsVinyl
                End If
                ' Reached when the Zone 3 branch failed; the same pattern continues for each
                ' remaining answer, down to the last hurricane-zone value.
                If Not bIsPriced Then
                    bIsPriced = ("Impact Missile D - Zone 3 - Not Rated" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If Not bIsPriced Then
                    bIsPriced = ("Impact Missile D - Zone 4" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If Not bIsPriced Then
                    bIsPriced = ("Impact Missile D - Zone 4 - Dade County" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If Not bIsPriced Then
                    bIsPriced = ("Impact Missile D - Zone 4 - Not Rated" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If Not bIsPriced Then
                    bIsPriced = ("High Velocity Hurricane Zone" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If Not bIsPriced Then
                    bIsPriced = ("High Velocity Hurricane Zone - Not Rated" = .QV26_Performance_PerformanceAnswer AndAlso IsVisible(.Q26_Performance_Performance))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                ' The impact amount comes from the named custom value for the whole unit and
                ' replaces any earlier "Impact" value.
                If bIsPriced Then
                    dblPriceModValue = CustomValue("ReturnImpactPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    fStationaryPrice = dblPriceModValue
                    oPriceMod.SetPriceModValue("Impact", dblPriceModValue)
                    AddPricingHistory("Impact", dblPriceModValue, i, -1, -1, -1, "=", 86919, fStationaryPrice, False)
                End If
                ' Secure-glaze rule: the glazing bead answer must be one of the three
                ' secure-glazed values with a visible question, and the unit must be neither
                ' component parts nor vinyl. The alternatives are tried in order, as in the impact
                ' rule.
                bIsPriced = ("Secure Glazed - Beveled" = .QV92_Glass_GlazingBeadAnswer AndAlso IsVisible(.Q92_Glass_GlazingBead))
                If bIsPriced Then
                    If (.CFNotSet_IsComponentParts) Then
                        .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsComponentParts = False
                    End If
                    bIsPriced = Not .CF_IsComponentParts
                End If
                If bIsPriced Then
                    If (.CFNotSet_IsVinyl) Then
                        .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        .CFNotSet_IsVinyl = False
                    End If
                    bIsPriced = Not .CF_IsVinyl
                End If
                If Not bIsPriced Then
                    bIsPriced = ("Secure Glazed - Ovolo" = .QV92_Glass_GlazingBeadAnswer AndAlso IsVisible(.Q92_Glass_GlazingBead))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If Not bIsPriced Then
                    bIsPriced = ("Secure Glazed - Square (S4S)" = .QV92_Glass_GlazingBeadAnswer AndAlso IsVisible(.Q92_Glass_GlazingBead))
                    If bIsPriced Then
                        If (.CFNotSet_IsComponentParts) Then
                            .CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsComponentParts = False
                        End If
                        bIsPriced = Not .CF_IsComponentParts
                    End If
                    If bIsPriced Then
                        If (.CFNotSet_IsVinyl) Then
                            .CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            .CFNotSet_IsVinyl = False
                        End If
                        bIsPriced = Not .CF_IsVinyl
                    End If
                End If
                If bIsPriced Then
                    ' Uses the same custom value as the impact rule, so the secure-glaze amount is
                    ' derived from the impact price.
                    dblPriceModValue = CustomValue("ReturnImpactPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    ' Takes half of the impact price. For example, 40.30 becomes 20.15.
                    dblPriceModValue *= 0.5F
                    ' Captured before rounding, so the history's stationary price keeps the
                    ' unrounded half while the stored modifier holds the rounded one.
                    fStationaryPrice = dblPriceModValue
                    ' Rounds the halved value with the class's Round call before storing it.
                    dblPriceModValue = Round(dblPriceModValue, 0.05F, 1)
                    oPriceMod.SetPriceModValue("Secure Glaze", dblPriceModValue)
                    ' The history entry uses "=" because "Secure Glaze" is replaced, not
                    ' accumulated, on each pass.
                    AddPricingHistory("Secure Glaze", dblPriceModValue, i, -1, -1, -1, "=", 86920, fStationaryPrice, False)
                End If

            End With

        Next
    End Sub
End Class
