' Applies non-standard-size price modifiers to each window unit and to its slab sub-units during a
' pricing pass. For every window, three slab rule groups may set a slab's "Non-Standard Size
' Panel" mod. After that, two window rule groups may set "Non-Standard Size" or add to "Base
' Price". Each rule is a chain of tests on sizing, shape and answer fields plus named custom
' conditions. Those conditions are evaluated lazily and cached on the slab or window info through
' CF_/CFNotSet_ field pairs, so later rules reuse earlier results, and every applied modifier is
' also logged through AddPricingHistory.
Imports ZALDETIA.Interface.MeasureOutlineUtils
Imports ZALDETIA.Interface.AVSADrawing.AVSADrawingConstants

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' Expects m_lUnitPriceMods, lWinInfos and lGaInfos to hold at least iWindowCount entries in
    ''' the same window order, and lWsInfos to hold at least iWindowsetCount entries.
    ''' lSlabInfos(iWin) must hold at least one entry per slab container of window iWin. Results go
    ''' into the price mod containers and the pricing history, and condition results are cached on
    ''' the slab and window info objects. With iWindowCount of zero the loop body never runs and
    ''' nothing changes.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S68(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer,
          ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8,
            ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Amount written into the price mod container; in the Base Price rule it becomes the new
        ' total after the existing base is added.
        Dim dCustomValue As Single
        ' Amount passed to AddPricingHistory as the retail figure; it equals dCustomValue except
        ' in the Base Price rule, where it keeps only the added amount.
        Dim dRetailPrice As Single
        Dim iWS As Integer
        Dim iWin As Integer
        Dim iSlabCount As Integer
        Dim oGrilleAppInfo As GrilleAppInfo_PB8
        Dim oWindowSetInfo As WindowSetInfo_PB8
        ' Slab container of the current inner iteration; every slab-level CustomCondition and
        ' CustomValue call receives it together with m_iPriceBookID.
        Dim oPriceModContainerSlab As NonCS_Pricing.PriceModContainer
        ' Shared pass/fail flag for every rule chain; each rule group begins by reassigning it
        ' from its own first test, so the outcome of one group never leaks into the next group's
        ' gate.
        Dim bDoCorePrice As Boolean
        ' Window container, used for all slabs of this window through lSubUnits and for the
        ' window-level rules after the slab loop.
        Dim oPriceModContainerWindow As NonCS_Pricing.PriceModContainer
        Dim oWindowInfo As WindowInfo_PB8
        ' Set once before the window loop, not per window: if no window set contains the current
        ' window, it still holds the match found for an earlier window, or Nothing if none has
        ' matched yet.
        oWindowSetInfo = Nothing

        ' One pass per window index; the slab rules for that window run first, then the
        ' window-level rules, so all of a window's slab modifiers are set before its own
        ' Non-Standard Size or Base Price changes.
        For iWin = 0 To iWindowCount - 1
            ' The container at position iWin is paired with lWinInfos(iWin) and lSlabInfos(iWin);
            ' the method relies on these lists sharing the same window order.
            oPriceModContainerWindow = m_lUnitPriceMods.Item(iWin)
            oWindowInfo = lWinInfos(iWin)
            oGrilleAppInfo = lGaInfos(iWin)
            ' Linear search for the first window set whose Windows collection contains this
            ' window's object; Exit For stops at the first match, so a window listed in two sets
            ' resolves to the lower index.
            For iWS = 0 To iWindowsetCount - 1
                If lWsInfos(iWS).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(iWS)
                    Exit For
                End If
            Next iWS
            ' The slab count comes from the container's slab sub-unit list, not from lSlabInfos,
            ' so the info array for this window must be at least that long.
            For iSlabCount = 0 To oPriceModContainerWindow.lSubUnits(SubUnitTypes.siSlab).Count - 1
                oPriceModContainerSlab = oPriceModContainerWindow.lSubUnits(SubUnitTypes.siSlab).Item(iSlabCount)
                ' Slab info is looked up by the same index as the slab container, so both must
                ' list slabs in the same order.
                Dim oSlabInfo As SlabInfo_PB8 = lSlabInfos(iWin)(iSlabCount)
                ' First slab rule: the panel charge applies when the slab has custom sizing code
                ' 3, 2 or 4 (tried in that order) and is not answered Oversized. It must also be
                ' an exterior door and be none of custom stile-rail, remodel pricing exception,
                ' special raised panel, VistaLuxe or RunNewXDPanel. Failing that, one of three
                ' custom-size-unit fallbacks below may still apply the charge.
                bDoCorePrice = ((oSlabInfo.iCustomSizing = 3) AndAlso (oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"))
                If (bDoCorePrice = True) Then
                    ' Lazy cached condition: CustomCondition runs only while this flag is still
                    ' set for the slab. Its result is stored in CF_IsCustomStileRailDoor and the
                    ' flag is cleared, so every later test of the same condition in this method
                    ' reads the stored value instead of calling again.
                    If (oSlabInfo.CFNotSet_IsCustomStileRailDoor = True) Then
                        ' Because the result is cached, whatever state the condition reads is
                        ' taken at its first evaluation; price mods set later in this pass do not
                        ' cause it to run again.
                        oSlabInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
                    End If
                    ' Each later step in a chain runs only while bDoCorePrice is still True, so
                    ' the chain stops at the first failed test and the remaining conditions are
                    ' neither evaluated nor cached there.
                    bDoCorePrice = (oSlabInfo.CF_IsCustomStileRailDoor = False)
                End If

                If (bDoCorePrice = True) Then
                    ' IsExteriorDoor is tested by all three slab rule groups; once computed for
                    ' this slab it is read from CF_IsExteriorDoor everywhere after.
                    If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                        oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    ' Unlike its neighbours, this test requires the condition to be True: the slab
                    ' must be an exterior door to continue.
                    bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = True) Then
                        oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                        oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsVistaLuxe = True) Then
                        oSlabInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsVistaLuxe = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_RunNewXDPanel = True) Then
                        oSlabInfo.CF_RunNewXDPanel = CustomCondition("RunNewXDPanel", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_RunNewXDPanel = False
                    End If
                    ' RunNewXDPanel must be False here; the second slab rule requires it True, so
                    ' through the sizing-code chains at most one of those two rules can pass.
                    bDoCorePrice = (oSlabInfo.CF_RunNewXDPanel = False)
                End If

                ' Reached only when the sizing-3 chain failed. Since iCustomSizing holds one
                ' value, at most one of the 3, 2 and 4 branches can pass its first test, and the
                ' rest of each chain mostly hits the cache. Example: with iCustomSizing = 2, not
                ' Oversized, an exterior door and all excluded conditions False, the sizing-3 test
                ' fails without evaluating any condition. This branch then evaluates and caches
                ' all six, and the charge is applied.
                If (bDoCorePrice = False) Then
                    bDoCorePrice = ((oSlabInfo.iCustomSizing = 2) AndAlso (oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"))
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsCustomStileRailDoor = True) Then
                            oSlabInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsCustomStileRailDoor = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                            oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = True) Then
                            oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsVistaLuxe = True) Then
                            oSlabInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsVistaLuxe = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsVistaLuxe = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_RunNewXDPanel = True) Then
                            oSlabInfo.CF_RunNewXDPanel = CustomCondition("RunNewXDPanel", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_RunNewXDPanel = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_RunNewXDPanel = False)
                    End If
                End If

                ' Same chain for custom sizing code 4; conditions already cached while the slab
                ' failed the 3 or 2 branch partway are reused here.
                If (bDoCorePrice = False) Then
                    bDoCorePrice = ((oSlabInfo.iCustomSizing = 4) AndAlso (oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"))
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsCustomStileRailDoor = True) Then
                            oSlabInfo.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsCustomStileRailDoor = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                            oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = True) Then
                            oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsVistaLuxe = True) Then
                            oSlabInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsVistaLuxe = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsVistaLuxe = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_RunNewXDPanel = True) Then
                            oSlabInfo.CF_RunNewXDPanel = CustomCondition("RunNewXDPanel", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_RunNewXDPanel = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_RunNewXDPanel = False)
                    End If
                End If

                ' First fallback, with no sizing code or Oversized check: a custom-size unit that
                ' is a multi-slide and not a special raised panel still gets the panel charge,
                ' regardless of the exterior-door and RunNewXDPanel tests above.
                If (bDoCorePrice = False) Then
                    If (oSlabInfo.CFNotSet_IsCustomSizeUnit = True) Then
                        oSlabInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' IsCustomSizeUnit is computed once and shared by all three fallbacks; when it
                    ' is False, each fallback fails at its first test.
                    bDoCorePrice = (oSlabInfo.CF_IsCustomSizeUnit = True)
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsMultiSlide = True) Then
                            oSlabInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsMultiSlide = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsMultiSlide = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If
                End If

                ' Second fallback: a custom-size unit that is a folding door and not a special
                ' raised panel.
                If (bDoCorePrice = False) Then
                    If (oSlabInfo.CFNotSet_IsCustomSizeUnit = True) Then
                        oSlabInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsCustomSizeUnit = True)
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsFoldingDoor = True) Then
                            oSlabInfo.CF_IsFoldingDoor = CustomCondition("IsFoldingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsFoldingDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsFoldingDoor = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If
                End If

                ' Third fallback: a custom-size unit whose folding window is priced as a door, and
                ' not a special raised panel.
                If (bDoCorePrice = False) Then
                    If (oSlabInfo.CFNotSet_IsCustomSizeUnit = True) Then
                        oSlabInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsCustomSizeUnit = True)
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor = True) Then
                            oSlabInfo.CF_IsFoldingWindowPricedAsDoor = CustomCondition("IsFoldingWindowPricedAsDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsFoldingWindowPricedAsDoor = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If
                End If

                ' Applies the first slab rule's charge: the amount comes from the
                ' ReturnNonStandardXDPanelCharge custom value for this slab container and serves
                ' as both the mod value and the recorded retail amount.
                If (bDoCorePrice = True) Then
                    'CoreProductPrice: Set Core Price
                    dCustomValue = CustomValue("ReturnNonStandardXDPanelCharge", New CustomPricingValueParam(oPriceModContainerSlab, m_iPriceBookID))
                    dRetailPrice = dCustomValue
                    oPriceModContainerSlab.SetPriceModValue("Non-Standard Size Panel", dCustomValue)
                    ' History entry carries the slab index, the slab sub-unit type and the "="
                    ' operator string, where the Base Price rule below passes "+". Each of the
                    ' three slab rules passes its own constant (88143, 88229, 88165).
                    AddPricingHistory("Non-Standard Size Panel", dCustomValue, iWin, iSlabCount, SubUnitTypes.siSlab, -1, "=", 88143, dRetailPrice, False)
                End If

                ' Second slab rule: the same sizing codes and Oversized exclusion, an exterior
                ' door, not a remodel exception and not a special raised panel, but RunNewXDPanel
                ' must be True. Custom stile-rail and VistaLuxe are not tested. It starts from
                ' scratch, so it runs whether or not the first rule fired.
                bDoCorePrice = ((oSlabInfo.iCustomSizing = 3) AndAlso (oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"))
                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                        oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = True) Then
                        oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                        oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_RunNewXDPanel = True) Then
                        oSlabInfo.CF_RunNewXDPanel = CustomCondition("RunNewXDPanel", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_RunNewXDPanel = False
                    End If
                    ' Requires RunNewXDPanel True, the opposite of the first rule's sizing chains.
                    ' A slab can still meet both rules when the first one passed through a
                    ' custom-size-unit fallback, and then this rule's SetPriceModValue call is the
                    ' later one for the same mod name.
                    bDoCorePrice = (oSlabInfo.CF_RunNewXDPanel = True)
                End If

                ' Retries with sizing code 2, reusing the conditions cached by earlier chains for
                ' this slab.
                If (bDoCorePrice = False) Then
                    bDoCorePrice = ((oSlabInfo.iCustomSizing = 2) AndAlso (oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"))
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                            oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = True) Then
                            oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_RunNewXDPanel = True) Then
                            oSlabInfo.CF_RunNewXDPanel = CustomCondition("RunNewXDPanel", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_RunNewXDPanel = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_RunNewXDPanel = True)
                    End If
                End If

                ' Retries with sizing code 4; an unrecognised sizing code leaves the flag False
                ' and this rule applies nothing.
                If (bDoCorePrice = False) Then
                    bDoCorePrice = ((oSlabInfo.iCustomSizing = 4) AndAlso (oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"))
                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                            oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = True) Then
                            oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = True) Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CustomCondition("IsSpecialRaisedPanelDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_IsSpecialRaisedPanelDoor = False)
                    End If

                    If (bDoCorePrice = True) Then
                        If (oSlabInfo.CFNotSet_RunNewXDPanel = True) Then
                            oSlabInfo.CF_RunNewXDPanel = CustomCondition("RunNewXDPanel", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                            oSlabInfo.CFNotSet_RunNewXDPanel = False
                        End If
                        bDoCorePrice = (oSlabInfo.CF_RunNewXDPanel = True)
                    End If
                End If

                ' Applies the same ReturnNonStandardXDPanelCharge amount as the first rule,
                ' fetched again through CustomValue rather than read from dCustomValue, which may
                ' still hold a figure from another slab or window.
                If (bDoCorePrice = True) Then
                    'CoreProductPrice: Set Core Price
                    dCustomValue = CustomValue("ReturnNonStandardXDPanelCharge", New CustomPricingValueParam(oPriceModContainerSlab, m_iPriceBookID))
                    dRetailPrice = dCustomValue
                    oPriceModContainerSlab.SetPriceModValue("Non-Standard Size Panel", dCustomValue)
                    AddPricingHistory("Non-Standard Size Panel", dCustomValue, iWin, iSlabCount, SubUnitTypes.siSlab, -1, "=", 88229, dRetailPrice, False)
                End If

                ' Third slab rule: a sidelite answered "Fixed - Direct Set" whose question is
                ' visible, not vinyl and an exterior door gets a zero panel charge. IsVisible is
                ' only called when the answer matches, because AndAlso short-circuits. This rule
                ' runs last, so for a slab that also matched an earlier rule, the zero is the last
                ' value set on Non-Standard Size Panel.
                bDoCorePrice = ((oSlabInfo.QV31_Unit_SideliteOperationAnswer = "Fixed - Direct Set") AndAlso (IsVisible(oSlabInfo.Q31_Unit_SideliteOperation)))
                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsVinyl = True) Then
                        ' IsVinyl here is cached on the slab info, separately from the window's
                        ' own IsVinyl cache used by the window rules.
                        oSlabInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsVinyl = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsVinyl = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oSlabInfo.CFNotSet_IsExteriorDoor = True) Then
                        oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerSlab, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bDoCorePrice = (oSlabInfo.CF_IsExteriorDoor = True)
                End If

                If (bDoCorePrice = True) Then
                    'CoreProductPrice: Set Core Price
                    dCustomValue = 0.0!
                    dRetailPrice = dCustomValue
                    oPriceModContainerSlab.SetPriceModValue("Non-Standard Size Panel", dCustomValue)
                    AddPricingHistory("Non-Standard Size Panel", dCustomValue, iWin, iSlabCount, SubUnitTypes.siSlab, -1, "=", 88165, dRetailPrice, False)
                End If
            Next iSlabCount
            ' First window rule: a rectangular window with custom sizing code 2, 4 or 3 (tried in
            ' that order) that is not Oversized and not vinyl qualifies if it is a swinging-door
            ' transom. It must also not be VistaLuxe and lack the CsmtProfileDoorTransom
            ' condition; such a window gets the Non-Standard Size charge.
            bDoCorePrice = (((oWindowInfo.iShape = WindowTypes.Rectangle) AndAlso (oWindowInfo.iCustomSizing = 2)) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
            If (bDoCorePrice = True) Then
                ' Window conditions are evaluated against the window container and cached on the
                ' window info, not on any slab.
                If (oWindowInfo.CFNotSet_IsVinyl = True) Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsVinyl = False)
            End If

            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_IsSwingingDoorTransom = True) Then
                    oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsSwingingDoorTransom = True)
            End If

            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_IsVistaLuxe = True) Then
                    oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsVistaLuxe = False)
            End If

            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_CsmtProfileDoorTransom = True) Then
                    oWindowInfo.CF_CsmtProfileDoorTransom = CustomCondition("CsmtProfileDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_CsmtProfileDoorTransom = False
                End If
                ' CsmtProfileDoorTransom must be False here, while every branch of the Base Price
                ' rule below requires it True, so a window receives at most one of the two window
                ' charges.
                bDoCorePrice = (oWindowInfo.CF_CsmtProfileDoorTransom = False)
            End If

            ' Sizing code 4 retry; the rectangle and Oversized tests are repeated because each
            ' branch rebuilds its whole gate.
            If (bDoCorePrice = False) Then
                bDoCorePrice = (((oWindowInfo.iShape = WindowTypes.Rectangle) AndAlso (oWindowInfo.iCustomSizing = 4)) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVinyl = True) Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVinyl = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom = True) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsSwingingDoorTransom = True)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVistaLuxe = True) Then
                        oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVistaLuxe = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_CsmtProfileDoorTransom = True) Then
                        oWindowInfo.CF_CsmtProfileDoorTransom = CustomCondition("CsmtProfileDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_CsmtProfileDoorTransom = False)
                End If
            End If

            ' Sizing code 3 retry; conditions cached by the two earlier branches are reused.
            If (bDoCorePrice = False) Then
                bDoCorePrice = (((oWindowInfo.iShape = WindowTypes.Rectangle) AndAlso (oWindowInfo.iCustomSizing = 3)) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVinyl = True) Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVinyl = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom = True) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsSwingingDoorTransom = True)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVistaLuxe = True) Then
                        oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVistaLuxe = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_CsmtProfileDoorTransom = True) Then
                        oWindowInfo.CF_CsmtProfileDoorTransom = CustomCondition("CsmtProfileDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_CsmtProfileDoorTransom = False)
                End If
            End If

            ' Sets the window's Non-Standard Size mod from ReturnNonStandardSizeCharge; the
            ' history entry passes -1 for the slab index and sub-unit type, unlike the slab
            ' entries above.
            If (bDoCorePrice = True) Then
                'CoreProductPrice: Set Core Price
                dCustomValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oPriceModContainerWindow, m_iPriceBookID))
                dRetailPrice = dCustomValue
                oPriceModContainerWindow.SetPriceModValue("Non-Standard Size", dCustomValue)
                AddPricingHistory("Non-Standard Size", dCustomValue, iWin, -1, -1, -1, "=", 87253, dRetailPrice, False)
            End If

            ' Second window rule with three alternative branches, all needing a window that is not
            ' vinyl, not VistaLuxe and has CsmtProfileDoorTransom True. The branches are a
            ' rectangular, non-Oversized swinging-door transom; a rectangular, non-Oversized
            ' sliding-door transom; or a swinging-door transom needing the standard radius add,
            ' with no shape or size test. No branch checks a sizing code.
            bDoCorePrice = ((oWindowInfo.iShape = WindowTypes.Rectangle) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_IsVinyl = True) Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsVinyl = False)
            End If

            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_IsSwingingDoorTransom = True) Then
                    oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsSwingingDoorTransom = True)
            End If

            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_IsVistaLuxe = True) Then
                    oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsVistaLuxe = False)
            End If

            If (bDoCorePrice = True) Then
                If (oWindowInfo.CFNotSet_CsmtProfileDoorTransom = True) Then
                    oWindowInfo.CF_CsmtProfileDoorTransom = CustomCondition("CsmtProfileDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_CsmtProfileDoorTransom = False
                End If
                ' Here the condition must be True, the reverse of the first window rule.
                bDoCorePrice = (oWindowInfo.CF_CsmtProfileDoorTransom = True)
            End If

            ' Sliding-door transom branch; IsSlidingDoorTransom is evaluated only here, and only
            ' when the first branch failed and the window passes the shape, size and vinyl tests.
            If (bDoCorePrice = False) Then
                bDoCorePrice = ((oWindowInfo.iShape = WindowTypes.Rectangle) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVinyl = True) Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVinyl = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsSlidingDoorTransom = True) Then
                        oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsSlidingDoorTransom = True)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVistaLuxe = True) Then
                        oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVistaLuxe = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_CsmtProfileDoorTransom = True) Then
                        oWindowInfo.CF_CsmtProfileDoorTransom = CustomCondition("CsmtProfileDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_CsmtProfileDoorTransom = True)
                End If
            End If

            ' The last branch has no rectangle or Oversized test, so a non-rectangular or
            ' Oversized window can reach the Base Price addition only through here.
            If (bDoCorePrice = False) Then
                If (oWindowInfo.CFNotSet_IsVinyl = True) Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bDoCorePrice = (oWindowInfo.CF_IsVinyl = False)
                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom = True) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsSwingingDoorTransom = True)
                End If

                ' NeedStdRadiusAdd is evaluated only on this branch, after the vinyl and
                ' swinging-door-transom tests have passed.
                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_NeedStdRadiusAdd = True) Then
                        oWindowInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_NeedStdRadiusAdd = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_NeedStdRadiusAdd = True)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_IsVistaLuxe = True) Then
                        oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_IsVistaLuxe = False)
                End If

                If (bDoCorePrice = True) Then
                    If (oWindowInfo.CFNotSet_CsmtProfileDoorTransom = True) Then
                        oWindowInfo.CF_CsmtProfileDoorTransom = CustomCondition("CsmtProfileDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainerWindow, m_iPriceBookID))
                        oWindowInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bDoCorePrice = (oWindowInfo.CF_CsmtProfileDoorTransom = True)
                End If
            End If

            ' Adds rather than replaces: the formula amount is summed with the Base Price
            ' currently in the container. Example: the formula returns 40 and Base Price is 200,
            ' so Base Price becomes 240 and history records 240 with operator "+" and retail
            ' amount 40.
            If (bDoCorePrice = True) Then
                'CoreProductPrice: Set Core Price
                dCustomValue = CustomValue("ReturnNonStandardSizeChargeByFormula", New CustomPricingValueParam(oPriceModContainerWindow, m_iPriceBookID))
                dRetailPrice = dCustomValue
                ' Reads Base Price as it stands at this point, after any earlier pricing of this
                ' container; the sum is done in Single precision.
                dCustomValue = (dCustomValue + oPriceModContainerWindow.GetPriceModValue("Base Price"))
                oPriceModContainerWindow.SetPriceModValue("Base Price", dCustomValue)
                AddPricingHistory("Base Price", dCustomValue, iWin, -1, -1, -1, "+", 87254, dRetailPrice, False)
            End If
        Next iWin
    End Sub
End Class
