' Adjusts each window's unit price modifiers by walking the windows in index order and multiplying
' the "Perimeter Foot" and "Square Foot" values whenever a rule's conditions hold. For each
' window, the price-mod container, window info and grille info are taken from arrays that share
' the window index, and the window set that holds the window is looked up. Three Perimeter Foot
' rules scale by a factor from DataAccess.LookupPricingAttr, and three Square Foot rules scale by
' CustomValue("ReturnSpecialSqFtChargeKVW"). Each rule that applies rounds the product, writes it
' back to the container and records pricing history under its own rule number. Named custom
' conditions are cached on the WindowInfo_PB8 object through CF_/CFNotSet_ member pairs, so this
' method evaluates each one at most once per window. Rules run in a fixed order and each reads the
' value left by the rules before it, so a window that matches several rules gets compounded
' factors.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Generated Pricing S34"

    ''' <summary>
    ''' Runs the six rules for every window from index 0 to iWindowCount - 1; when iWindowCount is
    ''' zero the loop body never runs and nothing changes. iMullCount, oWrap, wrapProps and the
    ''' mull, glass, slab and wood-panel arrays are accepted but not read here. Results go only into
    ''' the per-window containers in m_lUnitPriceMods and into the pricing history, and the method
    ''' returns nothing.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S34(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer _
    , ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8 _
    , ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8 _
    , ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)


        ' These working variables are shared by all rule blocks in the loop. bCond_52 holds the
        ' running result of the current condition chain, fNewPM_52 holds the modifier being built,
        ' and fBefore_52 holds the bare factor before it is multiplied in, which is what the
        ' history call receives.
        Dim fBefore_52 As Single, fNewPM_52 As Single, oGa_52 As GrilleAppInfo_PB8, bCond_52 As Boolean, oPMCon_52 As NonCS_Pricing.PriceModContainer, oWind_52 As WindowInfo_PB8, oWs_52 As WindowSetInfo_PB8
        oWs_52 = Nothing
        'Perimeter / Foot (273983) - 02/25/16 02:59:29 PM
        'Perimeter Instance (273982) - 02/25/16 02:59:18 PM

        For iIdx_4721 As Integer = 0 To iWindowCount - 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are all indexed by the same window index,
            ' so each must hold at least iWindowCount entries; a shorter array raises
            ' IndexOutOfRangeException here.
            oPMCon_52 = m_lUnitPriceMods(iIdx_4721)
            oWind_52 = lWinInfos(iIdx_4721)
            oGa_52 = lGaInfos(iIdx_4721)

            'Windows
            For iWSIdx_52 As Integer = 0 To iWindowsetCount - 1
                ' Scans the window sets in order and keeps the first whose Windows collection
                ' contains this window's oWindow; Exit For stops at that first match, so a window
                ' listed in two sets is tied to the earlier one.
                If (lWsInfos(iWSIdx_52).windowSet.Windows.Contains(oWind_52.oWindow)) Then
                    oWs_52 = lWsInfos(iWSIdx_52)
                    Exit For
                End If
            Next

            'VSA_7658. VSA8_SC. Add "KV Original DH/SH Complete" to DH/SH Complete Perimeter Foot formulas
            bCond_52 = (oWind_52.iSeriesID = 32 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' First Perimeter Foot rule, for series 32 with an "Oversized" nominal size. Each
            ' later term runs only while bCond_52 is still True, so the chain short-circuits: once
            ' a term fails, the remaining custom conditions are not evaluated for this window in
            ' this chain.
            If bCond_52 Then
                ' Cached-condition pattern: CFNotSet_ is True until the condition has been
                ' computed. The first visit calls CustomCondition with the unit's container and
                ' the price book, stores the answer in CF_, and clears the flag so later chains on
                ' this WindowInfo_PB8 read the stored answer instead of calling again.
                If oWind_52.CFNotSet_IsLooseGlass Then
                    oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    ' Clearing the flag only after the store means a CustomCondition call that
                    ' throws leaves the condition unset, so it will be tried again on the next
                    ' visit.
                    oWind_52.CFNotSet_IsLooseGlass = False
                End If
                ' The condition is negated, so a window for which IsLooseGlass is True drops out
                ' of this rule.
                bCond_52 = Not oWind_52.CF_IsLooseGlass
            End If
            ' Non-rectangular windows stop here.
            If bCond_52 Then
                If oWind_52.CFNotSet_IsRectangle Then
                    oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsRectangle = False
                End If
                bCond_52 = oWind_52.CF_IsRectangle
            End If
            ' The window must also pass IsSlidingDoorTransom for this rule.
            If bCond_52 Then
                If oWind_52.CFNotSet_IsSlidingDoorTransom Then
                    oWind_52.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCond_52 = oWind_52.CF_IsSlidingDoorTransom
            End If
            ' Negated like loose glass, so a window for which KVWPocketReplacement is True is
            ' excluded. Trace: series 32, "Oversized", loose glass False, rectangle True, sliding
            ' door transom True, pocket replacement False leaves bCond_52 True, and the next block
            ' is skipped.
            If bCond_52 Then
                If oWind_52.CFNotSet_KVWPocketReplacement Then
                    oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_KVWPocketReplacement = False
                End If
                bCond_52 = Not oWind_52.CF_KVWPocketReplacement
            End If
            ' This second alternative tests the same five terms in the same order. Because every
            ' condition it reads was cached by the first attempt, it reaches the same answer
            ' without new CustomCondition calls.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 32 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSlidingDoorTransom Then
                        oWind_52.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCond_52 = oWind_52.CF_IsSlidingDoorTransom
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Applies the first rule: the window's Perimeter Foot is scaled by the price-book
            ' factor for the "Latitude SPT" code.
            If bCond_52 Then

                ' Assigning the Integer series ID to a String converts it to its decimal text, so
                ' series 32 is passed to the lookup as "32".
                Dim sSeries_52 As String = oWind_52.iSeriesID
                Dim sPriceLevel_52 As String = String.Empty
                Dim sPriceCode_52 As String = "Geo-Radius PF Vinyl Rect Latitude SPT"
                ' Looks up the pricing attribute by price code, the literal "0", series text, an
                ' empty price level and the current price book. The returned Single is used as a
                ' multiplier.
                fNewPM_52 = DataAccess.LookupPricingAttr(sPriceCode_52, "0", sSeries_52, sPriceLevel_52, m_iPriceBookID)
                ' The factor is kept before multiplying so the history entry records the rule's
                ' factor rather than the previous Perimeter Foot value.
                fBefore_52 = fNewPM_52
                ' Scales the container's current Perimeter Foot. For example, a factor of 1.2 on a
                ' current value of 10 gives 12 before rounding.
                fNewPM_52 = fNewPM_52 * oPMCon_52.GetPriceModValue("Perimeter Foot")
                ' Rounds the product with step 0.05 and RoundingDirections.Up before it is stored,
                ' so any later rule multiplies the rounded value.
                fNewPM_52 = Round(fNewPM_52, 0.05, RoundingDirections.Up)
                ' Writing back to the same container is what lets later rules in this loop, and
                ' any later reader of m_lUnitPriceMods, see the adjusted value.
                oPMCon_52.SetPriceModValue("Perimeter Foot", fNewPM_52)
                ' Logs the new value against window index iIdx_4721 with no sub-unit (-1,
                ' SubUnitTypes.None, -1), operator "x" and rule number 87981, passing the factor
                ' kept above.
                AddPricingHistory("Perimeter Foot", fNewPM_52, iIdx_4721, -1, SubUnitTypes.None, -1, "x", 87981, fBefore_52, True)
            End If
            'VSA_7909. VSA8_SC. Add "Casement, awning, and transoms Complete" to C/F CompletePerimeter Foot formulas
            bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' Second Perimeter Foot rule, for series 37 with an "Oversized" nominal size. It is
            ' satisfied by any of eight alternatives, each pairing one unit-type condition with
            ' not loose glass, rectangular and not pocket replacement. Every alternative restates
            ' the series and size gate, and each later alternative runs only while bCond_52 is
            ' False.
            If bCond_52 Then
                ' First alternative: IsCasementAwningTransom is tested before the shared terms, so
                ' for a non-matching window the loose-glass and rectangle conditions are not
                ' computed in this alternative.
                If oWind_52.CFNotSet_IsCasementAwningTransom Then
                    oWind_52.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsCasementAwningTransom = False
                End If
                bCond_52 = oWind_52.CF_IsCasementAwningTransom
            End If
            ' Shared exclusion terms follow; a loose-glass value cached here is reused by every
            ' later alternative for this window.
            If bCond_52 Then
                If oWind_52.CFNotSet_IsLooseGlass Then
                    oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsLooseGlass = False
                End If
                bCond_52 = Not oWind_52.CF_IsLooseGlass
            End If
            If bCond_52 Then
                If oWind_52.CFNotSet_IsRectangle Then
                    oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsRectangle = False
                End If
                bCond_52 = oWind_52.CF_IsRectangle
            End If
            ' Pocket replacement is tested last in every alternative, so it is computed only for a
            ' window that has passed all of the other terms at least once.
            If bCond_52 Then
                If oWind_52.CFNotSet_KVWPocketReplacement Then
                    oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_KVWPocketReplacement = False
                End If
                bCond_52 = Not oWind_52.CF_KVWPocketReplacement
            End If
            ' Second alternative: the unit-type test is IsCasementAwningPicture, with the same
            ' three shared terms after it.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    ' When the first alternative has already cached loose glass or rectangle, only
                    ' this type condition can cause a new CustomCondition call in this
                    ' alternative.
                    If oWind_52.CFNotSet_IsCasementAwningPicture Then
                        oWind_52.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bCond_52 = oWind_52.CF_IsCasementAwningPicture
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: IsDoubleHungStudio is the type test, so a series 37 window of
            ' that type can also take the Windquest perimeter factor.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    ' The type condition comes first, so a non-studio window stops here without
                    ' recomputing the shared terms.
                    If oWind_52.CFNotSet_IsDoubleHungStudio Then
                        oWind_52.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCond_52 = oWind_52.CF_IsDoubleHungStudio
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative, keyed on IsDoubleHungTransom.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    ' This type condition is evaluated only if none of the three earlier
                    ' alternatives succeeded.
                    If oWind_52.CFNotSet_IsDoubleHungTransom Then
                        oWind_52.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCond_52 = oWind_52.CF_IsDoubleHungTransom
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' From this alternative on, loose glass and rectangle are tested before the type
            ' condition. This changes which CustomCondition call comes first on an uncached
            ' window, but not the combined result.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                ' Fifth alternative's type test is IsSingleHungTransom.
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSingleHungTransom Then
                        oWind_52.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCond_52 = oWind_52.CF_IsSingleHungTransom
                End If
                ' The pocket-replacement term is negated as in every other alternative.
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Sixth alternative, keyed on IsSlidingDoorTransom; the first rule reads the same
            ' cached condition, but only for series 32.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                ' A window with the same cached answer yields the same outcome here as in any
                ' earlier chain that reached this term.
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSlidingDoorTransom Then
                        oWind_52.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCond_52 = oWind_52.CF_IsSlidingDoorTransom
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Seventh alternative, keyed on IsSwingingDoorTransom.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                ' The type test comes third, after the shared loose-glass and rectangle checks.
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSwingingDoorTransom Then
                        oWind_52.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCond_52 = oWind_52.CF_IsSwingingDoorTransom
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Eighth and last alternative, keyed on IsSingleHungStudio; if it also fails, bCond_52
            ' stays False and the factor is not applied.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                ' Reached only when loose glass is False and rectangle is True, so the type
                ' condition decides this alternative.
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSingleHungStudio Then
                        oWind_52.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCond_52 = oWind_52.CF_IsSingleHungStudio
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Applies the second rule using the "Windquest" price code. The factor is multiplied
            ' into the Perimeter Foot value that the first rule may already have changed, although
            ' the two rules require different series.
            If bCond_52 Then

                Dim sSeries_52 As String = oWind_52.iSeriesID
                Dim sPriceLevel_52 As String = String.Empty
                Dim sPriceCode_52 As String = "Geo-Radius PF Vinyl Rect Windquest"
                ' Same lookup shape as the first rule: the literal "0", the series as text, an
                ' empty price level and the current price book.
                fNewPM_52 = DataAccess.LookupPricingAttr(sPriceCode_52, "0", sSeries_52, sPriceLevel_52, m_iPriceBookID)
                fBefore_52 = fNewPM_52
                fNewPM_52 = fNewPM_52 * oPMCon_52.GetPriceModValue("Perimeter Foot")
                ' The rounded value becomes the base for the third rule, which can also match a
                ' series 37 window.
                fNewPM_52 = Round(fNewPM_52, 0.05, RoundingDirections.Up)
                oPMCon_52.SetPriceModValue("Perimeter Foot", fNewPM_52)
                ' History for this rule is tagged 87982.
                AddPricingHistory("Perimeter Foot", fNewPM_52, iIdx_4721, -1, SubUnitTypes.None, -1, "x", 87982, fBefore_52, True)
            End If
            'VSA_7650. VSA8_SC. Add SingleHung Windquest to Perimeter Foot formulas
            bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.DV27_FrameHeightValue > 72)
            ' Third Perimeter Foot rule, for series 37 windows with DV27_FrameHeightValue above 72
            ' (a height of exactly 72 fails). The performance answer must equal one specific text
            ' and its question must be visible, so an answer on a hidden question does not count.
            bCond_52 = (bCond_52 AndAlso oWind_52.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWind_52.Q26_Performance_Performance))
            ' Each of the four alternatives then requires not loose glass, rectangular,
            ' IsSingleHung and not pocket replacement, in that order.
            If bCond_52 Then
                If oWind_52.CFNotSet_IsLooseGlass Then
                    oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsLooseGlass = False
                End If
                bCond_52 = Not oWind_52.CF_IsLooseGlass
            End If
            If bCond_52 Then
                If oWind_52.CFNotSet_IsRectangle Then
                    oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsRectangle = False
                End If
                bCond_52 = oWind_52.CF_IsRectangle
            End If
            If bCond_52 Then
                ' IsSingleHung is distinct from the single-hung transom and studio conditions used
                ' by the second rule and has its own cache pair.
                If oWind_52.CFNotSet_IsSingleHung Then
                    oWind_52.CF_IsSingleHung = CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsSingleHung = False
                End If
                bCond_52 = oWind_52.CF_IsSingleHung
            End If
            ' The cached pocket-replacement answer from the second rule is reused here when that
            ' rule already computed it for this window.
            If bCond_52 Then
                If oWind_52.CFNotSet_KVWPocketReplacement Then
                    oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_KVWPocketReplacement = False
                End If
                bCond_52 = Not oWind_52.CF_KVWPocketReplacement
            End If
            ' Second alternative: the same height and type tests with the answer "High Velocity
            ' Hurricane Zone". For example, a series 37 window 80 high with that visible answer
            ' fails the first alternative at the answer test and passes here if the other terms
            ' hold.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.DV27_FrameHeightValue > 72)
                ' The answer is compared as a whole string, so each accepted performance text
                ' needs its own alternative.
                bCond_52 = (bCond_52 AndAlso oWind_52.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWind_52.Q26_Performance_Performance))
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSingleHung Then
                        oWind_52.CF_IsSingleHung = CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSingleHung = False
                    End If
                    bCond_52 = oWind_52.CF_IsSingleHung
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative accepts the "Not Rated" form of the missile-impact answer, which
            ' does not equal the plain "Impact Missile D - Zone 4" text and so is listed
            ' separately.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.DV27_FrameHeightValue > 72)
                bCond_52 = (bCond_52 AndAlso oWind_52.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWind_52.Q26_Performance_Performance))
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                ' Loose glass, rectangle and single hung are read from the cache when an earlier
                ' alternative has already set them.
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSingleHung Then
                        oWind_52.CF_IsSingleHung = CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSingleHung = False
                    End If
                    bCond_52 = oWind_52.CF_IsSingleHung
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative accepts the "Not Rated" hurricane-zone answer; after it, bCond_52
            ' alone decides whether the factor is applied.
            If Not bCond_52 Then
                bCond_52 = (oWind_52.iSeriesID = 37 AndAlso oWind_52.DV27_FrameHeightValue > 72)
                bCond_52 = (bCond_52 AndAlso oWind_52.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWind_52.Q26_Performance_Performance))
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsLooseGlass Then
                        oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsLooseGlass = False
                    End If
                    bCond_52 = Not oWind_52.CF_IsLooseGlass
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsRectangle Then
                        oWind_52.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsRectangle = False
                    End If
                    bCond_52 = oWind_52.CF_IsRectangle
                End If
                ' All four alternatives share every term except the performance text, so for a
                ' given window only the answer test can differ between them.
                If bCond_52 Then
                    If oWind_52.CFNotSet_IsSingleHung Then
                        oWind_52.CF_IsSingleHung = CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_IsSingleHung = False
                    End If
                    bCond_52 = oWind_52.CF_IsSingleHung
                End If
                If bCond_52 Then
                    If oWind_52.CFNotSet_KVWPocketReplacement Then
                        oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                        oWind_52.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond_52 = Not oWind_52.CF_KVWPocketReplacement
                End If
            End If
            ' Applies the third rule with the same "Windquest" code as the second rule. A window
            ' that matches both gets that factor twice, with rounding after each step: a factor of
            ' 1.1 on 10 gives 11, which is rounded and then multiplied by 1.1 again.
            If bCond_52 Then

                Dim sSeries_52 As String = oWind_52.iSeriesID
                Dim sPriceLevel_52 As String = String.Empty
                Dim sPriceCode_52 As String = "Geo-Radius PF Vinyl Rect Windquest"
                fNewPM_52 = DataAccess.LookupPricingAttr(sPriceCode_52, "0", sSeries_52, sPriceLevel_52, m_iPriceBookID)
                fBefore_52 = fNewPM_52
                fNewPM_52 = fNewPM_52 * oPMCon_52.GetPriceModValue("Perimeter Foot")
                ' Rounding happens between the rules, so swapping the order of the rule blocks
                ' could change the final value.
                fNewPM_52 = Round(fNewPM_52, 0.05, RoundingDirections.Up)
                oPMCon_52.SetPriceModValue("Perimeter Foot", fNewPM_52)
                ' History for this rule is tagged 87983.
                AddPricingHistory("Perimeter Foot", fNewPM_52, iIdx_4721, -1, SubUnitTypes.None, -1, "x", 87983, fBefore_52, True)
            End If
            'Square Foot (273985) - 02/25/16 02:59:51 PM

            'VSA_6429. Add KV original additional Single Hung to VSA8-SC
            bCond_52 = (oWind_52.iSeriesID = 32)
            ' First Square Foot rule, for series 32 with no size or height gate: the window must
            ' not be loose glass and IsSpecialRadius must hold.
            If bCond_52 Then
                If oWind_52.CFNotSet_IsLooseGlass Then
                    oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsLooseGlass = False
                End If
                bCond_52 = Not oWind_52.CF_IsLooseGlass
            End If
            If bCond_52 Then
                ' IsSpecialRadius is used only by this rule in this method, so its cache is filled
                ' only for series 32 windows that are not loose glass.
                If oWind_52.CFNotSet_IsSpecialRadius Then
                    oWind_52.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsSpecialRadius = False
                End If
                bCond_52 = oWind_52.CF_IsSpecialRadius
            End If
            ' Applies the special square-foot charge to the window's Square Foot value.
            If bCond_52 Then

                ' The factor comes from CustomValue rather than a price-book lookup. Unlike the
                ' conditions it is not cached, so it is requested again each time a Square Foot
                ' rule applies.
                fNewPM_52 = CustomValue("ReturnSpecialSqFtChargeKVW", New NonCS_Pricing.CustomPricingValueParam(oPMCon_52, m_iPriceBookID))
                fBefore_52 = fNewPM_52
                ' Scales the container's current Square Foot; for example, a charge factor of 1.5
                ' on 20 gives 30 before rounding.
                fNewPM_52 = fNewPM_52 * oPMCon_52.GetPriceModValue("Square Foot")
                fNewPM_52 = Round(fNewPM_52, 0.05, RoundingDirections.Up)
                ' Stored back so the next Square Foot rule multiplies this adjusted value.
                oPMCon_52.SetPriceModValue("Square Foot", fNewPM_52)
                ' History for this rule is tagged 87984.
                AddPricingHistory("Square Foot", fNewPM_52, iIdx_4721, -1, SubUnitTypes.None, -1, "x", 87984, fBefore_52, True)
            End If
            'VSA_7653. VSA8_SC. Add KV Double Hung/Single Hung to Square Foot formula
            bCond_52 = (oWind_52.iSeriesID = 32)
            ' Second Square Foot rule, for series 32 windows where GeoPrice holds, the window is
            ' not loose glass and it is not a pocket replacement.
            If bCond_52 Then
                ' GeoPrice is cached like the other conditions; the third Square Foot rule reads
                ' the same pair for series 37 windows.
                If oWind_52.CFNotSet_GeoPrice Then
                    oWind_52.CF_GeoPrice = CustomCondition("GeoPrice", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_GeoPrice = False
                End If
                bCond_52 = oWind_52.CF_GeoPrice
            End If
            If bCond_52 Then
                If oWind_52.CFNotSet_IsLooseGlass Then
                    oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsLooseGlass = False
                End If
                bCond_52 = Not oWind_52.CF_IsLooseGlass
            End If
            ' The same negated pocket-replacement term used by the perimeter rules ends this
            ' chain.
            If bCond_52 Then
                If oWind_52.CFNotSet_KVWPocketReplacement Then
                    oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_KVWPocketReplacement = False
                End If
                bCond_52 = Not oWind_52.CF_KVWPocketReplacement
            End If
            ' A series 32 window that also met the special-radius rule reaches here with Square
            ' Foot already scaled once, so it receives the charge factor twice.
            If bCond_52 Then

                ' The same named custom value as the special-radius rule, called again on the same
                ' container.
                fNewPM_52 = CustomValue("ReturnSpecialSqFtChargeKVW", New NonCS_Pricing.CustomPricingValueParam(oPMCon_52, m_iPriceBookID))
                fBefore_52 = fNewPM_52
                fNewPM_52 = fNewPM_52 * oPMCon_52.GetPriceModValue("Square Foot")
                fNewPM_52 = Round(fNewPM_52, 0.05, RoundingDirections.Up)
                oPMCon_52.SetPriceModValue("Square Foot", fNewPM_52)
                ' History for this rule is tagged 87985.
                AddPricingHistory("Square Foot", fNewPM_52, iIdx_4721, -1, SubUnitTypes.None, -1, "x", 87985, fBefore_52, True)
            End If
            'VSA_7927. VSA8-SC. Casement Awning Transom to Square Foot formula
            bCond_52 = (oWind_52.iSeriesID = 37)
            ' Third Square Foot rule: the same three terms as the previous rule but for series 37.
            ' The two rules are mutually exclusive because each window has a single series ID.
            If bCond_52 Then
                If oWind_52.CFNotSet_GeoPrice Then
                    oWind_52.CF_GeoPrice = CustomCondition("GeoPrice", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_GeoPrice = False
                End If
                bCond_52 = oWind_52.CF_GeoPrice
            End If
            If bCond_52 Then
                If oWind_52.CFNotSet_IsLooseGlass Then
                    oWind_52.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_IsLooseGlass = False
                End If
                bCond_52 = Not oWind_52.CF_IsLooseGlass
            End If
            ' Loose glass and pocket replacement are negated here as in every other chain, so
            ' either condition being True stops the rule.
            If bCond_52 Then
                If oWind_52.CFNotSet_KVWPocketReplacement Then
                    oWind_52.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMCon_52, m_iPriceBookID))
                    oWind_52.CFNotSet_KVWPocketReplacement = False
                End If
                bCond_52 = Not oWind_52.CF_KVWPocketReplacement
            End If
            ' Applies the special square-foot charge to series 37 windows that passed all three
            ' terms.
            If bCond_52 Then

                ' Requested fresh from CustomValue for this window and container, like the two
                ' Square Foot rules before it.
                fNewPM_52 = CustomValue("ReturnSpecialSqFtChargeKVW", New NonCS_Pricing.CustomPricingValueParam(oPMCon_52, m_iPriceBookID))
                fBefore_52 = fNewPM_52
                fNewPM_52 = fNewPM_52 * oPMCon_52.GetPriceModValue("Square Foot")
                fNewPM_52 = Round(fNewPM_52, 0.05, RoundingDirections.Up)
                oPMCon_52.SetPriceModValue("Square Foot", fNewPM_52)
                ' Last write for this window, tagged 87986; the loop then moves to the next index
                ' with fresh container, window and grille entries.
                AddPricingHistory("Square Foot", fNewPM_52, iIdx_4721, -1, SubUnitTypes.None, -1, "x", 87986, fBefore_52, True)
            End If
        Next
    End Sub

#End Region

End Class
