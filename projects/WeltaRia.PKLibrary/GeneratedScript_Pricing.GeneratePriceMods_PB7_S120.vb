' Works out the storm-window, glass and insulated-glass price modifiers for every window in a
' pricing pass, writing them into the per-window price-mod containers held in m_lUnitPriceMods.
' For each window index the method reads that window's answer data, decides each modifier through
' a chain of answer checks and cached custom conditions, and then writes the value with
' SetPriceModValue and logs it with AddPricingHistory. Several modifiers share one key, such as
' "Special Color Combo" or "Insulated Glass Deduct", so the order of the blocks decides which
' value wins. The color-combo block reads the "Combo" mod, and the deduct blocks add to "Base
' Price", so both of those must already be set on the container before this runs. Custom
' conditions are cached on the info objects through CFNotSet_/CF_ field pairs, so each one is
' evaluated at most once per window within the pass.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Price Model"

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1, and for each window the sub-units of its container,
    ''' applying modifiers in a fixed order. Each modifier follows the same pattern: build bInclude
    ''' from answers and conditions, then set or add the price mod and record a history entry. Only
    ''' m_lUnitPriceMods, lWinInfos and lGlassInfos feed the results, and the cached condition
    ''' fields on the window and glass info objects are updated as a side effect.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S120(ByVal iWindowCount As Integer,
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

        ' dParam is the value written into the price mod. dVal is what AddPricingHistory receives
        ' beside it: it equals dParam except in the 85% block, where it keeps the figure before
        ' rounding, and in the "Base Price" blocks, where it keeps the looked-up amount rather
        ' than the new total.
        Dim dParam, dVal As Single
        Dim dbParam As GrilleAppInfo_PB7
        Dim XLook, YLook, SearchField As String
        ' pcSubUnit is the container for the sub-unit k currently being priced inside pcUnit, and
        ' it is used only by the high-altitude loop.
        Dim pcSubUnit As PriceModContainer
        ' bInclude is the gate for a single modifier: each block reassigns it from scratch, then
        ' its fallbacks only run while it is still False.
        Dim bInclude As Boolean
        Dim pcUnit As PriceModContainer

        '   Get Window Information
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        ' The same index i is used for m_lUnitPriceMods, lWinInfos, lGaInfos and lGlassInfos, so
        ' each of them needs at least iWindowCount entries. A count of zero prices nothing.
        For i As Integer = 0 To iWindowCount - 1
            ' Every unit-level modifier below is read from and written to this container, and the
            ' custom conditions and values are evaluated against it.
            pcUnit = Me.m_lUnitPriceMods(i)
            ' Holds the answers (QV*), the visibility handles (Q*) and the cached condition fields
            ' for this window. The CF_ results written to it stay available to the later blocks in
            ' this iteration.
            Dim winInfo As WindowInfo_PB7 = lWinInfos(i)
            dbParam = lGaInfos(i)
            '   WindowSet Info
            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(j)
                    Exit For
                End If
            Next


            'Begin Modifiers




            bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
            If Not bInclude Then
                ' Caching pattern used throughout: while the CFNotSet_ flag is True the condition
                ' has not been computed, so it is evaluated once, stored in the CF_ field and the
                ' flag is cleared. Every later check for the same condition then reads the stored
                ' value without calling CustomCondition again.
                If (winInfo.CFNotSet_IsLooseCombination) Then
                    winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseCombination = False
                End If
                bInclude = (winInfo.CF_IsLooseCombination)
            End If

            If bInclude Then
                ' The amount comes wholly from the named custom value evaluated for this unit and
                ' price book, and it is stored without changes.
                dParam = CustomValue("ReturnSpecialColorComboPrice", New NonCS_Pricing.CustomPricingValueParam(pcUnit, Me.m_iPriceBookID))
                dVal = dParam
                pcUnit.SetPriceModValue("Special Color Combo", dParam)
                ' Unit-level history entries pass -1 in the positions where the sub-unit loop
                ' passes k and SubUnitTypes.SUSubUnit, with "=" marking that the mod was set
                ' rather than added to.
                AddPricingHistory("Special Color Combo", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 85269, dVal, False)
            End If


            ' Combo screen mesh: the first test passes when the mesh-type answer is visible and is
            ' anything other than "BetterVue Fiberglass". If it is not visible, or the answer is
            ' "BetterVue Fiberglass", the window can still qualify through the four fallbacks
            ' below.
            bInclude = (winInfo.QV191_HardwareAccessories_StormWindowMeshTypeAnswer <> "BetterVue Fiberglass" AndAlso IsVisible(winInfo.Q191_HardwareAccessories_StormWindowMeshType))
            ' First fallback: not a loose combination and not IsSULeftandRightScreenInserts. A
            ' window with IsLooseCombination True fails this fallback and the next two, so for it
            ' only the last fallback can pass.
            If Not bInclude Then
                If (winInfo.CFNotSet_IsLooseCombination) Then
                    winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseCombination = False
                End If
                bInclude = (Not winInfo.CF_IsLooseCombination)
                If bInclude Then
                    If (winInfo.CFNotSet_IsSULeftandRightScreenInserts) Then
                        winInfo.CF_IsSULeftandRightScreenInserts = CustomCondition("IsSULeftandRightScreenInserts", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSULeftandRightScreenInserts = False
                    End If
                    bInclude = (Not winInfo.CF_IsSULeftandRightScreenInserts)
                End If
            End If
            ' Second fallback: not a loose combination and not IsSULeftScreenInsert. The
            ' loose-combination value is already cached by now, so only the left-insert condition
            ' may be computed here.
            If Not bInclude Then
                If (winInfo.CFNotSet_IsLooseCombination) Then
                    winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseCombination = False
                End If
                bInclude = (Not winInfo.CF_IsLooseCombination)
                If bInclude Then
                    If (winInfo.CFNotSet_IsSULeftScreenInsert) Then
                        winInfo.CF_IsSULeftScreenInsert = CustomCondition("IsSULeftScreenInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSULeftScreenInsert = False
                    End If
                    bInclude = (Not winInfo.CF_IsSULeftScreenInsert)
                End If
            End If
            ' Third fallback: the same shape, this time with IsSURightScreenInsert.
            If Not bInclude Then
                If (winInfo.CFNotSet_IsLooseCombination) Then
                    winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseCombination = False
                End If
                bInclude = (Not winInfo.CF_IsLooseCombination)
                If bInclude Then
                    If (winInfo.CFNotSet_IsSURightScreenInsert) Then
                        winInfo.CF_IsSURightScreenInsert = CustomCondition("IsSURightScreenInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSURightScreenInsert = False
                    End If
                    bInclude = (Not winInfo.CF_IsSURightScreenInsert)
                End If
            End If
            ' Last fallback uses IsCompleteUnit in place of IsLooseCombination. For example, a
            ' loose combination with a mesh answer of "BetterVue Fiberglass", IsCompleteUnit False
            ' and IsSUBottomScreenInsert False reaches this point and is included.
            If Not bInclude Then
                If (winInfo.CFNotSet_IsCompleteUnit) Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                bInclude = (Not winInfo.CF_IsCompleteUnit)
                If bInclude Then
                    If (winInfo.CFNotSet_IsSUBottomScreenInsert) Then
                        winInfo.CF_IsSUBottomScreenInsert = CustomCondition("IsSUBottomScreenInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSUBottomScreenInsert = False
                    End If
                    bInclude = (Not winInfo.CF_IsSUBottomScreenInsert)
                End If
            End If

            ' The value comes from the named custom value and is stored under "Combo Screen Mesh".
            If bInclude Then
                dParam = CustomValue("ReturnComboScreenMeshPrice", New NonCS_Pricing.CustomPricingValueParam(pcUnit, Me.m_iPriceBookID))
                dVal = dParam
                pcUnit.SetPriceModValue("Combo Screen Mesh", dParam)
                AddPricingHistory("Combo Screen Mesh", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 85270, dVal, False)
            End If


            'Begin Modifiers




            bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
            bInclude = bInclude AndAlso (winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "1st Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))
            If Not bInclude Then
                ' This form checks only the color answer and not the combination question, so a
                ' loose combination with a custom color qualifies even when the combination answer
                ' is not "Yes".
                If ((winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "1st Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))) Then
                    If (winInfo.CFNotSet_IsLooseCombination) Then
                        winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bInclude = (winInfo.CF_IsLooseCombination)
                End If
            End If
            ' Same pair of checks for the 2nd custom color, and then below for the 3rd, 4th and
            ' 5th. Each check only runs while no earlier one has matched.
            If Not bInclude Then
                bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
                bInclude = bInclude AndAlso (winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "2nd Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))
            End If
            If Not bInclude Then
                If ((winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "2nd Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))) Then
                    If (winInfo.CFNotSet_IsLooseCombination) Then
                        winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bInclude = (winInfo.CF_IsLooseCombination)
                End If
            End If
            If Not bInclude Then
                bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
                bInclude = bInclude AndAlso (winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "3rd Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))
            End If
            If Not bInclude Then
                If ((winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "3rd Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))) Then
                    If (winInfo.CFNotSet_IsLooseCombination) Then
                        winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bInclude = (winInfo.CF_IsLooseCombination)
                End If
            End If
            If Not bInclude Then
                bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
                bInclude = bInclude AndAlso (winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "4th Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))
            End If
            If Not bInclude Then
                If ((winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "4th Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))) Then
                    If (winInfo.CFNotSet_IsLooseCombination) Then
                        winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bInclude = (winInfo.CF_IsLooseCombination)
                End If
            End If
            If Not bInclude Then
                bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
                bInclude = bInclude AndAlso (winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "5th Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))
            End If
            If Not bInclude Then
                If ((winInfo.QV192_SpeciesFinishColor_CombinationColorAnswer = "5th Custom Color" AndAlso IsVisible(winInfo.Q192_SpeciesFinishColor_CombinationColor))) Then
                    If (winInfo.CFNotSet_IsLooseCombination) Then
                        winInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bInclude = (winInfo.CF_IsLooseCombination)
                End If
            End If
            ' Takes 85% of the "Combo" mod already on the unit. For example, a Combo of 237 gives
            ' 201.45, which is kept in dVal for the history, while dParam is rounded to its
            ' nearest step before being stored.
            If bInclude Then
                dParam = pcUnit.GetPriceModValue("Combo")
                dParam = dParam * 0.85F
                dVal = dParam
                dParam = Round(dParam, 1.0F, RoundingDirections.Nearest)
                ' Writes the same key as the first special-color-combo block. When both blocks
                ' pass, this later value replaces the one from the custom value.
                pcUnit.SetPriceModValue("Special Color Combo", dParam)
                AddPricingHistory("Special Color Combo", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 85271, dVal, False)
            End If


            ' Combo prep applies only when the visible combination answer is "Prep Only", so it
            ' cannot coincide with the "Yes" branches above.
            bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Prep Only" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
            If bInclude Then
                XLook = winInfo.QV16_Unit_PricingLookupAnswer
                YLook = String.Empty
                SearchField = "Combo Prep 2017"
                ' Looks up the "Combo Prep 2017" pricing attribute using the window's
                ' pricing-lookup answer as the X key, an empty Y key and "0" as the second
                ' argument, all within the current price book.
                dParam = DataAccess.LookupPricingAttr(SearchField, "0", XLook, YLook, Me.m_iPriceBookID)
                dVal = dParam
                pcUnit.SetPriceModValue("Combo Prep", dParam)
                AddPricingHistory("Combo Prep", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 85272, dVal, False)
            End If


            ' Storm insert glass: an OR chain in which the visible combination answer "Yes" or any
            ' one of seven sub-unit insert conditions is enough. The conditions are tried in order
            ' and stop at the first True, so later conditions in the chain may never be computed
            ' for a given window.
            bInclude = (winInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(winInfo.Q77_HardwareAccessories_StormWindowCombination))
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSUCompleteCombination) Then
                    winInfo.CF_IsSUCompleteCombination = CustomCondition("IsSUCompleteCombination", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSUCompleteCombination = False
                End If
                bInclude = winInfo.CF_IsSUCompleteCombination
            End If
            ' Only reached when the combination answer does not qualify and
            ' IsSUCompleteCombination is False. Each following block likewise runs only while
            ' every earlier test has failed.
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSUAllGlassInserts) Then
                    winInfo.CF_IsSUAllGlassInserts = CustomCondition("IsSUAllGlassInserts", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSUAllGlassInserts = False
                End If
                bInclude = winInfo.CF_IsSUAllGlassInserts
            End If
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSULeftandRightGlassInserts) Then
                    winInfo.CF_IsSULeftandRightGlassInserts = CustomCondition("IsSULeftandRightGlassInserts", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSULeftandRightGlassInserts = False
                End If
                bInclude = winInfo.CF_IsSULeftandRightGlassInserts
            End If
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSUTopGlassInsert) Then
                    winInfo.CF_IsSUTopGlassInsert = CustomCondition("IsSUTopGlassInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSUTopGlassInsert = False
                End If
                bInclude = winInfo.CF_IsSUTopGlassInsert
            End If
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSULeftGlassInsert) Then
                    winInfo.CF_IsSULeftGlassInsert = CustomCondition("IsSULeftGlassInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSULeftGlassInsert = False
                End If
                bInclude = winInfo.CF_IsSULeftGlassInsert
            End If
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSUCenterGlassInsert) Then
                    winInfo.CF_IsSUCenterGlassInsert = CustomCondition("IsSUCenterGlassInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSUCenterGlassInsert = False
                End If
                bInclude = winInfo.CF_IsSUCenterGlassInsert
            End If
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSURightGlassInsert) Then
                    winInfo.CF_IsSURightGlassInsert = CustomCondition("IsSURightGlassInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSURightGlassInsert = False
                End If
                bInclude = winInfo.CF_IsSURightGlassInsert
            End If
            If Not bInclude Then
                If (winInfo.CFNotSet_IsSUBottomGlassInsert) Then
                    winInfo.CF_IsSUBottomGlassInsert = CustomCondition("IsSUBottomGlassInsert", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSUBottomGlassInsert = False
                End If
                bInclude = winInfo.CF_IsSUBottomGlassInsert
            End If

            ' Stores the named custom value for insert glass type under "Storm Insert(s) Glass".
            If bInclude Then
                dParam = CustomValue("ReturnStormWindowInsertGlassTypePrice", New NonCS_Pricing.CustomPricingValueParam(pcUnit, Me.m_iPriceBookID))
                dVal = dParam
                pcUnit.SetPriceModValue("Storm Insert(s) Glass", dParam)
                AddPricingHistory("Storm Insert(s) Glass", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 85273, dVal, False)
            End If


            ' This test does not depend on the block above, so a window can receive both "Storm
            ' Insert(s) Glass" and "Custom Storm Insert(s) Glass".
            bInclude = (winInfo.QV193_HardwareAccessories_StormWindowInsertGlassTypeAnswer = "Custom" AndAlso IsVisible(winInfo.Q193_HardwareAccessories_StormWindowInsertGlassType))
            If bInclude Then
                dParam = CustomValue("ReturnCustomStormWindowInsertGlassTypePrice", New NonCS_Pricing.CustomPricingValueParam(pcUnit, Me.m_iPriceBookID))
                dVal = dParam
                pcUnit.SetPriceModValue("Custom Storm Insert(s) Glass", dParam)
                AddPricingHistory("Custom Storm Insert(s) Glass", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 85274, dVal, False)
            End If


            ' Loops over the SUSubUnit list of this window's container. lGlassInfos(i) must hold a
            ' glass entry for each index k in it, and an empty list skips the loop.
            For k As Integer = 0 To pcUnit.lSubUnits(SubUnitTypes.SUSubUnit).Count - 1
                ' Reads through m_lUnitPriceMods(i), the same container held in pcUnit, so
                ' pcSubUnit is sub-unit k of the current window.
                pcSubUnit = Me.m_lUnitPriceMods(i).lSubUnits(SubUnitTypes.SUSubUnit).Item(k)
                Dim glassInfo As GlassInfo_PB7 = lGlassInfos(i)(k)

                '   High Altitude
                bInclude = (glassInfo.iSeriesID = 32 AndAlso glassInfo.QV194_Glass_HighAltitudeAnswer = "Yes" AndAlso IsVisible(glassInfo.Q194_Glass_HighAltitude))
                If bInclude Then
                    If (glassInfo.CFNotSet_IsSubUnitIncludedGlass) Then
                        ' Sub-unit conditions are evaluated against pcSubUnit, not pcUnit, and
                        ' cached on that sub-unit's glassInfo.
                        glassInfo.CF_IsSubUnitIncludedGlass = CustomCondition("IsSubUnitIncludedGlass", New NonCS_Pricing.CustomPricingConditionParam(pcSubUnit, Me.m_iPriceBookID))
                        glassInfo.CFNotSet_IsSubUnitIncludedGlass = False
                    End If
                    bInclude = glassInfo.CF_IsSubUnitIncludedGlass
                End If
                ' Only the series ID differs between this test and the one above. A series-32
                ' sub-unit whose included-glass condition was False also falls through here, fails
                ' the series test and stays excluded.
                If Not bInclude Then
                    bInclude = (glassInfo.iSeriesID = 37 AndAlso glassInfo.QV194_Glass_HighAltitudeAnswer = "Yes" AndAlso IsVisible(glassInfo.Q194_Glass_HighAltitude))
                    If bInclude Then
                        If (glassInfo.CFNotSet_IsSubUnitIncludedGlass) Then
                            glassInfo.CF_IsSubUnitIncludedGlass = CustomCondition("IsSubUnitIncludedGlass", New NonCS_Pricing.CustomPricingConditionParam(pcSubUnit, Me.m_iPriceBookID))
                            glassInfo.CFNotSet_IsSubUnitIncludedGlass = False
                        End If
                        bInclude = glassInfo.CF_IsSubUnitIncludedGlass
                    End If
                End If
                If Not bInclude Then
                    bInclude = (glassInfo.iSeriesID = 38 AndAlso glassInfo.QV194_Glass_HighAltitudeAnswer = "Yes" AndAlso IsVisible(glassInfo.Q194_Glass_HighAltitude))
                    If bInclude Then
                        If (glassInfo.CFNotSet_IsSubUnitIncludedGlass) Then
                            glassInfo.CF_IsSubUnitIncludedGlass = CustomCondition("IsSubUnitIncludedGlass", New NonCS_Pricing.CustomPricingConditionParam(pcSubUnit, Me.m_iPriceBookID))
                            glassInfo.CFNotSet_IsSubUnitIncludedGlass = False
                        End If
                        bInclude = glassInfo.CF_IsSubUnitIncludedGlass
                    End If
                End If
                ' The amount comes from the "Vinyl High Altitude" pricing attribute, keyed by the
                ' sub-unit's own pricing-lookup answer (QV83), not the window's QV16.
                If (bInclude) Then
                    XLook = glassInfo.QV83_Unit_PricingLookupAnswer
                    YLook = String.Empty
                    SearchField = "Vinyl High Altitude"
                    dParam = DataAccess.LookupPricingAttr(SearchField, "0", XLook, YLook, Me.m_iPriceBookID)
                    dVal = dParam
                    pcSubUnit.SetPriceModValue("High Altitude", dParam)
                    ' Sub-unit entries pass k and SUSubUnit, so the history ties the amount to
                    ' this sub-unit of window i.
                    AddPricingHistory("High Altitude", dParam, i, k, SubUnitTypes.SUSubUnit, -1, "=", 86257, dVal, False)
                End If
            Next





            ' Impact insulated-glass deduct for series-37 products of type window that are not
            ' "Oversized": the visible glass answer must be "Insulated", IsImpact must hold, and
            ' the unit must not be a loose frame or sash, loose glass or a pocket replacement.
            bInclude = (winInfo.iPType = ProductTypes.PTWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bInclude = bInclude AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
            If bInclude Then
                ' Each condition in this chain is only evaluated while every earlier test has
                ' passed, so a non-impact window never computes IsLooseFrameOrSash here, although
                ' a later block may.
                If (winInfo.CFNotSet_IsImpact) Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bInclude = winInfo.CF_IsImpact
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseFrameOrSash) Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bInclude = (Not winInfo.CF_IsLooseFrameOrSash)
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseGlass) Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bInclude = (Not winInfo.CF_IsLooseGlass)
            End If
            If bInclude Then
                If (winInfo.CFNotSet_KVWPocketReplacement) Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bInclude = (Not winInfo.CF_KVWPocketReplacement)
            End If

            If bInclude Then
                ' The deduct comes from a dimensional lookup on the unit that contains this
                ' container, using the width-or-height dimension set with width rounded first and
                ' the "WindquestCSInsDeduct-Impact" table.
                dParam = DimensionalLookup(pcUnit.ContainingUnit, Nothing, DimensionSets.WhOrHt, False, Data.RoundFirst.Width, "WindquestCSInsDeduct-Impact", 0)
                dVal = dParam
                pcUnit.SetPriceModValue("Insulated Glass Deduct", dParam)
                AddPricingHistory("Insulated Glass Deduct", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 86258, dVal, False)
            End If

            ' Loose-frame path for impact units: series-37 windows that are not "Oversized", where
            ' IsImpact and IsLooseFrame hold and the unit is not a pocket replacement. This path
            ' does not check the glass answer.
            bInclude = (winInfo.iPType = ProductTypes.PTWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bInclude Then
                If (winInfo.CFNotSet_IsImpact) Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bInclude = winInfo.CF_IsImpact
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseFrame) Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bInclude = winInfo.CF_IsLooseFrame
            End If
            If bInclude Then
                If (winInfo.CFNotSet_KVWPocketReplacement) Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bInclude = (Not winInfo.CF_KVWPocketReplacement)
            End If
            ' Loose-sash path: the same tests as the loose-frame path, but it also requires a
            ' visible "Insulated" glass answer and uses IsLooseSash in place of IsLooseFrame.
            If Not bInclude Then
                bInclude = (winInfo.iPType = ProductTypes.PTWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bInclude = bInclude AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
                If bInclude Then
                    If (winInfo.CFNotSet_IsImpact) Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bInclude = winInfo.CF_IsImpact
                End If
                If bInclude Then
                    If (winInfo.CFNotSet_IsLooseSash) Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bInclude = winInfo.CF_IsLooseSash
                End If
                If bInclude Then
                    If (winInfo.CFNotSet_KVWPocketReplacement) Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bInclude = (Not winInfo.CF_KVWPocketReplacement)
                End If
            End If
            ' For loose frames or sashes the deduct is added into "Base Price" rather than stored
            ' on its own. For example, a lookup of 25 on a base of 400 stores 425, while dVal
            ' keeps 25 and the history operator is "+".
            If bInclude Then
                dParam = DimensionalLookup(pcUnit.ContainingUnit, Nothing, DimensionSets.WhOrHt, False, Data.RoundFirst.Width, "WindquestCSInsDeduct-Impact", 0)
                dVal = dParam
                dParam = dParam + pcUnit.GetPriceModValue("Base Price")
                pcUnit.SetPriceModValue("Base Price", dParam)
                AddPricingHistory("Base Price", dParam, i, -1, CType(-1, SubUnitTypes), -1, "+", 86259, dVal, False)
            End If

            ' Non-impact whole-unit deduct: it mirrors the impact block but tests for a visible
            ' performance answer of "Non-Impact" in place of the IsImpact condition, and it uses
            ' the "-NonImpact" table.
            bInclude = (winInfo.iPType = ProductTypes.PTWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
            bInclude = bInclude AndAlso (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bInclude = bInclude AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseFrameOrSash) Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bInclude = (Not winInfo.CF_IsLooseFrameOrSash)
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseGlass) Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bInclude = (Not winInfo.CF_IsLooseGlass)
            End If
            If bInclude Then
                If (winInfo.CFNotSet_KVWPocketReplacement) Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bInclude = (Not winInfo.CF_KVWPocketReplacement)
            End If

            ' This writes the same "Insulated Glass Deduct" key as the impact block above, so when
            ' both pass the value from this block is the one kept.
            If bInclude Then
                dParam = DimensionalLookup(pcUnit.ContainingUnit, Nothing, DimensionSets.WhOrHt, False, Data.RoundFirst.Width, "WindquestCSInsDeduct-NonImpact", 0)
                dVal = dParam
                pcUnit.SetPriceModValue("Insulated Glass Deduct", dParam)
                AddPricingHistory("Insulated Glass Deduct", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 86260, dVal, False)
            End If

            ' Non-impact loose-frame path: a visible "Non-Impact" answer, not "Oversized",
            ' IsLooseFrame, and not a pocket replacement. Like the impact version, it does not
            ' check the glass answer.
            bInclude = (winInfo.iPType = ProductTypes.PTWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
            If bInclude Then
                bInclude = (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bInclude Then
                    If (winInfo.CFNotSet_IsLooseFrame) Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bInclude = winInfo.CF_IsLooseFrame
                End If
                If bInclude Then
                    If (winInfo.CFNotSet_KVWPocketReplacement) Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bInclude = (Not winInfo.CF_KVWPocketReplacement)
                End If
            End If
            ' Non-impact loose-sash path: runs only when the loose-frame path failed and, unlike
            ' it, also requires a visible "Insulated" glass answer.
            If Not bInclude Then
                bInclude = (winInfo.iPType = ProductTypes.PTWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso IsVisible(winInfo.Q26_Performance_Performance))
                If bInclude Then
                    bInclude = (winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                    bInclude = bInclude AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
                End If
                If bInclude Then
                    If (winInfo.CFNotSet_IsLooseSash) Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bInclude = winInfo.CF_IsLooseSash
                End If
                If bInclude Then
                    If (winInfo.CFNotSet_KVWPocketReplacement) Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bInclude = (Not winInfo.CF_KVWPocketReplacement)
                End If
            End If

            ' Adds the non-impact lookup into "Base Price" in the same way as the impact case.
            ' Since both paths add to the current value, a unit that passes both the impact and
            ' non-impact sets of tests receives both additions.
            If bInclude Then
                dParam = DimensionalLookup(pcUnit.ContainingUnit, Nothing, DimensionSets.WhOrHt, False, Data.RoundFirst.Width, "WindquestCSInsDeduct-NonImpact", 0)
                dVal = dParam
                dParam = dParam + pcUnit.GetPriceModValue("Base Price")
                pcUnit.SetPriceModValue("Base Price", dParam)
                AddPricingHistory("Base Price", dParam, i, -1, CType(-1, SubUnitTypes), -1, "+", 86261, dVal, False)
            End If

            ' Impact awning deduct: series 37, not "Oversized", insulated glass visible, with
            ' IsAwning and IsImpact holding, and not a loose frame or sash, loose glass or pocket
            ' replacement. Unlike the other deduct blocks it does not test the product type.
            bInclude = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bInclude = bInclude AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
            If bInclude Then
                If (winInfo.CFNotSet_IsAwning) Then
                    winInfo.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsAwning = False
                End If
                bInclude = winInfo.CF_IsAwning
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsImpact) Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bInclude = winInfo.CF_IsImpact
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseFrameOrSash) Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bInclude = (Not winInfo.CF_IsLooseFrameOrSash)
            End If
            If bInclude Then
                If (winInfo.CFNotSet_IsLooseGlass) Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bInclude = (Not winInfo.CF_IsLooseGlass)
            End If
            If bInclude Then
                If (winInfo.CFNotSet_KVWPocketReplacement) Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(pcUnit, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bInclude = (Not winInfo.CF_KVWPocketReplacement)
            End If
            ' Runs after the other whole-unit deducts and writes the same key, so for an awning
            ' that also passed an earlier deduct block this "WindquestAWNInsDeduct-Impact" value
            ' replaces the earlier one.
            If bInclude Then
                dParam = DimensionalLookup(pcUnit.ContainingUnit, Nothing, DimensionSets.WhOrHt, False, Data.RoundFirst.Width, "WindquestAWNInsDeduct-Impact", 0)
                dVal = dParam
                pcUnit.SetPriceModValue("Insulated Glass Deduct", dParam)
                AddPricingHistory("Insulated Glass Deduct", dParam, i, -1, CType(-1, SubUnitTypes), -1, "=", 86262, dVal, False)
            End If


        Next

    End Sub

#End Region
End Class
