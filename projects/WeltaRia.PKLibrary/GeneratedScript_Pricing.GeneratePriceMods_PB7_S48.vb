' Sets price modifiers for each window in a quote and for each glass sub-unit of that window, and
' records every value it sets in the pricing history. For window i, the code reads its container
' from m_lUnitPriceMods(i) and the matching entries in lWinInfos, lGaInfos and lGlassInfos(i).
' Each rule is a chain of AND groups joined by OR, kept in the shared flag bResult. A condition is
' computed by CustomCondition only the first time it is needed, then cached on the info object.
' Prices come from CustomValue scripts or from LookupPricingAttr multipliers, and rules later in
' the method can multiply or overwrite values set by earlier ones.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Price Book Generated Code"

    ''' <summary>
    ''' Runs once per pricing pass over windows 0 to iWindowCount - 1. The caller must supply
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos with at least iWindowCount entries each.
    ''' lGlassInfos(i) must hold one entry per glass sub-unit in window i's container, in the same
    ''' order. When iWindowCount is 0, the method changes nothing.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S48(
            ByVal iWindowCount As Integer,
            ByVal iMullCount As Integer,
            ByVal iWindowsetCount As Integer,
            ByVal oWrap As AVSAWrapping,
            ByVal wrapProps As WrapInfo_PB7,
            ByVal lWsInfos() As WindowSetInfo_PB7,
            ByVal lMullInfos() As MullInfo_PB7,
            ByVal lWinInfos() As WindowInfo_PB7,
            ByVal lGaInfos() As GrilleAppInfo_PB7,
            ByVal lGlassInfos()() As GlassInfo_PB7,
            ByVal lSlabInfos()() As SlabInfo_PB7,
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        'Local variable(s) to support pricing mods.
        Dim sQuestionGroupAttr, sQuestionAttr, sResultAttr As String
        ' dCurrPrice is the value written to the container. dOrigPrice is the value logged as the
        ' starting figure: for "=" rules it equals the price, and for "x" rules it holds the
        ' multiplier.
        Dim dCurrPrice, dOrigPrice As Single
        ' Per-window question answers plus cached condition results, where each CF_ value is valid
        ' only once its CFNotSet_ flag has been cleared.
        Dim wiProps As WindowInfo_PB7
        Dim gaiProps As GrilleAppInfo_PB7
        ' Info for the glass sub-unit currently in the loop, with the same CF_/CFNotSet_ caching
        ' as the window info.
        Dim glsInfo As GlassInfo_PB7
        ' Price modifier container for the current window; window-level rules read from it and
        ' write to it.
        Dim pmc As PriceModContainer
        ' In this method it holds the current glass sub-unit's container, not the window's.
        ' Sub-unit conditions and the PDL Kit value are read from it and stored on it.
        Dim pmcMull As PriceModContainer
        ' Reused for every rule: each AND group narrows it, and each "If Not bResult" starts the
        ' next OR alternative only when the earlier groups failed.
        Dim bResult As Boolean
        Dim wsInfo As WindowSetInfo_PB7 = Nothing


        ' i indexes windows, j indexes window sets, and k indexes glass sub-units within window i.
        Dim i, j, k As Integer

        'Windows


        For i = 0 To iWindowCount - 1
            ' Window i's container, info and grille info share the index i, so all these arrays
            ' must be ordered the same way.
            pmc = Me.m_lUnitPriceMods(i)
            wiProps = lWinInfos(i)
            gaiProps = lGaInfos(i)
            ' Linear search for the first window set whose Windows collection holds this window;
            ' Exit For stops at the first match.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(wiProps.oWindow) Then
                    wsInfo = lWsInfos(j)
                    Exit For
                End If
            Next j

            'Handle the current list of sub-units at the PricedItem level.
            If wiProps.CFNotSet_IsLooseAstragal Then
                ' Lazy evaluation: the custom condition script runs only while the NotSet flag is
                ' True. Clearing the flag makes later checks in this window's pass reuse the
                ' cached result. Dropping either line would make later checks run the script again
                ' or read an unset value.
                wiProps.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                wiProps.CFNotSet_IsLooseAstragal = False
            End If
            ' Astragal rule, first alternative: the window is a loose astragal AND not vinyl.
            bResult = wiProps.CF_IsLooseAstragal
            If bResult Then
                If wiProps.CFNotSet_IsVinyl Then
                    wiProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsVinyl = False
                End If
                bResult = Not wiProps.CF_IsVinyl
            End If
            ' Second alternative, tried only if the first failed: complete unit AND folding door
            ' or window.
            If Not bResult Then
                If wiProps.CFNotSet_IsCompleteUnit Then
                    wiProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsCompleteUnit = False
                End If
                bResult = wiProps.CF_IsCompleteUnit
                If bResult Then
                    If wiProps.CFNotSet_IsFoldingDoorOrWindow Then
                        wiProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bResult = wiProps.CF_IsFoldingDoorOrWindow
                End If
            End If
            If Not bResult Then
                ' Third alternative: the hardware "with astragal" answer is exactly "Yes" and that
                ' question is visible, AND folding, AND loose sash. A hidden question never
                ' counts, whatever its stored answer.
                bResult = wiProps.QV38_HardwareAccessories_WithAstragalAnswer = "Yes" AndAlso Me.IsVisible(wiProps.Q38_HardwareAccessories_WithAstragal)
                If bResult Then
                    If wiProps.CFNotSet_IsFoldingDoorOrWindow Then
                        wiProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bResult = wiProps.CF_IsFoldingDoorOrWindow
                End If
                If bResult Then
                    If wiProps.CFNotSet_IsLooseSash Then
                        wiProps.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsLooseSash = False
                    End If
                    bResult = wiProps.CF_IsLooseSash
                End If
            End If
            ' Fourth alternative: complete unit AND multi-slide. IsCompleteUnit may already be
            ' cached from the second alternative.
            If Not bResult Then
                If wiProps.CFNotSet_IsCompleteUnit Then
                    wiProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsCompleteUnit = False
                End If
                bResult = wiProps.CF_IsCompleteUnit
                If bResult Then
                    If wiProps.CFNotSet_IsMultiSlide Then
                        wiProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsMultiSlide = False
                    End If
                    bResult = wiProps.CF_IsMultiSlide
                End If
            End If
            If Not bResult Then
                ' Fifth alternative: astragal answer "Yes" and visible, AND loose sash, AND
                ' multi-slide.
                bResult = wiProps.QV38_HardwareAccessories_WithAstragalAnswer = "Yes" AndAlso Me.IsVisible(wiProps.Q38_HardwareAccessories_WithAstragal)
                If bResult Then
                    If wiProps.CFNotSet_IsLooseSash Then
                        wiProps.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsLooseSash = False
                    End If
                    bResult = wiProps.CF_IsLooseSash
                End If
                If bResult Then
                    If wiProps.CFNotSet_IsMultiSlide Then
                        wiProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsMultiSlide = False
                    End If
                    bResult = wiProps.CF_IsMultiSlide
                End If
            End If
            ' Last alternative: exterior door AND loose stationary astragal AND not vinyl.
            If Not bResult Then
                If wiProps.CFNotSet_IsExteriorDoor Then
                    wiProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsExteriorDoor = False
                End If
                bResult = wiProps.CF_IsExteriorDoor
                If bResult Then
                    If wiProps.CFNotSet_IsLooseStationaryAstragal Then
                        wiProps.CF_IsLooseStationaryAstragal = CustomCondition("IsLooseStationaryAstragal", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsLooseStationaryAstragal = False
                    End If
                    bResult = wiProps.CF_IsLooseStationaryAstragal
                End If
                If bResult Then
                    If wiProps.CFNotSet_IsVinyl Then
                        wiProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not wiProps.CF_IsVinyl
                End If
            End If
            ' Any of the six alternatives being true sets both astragal modifiers; if none holds,
            ' neither is touched.
            If bResult Then

                ' The price comes from the named custom value script, evaluated against window i's
                ' container.
                dCurrPrice = CustomValue("ReturnAstragalSpeciesPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))

                dOrigPrice = dCurrPrice
                pmc.SetPriceModValue("Astragal Species", dCurrPrice)

                ' Logs the assignment for window i with no sub-unit index or type and operator
                ' "=", so the original and the resulting values are the same.
                Me.AddPricingHistory("Astragal Species", dCurrPrice, i, , , , "=", 85484, dOrigPrice)


                dCurrPrice = CustomValue("ReturnAstragalFinishPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))

                dOrigPrice = dCurrPrice
                pmc.SetPriceModValue("Astragal Finish", dCurrPrice)

                Me.AddPricingHistory("Astragal Finish", dCurrPrice, i, , , , "=", 85485, dOrigPrice)

            End If

            ' Base price rule: vinyl AND component parts. IsVinyl may already be cached from the
            ' astragal rule.
            If wiProps.CFNotSet_IsVinyl Then
                wiProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                wiProps.CFNotSet_IsVinyl = False
            End If
            bResult = wiProps.CF_IsVinyl
            If bResult Then
                If wiProps.CFNotSet_IsComponentParts Then
                    wiProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsComponentParts = False
                End If
                bResult = wiProps.CF_IsComponentParts
            End If
            If bResult Then
                ' Matching units get a base price of exactly 0. The earlier astragal values and
                ' the later component part values are still set separately.
                dCurrPrice = 0

                dOrigPrice = dCurrPrice
                pmc.SetPriceModValue("Base Price", dCurrPrice)

                Me.AddPricingHistory("Base Price", dCurrPrice, i, , , , "=", 85037, dOrigPrice)

            End If

            ' Uses an exact string match on the unit type answer, and the question must be
            ' visible. Any other answer skips the kit price.
            bResult = wiProps.QV39_Unit_UnitTypeAnswer = "Evo Operator Conversion Kit" AndAlso Me.IsVisible(wiProps.Q39_Unit_UnitType)
            If bResult Then
                dCurrPrice = CustomValue("ReturnComponentPartsEvoOperatorKitPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))

                dOrigPrice = dCurrPrice
                pmc.SetPriceModValue("Component Part Kit Price", dCurrPrice)

                Me.AddPricingHistory("Component Part Kit Price", dCurrPrice, i, , , , "=", 85038, dOrigPrice)

            End If

            ' Walks the glass sub-units of window i. Each k pairs the container
            ' pmc.lSubUnits(Glass)(k) with lGlassInfos(i)(k). Windows with no glass sub-units skip
            ' the loop.
            For k = 0 To pmc.lSubUnits(SubUnitTypes.Glass).Count - 1
                pmcMull = pmc.lSubUnits(SubUnitTypes.Glass)(k)
                glsInfo = CType(lGlassInfos(i)(k), GlassInfo_PB7)
                If glsInfo.CFNotSet_IsSubUnitIncludedGrille Then
                    ' Sub-unit conditions are evaluated against the sub-unit container, so the
                    ' same condition name can give a different result here than at window level.
                    glsInfo.CF_IsSubUnitIncludedGrille = CustomCondition("IsSubUnitIncludedGrille", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                    glsInfo.CFNotSet_IsSubUnitIncludedGrille = False
                End If
                ' Base PDL Kit rule: the sub-unit includes a grille AND is a component parts PDL
                ' kit.
                bResult = glsInfo.CF_IsSubUnitIncludedGrille
                If bResult Then
                    If glsInfo.CFNotSet_IsComponentPartsPDLKit Then
                        glsInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    bResult = glsInfo.CF_IsComponentPartsPDLKit
                End If
                If bResult Then

                    ' Sets the starting PDL Kit price on the sub-unit. The two multiplier rules
                    ' below scale whatever value is stored under "PDL Kit", so this step must come
                    ' before them.
                    dCurrPrice = CustomValue("ReturnPDLPrice", New CustomPricingValueParam(pmcMull, m_iPriceBookID))

                    dOrigPrice = dCurrPrice
                    pmcMull.SetPriceModValue("PDL Kit", dCurrPrice)

                    ' Logs against window i, sub-unit k of type Glass.
                    Me.AddPricingHistory("PDL Kit", dCurrPrice, i, k, SubUnitTypes.Glass, , "=", 85039, dOrigPrice)

                End If

                ' First multiplier rule: PDL kit AND not field service AND includes component
                ' parts. If that fails, the code tries PDL kit AND not field service AND includes
                ' a grille.
                If glsInfo.CFNotSet_IsComponentPartsPDLKit Then
                    glsInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                    glsInfo.CFNotSet_IsComponentPartsPDLKit = False
                End If
                bResult = glsInfo.CF_IsComponentPartsPDLKit
                If bResult Then
                    If glsInfo.CFNotSet_IsFieldService Then
                        glsInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsFieldService = False
                    End If
                    bResult = Not glsInfo.CF_IsFieldService
                End If
                If bResult Then
                    If glsInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        glsInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bResult = glsInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If Not bResult Then
                    If glsInfo.CFNotSet_IsComponentPartsPDLKit Then
                        glsInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    bResult = glsInfo.CF_IsComponentPartsPDLKit
                    If bResult Then
                        If glsInfo.CFNotSet_IsFieldService Then
                            glsInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            glsInfo.CFNotSet_IsFieldService = False
                        End If
                        bResult = Not glsInfo.CF_IsFieldService
                    End If
                    If bResult Then
                        If glsInfo.CFNotSet_IsSubUnitIncludedGrille Then
                            glsInfo.CF_IsSubUnitIncludedGrille = CustomCondition("IsSubUnitIncludedGrille", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            glsInfo.CFNotSet_IsSubUnitIncludedGrille = False
                        End If
                        bResult = glsInfo.CF_IsSubUnitIncludedGrille
                    End If
                End If

                ' Both alternatives require IsFieldService to be False, while the service-request
                ' multiplier below requires it to be True. So at most one of the two multipliers
                ' applies to any sub-unit.
                If bResult Then

                    ' Multiplier for Component Part PDL Kit price
                    sQuestionGroupAttr = glsInfo.QV41_Unit_ComponentPartAnswer
                    sQuestionAttr = String.Empty
                    sResultAttr = "PDL Kit Multiplier 2017"

                    ' Looks up the multiplier in the "PDL Kit Multiplier 2017" pricing attribute,
                    ' keyed by the sub-unit's component part answer and this price book.
                    dCurrPrice = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sResultAttr, "0", sQuestionGroupAttr, sQuestionAttr, m_iPriceBookID)

                    dOrigPrice = dCurrPrice
                    ' Scales the PDL Kit value already stored on the sub-unit. Example: a
                    ' multiplier of 1.2 on a stored 25.00 gives 30.00.
                    dCurrPrice *= pmcMull.GetPriceModValue("PDL Kit")

                    ' Me.Round is called with a step of 0.05 before the result is stored, so the
                    ' history shows the rounded figure.
                    dCurrPrice = Me.Round(dCurrPrice, 0.05)
                    pmcMull.SetPriceModValue("PDL Kit", dCurrPrice)

                    ' Operator "x" marks a multiplication, and dOrigPrice here is the looked-up
                    ' multiplier, not the previous price. In the example, the entry records 30.00
                    ' with 1.2.
                    Me.AddPricingHistory("PDL Kit", dCurrPrice, i, k, SubUnitTypes.Glass, , "x", 85040, dOrigPrice)

                End If

                ' Service-request multiplier rule: the chargeable answer is exactly "Yes" and
                ' visible, AND PDL kit, AND field service, AND includes component parts.
                bResult = glsInfo.QV43_InternalUse_ChargeableAnswer = "Yes" AndAlso Me.IsVisible(glsInfo.Q43_InternalUse_Chargeable)
                If bResult Then
                    If glsInfo.CFNotSet_IsComponentPartsPDLKit Then
                        glsInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    bResult = glsInfo.CF_IsComponentPartsPDLKit
                End If
                If bResult Then
                    If glsInfo.CFNotSet_IsFieldService Then
                        glsInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsFieldService = False
                    End If
                    bResult = glsInfo.CF_IsFieldService
                End If
                If bResult Then
                    If glsInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        glsInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        glsInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bResult = glsInfo.CF_IsSubUnitIncludedComponentParts
                End If
                If Not bResult Then
                    ' Alternative: the same chargeable, PDL kit and field service tests, with
                    ' "includes a grille" in place of "includes component parts".
                    bResult = glsInfo.QV43_InternalUse_ChargeableAnswer = "Yes" AndAlso Me.IsVisible(glsInfo.Q43_InternalUse_Chargeable)
                    If bResult Then
                        If glsInfo.CFNotSet_IsComponentPartsPDLKit Then
                            glsInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            glsInfo.CFNotSet_IsComponentPartsPDLKit = False
                        End If
                        bResult = glsInfo.CF_IsComponentPartsPDLKit
                    End If
                    If bResult Then
                        If glsInfo.CFNotSet_IsFieldService Then
                            glsInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            glsInfo.CFNotSet_IsFieldService = False
                        End If
                        bResult = glsInfo.CF_IsFieldService
                    End If
                    If bResult Then
                        If glsInfo.CFNotSet_IsSubUnitIncludedGrille Then
                            glsInfo.CF_IsSubUnitIncludedGrille = CustomCondition("IsSubUnitIncludedGrille", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            glsInfo.CFNotSet_IsSubUnitIncludedGrille = False
                        End If
                        bResult = glsInfo.CF_IsSubUnitIncludedGrille
                    End If
                End If

                If bResult Then

                    ' Multiplier for Replacement Component Part PDL Kit price
                    sQuestionGroupAttr = glsInfo.QV44_Unit_ReplacementComponentPartAnswer
                    sQuestionAttr = String.Empty
                    ' A separate attribute table keyed by the replacement component part answer
                    ' rather than the component part answer.
                    sResultAttr = "PDL Kit Multiplier Service Requests 2017"

                    dCurrPrice = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sResultAttr, "0", sQuestionGroupAttr, sQuestionAttr, m_iPriceBookID)

                    dOrigPrice = dCurrPrice
                    ' Also multiplies the current PDL Kit value, so the result depends on the base
                    ' PDL Kit rule having set it earlier in this iteration.
                    dCurrPrice *= pmcMull.GetPriceModValue("PDL Kit")

                    dCurrPrice = Me.Round(dCurrPrice, 0.05)

                    pmcMull.SetPriceModValue("PDL Kit", dCurrPrice)

                    ' Logged as "x" with the multiplier as dOrigPrice, the same as the first
                    ' multiplier rule.
                    Me.AddPricingHistory("PDL Kit", dCurrPrice, i, k, SubUnitTypes.Glass, , "x", 85041, dOrigPrice)

                End If

            Next k


            ' Hardware rule, window level: component parts hardware AND includes component parts.
            If wiProps.CFNotSet_IsComponentPartsHardware Then
                wiProps.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                wiProps.CFNotSet_IsComponentPartsHardware = False
            End If
            bResult = wiProps.CF_IsComponentPartsHardware
            If bResult Then
                If wiProps.CFNotSet_IsSubUnitIncludedComponentParts Then
                    wiProps.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bResult = wiProps.CF_IsSubUnitIncludedComponentParts
            End If
            If Not bResult Then
                ' Alternative: the component part type answer is exactly "ADA Ramp Kit" and
                ' visible, AND includes component parts.
                bResult = wiProps.QV45_Unit_ComponentPartTypeAnswer = "ADA Ramp Kit" AndAlso Me.IsVisible(wiProps.Q45_Unit_ComponentPartType)
                If bResult Then
                    If wiProps.CFNotSet_IsSubUnitIncludedComponentParts Then
                        wiProps.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wiProps.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bResult = wiProps.CF_IsSubUnitIncludedComponentParts
                End If
            End If
            If bResult Then

                ' Writes "Component Part Price" with "="; the frame components rule below uses the
                ' same modifier name.
                dCurrPrice = CustomValue("ReturnComponentPartsHardwarePrice", New CustomPricingValueParam(pmc, m_iPriceBookID))

                dOrigPrice = dCurrPrice
                pmc.SetPriceModValue("Component Part Price", dCurrPrice)

                Me.AddPricingHistory("Component Part Price", dCurrPrice, i, , , , "=", 85042, dOrigPrice)

            End If



            ' Frame components rule: vinyl AND frame components AND includes component parts.
            If wiProps.CFNotSet_IsVinyl Then
                wiProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                wiProps.CFNotSet_IsVinyl = False
            End If
            bResult = wiProps.CF_IsVinyl
            If bResult Then
                If wiProps.CFNotSet_IsComponentPartsFrameComponents Then
                    wiProps.CF_IsComponentPartsFrameComponents = CustomCondition("IsComponentPartsFrameComponents", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsComponentPartsFrameComponents = False
                End If
                bResult = wiProps.CF_IsComponentPartsFrameComponents
            End If
            If bResult Then
                If wiProps.CFNotSet_IsSubUnitIncludedComponentParts Then
                    wiProps.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wiProps.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bResult = wiProps.CF_IsSubUnitIncludedComponentParts
            End If
            If bResult Then
                ' Runs after the hardware rule. When both match, this value replaces the hardware
                ' price under "Component Part Price", and the history keeps both entries.
                dCurrPrice = CustomValue("ReturnComponentPartsFrameComponentsPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                dOrigPrice = dCurrPrice
                pmc.SetPriceModValue("Component Part Price", dCurrPrice)

                ' Logs the frame components assignment for window i; the loop then moves on to the
                ' next window's container and info.
                Me.AddPricingHistory("Component Part Price", dCurrPrice, i, , , , "=", 85043, dOrigPrice)

            End If
        Next i

    End Sub

#End Region
End Class
