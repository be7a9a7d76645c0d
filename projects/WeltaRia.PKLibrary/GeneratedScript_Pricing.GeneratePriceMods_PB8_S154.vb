' Computes price modifiers for a unit's windows from configurator answers and custom conditions,
' and writes each result into price-mod containers and a pricing history. A first loop walks each
' window. It prices the window's glazing sub-units (glass, spacer, preserve) and then window-level
' hardware colour and handle add-ons. One wrap-level standoff add-on follows, then a second loop
' over the windows adds display-unit and lock hardware add-ons. Custom conditions are evaluated
' lazily through paired CF_/CFNotSet_ fields on the info objects, so within this method each
' condition runs at most once per object and later rules reuse the stored answer. Values come from
' DataAccess.LookupPricingAttr or CustomValue, and every value set is also recorded with
' AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' Runs every rule in sequence with no early exit, so several rules can set the same named
    ''' modifier for one window. Index i must mean the same window in lWinInfos, lGaInfos and
    ''' m_lUnitPriceMods, and lGlassInfos(i)(k) must line up with the k-th glazing sub-unit of
    ''' m_lUnitPriceMods(i). Indexing past the end of any of these arrays throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S154(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
   ByVal oWrap As WeltaRia.AVSAWrapping, _
   ByVal wrapProps As WrapInfo_PB8, _
   ByVal lWsInfos() As WindowSetInfo_PB8, _
   ByVal lMullInfos() As MullInfo_PB8, _
   ByVal lWinInfos() As WindowInfo_PB8, _
   ByVal lGaInfos() As GrilleAppInfo_PB8, _
   ByVal lGlassInfos()() As GlassInfo_PB8, _
   ByVal lSlabInfos()() As SlabInfo_PB8, _
   ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        Dim fPrice, fVal As Single
        Dim gInfo As GrilleAppInfo_PB8
        Dim sType, sAns1, sAns2 As String
        Dim pmc As PriceModContainer
        Dim bPrc As Boolean
        Dim pmgc As PriceModContainer
        Dim wInfo As WindowInfo_PB8
        ' wsInfo starts as Nothing and is reassigned only when a window set contains the current
        ' window, so it can carry a previous window's set forward.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim i, j, k As Integer
        Dim winfo2 As GlassInfo_PB8
        Dim l, m As Integer

        ' Walks windows 0 to iWindowCount - 1; a count of zero or less skips this loop entirely,
        ' because the end value is below the start.
        For i = 0 To iWindowCount - 1
            ' pmgc holds the window-level modifiers for window i; its glazing sub-units are priced
            ' in the inner loop, and the hardware rules write to pmgc itself.
            pmgc = m_lUnitPriceMods(i)
            wInfo = lWinInfos(i)
            gInfo = lGaInfos(i)

            'Find the WindowSet for this window
            For j = 0 To iWindowsetCount - 1
                ' Takes the first window set whose Windows collection contains this window's
                ' oWindow; if none matches, wsInfo keeps the value it had before (Nothing for the
                ' first window).
                If lWsInfos(j).windowSet.Windows.Contains(wInfo.oWindow) Then
                    wsInfo = lWsInfos(j)
                    Exit For
                End If
            Next
            ' One pass per glazing sub-unit of window i; a window with zero glazing sub-units gets
            ' no glass, spacer or preserve pricing.
            For k = 0 To pmgc.lSubUnits(SubUnitTypes.eGlazing).Count - 1
                pmc = pmgc.lSubUnits(SubUnitTypes.eGlazing)(k)
                ' The glass info at (i)(k) caches conditions per glazing sub-unit, so its
                ' conditions are evaluated with the sub-unit container pmc rather than the window
                ' container pmgc.
                winfo2 = lGlassInfos(i)(k)

                'Glazing - Forgent II 1730
                If winfo2.CFNotSet_IsForgent Then
                    ' CFNotSet_ True means the condition has not been computed yet; it is run once
                    ' against this sub-unit and the flag is cleared, so every later check of
                    ' CF_IsForgent reads the stored result without calling CustomCondition again.
                    winfo2.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winfo2.CFNotSet_IsForgent = False
                End If
                ' bPrc is built as a chain of alternatives: each following block runs only if
                ' every earlier one ended False, so the first branch that holds decides, and
                ' conditions inside branches that are never reached are never evaluated.
                bPrc = winfo2.CF_IsForgent

                If bPrc Then
                    If winfo2.CFNotSet_RunNewGlass Then
                        winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo2.CFNotSet_RunNewGlass = False
                    End If
                    ' This branch ends True only when IsForgent holds and RunNewGlass is False;
                    ' RunNewGlass True rejects this branch but still lets the next alternatives be
                    ' tried.
                    bPrc = Not (winfo2.CF_RunNewGlass)
                End If

                'Glazing - Forgent II 1730 | 4500 - Sliding Door
                If Not (bPrc) Then
                    ' Second alternative: Is4500 and IsFSCSlidingDoor both True and RunNewGlass
                    ' False; the nesting gives short-circuit order, so IsFSCSlidingDoor is
                    ' computed only when Is4500 is True.
                    If winfo2.CFNotSet_Is4500 Then
                        winfo2.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo2.CFNotSet_Is4500 = False
                    End If
                    bPrc = winfo2.CF_Is4500
                    If bPrc Then
                        If winfo2.CFNotSet_IsFSCSlidingDoor Then
                            winfo2.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_IsFSCSlidingDoor = False
                        End If
                        bPrc = winfo2.CF_IsFSCSlidingDoor
                    End If
                    If bPrc Then
                        If winfo2.CFNotSet_RunNewGlass Then
                            winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_RunNewGlass = False
                        End If
                        bPrc = Not (winfo2.CF_RunNewGlass)
                    End If
                End If

                'Glazing - Forgent II 1730 | 4500 - Sliding Door Transom
                If Not (bPrc) Then
                    ' Third alternative, same shape as the second but with IsFSCSlidingDoorTransom
                    ' in place of IsFSCSlidingDoor.
                    If winfo2.CFNotSet_Is4500 Then
                        winfo2.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo2.CFNotSet_Is4500 = False
                    End If
                    bPrc = winfo2.CF_Is4500
                    If bPrc Then
                        If winfo2.CFNotSet_IsFSCSlidingDoorTransom Then
                            winfo2.CF_IsFSCSlidingDoorTransom = CustomCondition("IsFSCSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_IsFSCSlidingDoorTransom = False
                        End If
                        bPrc = winfo2.CF_IsFSCSlidingDoorTransom
                    End If
                    If bPrc Then
                        If winfo2.CFNotSet_RunNewGlass Then
                            winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_RunNewGlass = False
                        End If
                        bPrc = Not (winfo2.CF_RunNewGlass)
                    End If
                End If

                'Glazing - New Call 1829 | 4500 - Sliding Door | AddOn Lite
                If Not (bPrc) Then
                    ' Fourth alternative, found only in this glass rule: the glass answer must be
                    ' "No Glass" with its question visible, then Is4500 and IsSlidingDoor True and
                    ' RunNewGlass False. For example, a sub-unit with IsForgent False, Is4500
                    ' True, both FSC conditions False, a visible "No Glass" answer, IsSlidingDoor
                    ' True and RunNewGlass False reaches this branch and gets a Glass price.
                    bPrc = winfo2.QV277_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winfo2.Q277_Glass_Glass)
                    If bPrc Then
                        If winfo2.CFNotSet_Is4500 Then
                            winfo2.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_Is4500 = False
                        End If
                        bPrc = winfo2.CF_Is4500
                    End If
                    If bPrc Then
                        If winfo2.CFNotSet_IsSlidingDoor Then
                            winfo2.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_IsSlidingDoor = False
                        End If
                        bPrc = winfo2.CF_IsSlidingDoor
                    End If
                    If bPrc Then
                        If winfo2.CFNotSet_RunNewGlass Then
                            winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_RunNewGlass = False
                        End If
                        bPrc = Not (winfo2.CF_RunNewGlass)
                    End If
                End If

                If bPrc Then
                    ' The glass price comes from the named custom value for this sub-unit and is
                    ' stored on pmc, not on the window container; the history entry records window
                    ' i and sub-unit k.
                    fVal = CustomValue("ReturnForgentGlassPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                    fPrice = fVal
                    pmc.SetPriceModValue("Glass", fVal)
                    AddPricingHistory("Glass", fVal, i, k, SubUnitTypes.eGlazing, -1, "=", 86727, fPrice, False)
                End If

                'Glazing - Forgent II 1730
                If winfo2.CFNotSet_IsForgent Then
                    winfo2.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winfo2.CFNotSet_IsForgent = False
                End If
                bPrc = winfo2.CF_IsForgent

                If bPrc Then
                    If winfo2.CFNotSet_RunNewGlass Then
                        winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo2.CFNotSet_RunNewGlass = False
                    End If
                    bPrc = Not (winfo2.CF_RunNewGlass)
                End If

                'Glazing - Forgent II 1730 | 4500 - Sliding Door
                If Not (bPrc) Then
                    If winfo2.CFNotSet_Is4500 Then
                        winfo2.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo2.CFNotSet_Is4500 = False
                    End If
                    bPrc = winfo2.CF_Is4500
                    If bPrc Then
                        If winfo2.CFNotSet_IsFSCSlidingDoor Then
                            winfo2.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_IsFSCSlidingDoor = False
                        End If
                        bPrc = winfo2.CF_IsFSCSlidingDoor
                    End If
                    If bPrc Then
                        If winfo2.CFNotSet_RunNewGlass Then
                            winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_RunNewGlass = False
                        End If
                        bPrc = Not (winfo2.CF_RunNewGlass)
                    End If
                End If

                'Glazing - Forgent II 1730 | 4500 - Sliding Door Transom
                If Not (bPrc) Then
                    If winfo2.CFNotSet_Is4500 Then
                        winfo2.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo2.CFNotSet_Is4500 = False
                    End If
                    bPrc = winfo2.CF_Is4500
                    If bPrc Then
                        If winfo2.CFNotSet_IsFSCSlidingDoorTransom Then
                            winfo2.CF_IsFSCSlidingDoorTransom = CustomCondition("IsFSCSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_IsFSCSlidingDoorTransom = False
                        End If
                        bPrc = winfo2.CF_IsFSCSlidingDoorTransom
                    End If
                    If bPrc Then
                        If winfo2.CFNotSet_RunNewGlass Then
                            winfo2.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                            winfo2.CFNotSet_RunNewGlass = False
                        End If
                        bPrc = Not (winfo2.CF_RunNewGlass)
                    End If
                End If

                If bPrc Then
                    ' One match sets both spacer and preserve, each from its own custom value and
                    ' each with its own history entry.
                    fVal = CustomValue("ReturnForgentGlassSpacerPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                    fPrice = fVal
                    pmc.SetPriceModValue("Glass Spacer", fVal)
                    AddPricingHistory("Glass Spacer", fVal, i, k, SubUnitTypes.eGlazing, -1, "=", 86728, fPrice, False)

                    fVal = CustomValue("ReturnForgentGlassPreservePrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                    fPrice = fVal
                    pmc.SetPriceModValue("Preserve", fVal)
                    AddPricingHistory("Preserve", fVal, i, k, SubUnitTypes.eGlazing, -1, "=", 86729, fPrice, False)
                End If
            Next

            'Jamb Hinge - Hardware Color
            bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
            ' First hardware-colour rule, evaluated per window against pmgc. It tries "Satin
            ' Nickel" with IsAwning False, IsCasement False and IsForgent True; then "Satin Nickel
            ' - PVD" with Is4500 and IsFSCSlidingDoor; then "Matte Black" in each of those two
            ' shapes in turn. Every colour test also requires the question to be visible.
            If bPrc Then
                If wInfo.CFNotSet_IsAwning Then
                    wInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsAwning = False
                End If
                bPrc = Not (wInfo.CF_IsAwning)
            End If

            If bPrc Then
                If wInfo.CFNotSet_IsCasement Then
                    wInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsCasement = False
                End If
                bPrc = Not (wInfo.CF_IsCasement)
            End If

            If bPrc Then
                If wInfo.CFNotSet_IsForgent Then
                    wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsForgent = False
                End If
                bPrc = wInfo.CF_IsForgent
            End If

            If Not (bPrc) Then
                ' Reached only when the "Satin Nickel" alternative failed, including when the
                ' answer is "Satin Nickel" but the window is an awning or a casement.
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel - PVD" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_Is4500 Then
                        wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_Is4500 = False
                    End If
                    bPrc = wInfo.CF_Is4500
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsFSCSlidingDoor Then
                        wInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    bPrc = wInfo.CF_IsFSCSlidingDoor
                End If
            End If

            If Not (bPrc) Then
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_IsAwning Then
                        wInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsAwning = False
                    End If
                    bPrc = Not (wInfo.CF_IsAwning)
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsCasement Then
                        wInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsCasement = False
                    End If
                    bPrc = Not (wInfo.CF_IsCasement)
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
            End If

            If Not (bPrc) Then
                ' Same colour answer as the block above, but in the sliding-door shape; a "Matte
                ' Black" awning fails the block above and is then tested here on Is4500 and
                ' IsFSCSlidingDoor.
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_Is4500 Then
                        wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_Is4500 = False
                    End If
                    bPrc = wInfo.CF_Is4500
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsFSCSlidingDoor Then
                        wInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    bPrc = wInfo.CF_IsFSCSlidingDoor
                End If
            End If

            If bPrc Then
                ' The lookup keys on the window's iPType as text plus the colour answer, with an
                ' empty first argument and attribute key "1796". For example, iPType 7 with "Matte
                ' Black" passes sType "7" and sAns1 "Matte Black".
                sType = CStr(wInfo.iPType)
                sAns1 = wInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sAns2 = String.Empty
                fVal = DataAccess.LookupPricingAttr(sAns2, "1796", sType, sAns1, m_iPriceBookID)
                fPrice = fVal
                ' The value is stored on the window container, so the history call passes -1 for
                ' the sub-unit index and type instead of a glazing sub-unit.
                pmgc.SetPriceModValue("Hardware Color", fVal)
                AddPricingHistory("Hardware Color", fVal, i, -1, CType(-1, SubUnitTypes), -1, "=", 86730, fPrice, False)
            End If

            'Jamb Hinge - Hardware Color
            bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
            ' Second hardware-colour rule, independent of the first. It always needs IsForgent and
            ' accepts, in order: Satin Nickel, Matte Black or White casements; Satin Nickel or
            ' Matte Black awnings; and White on any window. Three rules in this loop write the
            ' same "Hardware Color" name, and where more than one matches, each calls
            ' SetPriceModValue in turn.
            If bPrc Then
                If wInfo.CFNotSet_IsCasement Then
                    wInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsCasement = False
                End If
                bPrc = wInfo.CF_IsCasement
            End If
            If bPrc Then
                If wInfo.CFNotSet_IsForgent Then
                    wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsForgent = False
                End If
                bPrc = wInfo.CF_IsForgent
            End If

            If Not (bPrc) Then
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_IsCasement Then
                        wInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsCasement = False
                    End If
                    bPrc = wInfo.CF_IsCasement
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
            End If

            If Not (bPrc) Then
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "White" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_IsCasement Then
                        wInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsCasement = False
                    End If
                    bPrc = wInfo.CF_IsCasement
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
            End If

            If Not (bPrc) Then
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_IsAwning Then
                        wInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsAwning = False
                    End If
                    bPrc = wInfo.CF_IsAwning
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
            End If

            If Not (bPrc) Then
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_IsAwning Then
                        wInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsAwning = False
                    End If
                    bPrc = wInfo.CF_IsAwning
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
            End If

            If Not (bPrc) Then
                ' White is the only colour in this rule accepted without a casement or awning
                ' condition, so any window with IsForgent True and a visible White answer matches
                ' here.
                bPrc = wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "White" AndAlso IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
                If bPrc Then
                    If wInfo.CFNotSet_IsForgent Then
                        wInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsForgent = False
                    End If
                    bPrc = wInfo.CF_IsForgent
                End If
            End If

            If bPrc Then
                ' Unlike the first colour rule, the window-hardware answer is passed as sAns1 and
                ' the colour answer as the first argument, under key "1801".
                sType = CStr(wInfo.iPType)
                sAns1 = wInfo.QV110_HardwareAccessories_WindowHardwareAnswer
                sAns2 = wInfo.QV107_HardwareAccessories_HardwareColorAnswer
                fVal = DataAccess.LookupPricingAttr(sAns2, "1801", sType, sAns1, m_iPriceBookID)
                fPrice = fVal
                pmgc.SetPriceModValue("Hardware Color", fVal)
                AddPricingHistory("Hardware Color", fVal, i, -1, CType(-1, SubUnitTypes), -1, "=", 86731, fPrice, False)
            End If

            'Jamb Hinge - Hardware Color
            If wInfo.CFNotSet_Is4500 Then
                ' Third colour rule needs no particular colour answer: any window where Is4500 and
                ' IsSlidingDoor both hold gets a door hardware colour price.
                wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                wInfo.CFNotSet_Is4500 = False
            End If
            bPrc = wInfo.CF_Is4500

            If bPrc Then
                If wInfo.CFNotSet_IsSlidingDoor Then
                    wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsSlidingDoor = False
                End If
                bPrc = wInfo.CF_IsSlidingDoor
            End If

            If bPrc Then
                ' sType joins iPType and the door handle type with "||"; for iPType 7 and handle
                ' type "Lever" it is "7||Lever". The colour goes in sAns1 and the door hardware
                ' answer is the first argument, under key "1800".
                sType = CStr(wInfo.iPType) + "||" + wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer
                sAns1 = wInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sAns2 = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                fVal = DataAccess.LookupPricingAttr(sAns2, "1800", sType, sAns1, m_iPriceBookID)
                fPrice = fVal
                pmgc.SetPriceModValue("Hardware Color", fVal)
                AddPricingHistory("Hardware Color", fVal, i, -1, CType(-1, SubUnitTypes), -1, "=", 86732, fPrice, False)
            End If

            ' Additional handle sets are priced only for a visible "Yes" answer on a window where
            ' Is4500 and IsSlidingDoor hold; the rule above already evaluated these in the same
            ' order, so this reads stored values only.
            bPrc = wInfo.QV278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLookAnswer = "Yes" AndAlso IsVisible(wInfo.Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook)
            If bPrc Then
                If wInfo.CFNotSet_Is4500 Then
                    wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_Is4500 = False
                End If
                bPrc = wInfo.CF_Is4500
            End If
            If bPrc Then
                If wInfo.CFNotSet_IsSlidingDoor Then
                    wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsSlidingDoor = False
                End If
                bPrc = wInfo.CF_IsSlidingDoor
            End If

            If bPrc Then
                ' Built like the door hardware colour lookup, but from the additional-handle type
                ' and colour answers and key "1803", and stored under its own modifier name.
                sType = CStr(wInfo.iPType) + "||" + wInfo.QV280_HardwareAccessories_AdditionalDoorHandleTypeAnswer
                sAns1 = wInfo.QV279_HardwareAccessories_AdditionalDoorHandleColorAnswer
                sAns2 = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                fVal = DataAccess.LookupPricingAttr(sAns2, "1803", sType, sAns1, m_iPriceBookID)
                fPrice = fVal
                pmgc.SetPriceModValue("Additional Handle Set Color ", fVal)
                AddPricingHistory("Additional Handle Set Color ", fVal, i, -1, CType(-1, SubUnitTypes), -1, "=", 86733, fPrice, False)
            End If

        Next


        'get the first window to work with
        wInfo = lWinInfos(0)
        ' Requires at least one element in each of lWinInfos, lGaInfos and lWsInfos, because index
        ' 0 is read directly; an empty array throws here even when the counts passed in are 0.
        gInfo = lGaInfos(0)
        wsInfo = lWsInfos(0)

        ' Standoff pricing is wrap-level: it reads only wrapProps, runs once per call, writes to
        ' m_CommonPriceMods and logs -1 as the window index. Any visible answer other than "None"
        ' is priced, using the answer itself as sType under key "0" with "Standoff Addon" as the
        ' first argument.
        bPrc = wrapProps.QV281_CasingJambsTrim_StandoffAnswer <> "None" AndAlso IsVisible(wrapProps.Q281_CasingJambsTrim_Standoff)
        If bPrc Then
            sType = wrapProps.QV281_CasingJambsTrim_StandoffAnswer
            sAns1 = String.Empty
            sAns2 = "Standoff Addon"
            fVal = DataAccess.LookupPricingAttr(sAns2, "0", sType, sAns1, m_iPriceBookID)
            fPrice = fVal
            m_CommonPriceMods.SetPriceModValue("Standoff Addon", fVal)
            AddPricingHistory("Standoff Addon", fVal, -1, -1, CType(-1, SubUnitTypes), -1, "=", 86734, fPrice, False)
        End If


        ' Second window pass, run after the standoff rule; it repeats the window-set search with
        ' its own counters l and m.
        For l = 0 To iWindowCount - 1
            pmgc = m_lUnitPriceMods(l)
            wInfo = lWinInfos(l)
            gInfo = lGaInfos(l)

            'Find the WindowSet for this window
            For m = 0 To iWindowsetCount - 1
                ' Same first-match search as in the first loop; here wsInfo enters at lWsInfos(0)
                ' and otherwise keeps the previous window's set when no set matches.
                If lWsInfos(m).windowSet.Windows.Contains(wInfo.oWindow) Then
                    wsInfo = lWsInfos(m)
                    Exit For
                End If
            Next

            ' The display-unit answer is on wrapProps, so the test gives the same result for every
            ' window, but the price is looked up per window from its unit pricing lookup answer.
            ' With three windows and a visible "Tabletop Display", three Display Unit Addon values
            ' are set, one per window container.
            bPrc = wrapProps.QV282_CasingJambsTrim_DisplayUnitAnswer = "Tabletop Display" AndAlso IsVisible(wrapProps.Q282_CasingJambsTrim_DisplayUnit)
            If bPrc Then
                sType = wInfo.QV16_Unit_PricingLookupAnswer
                sAns1 = String.Empty
                sAns2 = "Display Unit Addon"
                fVal = DataAccess.LookupPricingAttr(sAns2, "0", sType, sAns1, m_iPriceBookID)
                fPrice = fVal
                pmgc.SetPriceModValue("Display Unit Addon", fVal)
                AddPricingHistory("Display Unit Addon", fVal, l, -1, CType(-1, SubUnitTypes), -1, "=", 86735, fPrice, False)
            End If

            ' Door hardware add-on: four lock answers are tried in turn, and each also needs
            ' IsBaldwin. At most one answer can match and the condition is stored once evaluated,
            ' so at most one CustomCondition call happens per window.
            bPrc = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
            If bPrc Then
                If wInfo.CFNotSet_IsBaldwin Then
                    wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                    wInfo.CFNotSet_IsBaldwin = False
                End If
                bPrc = wInfo.CF_IsBaldwin
            End If

            If Not (bPrc) Then
                bPrc = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                If bPrc Then
                    If wInfo.CFNotSet_IsBaldwin Then
                        wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsBaldwin = False
                    End If
                    bPrc = wInfo.CF_IsBaldwin
                End If
            End If
            If Not (bPrc) Then
                bPrc = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                If bPrc Then
                    If wInfo.CFNotSet_IsBaldwin Then
                        wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsBaldwin = False
                    End If
                    bPrc = wInfo.CF_IsBaldwin
                End If
            End If
            If Not (bPrc) Then
                bPrc = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                If bPrc Then
                    If wInfo.CFNotSet_IsBaldwin Then
                        wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(pmgc, m_iPriceBookID))
                        wInfo.CFNotSet_IsBaldwin = False
                    End If
                    bPrc = wInfo.CF_IsBaldwin
                End If
            End If

            If bPrc Then
                ' The matched door hardware answer itself becomes sType, with key "0" and a fixed
                ' label string as the first argument.
                sType = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sAns1 = String.Empty
                sAns2 = "Hardware - Baldwin Add 2017"
                fVal = DataAccess.LookupPricingAttr(sAns2, "0", sType, sAns1, m_iPriceBookID)
                fPrice = fVal
                ' Stored under "Hardware" on this window's container and logged with window index
                ' l, the counter of this loop.
                pmgc.SetPriceModValue("Hardware", fVal)
                AddPricingHistory("Hardware", fVal, l, -1, CType(-1, SubUnitTypes), -1, "=", 86737, fPrice, False)
            End If
        Next
    End Sub

End Class
