' Computes price modifiers for each window unit. The modifiers are astragal species and finish
' prices, a zeroed base price and kit price for component parts, a PDL kit price and multipliers
' for each glass sub-unit, and component part prices for hardware and frame components. Each
' unit's PriceModContainer comes from m_lUnitPriceMods, and the same index picks its entries in
' the per-unit info arrays; glass sub-units pair with lGlassInfos by unit and sub-unit position.
' Conditions are cached on the info objects, so CustomCondition runs for a given condition only
' while its CFNotSet flag is still set. Each SetPriceModValue is paired with an AddPricingHistory
' call, and the blocks run in a fixed order because later ones read or overwrite values set by
' earlier ones.
Imports System
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.VSAPKConstantsLibrary
Imports WeltaRia.VSAPKBaseLibrary
Imports WeltaRia.DataAccessInterface
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' The counts bound the loops, so m_lUnitPriceMods, lWinInfos and lGaInfos need at least
    ''' iWindowCount entries and lWsInfos at least iWindowsetCount, or indexing throws; a count of
    ''' zero skips its loop entirely.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S48(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, _
            ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, _
            ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, _
            ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, _
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        Dim iUnitTypeIndex, iSubUnitIndex, iWindowSetIndex As Integer
        ' Every price and multiplier here passes through these Single locals. dTempPrice is the
        ' value handed to the history record: the final value for "=" entries, or the looked-up
        ' factor for "x" entries.
        Dim dNewPriceModValue, dTempPrice As Single
        Dim priceModObj As PriceModContainer
        Dim windowSetInfo As WindowSetInfo_PB8 = Nothing
        Dim winInfo As WindowInfo_PB8
        Dim grilleAppInfo As GrilleAppInfo_PB8
        Dim glassInfo As GlassInfo_PB8
        Dim sQuestionAnswer, sGeneralInfoEntryAnswer, sPartMatGroup As String
        Dim subUnitPriceMod As PriceModContainer
        ' Holds the running result of the current condition chain. Each nested If narrows it like
        ' an AND, and a following If (Not bDoLoop) starts the next alternative, so consecutive
        ' blocks form an OR of AND groups that stops testing once one group matches.
        Dim bDoLoop As Boolean

        'Begin Windows

        For iUnitTypeIndex = 0 To iWindowCount - 1
            ' The unit-level container and the info records share this index, so m_lUnitPriceMods
            ' and lWinInfos must list the units in the same order.
            priceModObj = m_lUnitPriceMods(iUnitTypeIndex)
            winInfo = lWinInfos(iUnitTypeIndex)
            grilleAppInfo = lGaInfos(iUnitTypeIndex)

            ' Linear search for the first window set whose Windows collection contains this unit's
            ' oWindow. If none matches, windowSetInfo keeps the match found for an earlier unit,
            ' and it stays Nothing until some unit matches.
            For iWindowSetIndex = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowSetIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
                    windowSetInfo = lWsInfos(iWindowSetIndex)
                    Exit For
                End If
            Next iWindowSetIndex

            'Begin Astragals
            '#######################################################################
            If winInfo.CFNotSet_IsLooseAstragal Then
                ' Cached-condition pattern used throughout. While CFNotSet_X is True, the
                ' condition has not been evaluated on this info object. The CustomCondition result
                ' is stored in CF_X and the flag is cleared, so later blocks reuse the stored
                ' value instead of calling CustomCondition again.
                winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                winInfo.CFNotSet_IsLooseAstragal = False
            End If
            ' Astragal eligibility is six AND groups tried in order. Group 1 is a loose astragal
            ' that is not vinyl; IsVinyl is evaluated only when IsLooseAstragal is True.
            bDoLoop = winInfo.CF_IsLooseAstragal
            If (bDoLoop) Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bDoLoop = Not winInfo.CF_IsVinyl
            End If

            ' Group 2, tried only if group 1 failed: a complete unit that is also a folding door
            ' or window.
            If (Not bDoLoop) Then
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                bDoLoop = winInfo.CF_IsCompleteUnit
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bDoLoop = winInfo.CF_IsFoldingDoorOrWindow
                End If
            End If

            If (Not bDoLoop) Then
                ' Group 3: the hardware-accessories astragal question answered "Yes" on a visible
                ' question, plus folding door or window and loose sash. AndAlso skips IsVisible
                ' when the answer differs, and an answer on a hidden question does not count.
                bDoLoop = (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes" AndAlso IsVisible(winInfo.Q38_HardwareAccessories_WithAstragal))
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bDoLoop = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bDoLoop = winInfo.CF_IsLooseSash
                End If
            End If

            ' Group 4: a complete unit that is multi-slide. IsCompleteUnit is reused from group 2
            ' whenever that group reached it.
            If (Not bDoLoop) Then
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                bDoLoop = winInfo.CF_IsCompleteUnit
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsMultiSlide Then
                        winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bDoLoop = winInfo.CF_IsMultiSlide
                End If
            End If

            If (Not bDoLoop) Then
                ' Group 5: the same visible "Yes" astragal answer, with loose sash and
                ' multi-slide.
                bDoLoop = (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes" AndAlso IsVisible(winInfo.Q38_HardwareAccessories_WithAstragal))
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bDoLoop = winInfo.CF_IsLooseSash
                End If
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsMultiSlide Then
                        winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bDoLoop = winInfo.CF_IsMultiSlide
                End If
            End If

            ' Group 6: an exterior door with a loose stationary astragal that is not vinyl.
            ' IsVinyl is evaluated here only if group 1 never got past IsLooseAstragal.
            If (Not bDoLoop) Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bDoLoop = winInfo.CF_IsExteriorDoor
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsLooseStationaryAstragal Then
                        winInfo.CF_IsLooseStationaryAstragal = CustomCondition("IsLooseStationaryAstragal", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseStationaryAstragal = False
                    End If
                    bDoLoop = winInfo.CF_IsLooseStationaryAstragal
                End If
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bDoLoop = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Both astragal modifiers are set by assignment, shown as "=" in history, and replace
            ' any value the container already held. When no group matched, neither key is touched.
            If (bDoLoop) Then 'begin astragal
                ' Astragal Species
                dNewPriceModValue = CustomValue("ReturnAstragalSpeciesPrice", New CustomPricingValueParam(priceModObj, m_iPriceBookID))
                dTempPrice = dNewPriceModValue
                priceModObj.SetPriceModValue("Astragal Species", dNewPriceModValue)
                ' Unit-level history entries pass -1 as the sub-unit index and ST_UNDEFINED as the
                ' sub-unit type. Each history call in this method carries its own distinct
                ' constant id.
                AddPricingHistory("Astragal Species", dNewPriceModValue, iUnitTypeIndex, -1, SubUnitTypes.ST_UNDEFINED, -1, "=", 87214, dTempPrice, False)

                ' Astragal Finish
                dNewPriceModValue = CustomValue("ReturnAstragalFinishPrice", New CustomPricingValueParam(priceModObj, m_iPriceBookID))
                dTempPrice = dNewPriceModValue
                priceModObj.SetPriceModValue("Astragal Finish", dNewPriceModValue)
                AddPricingHistory("Astragal Finish", dNewPriceModValue, iUnitTypeIndex, -1, SubUnitTypes.ST_UNDEFINED, -1, "=", 87215, dTempPrice, False)
            End If
            'End Astragals
            '#######################################################################

            'Begin Component Parts
            '#######################################################################
            If winInfo.CFNotSet_IsVinyl Then
                winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                winInfo.CFNotSet_IsVinyl = False
            End If
            ' Component parts: a vinyl unit also flagged as component parts gets Base Price
            ' assigned 0. By this point IsVinyl is usually already cached from the astragal chain.
            bDoLoop = winInfo.CF_IsVinyl
            If (bDoLoop) Then
                If winInfo.CFNotSet_IsComponentParts Then
                    winInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentParts = False
                End If
                bDoLoop = winInfo.CF_IsComponentParts
            End If

            If (bDoLoop) Then 'Begin Unit_ComponentParts
                ' Remove base price for component parts
                dNewPriceModValue = 0
                dTempPrice = dNewPriceModValue
                priceModObj.SetPriceModValue("Base Price", dNewPriceModValue)
                ' The history entry records 0 both as the value and as dTempPrice.
                AddPricingHistory("Base Price", dNewPriceModValue, iUnitTypeIndex, -1, SubUnitTypes.ST_UNDEFINED, -1, "=", 86766, dTempPrice, False)
            End If

            ' This check does not depend on the vinyl test above. A visible unit-type answer of
            ' "Evo Operator Conversion Kit" sets Component Part Kit Price whether or not Base
            ' Price was zeroed.
            bDoLoop = (winInfo.QV39_Unit_UnitTypeAnswer = "Evo Operator Conversion Kit" AndAlso _
                        IsVisible(winInfo.Q39_Unit_UnitType))
            If (bDoLoop) Then
                ' Evo Operator Conversion Kit
                dNewPriceModValue = CustomValue("ReturnComponentPartsEvoOperatorKitPrice", New CustomPricingValueParam(priceModObj, m_iPriceBookID))
                dTempPrice = dNewPriceModValue
                priceModObj.SetPriceModValue("Component Part Kit Price", dNewPriceModValue)
                AddPricingHistory("Component Part Kit Price", dNewPriceModValue, iUnitTypeIndex, -1, SubUnitTypes.ST_UNDEFINED, -1, "=", 86767, dTempPrice, False)
            End If

            ' Begin PDL kits
            For iSubUnitIndex = 0 To priceModObj.lSubUnits(SubUnitTypes.Glass).Count - 1
                ' The container's Glass list sets the sub-unit count, so
                ' lGlassInfos(iUnitTypeIndex) must have at least that many entries, paired by
                ' position. Glass conditions are evaluated against the sub-unit container and
                ' cached on glassInfo, separately from the window-level flags of the same names.
                subUnitPriceMod = priceModObj.lSubUnits(SubUnitTypes.Glass)(iSubUnitIndex)
                glassInfo = lGlassInfos(iUnitTypeIndex)(iSubUnitIndex)

                If glassInfo.CFNotSet_IsSubUnitIncludedGrille Then
                    glassInfo.CF_IsSubUnitIncludedGrille = CustomCondition("IsSubUnitIncludedGrille", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                    glassInfo.CFNotSet_IsSubUnitIncludedGrille = False
                End If
                ' The PDL Kit base price is assigned only when the glass sub-unit includes a
                ' grille and is a PDL kit component part. Otherwise PDL Kit is not written here
                ' and keeps whatever the sub-unit container already held.
                bDoLoop = glassInfo.CF_IsSubUnitIncludedGrille
                If (bDoLoop) Then
                    If glassInfo.CFNotSet_IsComponentPartsPDLKit Then
                        glassInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    bDoLoop = glassInfo.CF_IsComponentPartsPDLKit
                End If

                ' Sub-unit history entries carry the sub-unit index and the Glass type instead of
                ' -1 and ST_UNDEFINED.
                If (bDoLoop) Then 'Begin Unit_PDLKit
                    ' PDL Kit
                    dNewPriceModValue = CustomValue("ReturnPDLPrice", New CustomPricingValueParam(subUnitPriceMod, m_iPriceBookID))
                    dTempPrice = dNewPriceModValue
                    subUnitPriceMod.SetPriceModValue("PDL Kit", dNewPriceModValue)
                    AddPricingHistory("PDL Kit", dNewPriceModValue, iUnitTypeIndex, iSubUnitIndex, SubUnitTypes.Glass, -1, "=", 86768, dTempPrice, False)
                End If

                ' The sales multiplier applies to a PDL kit that is not field service and that is
                ' included either as component parts (first group) or with a grille (second
                ' group). Because the shared tests are cached, the second group costs at most one
                ' new CustomCondition call.
                If glassInfo.CFNotSet_IsComponentPartsPDLKit Then
                    glassInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                    glassInfo.CFNotSet_IsComponentPartsPDLKit = False
                End If
                bDoLoop = glassInfo.CF_IsComponentPartsPDLKit
                If (bDoLoop) Then
                    If glassInfo.CFNotSet_IsFieldService Then
                        glassInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsFieldService = False
                    End If
                    bDoLoop = Not glassInfo.CF_IsFieldService
                End If
                If (bDoLoop) Then
                    If glassInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        glassInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bDoLoop = glassInfo.CF_IsSubUnitIncludedComponentParts
                End If

                ' Second group, tried only when the first failed. It reaches
                ' IsSubUnitIncludedGrille, usually already cached from the PDL Kit price block,
                ' only after the same PDL kit and field-service tests pass.
                If (Not bDoLoop) Then
                    If glassInfo.CFNotSet_IsComponentPartsPDLKit Then
                        glassInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    bDoLoop = glassInfo.CF_IsComponentPartsPDLKit
                    If (bDoLoop) Then
                        If glassInfo.CFNotSet_IsFieldService Then
                            glassInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                            glassInfo.CFNotSet_IsFieldService = False
                        End If
                        bDoLoop = Not glassInfo.CF_IsFieldService
                    End If
                    If (bDoLoop) Then
                        If glassInfo.CFNotSet_IsSubUnitIncludedGrille Then
                            glassInfo.CF_IsSubUnitIncludedGrille = CustomCondition("IsSubUnitIncludedGrille", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                            glassInfo.CFNotSet_IsSubUnitIncludedGrille = False
                        End If
                        bDoLoop = glassInfo.CF_IsSubUnitIncludedGrille
                    End If
                End If

                ' The factor is looked up in the "PDL Kit Multiplier 2017" group by the sub-unit's
                ' component part answer and this price book. The result is a factor, not a price,
                ' and it is what the history entry records. Example: a factor of 1.25 with a PDL
                ' Kit value of 40.00 gives 50.00 before rounding.
                If (bDoLoop) Then 'Begin Unit_PDLKitMultiplier
                    ' PDL Kit Multiplier 
                    sQuestionAnswer = glassInfo.QV41_Unit_ComponentPartAnswer
                    sGeneralInfoEntryAnswer = String.Empty
                    sPartMatGroup = "PDL Kit Multiplier 2017"
                    dNewPriceModValue = DataAccess.LookupPricingAttr(sPartMatGroup, "0", sQuestionAnswer, sGeneralInfoEntryAnswer, m_iPriceBookID)
                    dTempPrice = dNewPriceModValue
                    ' This reads the current PDL Kit value. It is the ReturnPDLPrice result only
                    ' when the grille branch above ran for this sub-unit; on the
                    ' component-parts-only path it multiplies whatever the container held before.
                    dNewPriceModValue *= subUnitPriceMod.GetPriceModValue("PDL Kit")
                    ' Round is applied with a 0.05 step and the Down direction before the product
                    ' is written back over PDL Kit. The history operator is "x", with the factor
                    ' passed as dTempPrice.
                    dNewPriceModValue = Round(dNewPriceModValue, 0.05, RoundingDirections.Down)
                    subUnitPriceMod.SetPriceModValue("PDL Kit", dNewPriceModValue)
                    AddPricingHistory("PDL Kit", dNewPriceModValue, iUnitTypeIndex, iSubUnitIndex, SubUnitTypes.Glass, -1, "x", 86769, dTempPrice, False)
                End If

                ' Service-request multiplier: the same two groups as the sales multiplier, but
                ' requiring field service instead of excluding it, and gated by a visible
                ' internal-use chargeable answer of "Yes". IsFieldService is a single cached
                ' value, so at most one of the two multipliers applies to any sub-unit.
                bDoLoop = (glassInfo.QV43_InternalUse_ChargeableAnswer = "Yes" AndAlso _
                       IsVisible(glassInfo.Q43_InternalUse_Chargeable))
                If (bDoLoop) Then
                    If glassInfo.CFNotSet_IsComponentPartsPDLKit Then
                        glassInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    bDoLoop = glassInfo.CF_IsComponentPartsPDLKit
                End If
                If (bDoLoop) Then
                    If glassInfo.CFNotSet_IsFieldService Then
                        glassInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsFieldService = False
                    End If
                    bDoLoop = glassInfo.CF_IsFieldService
                End If
                If (bDoLoop) Then
                    If glassInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        glassInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                        glassInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bDoLoop = glassInfo.CF_IsSubUnitIncludedComponentParts
                End If

                ' Second service-request group, tried only when the first failed. It ends on the
                ' grille flag instead of the component-parts flag.
                If (Not bDoLoop) Then
                    bDoLoop = (glassInfo.QV43_InternalUse_ChargeableAnswer = "Yes" AndAlso _
                           IsVisible(glassInfo.Q43_InternalUse_Chargeable))
                    If (bDoLoop) Then
                        If glassInfo.CFNotSet_IsComponentPartsPDLKit Then
                            glassInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                            glassInfo.CFNotSet_IsComponentPartsPDLKit = False
                        End If
                        bDoLoop = glassInfo.CF_IsComponentPartsPDLKit
                    End If
                    If (bDoLoop) Then
                        If glassInfo.CFNotSet_IsFieldService Then
                            glassInfo.CF_IsFieldService = CustomCondition("IsFieldService", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                            glassInfo.CFNotSet_IsFieldService = False
                        End If
                        bDoLoop = glassInfo.CF_IsFieldService
                    End If
                    If (bDoLoop) Then
                        If glassInfo.CFNotSet_IsSubUnitIncludedGrille Then
                            glassInfo.CF_IsSubUnitIncludedGrille = CustomCondition("IsSubUnitIncludedGrille", New CustomPricingConditionParam(subUnitPriceMod, m_iPriceBookID))
                            glassInfo.CFNotSet_IsSubUnitIncludedGrille = False
                        End If
                        bDoLoop = glassInfo.CF_IsSubUnitIncludedGrille
                    End If
                End If

                ' The factor comes from the service-request multiplier group, keyed by the
                ' replacement component part answer. It is then multiplied into PDL Kit, rounded
                ' and recorded exactly like the sales multiplier; since only one multiplier
                ' applies, PDL Kit is never scaled twice in one pass.
                If (bDoLoop) Then ' Begin Unit_PDLKitMultiplierServiceRequest
                    '  PDL Kit Multiplier Service Requests
                    sQuestionAnswer = glassInfo.QV44_Unit_ReplacementComponentPartAnswer
                    sGeneralInfoEntryAnswer = String.Empty
                    sPartMatGroup = "PDL Kit Multiplier Service Requests 2017"
                    dNewPriceModValue = DataAccess.LookupPricingAttr(sPartMatGroup, "0", sQuestionAnswer, sGeneralInfoEntryAnswer, m_iPriceBookID)
                    dTempPrice = dNewPriceModValue
                    dNewPriceModValue *= subUnitPriceMod.GetPriceModValue("PDL Kit")
                    dNewPriceModValue = Round(dNewPriceModValue, 0.05, RoundingDirections.Down)
                    subUnitPriceMod.SetPriceModValue("PDL Kit", dNewPriceModValue)
                    AddPricingHistory("PDL Kit", dNewPriceModValue, iUnitTypeIndex, iSubUnitIndex, SubUnitTypes.Glass, -1, "x", 86770, dTempPrice, False)
                End If

            Next iSubUnitIndex
            ' End PDL kits
            'End Component Parts
            '#######################################################################

            'Begin Component Parts Hardware
            '#######################################################################
            If winInfo.CFNotSet_IsComponentPartsHardware Then
                ' Hardware part price needs the unit to be included as component parts and to be
                ' either flagged as hardware component parts or answered "ADA Ramp Kit". This
                ' window-level IsSubUnitIncludedComponentParts is evaluated on the unit container
                ' and cached on winInfo, separate from the glass-level flag of the same name.
                winInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                winInfo.CFNotSet_IsComponentPartsHardware = False
            End If
            bDoLoop = winInfo.CF_IsComponentPartsHardware
            If (bDoLoop) Then
                If winInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    winInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bDoLoop = winInfo.CF_IsSubUnitIncludedComponentParts
            End If

            If (Not bDoLoop) Then
                ' Second group, tried only when the first failed: a visible component-part type
                ' answer of "ADA Ramp Kit". IsSubUnitIncludedComponentParts is reused if the first
                ' group already evaluated it.
                bDoLoop = (winInfo.QV45_Unit_ComponentPartTypeAnswer = "ADA Ramp Kit" AndAlso _
                        IsVisible(winInfo.Q45_Unit_ComponentPartType))
                If (bDoLoop) Then
                    If winInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                        winInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bDoLoop = winInfo.CF_IsSubUnitIncludedComponentParts
                End If
            End If

            ' Assigned with "=", so this replaces any Component Part Price the container held
            ' before this block.
            If (bDoLoop) Then
                ' Component Part Price
                dNewPriceModValue = CustomValue("ReturnComponentPartsHardwarePrice", New CustomPricingValueParam(priceModObj, m_iPriceBookID))
                dTempPrice = dNewPriceModValue
                priceModObj.SetPriceModValue("Component Part Price", dNewPriceModValue)
                AddPricingHistory("Component Part Price", dNewPriceModValue, iUnitTypeIndex, -1, SubUnitTypes.ST_UNDEFINED, -1, "=", 86771, dTempPrice, False)
            End If
            'End Component Parts Hardware
            '#######################################################################

            'Begin Component Parts Frame Components
            '#######################################################################
            If winInfo.CFNotSet_IsVinyl Then
                winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                winInfo.CFNotSet_IsVinyl = False
            End If
            ' Frame components require all three of vinyl, frame-component parts and inclusion as
            ' component parts. This block runs after the hardware block and writes the same
            ' Component Part Price key, so when both match, the frame-component price overwrites
            ' the hardware price; swapping the blocks would change which price wins.
            bDoLoop = winInfo.CF_IsVinyl
            If (bDoLoop) Then
                If winInfo.CFNotSet_IsComponentPartsFrameComponents Then
                    winInfo.CF_IsComponentPartsFrameComponents = CustomCondition("IsComponentPartsFrameComponents", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsFrameComponents = False
                End If
                bDoLoop = winInfo.CF_IsComponentPartsFrameComponents
            End If
            If (bDoLoop) Then
                If winInfo.CFNotSet_IsSubUnitIncludedComponentParts Then
                    winInfo.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(priceModObj, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bDoLoop = winInfo.CF_IsSubUnitIncludedComponentParts
            End If
            If (bDoLoop) Then
                ' Component Part Price
                dNewPriceModValue = CustomValue("ReturnComponentPartsFrameComponentsPrice", New CustomPricingValueParam(priceModObj, m_iPriceBookID))
                dTempPrice = dNewPriceModValue
                priceModObj.SetPriceModValue("Component Part Price", dNewPriceModValue)
                ' The history then holds two "=" entries for Component Part Price, and the later
                ' one matches the value that remains in the container.
                AddPricingHistory("Component Part Price", dNewPriceModValue, iUnitTypeIndex, -1, SubUnitTypes.ST_UNDEFINED, -1, "=", 86772, dTempPrice, False)
            End If
            'End Component Parts Frame Components
            '#######################################################################

        Next iUnitTypeIndex

        'End Windows

    End Sub


End Class
