' Sets the Frame, Panel and Base Price modifiers for every window from a fixed sequence of rules,
' writing into the unit and sash PriceModContainer objects held in m_lUnitPriceMods. For each
' window the rules run in order: Frame rules for the unit, Panel rules for each sash sub-unit,
' then Base Price rules for the unit. A rule combines answers to unit questions, each gated by
' IsVisible, with named custom conditions that are evaluated at most once per info object and then
' cached. When a rule holds, the value comes from CustomValue, a constant 0 or a pricing-table
' lookup. Each value is stored with SetPriceModValue and then logged with AddPricingHistory.
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.PartsEnums
Imports WeltaRia.VSACADSupport
Imports WeltaRia.PartsData
Imports WeltaRia.CalculationResults
Imports WeltaRia.Entities
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Partial Class GeneratedScript_Pricing_PB8"

    ''' <summary>
    ''' Processes windows in index order from 0 to iWindowCount - 1, using the same index into
    ''' m_lUnitPriceMods, lWinInfos, lGaInfos and lSlabInfos, so each of these must hold at least
    ''' iWindowCount entries in matching order. Every CustomCondition and CustomValue call gets the
    ''' current container and m_iPriceBookID. The rules run one after another with no early exit, so
    ''' several rules can write the same key for one unit. Within a window, a rule later in the
    ''' method is evaluated after any earlier rule's write.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S42(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer _
    , ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8 _
    , ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8() _
    , ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()() _
    , ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
        ' nTmp receives the value a rule produces. nPriceMod is always set to the same number and
        ' passed to AddPricingHistory as a separate argument.
        Dim nTmp As Single
        Dim nPriceMod As Single
        Dim iWin As Integer
        Dim iWindowSet As Integer
        Dim iSlab As Integer
        Dim gaProps As GrilleAppInfo_PB8
        Dim sLookupAttr As String
        Dim sInputAttr As String
        Dim sSearchFile As String
        ' Container for the current sash sub-unit, taken from
        ' oUnitPriceMod.lSubUnits(SubUnitTypes.eSash). Panel values are written here, while Frame
        ' and Base Price go to oUnitPriceMod.
        Dim soSlabPriceMod As NonCS_Pricing.PriceModContainer
        ' Holds the running result of one rule. "If bCondition Then bCondition = X" narrows it
        ' with a logical AND, and "If Not bCondition Then" opens an alternative group, giving a
        ' logical OR of AND groups. Because later tests run only when needed, custom conditions
        ' are evaluated lazily.
        Dim bCondition As Boolean
        Dim oUnitPriceMod As NonCS_Pricing.PriceModContainer
        Dim winProps As WindowInfo_PB8
        ' Declared outside the window loop and initialised to Nothing. If no window set contains
        ' the current window, it keeps the value found for an earlier window, or Nothing for the
        ' first window.
        Dim wsProps As WindowSetInfo_PB8 = Nothing
        Dim slabProps As SlabInfo_PB8
        For iWin = 0 To iWindowCount - 1
            ' The unit container at index iWin is the target of every Frame and Base Price write
            ' for this window and is also the context passed to the unit-level custom conditions
            ' and values.
            oUnitPriceMod = m_lUnitPriceMods.Item(iWin)
            winProps = lWinInfos(iWin)
            gaProps = lGaInfos(iWin)
            ' Scans the window sets in order and stops at the first one whose Windows collection
            ' contains this window's oWindow, so with duplicate membership the lowest index wins.
            For iWindowSet = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowSet).windowSet.Windows.Contains(winProps.oWindow) Then
                    wsProps = lWsInfos(iWindowSet)
                    Exit For
                End If
            Next iWindowSet
            ' Caching pattern used for every named condition. While CFNotSet_X is True,
            ' CustomCondition is called once, its result is stored in CF_X and the flag is
            ' cleared. Any later test of X on the same winProps in this pass reads the stored
            ' value without calling again. For example, IsExteriorDoor is computed here and reused
            ' by the Base Price rules further down.
            If winProps.CFNotSet_IsExteriorDoor Then
                winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                winProps.CFNotSet_IsExteriorDoor = False
            End If
            ' Frame rule, first alternative: IsExteriorDoor AND IsLooseFrame AND IsVistaLuxe. If
            ' IsExteriorDoor is False, neither of the other two conditions is evaluated for this
            ' group.
            bCondition = winProps.CF_IsExteriorDoor
            If bCondition Then
                If winProps.CFNotSet_IsLooseFrame Then
                    winProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsLooseFrame = False
                End If
                bCondition = winProps.CF_IsLooseFrame
            End If
            If bCondition Then
                If winProps.CFNotSet_IsVistaLuxe Then
                    winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = winProps.CF_IsVistaLuxe
            End If
            ' Second alternative, tried only when the first failed: IsCompleteUnit AND
            ' IsExteriorDoor AND IsVistaLuxe. Each condition is already cached if the first group
            ' reached it.
            If Not bCondition Then
                If winProps.CFNotSet_IsCompleteUnit Then
                    winProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = winProps.CF_IsCompleteUnit
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsVistaLuxe Then
                        winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = winProps.CF_IsVistaLuxe
                End If
            End If
            ' Third alternative: the frame-type answer is "Sash Set" and that question is visible,
            ' AND IsLooseFrame AND IsSwingingDoorTransom AND IsVistaLuxe. A hidden question fails
            ' the test even if its stored answer is "Sash Set".
            If Not bCondition Then
                bCondition = winProps.QV3_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(winProps.Q3_Unit_FrameType)
                If bCondition Then
                    If winProps.CFNotSet_IsLooseFrame Then
                        winProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = winProps.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSwingingDoorTransom Then
                        winProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = winProps.CF_IsSwingingDoorTransom
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsVistaLuxe Then
                        winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = winProps.CF_IsVistaLuxe
                End If
            End If
            ' Fourth alternative: the visible "Sash Set" frame type AND IsCompleteUnit AND
            ' IsSwingingDoorTransom AND IsVistaLuxe. The frame-type test is recomputed here
            ' because bCondition was overwritten by the third group.
            If Not bCondition Then
                bCondition = winProps.QV3_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(winProps.Q3_Unit_FrameType)
                If bCondition Then
                    If winProps.CFNotSet_IsCompleteUnit Then
                        winProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = winProps.CF_IsCompleteUnit
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSwingingDoorTransom Then
                        winProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = winProps.CF_IsSwingingDoorTransom
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsVistaLuxe Then
                        winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = winProps.CF_IsVistaLuxe
                End If
            End If
            ' Any of the four groups leads here. For example, a complete unit that is an exterior
            ' door and VistaLuxe passes through the second group and gets its Frame value from the
            ' ReturnVistaLuxeXDFramePrice custom value.
            If bCondition Then
                nTmp = CustomValue("ReturnVistaLuxeXDFramePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Frame", nTmp)
                ' Unit-level history entries pass -1 as the sub-unit index and -1 cast to
                ' SubUnitTypes as the sub-unit type. Each rule's call passes its own distinct
                ' numeric constant.
                AddPricingHistory("Frame", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87186, nPriceMod, False)
            End If
            ' The loop bound comes from the container's sash sub-unit list, not from lSlabInfos,
            ' so lSlabInfos(iWin) must have at least as many entries as there are sash sub-units.
            ' If there are no sash sub-units, the loop body never runs.
            For iSlab = 0 To oUnitPriceMod.lSubUnits(SubUnitTypes.eSash).Count - 1
                soSlabPriceMod = oUnitPriceMod.lSubUnits(SubUnitTypes.eSash).Item(iSlab)
                ' The slab info at the same index as the sash container supplies the cached
                ' conditions. Slab-level conditions are evaluated against soSlabPriceMod,
                ' separately from the unit-level cache on winProps.
                slabProps = lSlabInfos(iWin)(iSlab)
                If slabProps.CFNotSet_IsExteriorDoor Then
                    slabProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                    slabProps.CFNotSet_IsExteriorDoor = False
                End If
                ' Panel rule with six OR'd groups:
                ' ExteriorDoor+LooseSash+SubUnitIncludedSash+VistaLuxe;
                ' CompleteUnit+ExteriorDoor+VistaLuxe;
                ' LooseSash+SubUnitIncludedSash+SwingingDoorTransom+VistaLuxe;
                ' CompleteUnit+SwingingDoorTransom+VistaLuxe;
                ' LooseSash+MultiSlide+VistaLuxe+TurnedOff;
                ' CompleteUnit+MultiSlide+VistaLuxe+TurnedOff.
                bCondition = slabProps.CF_IsExteriorDoor
                If bCondition Then
                    If slabProps.CFNotSet_IsLooseSash Then
                        slabProps.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = slabProps.CF_IsLooseSash
                End If
                If bCondition Then
                    If slabProps.CFNotSet_IsSubUnitIncludedSash Then
                        slabProps.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = slabProps.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If slabProps.CFNotSet_IsVistaLuxe Then
                        slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = slabProps.CF_IsVistaLuxe
                End If
                ' Second group: IsCompleteUnit AND IsExteriorDoor AND IsVistaLuxe for this sash.
                If Not bCondition Then
                    If slabProps.CFNotSet_IsCompleteUnit Then
                        slabProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = slabProps.CF_IsCompleteUnit
                    If bCondition Then
                        If slabProps.CFNotSet_IsExteriorDoor Then
                            slabProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsExteriorDoor = False
                        End If
                        bCondition = slabProps.CF_IsExteriorDoor
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_IsVistaLuxe Then
                            slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsVistaLuxe = False
                        End If
                        bCondition = slabProps.CF_IsVistaLuxe
                    End If
                End If
                ' Third group: IsLooseSash AND IsSubUnitIncludedSash AND IsSwingingDoorTransom AND
                ' IsVistaLuxe.
                If Not bCondition Then
                    If slabProps.CFNotSet_IsLooseSash Then
                        slabProps.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = slabProps.CF_IsLooseSash
                    If bCondition Then
                        If slabProps.CFNotSet_IsSubUnitIncludedSash Then
                            slabProps.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bCondition = slabProps.CF_IsSubUnitIncludedSash
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_IsSwingingDoorTransom Then
                            slabProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsSwingingDoorTransom = False
                        End If
                        bCondition = slabProps.CF_IsSwingingDoorTransom
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_IsVistaLuxe Then
                            slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsVistaLuxe = False
                        End If
                        bCondition = slabProps.CF_IsVistaLuxe
                    End If
                End If
                ' Fourth group: IsCompleteUnit AND IsSwingingDoorTransom AND IsVistaLuxe.
                If Not bCondition Then
                    If slabProps.CFNotSet_IsCompleteUnit Then
                        slabProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = slabProps.CF_IsCompleteUnit
                    If bCondition Then
                        If slabProps.CFNotSet_IsSwingingDoorTransom Then
                            slabProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsSwingingDoorTransom = False
                        End If
                        bCondition = slabProps.CF_IsSwingingDoorTransom
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_IsVistaLuxe Then
                            slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsVistaLuxe = False
                        End If
                        bCondition = slabProps.CF_IsVistaLuxe
                    End If
                End If
                ' Fifth group: IsLooseSash AND IsMultiSlide AND IsVistaLuxe AND TurnedOff.
                If Not bCondition Then
                    If slabProps.CFNotSet_IsLooseSash Then
                        slabProps.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = slabProps.CF_IsLooseSash
                    If bCondition Then
                        If slabProps.CFNotSet_IsMultiSlide Then
                            slabProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsMultiSlide = False
                        End If
                        bCondition = slabProps.CF_IsMultiSlide
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_IsVistaLuxe Then
                            slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsVistaLuxe = False
                        End If
                        bCondition = slabProps.CF_IsVistaLuxe
                    End If
                    ' TurnedOff is tested as True here, not negated, so this group needs the
                    ' condition to hold.
                    If bCondition Then
                        If slabProps.CFNotSet_TurnedOff Then
                            slabProps.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_TurnedOff = False
                        End If
                        bCondition = slabProps.CF_TurnedOff
                    End If
                End If
                ' Sixth group: IsCompleteUnit AND IsMultiSlide AND IsVistaLuxe AND TurnedOff.
                If Not bCondition Then
                    If slabProps.CFNotSet_IsCompleteUnit Then
                        slabProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = slabProps.CF_IsCompleteUnit
                    If bCondition Then
                        If slabProps.CFNotSet_IsMultiSlide Then
                            slabProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsMultiSlide = False
                        End If
                        bCondition = slabProps.CF_IsMultiSlide
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_IsVistaLuxe Then
                            slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_IsVistaLuxe = False
                        End If
                        bCondition = slabProps.CF_IsVistaLuxe
                    End If
                    If bCondition Then
                        If slabProps.CFNotSet_TurnedOff Then
                            slabProps.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                            slabProps.CFNotSet_TurnedOff = False
                        End If
                        bCondition = slabProps.CF_TurnedOff
                    End If
                End If
                ' When any group holds, the sash's Panel value is set from
                ' ReturnVistaLuxeXDPanelPrice, evaluated against the sash container.
                If bCondition Then
                    nTmp = CustomValue("ReturnVistaLuxeXDPanelPrice", New NonCS_Pricing.CustomPricingValueParam(soSlabPriceMod, m_iPriceBookID))
                    nPriceMod = nTmp
                    soSlabPriceMod.SetPriceModValue("Panel", nTmp)
                    ' Sash-level history entries carry both the window index and the sash index,
                    ' with SubUnitTypes.eSash as the sub-unit type.
                    AddPricingHistory("Panel", nTmp, iWin, iSlab, SubUnitTypes.eSash, -1, "=", 87187, nPriceMod, False)
                End If
            Next iSlab
            ' Zero-frame rule: (the sidelite operation is "Fixed - Direct Set" and visible AND
            ' IsExteriorDoor AND NOT IsVinyl AND NOT IsVistaLuxe) OR IsCornerSection.
            bCondition = winProps.QV2_Unit_SideliteOperationAnswer = "Fixed - Direct Set" AndAlso IsVisible(winProps.Q2_Unit_SideliteOperation)
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winProps.CFNotSet_IsVinyl Then
                    winProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsVinyl = False
                End If
                ' The negation means a vinyl unit fails this group.
                bCondition = Not winProps.CF_IsVinyl
            End If
            If bCondition Then
                If winProps.CFNotSet_IsVistaLuxe Then
                    winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not winProps.CF_IsVistaLuxe
            End If
            ' IsCornerSection alone satisfies the rule, whatever the sidelite answer is.
            If Not bCondition Then
                If winProps.CFNotSet_IsCornerSection Then
                    winProps.CF_IsCornerSection = CustomCondition("IsCornerSection", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCornerSection = False
                End If
                bCondition = winProps.CF_IsCornerSection
            End If
            ' This rule runs after the VistaLuxe frame rule. A corner section that also matched
            ' that rule gets Frame set twice, first to the custom value and then to 0, and both
            ' writes are logged.
            If bCondition Then
                nTmp = 0
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Frame", nTmp)
                AddPricingHistory("Frame", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87188, nPriceMod, False)
            End If
            ' Second pass over the same sash sub-units, independent of the first pass. It re-reads
            ' the container and slab info for each index.
            For iSlab = 0 To oUnitPriceMod.lSubUnits(SubUnitTypes.eSash).Count - 1
                soSlabPriceMod = oUnitPriceMod.lSubUnits(SubUnitTypes.eSash).Item(iSlab)
                slabProps = lSlabInfos(iWin)(iSlab)
                ' Uses the slab's own sidelite question and answer (the Q31/QV31 pair), not the
                ' unit's. The same grouping applies: (Fixed - Direct Set AND ExteriorDoor AND NOT
                ' Vinyl AND NOT VistaLuxe) OR CornerSection.
                bCondition = slabProps.QV31_Unit_SideliteOperationAnswer = "Fixed - Direct Set" AndAlso IsVisible(slabProps.Q31_Unit_SideliteOperation)
                If bCondition Then
                    If slabProps.CFNotSet_IsExteriorDoor Then
                        slabProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = slabProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If slabProps.CFNotSet_IsVinyl Then
                        slabProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not slabProps.CF_IsVinyl
                End If
                If bCondition Then
                    If slabProps.CFNotSet_IsVistaLuxe Then
                        slabProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not slabProps.CF_IsVistaLuxe
                End If
                If Not bCondition Then
                    If slabProps.CFNotSet_IsCornerSection Then
                        slabProps.CF_IsCornerSection = CustomCondition("IsCornerSection", New NonCS_Pricing.CustomPricingConditionParam(soSlabPriceMod, m_iPriceBookID))
                        slabProps.CFNotSet_IsCornerSection = False
                    End If
                    bCondition = slabProps.CF_IsCornerSection
                End If
                ' Sets this sash's Panel to 0. If the first sash pass also matched, the panel
                ' custom value was written earlier and is followed by this 0.
                If bCondition Then
                    nTmp = 0
                    nPriceMod = nTmp
                    soSlabPriceMod.SetPriceModValue("Panel", nTmp)
                    AddPricingHistory("Panel", nTmp, iWin, iSlab, SubUnitTypes.eSash, -1, "=", 87189, nPriceMod, False)
                End If
            Next iSlab
            ' First of four Base Price material rules. Between them they need different sash
            ' materials, panel-style answers or corner-section states, so at most one of the four
            ' can fire for a window. This one requires a visible sash material other than
            ' "Fiberglass", AND IsCompleteUnit AND IsCornerSection AND IsExteriorDoor.
            bCondition = winProps.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(winProps.Q28_Unit_SashMaterial)
            If bCondition Then
                If winProps.CFNotSet_IsCompleteUnit Then
                    winProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = winProps.CF_IsCompleteUnit
            End If
            If bCondition Then
                If winProps.CFNotSet_IsCornerSection Then
                    winProps.CF_IsCornerSection = CustomCondition("IsCornerSection", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCornerSection = False
                End If
                bCondition = winProps.CF_IsCornerSection
            End If
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            ' The price comes from the wood corner-section table. The unit's pricing-lookup answer
            ' is the input attribute, an empty lookup attribute and "0" are passed, and the
            ' current price book scopes the lookup.
            If bCondition Then
                sInputAttr = winProps.QV16_Unit_PricingLookupAnswer
                sLookupAttr = String.Empty
                sSearchFile = "XD Corner Section Wood Pricing 2017"
                ' Me is cast to VSAPKLibrary to reach DataAccess. CType raises
                ' InvalidCastException if the runtime instance is not of that type.
                nTmp = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sSearchFile, "0", sInputAttr, sLookupAttr, m_iPriceBookID)
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Base Price", nTmp)
                AddPricingHistory("Base Price", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87190, nPriceMod, False)
            End If
            ' Pivot-door rule: IsPivotDoor AND NOT IsVistaLuxeAL. It is independent of the
            ' material rules, so it can write Base Price in the same window as one of them, and
            ' the later write runs afterwards.
            If winProps.CFNotSet_IsPivotDoor Then
                winProps.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                winProps.CFNotSet_IsPivotDoor = False
            End If
            bCondition = winProps.CF_IsPivotDoor
            If bCondition Then
                If winProps.CFNotSet_IsVistaLuxeAL Then
                    winProps.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsVistaLuxeAL = False
                End If
                bCondition = Not winProps.CF_IsVistaLuxeAL
            End If
            If bCondition Then
                nTmp = CustomValue("ReturnPivotDoorBasePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Base Price", nTmp)
                AddPricingHistory("Base Price", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87191, nPriceMod, False)
            End If
            ' Fiberglass rule: the visible sash material is "Fiberglass" AND the visible panel
            ' style is not "714FG". The next line's AndAlso chain stops before IsVisible if the
            ' style answer is "714FG".
            bCondition = winProps.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(winProps.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso winProps.QV32_Unit_WhichPanelStylesAnswer <> "714FG" AndAlso IsVisible(winProps.Q32_Unit_WhichPanelStyles)
            If bCondition Then
                If winProps.CFNotSet_IsCGIMyQ Then
                    winProps.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCGIMyQ = False
                End If
                ' The negation means a unit for which IsCGIMyQ holds is excluded.
                bCondition = Not winProps.CF_IsCGIMyQ
            End If
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            ' Reached when the unit is Fiberglass, its panel style is not 714FG, IsCGIMyQ is false
            ' and the unit is an exterior door. The price comes from
            ' ReturnFiberglassDoorBasePrice.
            If bCondition Then
                nTmp = CustomValue("ReturnFiberglassDoorBasePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Base Price", nTmp)
                AddPricingHistory("Base Price", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87192, nPriceMod, False)
            End If
            ' Formula rule, two groups sharing the tail NOT IsCGIMyQ AND NOT IsCornerSection AND
            ' IsExteriorDoor. The first group needs a visible "Fiberglass" sash material with a
            ' visible "714FG" panel style.
            bCondition = winProps.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(winProps.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso winProps.QV32_Unit_WhichPanelStylesAnswer = "714FG" AndAlso IsVisible(winProps.Q32_Unit_WhichPanelStyles)
            If bCondition Then
                If winProps.CFNotSet_IsCGIMyQ Then
                    winProps.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCGIMyQ = False
                End If
                bCondition = Not winProps.CF_IsCGIMyQ
            End If
            If bCondition Then
                If winProps.CFNotSet_IsCornerSection Then
                    winProps.CF_IsCornerSection = CustomCondition("IsCornerSection", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCornerSection = False
                End If
                ' Corner sections are excluded here. They are priced by the table rule at the end
                ' of the method instead.
                bCondition = Not winProps.CF_IsCornerSection
            End If
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            ' Second group: the same tests, but with the sash material "Steel (Fire Rated)"
            ' instead of "Fiberglass".
            If Not bCondition Then
                bCondition = winProps.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(winProps.Q28_Unit_SashMaterial)
                bCondition = bCondition AndAlso winProps.QV32_Unit_WhichPanelStylesAnswer = "714FG" AndAlso IsVisible(winProps.Q32_Unit_WhichPanelStyles)
                If bCondition Then
                    If winProps.CFNotSet_IsCGIMyQ Then
                        winProps.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsCGIMyQ = False
                    End If
                    bCondition = Not winProps.CF_IsCGIMyQ
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsCornerSection Then
                        winProps.CF_IsCornerSection = CustomCondition("IsCornerSection", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsCornerSection = False
                    End If
                    bCondition = Not winProps.CF_IsCornerSection
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
            End If
            ' For example, a visible Steel (Fire Rated) door with style 714FG that is not CGIMyQ
            ' and not a corner section fails the first group at the material test, passes the
            ' second group and is priced by ReturnFiberglassDoorBasePriceByFormula.
            If bCondition Then
                nTmp = CustomValue("ReturnFiberglassDoorBasePriceByFormula", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Base Price", nTmp)
                AddPricingHistory("Base Price", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87193, nPriceMod, False)
            End If
            ' Fiberglass corner-section rule: visible "Fiberglass" material AND visible "714FG"
            ' style AND IsCompleteUnit AND IsCornerSection AND IsExteriorDoor. All of these
            ' conditions are usually cached by this point from the earlier rules.
            bCondition = winProps.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(winProps.Q28_Unit_SashMaterial)
            bCondition = bCondition AndAlso winProps.QV32_Unit_WhichPanelStylesAnswer = "714FG" AndAlso IsVisible(winProps.Q32_Unit_WhichPanelStyles)
            If bCondition Then
                If winProps.CFNotSet_IsCompleteUnit Then
                    winProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = winProps.CF_IsCompleteUnit
            End If
            If bCondition Then
                If winProps.CFNotSet_IsCornerSection Then
                    winProps.CF_IsCornerSection = CustomCondition("IsCornerSection", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsCornerSection = False
                End If
                bCondition = winProps.CF_IsCornerSection
            End If
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            ' Looks up the fiberglass corner-section unit table, keyed by the sash-material answer
            ' as input and the panel-type answer as the lookup attribute, scoped by the current
            ' price book.
            If bCondition Then
                sInputAttr = winProps.QV28_Unit_SashMaterialAnswer
                sLookupAttr = winProps.QV33_Unit_PanelTypeAnswer
                sSearchFile = "XD Corner Section FG Pricing - Unit 2017"
                nTmp = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sSearchFile, "0", sInputAttr, sLookupAttr, m_iPriceBookID)
                nPriceMod = nTmp
                oUnitPriceMod.SetPriceModValue("Base Price", nTmp)
                AddPricingHistory("Base Price", nTmp, iWin, -1, CType(-1, SubUnitTypes), -1, "=", 87194, nPriceMod, False)
            End If
        Next iWin
    End Sub

#End Region

End Class
