' Decides, for each window unit, whether a non-standard size charge applies, and adds that charge
' to the unit's "Non-Standard Size" price mod. One Boolean flag runs through twelve alternative
' rule blocks in a fixed order. Each block runs only while the flag is false, and inside a block
' each check runs only while it is true. Product and option tests come from CustomCondition
' lookups, cached on the unit's WindowInfo_PB7 in CF_ fields guarded by CFNotSet_ flags, so later
' blocks reuse earlier answers. On a match, CustomValue supplies the charge, which is added to the
' stored amount and logged with AddPricingHistory.
Imports NonCS_Pricing = WeltaRia.PKLibrary.NonCS_Pricing

Imports PK.Interface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Non-Standard Sizing"

    ''' <summary>
    ''' Adds the non-standard size charge to each window unit's "Non-Standard Size" price mod
    ''' when any one of twelve size rules matches the unit.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S69(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos As GeneratedScript_Pricing.WindowSetInfo_PB7(), ByVal lMullInfos As GeneratedScript_Pricing.MullInfo_PB7(), ByVal lWinInfos As GeneratedScript_Pricing.WindowInfo_PB7(), ByVal lGaInfos As GeneratedScript_Pricing.GrilleAppInfo_PB7(), ByVal lGlassInfos As GeneratedScript_Pricing.GlassInfo_PB7()(), ByVal lSlabInfos As GeneratedScript_Pricing.SlabInfo_PB7()(), ByVal lWoodPanelInfos As GeneratedScript_Pricing.WoodPanelInfo_PB7()())
        ' Set only inside the matched branch at the end of an iteration, so its value means
        ' something only for the unit that has just matched.
        Dim fBaseValue As Single
        ' Holds the raw charge first, then the accumulated total that is written back to the
        ' container and logged; both uses happen inside one matched unit's branch.
        Dim fValue As Single
        ' Shared verdict for all twelve rules of a unit. Each block that runs reassigns it from
        ' scratch, and the final If reads whatever the last block to run left in it. A true value
        ' from any block therefore skips every later block.
        Dim bIsBaseMod As Boolean

        ' The unit's price mod container. It is the context passed to every CustomCondition and
        ' CustomValue call for this unit, and it is where the charge accumulates.
        Dim pmc As PriceModContainer
        ' All CF_ cache reads and writes go through this variable, so each condition is looked up
        ' at most once while this unit is being processed.
        Dim w As WindowInfo_PB7
        Dim wsi As WindowSetInfo_PB7 = Nothing
        Dim g As GrilleAppInfo_PB7
        Dim i As Integer
        Dim j As Integer

        '#2 - Modifier for Unit: Non-Standard Size('Return Non-Standard Size Charge')
        For i = 0 To iWindowCount - 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed in parallel by unit, so
            ' each must hold at least iWindowCount entries. A count of zero leaves every price
            ' mod untouched.
            pmc = m_lUnitPriceMods(i)
            ' w supplies the direct field tests the rules use: the nominal size answer, iPType,
            ' iCustomSizing, and the free frame width and height with their values.
            w = lWinInfos(i)
            g = lGaInfos(i)

            ' Uses the first window set whose Windows contain this unit's window. The search
            ' stops at that match, so later sets are not examined.
            For j = 0 To iWindowsetCount - 1
                ' lWsInfos must hold at least iWindowsetCount entries, each with a windowSet whose
                ' Windows collection can be searched for this unit's oWindow.
                If (lWsInfos(j).windowSet.Windows.Contains(w.oWindow)) Then
                    wsi = lWsInfos(j)
                    ' Exit For leaves only the window set search. Processing of the same unit
                    ' carries on with the rules below.
                    Exit For
                End If
            Next

            ' First rule: a unit not answered "Oversized" that is a casement and custom sized,
            ' and is not vinyl, special radius, special geo stat or formula-priced. The
            ' comparison is an exact string match, so any other answer counts as not
            ' oversized.
            bIsBaseMod = (w.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Trace of the first rule: a non-vinyl, custom-size casement, not answered
            ' "Oversized", not special radius or special geo stat and not formula-priced, ends
            ' with the flag true and skips every other rule.
            If (bIsBaseMod) Then
                ' For a unit not answered "Oversized", IsVinyl is looked up here, and later rules
                ' that test it read the stored answer.
                If (w.CFNotSet_IsVinyl) Then
                    ' CustomCondition is called at most once per unit for each condition. The
                    ' CF_ field holds the answer, and the CFNotSet_ flag is cleared only after
                    ' the answer is stored, so a lookup that throws leaves the flag set and
                    ' the next rule that needs it tries again. Every later rule reads the
                    ' cached field, so a new condition needs its own CF_/CFNotSet_ pair
                    ' handled the same way.
                    w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_IsVinyl = False
                End If
                ' A vinyl unit sets the flag false here, and the remaining guards of this block
                ' skip their lookups.
                bIsBaseMod = Not w.CF_IsVinyl
            End If
            If (bIsBaseMod) Then
                ' IsCasement is asked only after the unit has passed the vinyl check, here and in
                ' the oversized-as-picture rule, so it is never looked up for a vinyl unit in this
                ' method.
                If (w.CFNotSet_IsCasement) Then
                    w.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_IsCasement = False
                End If
                ' This rule uses the IsCasement condition rather than the iPType field. It
                ' requires custom sizing through IsCustomSizeUnit rather than a specific
                ' iCustomSizing value.
                bIsBaseMod = w.CF_IsCasement
            End If
            ' IsCustomSizeUnit is shared by the first rule, the width and height rules and most
            ' product rules, so a lookup made here serves all of them.
            If (bIsBaseMod) Then
                If (w.CFNotSet_IsCustomSizeUnit) Then
                    w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_IsCustomSizeUnit = False
                End If
                ' Example: a non-vinyl casement for which IsCustomSizeUnit is false leaves the
                ' flag false here. It can still match one of the next three rules if its iPType is
                ' Casement and its iCustomSizing is 2, 3 or 4.
                bIsBaseMod = w.CF_IsCustomSizeUnit
            End If
            If (bIsBaseMod) Then
                If (w.CFNotSet_IsSpecialRadius) Then
                    w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_IsSpecialRadius = False
                End If
                ' Special radius units are excluded here and in every later rule except the width
                ' and height rules.
                bIsBaseMod = Not w.CF_IsSpecialRadius
            End If
            If (bIsBaseMod) Then
                If (w.CFNotSet_IsSpecialGeoStat) Then
                    w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_IsSpecialGeoStat = False
                End If
                ' Special geo stat excludes the unit here and in the awning, transom, picture,
                ' bay, bow and oversized-as-picture rules.
                bIsBaseMod = Not w.CF_IsSpecialGeoStat
            End If
            ' Every rule ends by excluding formula-based pricing, so a unit with
            ' UseFormulaBasedPricing set never gets this charge from any rule.
            If (bIsBaseMod) Then
                ' UseFormulaBasedPricing is the last check of every rule, so it is looked up only
                ' for a unit that has passed every other check of some rule.
                If (w.CFNotSet_UseFormulaBasedPricing) Then
                    w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_UseFormulaBasedPricing = False
                End If
                ' If this rule fails, the flag is false and control falls to the next block. If it
                ' passes, every following block is skipped.
                bIsBaseMod = Not w.CF_UseFormulaBasedPricing
            End If

            ' Rules are alternatives. Each block runs only while no earlier one has matched,
            ' and the first match settles the unit. Inside a block the checks are chained ANDs
            ' that stop at the first failure, so reordering them changes which custom
            ' conditions get looked up for units that fail early.
            If (Not bIsBaseMod) Then
                ' Rules two to four are identical except for the iCustomSizing value they
                ' accept (2, 3 or 4). They test the product type field instead of the
                ' IsCasement condition. They exclude inswing French casements and French
                ' casements priced as casements, and they do not check special geo stat.
                bIsBaseMod = (w.iPType = ProductTypes.Casement AndAlso w.iCustomSizing = 2 AndAlso w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' AndAlso short-circuits in the header, so iCustomSizing and the nominal answer
                ' are read only when iPType is Casement. A casement with iCustomSizing 5 fails all
                ' three of these headers without any lookup.
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    ' IsInswingFrenchCasement is needed only by rules two to four. A true answer,
                    ' once cached, excludes the unit from whichever of the three it reaches.
                    If (w.CFNotSet_IsInswingFrenchCasement) Then
                        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    ' Example: a non-vinyl casement with iCustomSizing 2 that is an inswing French
                    ' casement fails here. The next two blocks then fail at their iCustomSizing
                    ' comparison.
                    bIsBaseMod = Not w.CF_IsInswingFrenchCasement
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    ' A unit excluded here for being a French casement priced as a casement can
                    ' still match the width or height rule, which require that condition to be
                    ' true, or a product rule that does not test it.
                    If (w.CFNotSet_IsFrenchCSpricedAsCS) Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bIsBaseMod = Not w.CF_IsFrenchCSpricedAsCS
                End If
                If (bIsBaseMod) Then
                    ' The formula check comes last here as well. A unit that got this far in the
                    ' first rule reads the stored answer rather than looking it up again.
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' iCustomSizing holds one value per unit, so at most one of these three headers
                ' can be true. The other two fail at their first comparisons.
                bIsBaseMod = (w.iPType = ProductTypes.Casement AndAlso w.iCustomSizing = 3 AndAlso w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsInswingFrenchCasement) Then
                        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bIsBaseMod = Not w.CF_IsInswingFrenchCasement
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsFrenchCSpricedAsCS) Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bIsBaseMod = Not w.CF_IsFrenchCSpricedAsCS
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' A unit with iCustomSizing 4 reaches this header only after the headers for 2 and
                ' 3 have failed at their iCustomSizing comparison.
                bIsBaseMod = (w.iPType = ProductTypes.Casement AndAlso w.iCustomSizing = 4 AndAlso w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsInswingFrenchCasement) Then
                        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bIsBaseMod = Not w.CF_IsInswingFrenchCasement
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsFrenchCSpricedAsCS) Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bIsBaseMod = Not w.CF_IsFrenchCSpricedAsCS
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' Non-standard width rule: the free frame width must be visible and must differ
                ' from 60, 40, 48 and 72. Example: a visible width of 50 passes all four lines,
                ' while 48 fails on the third line and leaves the flag false.
                bIsBaseMod = (w.DV19_FrameWidthValue <> 60 AndAlso IsVisible(w.D19_FrameWidthFree))
                ' Each line ANDs onto the previous result. Once the width equals one of the listed
                ' values, the later comparisons and IsVisible calls are skipped.
                bIsBaseMod = (bIsBaseMod AndAlso w.DV19_FrameWidthValue <> 40 AndAlso IsVisible(w.D19_FrameWidthFree))
                bIsBaseMod = (bIsBaseMod AndAlso w.DV19_FrameWidthValue <> 48 AndAlso IsVisible(w.D19_FrameWidthFree))
                bIsBaseMod = (bIsBaseMod AndAlso w.DV19_FrameWidthValue <> 72 AndAlso IsVisible(w.D19_FrameWidthFree))
                ' The width and height rules check neither the nominal size answer nor vinyl,
                ' so an oversized or vinyl French casement can still match them.
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsFrenchCasement) Then
                        w.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCasement = False
                    End If
                    ' This rule needs IsFrenchCasement to be true. It is looked up only for units
                    ' that pass the width test, or later the height test.
                    bIsBaseMod = w.CF_IsFrenchCasement
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' IsCustomSizeUnit may already be cached from the first rule if that rule got
                    ' past its IsCasement check.
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsFrenchCSpricedAsCS) Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' Here IsFrenchCSpricedAsCS must be true, while rules two to four require
                    ' it to be false.
                    bIsBaseMod = w.CF_IsFrenchCSpricedAsCS
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' Formula-based pricing excludes the unit here too, so a French casement with
                    ' a non-standard width is charged only when it is not formula-priced.
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            ' The awning, casement-awning transom, casement-awning picture, bay and bow rules
            ' follow the first rule's shape with a different product condition in place of
            ' IsCasement.
            If (Not bIsBaseMod) Then
                ' Awning rule. The "Oversized" gate is repeated in each product block, so a unit
                ' answered "Oversized" fails each of these blocks at once without any lookup.
                bIsBaseMod = (w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A vinyl unit fails at this point, just as it does at the vinyl check of
                    ' every product rule.
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsAwning) Then
                        w.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsAwning = False
                    End If
                    ' IsAwning takes the place of IsCasement. An awning that is custom sized, not
                    ' vinyl, not special radius or geo stat and not formula-priced ends the search
                    ' here.
                    bIsBaseMod = w.CF_IsAwning
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialGeoStat) Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialGeoStat
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' Casement-awning transom rule. It runs only for units that failed every earlier
                ' rule and follows the awning rule check for check.
                bIsBaseMod = (w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCasementAwningTransom) Then
                        w.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' Only this product test differs from the awning rule. Answers cached by the
                    ' earlier blocks, such as IsCustomSizeUnit or IsSpecialRadius, are reused
                    ' below.
                    bIsBaseMod = w.CF_IsCasementAwningTransom
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialGeoStat) Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialGeoStat
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' Casement-awning picture rule, with the same checks and IsCasementAwningPicture
                ' as the product test.
                bIsBaseMod = (w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCasementAwningPicture) Then
                        w.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bIsBaseMod = w.CF_IsCasementAwningPicture
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialGeoStat) Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialGeoStat
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' Casement bay rule. It adds an IsStandardSizeBay check after the special geo stat
                ' check.
                bIsBaseMod = (w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCasementBay) Then
                        w.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCasementBay = False
                    End If
                    ' IsCasementBay is looked up only for a non-vinyl unit not answered
                    ' "Oversized" that failed every earlier rule.
                    bIsBaseMod = w.CF_IsCasementBay
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialGeoStat) Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialGeoStat
                End If
                ' A custom-size bay that IsStandardSizeBay reports as standard gets no charge
                ' from this rule.
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsStandardSizeBay) Then
                        w.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsStandardSizeBay = False
                    End If
                    ' Example: a non-vinyl, custom-size casement bay with no special radius or geo
                    ' stat, for which IsStandardSizeBay is true, fails here. It then goes on to
                    ' the bow, oversized-as-picture and height rules.
                    bIsBaseMod = Not w.CF_IsStandardSizeBay
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            If (Not bIsBaseMod) Then
                ' Casement bow rule, built like the bay rule with IsCasementBow and
                ' IsStandardSizeBow.
                bIsBaseMod = (w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsVinyl) Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    bIsBaseMod = Not w.CF_IsVinyl
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCasementBow) Then
                        w.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCasementBow = False
                    End If
                    bIsBaseMod = w.CF_IsCasementBow
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialGeoStat) Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialGeoStat
                End If
                ' Same exclusion for bow units reported as standard size by IsStandardSizeBow.
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsStandardSizeBow) Then
                        w.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsStandardSizeBow = False
                    End If
                    ' IsStandardSizeBow is asked only for custom-size bows that passed every
                    ' earlier check of this rule, so the lookup is skipped for all other units.
                    bIsBaseMod = Not w.CF_IsStandardSizeBow
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            ' This rule never checks the nominal size answer, unlike the other product rules,
            ' so a unit answered "Oversized" can still get the charge through it. It also
            ' requires IsOversizedCsPricedAsPicture to be true, where most rules only exclude
            ' conditions.
            If (Not bIsBaseMod) Then
                ' This rule has no gating check before vinyl, so IsVinyl is looked up for
                ' every unit that reaches it, unless it is already cached.
                If (w.CFNotSet_IsVinyl) Then
                    w.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    w.CFNotSet_IsVinyl = False
                End If
                ' Only the vinyl check gates entry to this rule. For a unit answered "Oversized",
                ' every earlier rule that asks IsVinyl stopped at its "Oversized" test first, so
                ' this is where such a unit first has IsVinyl looked up.
                bIsBaseMod = Not w.CF_IsVinyl
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCasement) Then
                        w.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCasement = False
                    End If
                    ' For an "Oversized" non-vinyl unit, IsCasement is looked up here for the
                    ' first time. For other units it may already be cached by the first rule.
                    bIsBaseMod = w.CF_IsCasement
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialRadius) Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialRadius
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsSpecialGeoStat) Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bIsBaseMod = Not w.CF_IsSpecialGeoStat
                End If
                If (bIsBaseMod) Then
                    ' IsOversizedCsPricedAsPicture is asked only in this rule, and only after
                    ' IsCasement and IsCustomSizeUnit have both come back true.
                    If (w.CFNotSet_IsOversizedCsPricedAsPicture) Then
                        w.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    ' Example: an "Oversized", non-vinyl, custom-size casement, not special radius
                    ' or geo stat, with IsOversizedCsPricedAsPicture true and formula pricing off,
                    ' ends with the flag true here.
                    bIsBaseMod = w.CF_IsOversizedCsPricedAsPicture
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            '#120 - Base Mod: Non-Standard Height
            If (Not bIsBaseMod) Then
                ' Same pattern for height: the free frame height must be visible and be
                ' neither 66 nor 72. A height of 70 passes and 72 fails.
                bIsBaseMod = (w.DV27_FrameHeightValue <> 66 AndAlso IsVisible(w.D27_FrameHeightFree))
                ' IsVisible is called again only when the height differs from 66 and the first
                ' line passed.
                bIsBaseMod = (bIsBaseMod AndAlso w.DV27_FrameHeightValue <> 72 AndAlso IsVisible(w.D27_FrameHeightFree))
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsFrenchCasement) Then
                        w.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCasement = False
                    End If
                    ' The rest of this rule repeats the width rule's checks in the same order. A
                    ' unit that passed the width test stops at the same stored answer here, so no
                    ' new lookup is made.
                    bIsBaseMod = w.CF_IsFrenchCasement
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsCustomSizeUnit) Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bIsBaseMod = w.CF_IsCustomSizeUnit
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_IsFrenchCSpricedAsCS) Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' IsFrenchCSpricedAsCS must be true here as well, so a French casement priced
                    ' as a casement with a standard width can still be charged for a non-standard
                    ' height.
                    bIsBaseMod = w.CF_IsFrenchCSpricedAsCS
                End If
                If (bIsBaseMod) Then
                    If (w.CFNotSet_UseFormulaBasedPricing) Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This is the last rule. If the flag is still false, the unit gets no charge
                    ' and its container is left unchanged.
                    bIsBaseMod = Not w.CF_UseFormulaBasedPricing
                End If
            End If

            ' All rules feed one flag, so the charge is applied at most once per unit per
            ' call.
            If (bIsBaseMod) Then
                ' The charge is looked up only for a matched unit, with the same container and
                ' price book as the conditions.
                fValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(pmc, m_iPriceBookID))
                ' Kept before the existing amount is added, so the history entry can carry
                ' this unit's charge on its own.
                fBaseValue = fValue
                ' Adds to any "Non-Standard Size" amount already on the container rather than
                ' replacing it. For example, with 25 already stored and a charge of 40, the
                ' container and the history value both become 65, while fBaseValue passes 40.
                fValue += pmc.GetPriceModValue("Non-Standard Size")
                ' GetPriceModValue and SetPriceModValue use the same key, so the name must match
                ' exactly for amounts from repeated calls to build up in one entry.
                pmc.SetPriceModValue("Non-Standard Size", fValue)
                ' i ties the history entry to this unit's index in the quote.
                AddPricingHistory("Non-Standard Size", fValue, i, -1, SubUnitTypes.None, -1, "+", 85897, fBaseValue, False)
            End If

        Next

    End Sub

#End Region

End Class
