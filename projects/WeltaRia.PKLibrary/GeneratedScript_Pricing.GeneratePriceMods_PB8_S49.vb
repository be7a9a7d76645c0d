' Computes component-part price modifiers for a price book, first for each window, then once for
' the whole unit, then for each window again. For each window it evaluates named custom conditions
' through CustomCondition, caches every result on the window's info object behind a CFNotSet_
' flag, and combines them into rule conditions. Each rule that holds fetches a price through
' CustomValue or a pricing-table lookup, stores it under a named key in that window's price-mod
' container, and logs it with AddPricingHistory. The middle section reads the first window's
' answers and the wrap-level flags to write extension-jamb and kerf-jamb prices into the shared
' m_CommonPriceMods, where the quantity step multiplies the value stored by the step before it.
' The final per-window pass adds backband and backbevel prices for exterior casings.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs its rules in a fixed order: the component-part rules for each window, then the common
    ''' extension-jamb and kerf-jamb rules, then the casing add-ons for each window. Windows are
    ''' addressed by the same index in m_lUnitPriceMods, lWinInfos and lGaInfos, so those need at
    ''' least iWindowCount entries. The common section reads index 0 of lWinInfos, lGaInfos and
    ''' lWsInfos.
    ''' </summary>
    <JitInPKCachingAttribute()>
    Private Sub GeneratePriceMods_PB8_S49(ByVal iWindowCount As Integer,
                                    ByVal iMullCount As Integer,
                                    ByVal iWindowsetCount As Integer,
                                    ByVal oWrap As WeltaRia.AVSAWrapping,
                                    ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB8,
                                    ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB8,
                                    ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB8,
                                    ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB8,
                                    ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB8,
                                    ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB8,
                                    ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB8,
                                    ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB8)
        ' In every "=" rule below fCurrentPrice is set equal to fBasePrice before logging; only
        ' the extension-jamb quantity rule gives it a different value, the quantity itself.
        Dim fCurrentPrice As Single
        Dim fBasePrice As Single
        Dim oGrids As GeneratedScript_Pricing.GrilleAppInfo_PB8
        Dim sLookupAnswer As String
        Dim sLookupOption As String
        Dim sLookupOptionValue As String
        ' Holds the condition of the rule being built; each step only runs while it is still True,
        ' so the chain of If blocks acts as a short-circuit And.
        Dim bCustomCond As Boolean
        Dim lPriceMods As NonCS_Pricing.PriceModContainer
        Dim oWinInfo As GeneratedScript_Pricing.WindowInfo_PB8
        Dim oWinSetInfo As GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing
        Dim iWindow As Integer
        Dim iWinSet As Integer


        ' The first pass writes component-part prices into each window's own container taken from
        ' m_lUnitPriceMods, using the same index as lWinInfos and lGaInfos.
        For iWindow = 0 To iWindowCount - 1
            lPriceMods = m_lUnitPriceMods(iWindow)
            oWinInfo = lWinInfos(iWindow)

            oGrids = lGaInfos(iWindow)
            For iWinSet = 0 To iWindowsetCount - 1
                'Cache the window set the window belongs to
                If lWsInfos(iWinSet).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(iWinSet)
                    Exit For
                End If
            Next

            ' Every condition is fetched lazily. While CFNotSet_IsComponentPartsFrameComponents is
            ' True, the condition is evaluated against this window's price mods and stored in
            ' CF_IsComponentPartsFrameComponents, and the flag is then cleared, so later checks of
            ' the same name on this oWinInfo read the stored value. For example, IsVinyl is tested
            ' in up to six branches below, but CustomCondition("IsVinyl", ...) runs at most once
            ' for a given window within one pass.
            If oWinInfo.CFNotSet_IsComponentPartsFrameComponents Then
                oWinInfo.CF_IsComponentPartsFrameComponents = CustomCondition("IsComponentPartsFrameComponents", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsComponentPartsFrameComponents = False
            End If
            ' The first rule is an Or of six branches: frame, sash, exterior casing, interior
            ' casing, stops with operator cover, and stops. Each branch requires its own part
            ' kind, IsSubUnitIncludedComponentParts and not IsVinyl, tested in that order.
            bCustomCond = oWinInfo.CF_IsComponentPartsFrameComponents
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            ' IsVinyl is read negated, so this branch only holds for windows whose IsVinyl
            ' condition is False.
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCustomCond = Not oWinInfo.CF_IsVinyl
            End If
            ' Reaching this test with bCustomCond False means the previous branch failed at some
            ' step, so the sash branch is tried; a True result skips this and all later branches.
            ' Trace: frame False leaves bCustomCond False; then sash True, sub-unit True and vinyl
            ' False give True, and the casing and stops branches are not evaluated at all.
            If Not bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsSashComponents Then
                    oWinInfo.CF_IsComponentPartsSashComponents = CustomCondition("IsComponentPartsSashComponents", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSashComponents = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsSashComponents
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' The exterior-casing branch has the same three-step shape.
            ' IsSubUnitIncludedComponentParts and IsVinyl may already be cached from an earlier
            ' branch, in which case no new evaluation happens here.
            If Not bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsExtCasing Then
                    oWinInfo.CF_IsComponentPartsExtCasing = CustomCondition("IsComponentPartsExtCasing", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsExtCasing = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsExtCasing
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' The interior-casing branch is entered only if the frame, sash and exterior-casing
            ' branches all failed.
            If Not bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsIntCasing Then
                    oWinInfo.CF_IsComponentPartsIntCasing = CustomCondition("IsComponentPartsIntCasing", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsIntCasing = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsIntCasing
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' The stops-with-operator-cover branch, like the others, overwrites bCustomCond with
            ' the full result of its own And, so the value left after the last branch is the
            ' result of the whole Or.
            If Not bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsStopsOperatorCover Then
                    oWinInfo.CF_IsComponentPartsStopsOperatorCover = CustomCondition("IsComponentPartsStopsOperatorCover", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsStopsOperatorCover = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsStopsOperatorCover
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' This is the last branch; if it also fails, bCustomCond stays False and no non-vinyl
            ' component price is written for this window.
            If Not bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsStops Then
                    oWinInfo.CF_IsComponentPartsStops = CustomCondition("IsComponentPartsStops", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsStops = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsStops
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If bCustomCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' When any of the six branches matched, the value from
            ' ReturnComponentPartsNonVinylPrice becomes both the base and current price and is
            ' written to this window's container under "Component Part Price".
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsNonVinylPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                ' History entries carry the window index, -1 for the remaining positional
                ' arguments, "=" as the operator, and a constant that is distinct for each rule in
                ' this method.
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86773, fCurrentPrice, False)
            End If

            ' The second rule requires not vinyl, sash components and sub-unit included. These are
            ' the same three conditions as the sash branch of the first rule, so a window that
            ' meets them gets both rules applied, this one second, each writing "Component Part
            ' Price" and adding its own history entry.
            If oWinInfo.CFNotSet_IsVinyl Then
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsVinyl = False
            End If
            bCustomCond = Not oWinInfo.CF_IsVinyl
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsSashComponents Then
                    oWinInfo.CF_IsComponentPartsSashComponents = CustomCondition("IsComponentPartsSashComponents", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSashComponents = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsSashComponents
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsSashComponentsPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86774, fCurrentPrice, False)
            End If

            ' The weatherstrip rule applies to weatherstrip parts that are not lineal and belong
            ' to an included sub-unit. It does not look at IsVinyl, so it can apply to vinyl and
            ' non-vinyl windows alike.
            If oWinInfo.CFNotSet_IsComponentPartsWeatherstrip Then
                oWinInfo.CF_IsComponentPartsWeatherstrip = CustomCondition("IsComponentPartsWeatherstrip", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsComponentPartsWeatherstrip = False
            End If
            bCustomCond = oWinInfo.CF_IsComponentPartsWeatherstrip
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsLinealWeatherstrip Then
                    oWinInfo.CF_IsLinealWeatherstrip = CustomCondition("IsLinealWeatherstrip", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLinealWeatherstrip = False
                End If
                bCustomCond = Not oWinInfo.CF_IsLinealWeatherstrip
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsWeatherstripPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86775, fCurrentPrice, False)
            End If

            ' This is the vinyl glazing-bead rule. The next rule is identical except for the Not
            ' on IsVinyl, and both read the same cached IsVinyl, so for one window at most one of
            ' the two glazing-bead prices is used.
            If oWinInfo.CFNotSet_IsVinyl Then
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsVinyl = False
            End If
            bCustomCond = oWinInfo.CF_IsVinyl
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsGlazingBead Then
                    oWinInfo.CF_IsComponentPartsGlazingBead = CustomCondition("IsComponentPartsGlazingBead", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsGlazingBead = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsGlazingBead
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsLinealGlazingBead Then
                    oWinInfo.CF_IsLinealGlazingBead = CustomCondition("IsLinealGlazingBead", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLinealGlazingBead = False
                End If
                bCustomCond = Not oWinInfo.CF_IsLinealGlazingBead
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsGlazingBeadPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86776, fCurrentPrice, False)
            End If

            If oWinInfo.CFNotSet_IsVinyl Then
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsVinyl = False
            End If
            bCustomCond = Not oWinInfo.CF_IsVinyl
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsGlazingBead Then
                    oWinInfo.CF_IsComponentPartsGlazingBead = CustomCondition("IsComponentPartsGlazingBead", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsGlazingBead = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsGlazingBead
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsLinealGlazingBead Then
                    oWinInfo.CF_IsLinealGlazingBead = CustomCondition("IsLinealGlazingBead", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLinealGlazingBead = False
                End If
                bCustomCond = Not oWinInfo.CF_IsLinealGlazingBead
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            ' The non-vinyl variant takes its price from
            ' ReturnComponentPartsGlazingBeadNonVinylPrice but writes the same "Component Part
            ' Price" key.
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsGlazingBeadNonVinylPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86777, fCurrentPrice, False)
            End If

            ' The extension-jamb rule tests non-vinyl, not lineal bulk, extension jambs and
            ' sub-unit included, in that order. Because each step only runs while the previous
            ' ones hold, this rule never evaluates IsComponentPartsExtensionJambs for a vinyl
            ' window or a lineal bulk part.
            If oWinInfo.CFNotSet_IsVinyl Then
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsVinyl = False
            End If
            bCustomCond = Not oWinInfo.CF_IsVinyl
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsLinealBulkParts Then
                    oWinInfo.CF_IsLinealBulkParts = CustomCondition("IsLinealBulkParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLinealBulkParts = False
                End If
                bCustomCond = Not oWinInfo.CF_IsLinealBulkParts
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsComponentPartsExtensionJambs Then
                    oWinInfo.CF_IsComponentPartsExtensionJambs = CustomCondition("IsComponentPartsExtensionJambs", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsExtensionJambs = False
                End If
                bCustomCond = oWinInfo.CF_IsComponentPartsExtensionJambs
            End If
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsXJMBPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86778, fCurrentPrice, False)
            End If

            ' The other-component rule needs only the component kind and sub-unit inclusion, with
            ' no material or lineal test.
            If oWinInfo.CFNotSet_IsComponentPartsOtherComponent Then
                oWinInfo.CF_IsComponentPartsOtherComponent = CustomCondition("IsComponentPartsOtherComponent", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsComponentPartsOtherComponent = False
            End If
            bCustomCond = oWinInfo.CF_IsComponentPartsOtherComponent
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWinInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bCustomCond = oWinInfo.CF_IsSubUnitIncludedComponentParts
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnOtherComponentAddonPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86779, fCurrentPrice, False)
            End If

            ' The lineal bulk rule applies when TurnedOff is False and IsLinealBulkParts is True.
            ' Unlike the rules above it has no sub-unit test, and here IsLinealBulkParts is used
            ' un-negated.
            If oWinInfo.CFNotSet_TurnedOff Then
                oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_TurnedOff = False
            End If
            bCustomCond = Not oWinInfo.CF_TurnedOff
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsLinealBulkParts Then
                    oWinInfo.CF_IsLinealBulkParts = CustomCondition("IsLinealBulkParts", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLinealBulkParts = False
                End If
                bCustomCond = oWinInfo.CF_IsLinealBulkParts
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsLinealBulkPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86780, fCurrentPrice, False)
            End If

            ' This check sits behind no other condition, so IsStandAloneComponentPartsWoodPart is
            ' evaluated for every window here, and the custom-profile rule below reads the cached
            ' value.
            If oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                oWinInfo.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bCustomCond = oWinInfo.CF_IsStandAloneComponentPartsWoodPart
            If bCustomCond Then
                If oWinInfo.CFNotSet_TurnedOff Then
                    oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_TurnedOff = False
                End If
                bCustomCond = Not oWinInfo.CF_TurnedOff
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsWoodPartPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                lPriceMods.SetPriceModValue("Component Part Price", fBasePrice)
                AddPricingHistory("Component Part Price", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86781, fCurrentPrice, False)
            End If

            ' The custom-profile rule needs the profile answer to equal "Not Listed / Custom" and
            ' its question to be visible. Because of AndAlso, IsVisible only runs when the answer
            ' matches.
            bCustomCond = (oWinInfo.QV47_ComponentParts_ComponentProfileAnswer = "Not Listed / Custom" AndAlso IsVisible(oWinInfo.Q47_ComponentParts_ComponentProfile))
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                    oWinInfo.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart = False
                End If
                bCustomCond = oWinInfo.CF_IsStandAloneComponentPartsWoodPart
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartCustomProfilePrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                ' This rule writes its own key, "Custom WoodPart Profile", so it leaves the
                ' "Component Part Price" value written by the earlier rules untouched.
                lPriceMods.SetPriceModValue("Custom WoodPart Profile", fBasePrice)
                AddPricingHistory("Custom WoodPart Profile", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86782, fCurrentPrice, False)
            End If
        Next

        ' The common section takes its answers from the first window, its grille and the first
        ' window set, so these arrays need an element at index 0.
        oWinInfo = lWinInfos(0)
        oGrids = lGaInfos(0)
        oWinSetInfo = lWsInfos(0)

        ' The common rules test the wrap-level IsStandAloneComponentPartsWoodPart flag, evaluated
        ' against m_CommonPriceMods and cached on wrapProps in the same way as the window flags,
        ' so the three common rules share one evaluation.
        bCustomCond = (oWinInfo.QV48_ComponentParts_PartCategoryAnswer = "Extension Jambs" AndAlso IsVisible(oWinInfo.Q48_ComponentParts_PartCategory))
        If bCustomCond Then
            If wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                wrapProps.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bCustomCond = wrapProps.CF_IsStandAloneComponentPartsWoodPart
        End If
        If bCustomCond Then
            'Item 103: Extension Jambs @ 25%
            sLookupAnswer = oWinInfo.QV48_ComponentParts_PartCategoryAnswer
            sLookupOption = String.Empty
            sLookupOptionValue = "XJMB Component Parts Loose 2017"
            ' The lookup uses the category answer as the answer key (it must be "Extension Jambs"
            ' to get here), an empty option and "0" as the second argument, in the table named by
            ' sLookupOptionValue for this price book.
            fBasePrice = DataAccess.LookupPricingAttr(sLookupOptionValue, "0", sLookupAnswer, sLookupOption, m_iPriceBookID)
            ' Example: a lookup of 40.00 gives 40.00 × 0.25 = 10.00, which becomes both the stored
            ' value and the current price in the history entry.
            fBasePrice = fBasePrice * 0.25F
            fCurrentPrice = fBasePrice
            ' The price goes to the shared m_CommonPriceMods rather than a window's container,
            ' with -1 as the window index in the history, as it is computed once, outside the
            ' window loops.
            m_CommonPriceMods.SetPriceModValue("Extension Jamb Loose", fBasePrice)
            AddPricingHistory("Extension Jamb Loose", fBasePrice, -1, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86783, fCurrentPrice, False)
        End If

        ' The quantity rule uses the same category test plus a quantity above 1 with its question
        ' visible. A quantity of exactly 1 skips it and leaves the single 25% price, while 1.5
        ' passes, since the comparison is on the float value.
        bCustomCond = (oWinInfo.QV48_ComponentParts_PartCategoryAnswer = "Extension Jambs" AndAlso IsVisible(oWinInfo.Q48_ComponentParts_PartCategory))
        bCustomCond = (bCustomCond AndAlso oWinInfo.QV49_ComponentParts_QuantityFloatValue > 1 AndAlso IsVisible(oWinInfo.Q49_ComponentParts_QuantityFreeNumeric))
        If bCustomCond Then
            If wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                wrapProps.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bCustomCond = wrapProps.CF_IsStandAloneComponentPartsWoodPart
        End If
        If bCustomCond Then
            fBasePrice = CustomValue("ReturnStandAloneComponentPartsQuantity", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            fCurrentPrice = fBasePrice
            ' This multiplies by the value stored under "Extension Jamb Loose". Its condition
            ' contains the previous rule's, so whenever it runs that rule has just stored the 25%
            ' price, and moving it before that rule would change the result. Example: quantity 3
            ' and a stored 10.00 give 30.00, written back under the same key.
            fBasePrice = fBasePrice * m_CommonPriceMods.GetPriceModValue("Extension Jamb Loose")
            m_CommonPriceMods.SetPriceModValue("Extension Jamb Loose", fBasePrice)
            ' This entry is logged with the "x" operator: the history gets the product as the
            ' price and the quantity as fCurrentPrice, unlike the "=" entries, where both are
            ' equal.
            AddPricingHistory("Extension Jamb Loose", fBasePrice, -1, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "x", 86784, fCurrentPrice, False)
        End If

        ' The kerf-jamb rule uses exactly the extension-jamb condition, with the wrap flag already
        ' cached by then, and writes its own "Kerf Jamb" key in the common container.
        bCustomCond = (oWinInfo.QV48_ComponentParts_PartCategoryAnswer = "Extension Jambs" AndAlso IsVisible(oWinInfo.Q48_ComponentParts_PartCategory))
        If bCustomCond Then
            If wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                wrapProps.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bCustomCond = wrapProps.CF_IsStandAloneComponentPartsWoodPart
        End If
        If bCustomCond Then
            fBasePrice = CustomValue("ReturnComponentPartsKerfJambPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            fCurrentPrice = fBasePrice
            m_CommonPriceMods.SetPriceModValue("Kerf Jamb", fBasePrice)
            AddPricingHistory("Kerf Jamb", fBasePrice, -1, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86785, fCurrentPrice, False)
        End If

        ' The second per-window pass adds exterior-casing extras after the common section,
        ' rebinding lPriceMods, oWinInfo and oGrids to each window in turn.
        For iWindow = 0 To iWindowCount - 1
            lPriceMods = m_lUnitPriceMods(iWindow)
            oWinInfo = lWinInfos(iWindow)
            oGrids = lGaInfos(iWindow)
            For iWinSet = 0 To iWindowsetCount - 1
                'Cache the window set the window belongs to
                If lWsInfos(iWinSet).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(iWinSet)
                    Exit For
                End If
            Next

            ' The backband rule needs category "Exterior Casing" and backband answer "Yes", each
            ' with its question visible, and then the window's stand-alone wood-part flag.
            bCustomCond = (oWinInfo.QV48_ComponentParts_PartCategoryAnswer = "Exterior Casing" AndAlso IsVisible(oWinInfo.Q48_ComponentParts_PartCategory))
            bCustomCond = (bCustomCond AndAlso oWinInfo.QV50_ComponentParts_BackbandAppliedAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q50_ComponentParts_BackbandApplied))
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                    oWinInfo.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart = False
                End If
                bCustomCond = oWinInfo.CF_IsStandAloneComponentPartsWoodPart
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsBackbandAppliedPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                ' The price is stored under "Component Backband", a key separate from "Component
                ' Part Price", in this window's container.
                lPriceMods.SetPriceModValue("Component Backband", fBasePrice)
                AddPricingHistory("Component Backband", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86786, fCurrentPrice, False)
            End If

            bCustomCond = (oWinInfo.QV48_ComponentParts_PartCategoryAnswer = "Exterior Casing" AndAlso IsVisible(oWinInfo.Q48_ComponentParts_PartCategory))
            ' The profile test is a negation: any profile answer other than "BKBVL BM (2803)"
            ' passes, but only while the profile question is also visible.
            bCustomCond = (bCustomCond AndAlso oWinInfo.QV47_ComponentParts_ComponentProfileAnswer <> "BKBVL BM (2803)" AndAlso IsVisible(oWinInfo.Q47_ComponentParts_ComponentProfile))
            bCustomCond = (bCustomCond AndAlso oWinInfo.QV51_ComponentParts_BackbevelCasingAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q51_ComponentParts_BackbevelCasing))
            If bCustomCond Then
                If oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                    oWinInfo.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(lPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandAloneComponentPartsWoodPart = False
                End If
                bCustomCond = oWinInfo.CF_IsStandAloneComponentPartsWoodPart
            End If
            If bCustomCond Then
                fBasePrice = CustomValue("ReturnComponentPartsWoodpartBackbevelPrice", New CustomPricingValueParam(lPriceMods, m_iPriceBookID))
                fCurrentPrice = fBasePrice
                ' The backbevel price goes under "Component Backbevel". The backband and backbevel
                ' rules are tested independently, so one casing can receive both prices.
                lPriceMods.SetPriceModValue("Component Backbevel", fBasePrice)
                AddPricingHistory("Component Backbevel", fBasePrice, iWindow, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86787, fCurrentPrice, False)
            End If
        Next

    End Sub

End Class
