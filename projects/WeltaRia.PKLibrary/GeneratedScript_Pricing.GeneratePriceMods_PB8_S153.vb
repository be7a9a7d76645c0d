' Adds price modifiers for window units, their slab and glass sub-units, mulls and the shared
' wrap. Each step asks a chain of named custom conditions and, when the chain holds, fetches a
' named custom value, stores it on the matching PriceModContainer and writes a pricing-history
' entry. Each condition result is kept on its info object in a CF_ field, with a paired CFNotSet_
' flag. Within this method, that means a condition such as IsVivante goes through CustomCondition
' at most once per item, however many steps read it. The containers come from m_lUnitPriceMods,
' m_lMullPriceMods and m_CommonPriceMods, which must line up by index with the info arrays passed
' in. Slab and mull collection pricing is handed to GeneratePriceMods_PB8_R86555 and
' GeneratePriceMods_PB8_R86556.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Runs its passes in a fixed order: slab collection pricing per unit, collection pricing per
    ''' mull, a first group of unit and glass add-ons, the common extension jamb, a second group of
    ''' unit and glass add-ons, the common mull casing, and last the astragal for each unit. The
    ''' three counts bound the loops and must not exceed the lengths of the arrays they index. The
    ''' wrap-level steps always read index 0 of lWinInfos, lGaInfos and lWsInfos, so each of those
    ''' arrays needs at least one element.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S153(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' fltTreatedPrice is copied from fltPrice before every history call, so each entry records
        ' the same value as both the raw and the treated price.
        Dim fltPrice, fltTreatedPrice As Single
        Dim ga As GrilleAppInfo_PB8 = Nothing
        Dim lgaInfo As PriceModContainer = Nothing
        Dim mullInfoPMC As PriceModContainer = Nothing
        Dim lMullInfo As MullInfo_PB8 = Nothing
        ' Nothing converts to False for a Boolean; each pricing step assigns bCondition afresh
        ' before its first read, so a result never carries over from one step to the next.
        Dim bCondition As Boolean = Nothing
        Dim winPMC As PriceModContainer = Nothing
        Dim wininfo As WindowInfo_PB8 = Nothing
        ' wsinfo is only reassigned when a window set containing the unit's window is found; for a
        ' window that no set contains, it keeps the set found for an earlier unit, or Nothing if
        ' none was found yet.
        Dim wsinfo As WindowSetInfo_PB8 = Nothing
        Dim i As Integer = 0
        ' First pass: for each unit, decides for each slab sub-unit whether collection pricing
        ' runs.
        For i = 0 To iWindowCount - 1
            ' The unit's container, window info and grille info are read from three separate
            ' arrays by the same index, so the arrays must be ordered alike.
            winPMC = m_lUnitPriceMods(i)

            wininfo = lWinInfos(i)

            ga = lGaInfos(i)

            Dim idx As Integer = 0
            ' Takes the first window set whose Windows collection holds this unit's window. With n
            ' sets and m units, one pass can make up to n times m Contains calls, and the same
            ' search is repeated in each of the four unit loops.
            For idx = 0 To iWindowsetCount - 1
                If lWsInfos(idx).windowSet.Windows.Contains(wininfo.oWindow) Then
                    wsinfo = lWsInfos(idx)

                    Exit For
                End If
            Next
            Dim sl As Integer = 0
            ' Slab sub-units are paired with lSlabInfos(i)(sl) by position, so the slab row for
            ' unit i needs at least as many entries as the container has slab sub-units.
            For sl = 0 To winPMC.lSubUnits(SubUnitTypes.Slab).Count - 1

                lgaInfo = winPMC.lSubUnits(SubUnitTypes.Slab)(sl)

                Dim slabInfoItem As SlabInfo_PB8 = lSlabInfos(i)(sl)

                ' The chain has three links: a series 39 slab must not be multi-slide, then the
                ' slab must be a sub-unit included sash, then RunCollectionPricing must hold. For
                ' any other series the multi-slide link is skipped. Example: a series 39 slab with
                ' IsMultiSlide true leaves bCondition False, so the two later conditions are
                ' neither evaluated nor cached.
                bCondition = slabInfoItem.iSeriesID = 39
                If bCondition Then
                    ' CFNotSet_ means no result is cached yet. After one CustomCondition call, the
                    ' result is kept in CF_IsMultiSlide and the flag is cleared, so later reads
                    ' reuse it.
                    If slabInfoItem.CFNotSet_IsMultiSlide Then
                        ' The condition is evaluated against the slab's own container, not the
                        ' unit's, together with the price book in m_iPriceBookID.
                        slabInfoItem.CF_IsMultiSlide = CustomCondition("IsMultiSlide", _
                            New CustomPricingConditionParam(lgaInfo, m_iPriceBookID))
                        slabInfoItem.CFNotSet_IsMultiSlide = False
                    End If
                    bCondition = Not slabInfoItem.CF_IsMultiSlide
                End If

                If bCondition Then
                    If slabInfoItem.CFNotSet_IsSubUnitIncludedSash Then
                        slabInfoItem.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", _
                            New CustomPricingConditionParam(lgaInfo, m_iPriceBookID))
                        slabInfoItem.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = slabInfoItem.CF_IsSubUnitIncludedSash
                End If

                If bCondition Then
                    If slabInfoItem.CFNotSet_RunCollectionPricing Then
                        slabInfoItem.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", _
                            New CustomPricingConditionParam(lgaInfo, m_iPriceBookID))
                        slabInfoItem.CFNotSet_RunCollectionPricing = False
                    End If
                    bCondition = slabInfoItem.CF_RunCollectionPricing
                End If

                If bCondition Then
                    ' Passes both the unit index and the slab index along with the slab container
                    ' and its info, so the collection pricing can address this one slab.
                    GeneratePriceMods_PB8_R86555(oWrap, wrapProps, wsinfo, wininfo, ga, winPMC, i, lgaInfo, slabInfoItem, sl)
                End If
            Next
        Next

        Dim iMull As Integer = 0
        ' Second pass: one collection-pricing decision per mull, made on the mull's own container
        ' and its own cached conditions.
        For iMull = 0 To iMullCount - 1

            mullInfoPMC = m_lMullPriceMods(iMull)

            lMullInfo = lMullInfos(iMull)

            ' Every mull is paired with the first unit, its grille info and the first window set,
            ' not with the units it joins.
            wininfo = lWinInfos(0)

            ga = lGaInfos(0)

            wsinfo = lWsInfos(0)


            ' The series test reads the first unit's series, so every mull takes the multi-slide
            ' link when unit 0 is series 39. Mulls have no sash link: a mull that is not
            ' multi-slide goes straight to RunCollectionPricing.
            bCondition = wininfo.iSeriesID = 39
            If bCondition Then
                If lMullInfo.CFNotSet_IsMultiSlide Then
                    lMullInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", _
                        New CustomPricingConditionParam(mullInfoPMC, m_iPriceBookID))
                    lMullInfo.CFNotSet_IsMultiSlide = False
                End If
                bCondition = Not lMullInfo.CF_IsMultiSlide
            End If

            If bCondition Then
                If lMullInfo.CFNotSet_RunCollectionPricing Then
                    lMullInfo.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", _
                        New CustomPricingConditionParam(mullInfoPMC, m_iPriceBookID))
                    lMullInfo.CFNotSet_RunCollectionPricing = False
                End If
                bCondition = lMullInfo.CF_RunCollectionPricing
            End If

            If bCondition Then
                GeneratePriceMods_PB8_R86556(oWrap, wrapProps, wsinfo, wininfo, ga, mullInfoPMC, lMullInfo, iMull)
            End If
        Next

        ' Third pass: unit and glass add-ons. Each price is written with SetPriceModValue under a
        ' fixed name and logged with its own fixed history id, in the order shown.
        For i = 0 To iWindowCount - 1

            winPMC = m_lUnitPriceMods(i)

            wininfo = lWinInfos(i)

            ga = lGaInfos(i)

            Dim idx As Integer = 0
            For idx = 0 To iWindowsetCount - 1
                If lWsInfos(idx).windowSet.Windows.Contains(wininfo.oWindow) Then
                    wsinfo = lWsInfos(idx)

                    Exit For
                End If
            Next
            ' Panel automation is priced for any answer other than No, provided its question is
            ' visible.
            bCondition = wininfo.QV275_HardwareAccessories_PanelAutomationAnswer <> "No" AndAlso IsVisible(wininfo.Q275_HardwareAccessories_PanelAutomation)
            If bCondition Then
                fltPrice = CustomValue("ReturnPanelAutomationPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                ' Overwrites the unit container's Panel Automation mod. The history call passes -1
                ' in the sub-unit positions because this price belongs to the unit as a whole.
                winPMC.SetPriceModValue("Panel Automation", fltPrice)
                AddPricingHistory("Panel Automation", fltPrice, i, -1, -1, -1, "=", 86710, fltTreatedPrice, False)
            End If


            ' IsVivante is computed here only if it is not cached yet. The Finish Price, Labor,
            ' Exterior Sticking, Interior Stops and Astragal steps then read the same stored
            ' result.
            If wininfo.CFNotSet_IsVivante Then
                wininfo.CF_IsVivante = CustomCondition("IsVivante", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsVivante = False
            End If
            bCondition = wininfo.CF_IsVivante

            If bCondition Then
                fltPrice = CustomValue("ReturnVivanteHardware", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Hardware", fltPrice)
                AddPricingHistory("Hardware", fltPrice, i, -1, -1, -1, "=", 86711, fltTreatedPrice, False)
            End If


            Dim iGlass As Integer = 0
            ' Each glass sub-unit is priced on its own container, paired by position with
            ' lGlassInfos(i).
            For iGlass = 0 To winPMC.lSubUnits(SubUnitTypes.Glass).Count - 1

                lgaInfo = winPMC.lSubUnits(SubUnitTypes.Glass)(iGlass)

                Dim glassInfoItem As GlassInfo_PB8 = lGlassInfos(i)(iGlass)

                ' Glass infos keep their own IsVivante cache, apart from the unit's, because here
                ' the condition is evaluated against the glass container.
                If glassInfoItem.CFNotSet_IsVivante Then
                    glassInfoItem.CF_IsVivante = CustomCondition("IsVivante", _
                        New CustomPricingConditionParam(lgaInfo, m_iPriceBookID))
                    glassInfoItem.CFNotSet_IsVivante = False
                End If
                bCondition = glassInfoItem.CF_IsVivante

                If bCondition Then
                    fltPrice = CustomValue("ReturnVivanteGlass", _
                        New CustomPricingValueParam(lgaInfo, m_iPriceBookID))
                    fltTreatedPrice = fltPrice
                    lgaInfo.SetPriceModValue("Glass", fltPrice)
                    ' A glass entry carries the glass index and SubUnitTypes.Glass, unlike the
                    ' unit-level entries that pass -1 there.
                    AddPricingHistory("Glass", fltPrice, i, iGlass, SubUnitTypes.Glass, _
                        -1, "=", 86712, fltTreatedPrice, False)
                End If
            Next

            ' The test reads the unit's grille info. The add-on applies only when the interior bar
            ' profile answer is Custom and its question is visible, but the price is still stored
            ' on the unit's container.
            bCondition = ga.QV276_ga_BarProfileInteriorAnswer = "Custom" AndAlso IsVisible(ga.Q276_ga_BarProfileInterior)
            If bCondition Then
                fltPrice = CustomValue("ReturnCustomBarProfileInteriorAddonPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Custom Bar Profile-Interior", fltPrice)
                AddPricingHistory("Custom Bar Profile-Interior", fltPrice, i, -1, -1, -1, "=", 86713, fltTreatedPrice, False)
            End If


            ' The result was cached in the Hardware step above, so this check only reads
            ' CF_IsVivante.
            If wininfo.CFNotSet_IsVivante Then
                wininfo.CF_IsVivante = CustomCondition("IsVivante", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsVivante = False
            End If
            bCondition = wininfo.CF_IsVivante

            If bCondition Then
                fltPrice = CustomValue("ReturnFinishPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Finish Price", fltPrice)
                AddPricingHistory("Finish Price", fltPrice, i, -1, -1, -1, "=", 86714, fltTreatedPrice, False)
            End If


            ' Labor and Wood are priced only for Vivante units that are not other Milenix items.
            ' IsVivante is checked only when the Milenix test passes.
            If wininfo.CFNotSet_IsOtherMilenixItem Then
                ' IsOtherMilenixItem is evaluated and cached for every unit, including units that
                ' later fail IsVivante.
                wininfo.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsOtherMilenixItem = False
            End If
            bCondition = Not wininfo.CF_IsOtherMilenixItem

            If bCondition Then
                If wininfo.CFNotSet_IsVivante Then
                    wininfo.CF_IsVivante = CustomCondition("IsVivante", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_IsVivante = False
                End If
                bCondition = wininfo.CF_IsVivante
            End If

            ' One condition covers both prices: Labor is set first, then Wood, each with its own
            ' history entry.
            If bCondition Then
                fltPrice = CustomValue("ReturnVivanteLabor", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Labor", fltPrice)
                AddPricingHistory("Labor", fltPrice, i, -1, -1, -1, "=", 86715, fltTreatedPrice, False)
                fltPrice = CustomValue("ReturnVivanteWoodPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Wood", fltPrice)
                AddPricingHistory("Wood", fltPrice, i, -1, -1, -1, "=", 86716, fltTreatedPrice, False)
            End If

        Next

        ' Wrap-level step: the shared locals are reset to the first unit, grille info and window
        ' set. The conditions are evaluated against m_CommonPriceMods and cached on wrapProps.
        wininfo = lWinInfos(0)
        ga = lGaInfos(0)
        wsinfo = lWsInfos(0)


        ' The wrap's IsVivante is asked only when ExtJambPriceRequired holds, so it may stay
        ' uncomputed until the mull casing step.
        If wrapProps.CFNotSet_ExtJambPriceRequired Then
            wrapProps.CF_ExtJambPriceRequired = CustomCondition("ExtJambPriceRequired", _
                New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_ExtJambPriceRequired = False
        End If
        bCondition = wrapProps.CF_ExtJambPriceRequired

        If bCondition Then
            If wrapProps.CFNotSet_IsVivante Then
                wrapProps.CF_IsVivante = CustomCondition("IsVivante", _
                    New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVivante = False
            End If
            bCondition = wrapProps.CF_IsVivante
        End If

        If bCondition Then
            fltPrice = CustomValue("ReturnVivanteExtensionJambPrice", _
                New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            fltTreatedPrice = fltPrice
            m_CommonPriceMods.SetPriceModValue("Vivante Extension Jamb", fltPrice)
            ' Passes -1 in every index position because this price is tied to no unit or sub-unit.
            AddPricingHistory("Vivante Extension Jamb", fltPrice, -1, -1, -1, -1, "=", 86717, fltTreatedPrice, False)
        End If


        Dim iUnit As Integer = 0
        ' Fourth pass: exterior sticking, color and film prices, glazing bead and interior stops
        ' for each unit.
        For iUnit = 0 To iWindowCount - 1

            winPMC = m_lUnitPriceMods(iUnit)

            wininfo = lWinInfos(iUnit)

            ga = lGaInfos(iUnit)

            Dim idx As Integer = 0
            For idx = 0 To iWindowsetCount - 1
                If lWsInfos(idx).windowSet.Windows.Contains(wininfo.oWindow) Then
                    wsinfo = lWsInfos(idx)

                    Exit For
                End If
            Next
            If wininfo.CFNotSet_IsVivante Then
                wininfo.CF_IsVivante = CustomCondition("IsVivante", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsVivante = False
            End If
            bCondition = wininfo.CF_IsVivante

            If bCondition Then
                fltPrice = CustomValue("ReturnCustomExtStickArchitDetailAddonPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Custom Exterior Sticking", fltPrice)
                AddPricingHistory("Custom Exterior Sticking", fltPrice, iUnit, -1, -1, -1, "=", 86718, fltTreatedPrice, False)
            End If


            ' Base Color and the two exterior film prices apply when any of three pairs holds:
            ' Forgent and Rectangle, 4500 and SlidingDoor, or 4500 and SlidingDoorTransom. Each If
            ' Not bCondition block is entered only while no earlier pair has matched.
            If wininfo.CFNotSet_IsForgent Then
                wininfo.CF_IsForgent = CustomCondition("IsForgent", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsForgent = False
            End If
            bCondition = wininfo.CF_IsForgent

            If bCondition Then
                If wininfo.CFNotSet_IsRectangle Then
                    wininfo.CF_IsRectangle = CustomCondition("IsRectangle", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_IsRectangle = False
                End If
                bCondition = wininfo.CF_IsRectangle
            End If

            ' Example: Forgent true and Rectangle false leave bCondition False, so Is4500 is
            ' asked. If Is4500 is true and IsSlidingDoor is false, the next block reuses the
            ' cached Is4500 and tries IsSlidingDoorTransom. If Forgent and Rectangle are both
            ' true, neither 4500 block runs.
            If Not bCondition Then
                If wininfo.CFNotSet_Is4500 Then
                    wininfo.CF_Is4500 = CustomCondition("Is4500", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_Is4500 = False
                End If
                bCondition = wininfo.CF_Is4500
                If bCondition Then
                    If wininfo.CFNotSet_IsSlidingDoor Then
                        wininfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                            New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        wininfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = wininfo.CF_IsSlidingDoor
                End If
            End If

            If Not bCondition Then
                If wininfo.CFNotSet_Is4500 Then
                    wininfo.CF_Is4500 = CustomCondition("Is4500", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_Is4500 = False
                End If
                bCondition = wininfo.CF_Is4500
                If bCondition Then
                    If wininfo.CFNotSet_IsSlidingDoorTransom Then
                        wininfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", _
                            New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        wininfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = wininfo.CF_IsSlidingDoorTransom
                End If
            End If

            ' Base Color, Exterior Film and Exterior Both share one condition and are set in that
            ' order.
            If bCondition Then
                fltPrice = CustomValue("ReturnBaseColor", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Base Color", fltPrice)
                AddPricingHistory("Base Color", fltPrice, iUnit, -1, -1, -1, "=", 86719, fltTreatedPrice, False)
                fltPrice = CustomValue("ReturnExteriorFilm", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Exterior Film", fltPrice)
                AddPricingHistory("Exterior Film", fltPrice, iUnit, -1, -1, -1, "=", 86720, fltTreatedPrice, False)
                fltPrice = CustomValue("ReturnExteriorBoth", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Exterior Both", fltPrice)
                AddPricingHistory("Exterior Both", fltPrice, iUnit, -1, -1, -1, "=", 86721, fltTreatedPrice, False)
            End If

            ' Interior Film uses the same Forgent and Rectangle pair, then the FSC sliding door
            ' variants in place of the plain ones. Any of Forgent, Rectangle or Is4500 already
            ' evaluated for Base Color is read from the cache.
            If wininfo.CFNotSet_IsForgent Then
                wininfo.CF_IsForgent = CustomCondition("IsForgent", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsForgent = False
            End If
            bCondition = wininfo.CF_IsForgent

            If bCondition Then
                If wininfo.CFNotSet_IsRectangle Then
                    wininfo.CF_IsRectangle = CustomCondition("IsRectangle", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_IsRectangle = False
                End If
                bCondition = wininfo.CF_IsRectangle
            End If

            If Not bCondition Then
                If wininfo.CFNotSet_Is4500 Then
                    wininfo.CF_Is4500 = CustomCondition("Is4500", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_Is4500 = False
                End If
                bCondition = wininfo.CF_Is4500
                If bCondition Then
                    If wininfo.CFNotSet_IsFSCSlidingDoor Then
                        wininfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", _
                            New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        wininfo.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    bCondition = wininfo.CF_IsFSCSlidingDoor
                End If
            End If

            If Not bCondition Then
                If wininfo.CFNotSet_Is4500 Then
                    wininfo.CF_Is4500 = CustomCondition("Is4500", _
                        New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    wininfo.CFNotSet_Is4500 = False
                End If
                bCondition = wininfo.CF_Is4500
                If bCondition Then
                    If wininfo.CFNotSet_IsFSCSlidingDoorTransom Then
                        wininfo.CF_IsFSCSlidingDoorTransom = CustomCondition("IsFSCSlidingDoorTransom", _
                            New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        wininfo.CFNotSet_IsFSCSlidingDoorTransom = False
                    End If
                    bCondition = wininfo.CF_IsFSCSlidingDoorTransom
                End If
            End If

            If bCondition Then
                fltPrice = CustomValue("ReturnInteriorFilm", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Interior Film", fltPrice)
                AddPricingHistory("Interior Film", fltPrice, iUnit, -1, -1, -1, "=", 86722, fltTreatedPrice, False)
            End If


            Dim iGlass As Integer = 0
            ' Pairs glass items the same way as the earlier glass loop, so any glass IsVivante
            ' result cached there is reused without a new condition call.
            For iGlass = 0 To winPMC.lSubUnits(SubUnitTypes.Glass).Count - 1

                lgaInfo = winPMC.lSubUnits(SubUnitTypes.Glass)(iGlass)

                Dim glassInfoItem As GlassInfo_PB8 = lGlassInfos(iUnit)(iGlass)

                If glassInfoItem.CFNotSet_IsVivante Then
                    glassInfoItem.CF_IsVivante = CustomCondition("IsVivante", _
                        New CustomPricingConditionParam(lgaInfo, m_iPriceBookID))
                    glassInfoItem.CFNotSet_IsVivante = False
                End If
                bCondition = glassInfoItem.CF_IsVivante

                If bCondition Then
                    fltPrice = CustomValue("ReturnCustGlazingBeadArchitectDetailListAddonPrice", _
                        New CustomPricingValueParam(lgaInfo, m_iPriceBookID))
                    fltTreatedPrice = fltPrice
                    lgaInfo.SetPriceModValue("Custom Glazing Bead", fltPrice)
                    ' Logged per glass item with its index, like the glass price in the previous
                    ' pass.
                    AddPricingHistory("Custom Glazing Bead", fltPrice, iUnit, iGlass, SubUnitTypes.Glass, _
                        -1, "=", 86723, fltTreatedPrice, False)
                End If
            Next

            If wininfo.CFNotSet_IsVivante Then
                wininfo.CF_IsVivante = CustomCondition("IsVivante", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsVivante = False
            End If
            bCondition = wininfo.CF_IsVivante

            If bCondition Then
                fltPrice = CustomValue("ReturnCustIntStopsArchitectDetailListAddonPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Custom Interior Stops", fltPrice)
                AddPricingHistory("Custom Interior Stops", fltPrice, iUnit, -1, -1, -1, "=", 86724, fltTreatedPrice, False)
            End If


        Next

        ' Second wrap-level step: the Custom Interior Mull Casing price depends only on the wrap's
        ' IsVivante, which is computed here if the extension jamb chain did not reach it.
        wininfo = lWinInfos(0)
        ga = lGaInfos(0)
        wsinfo = lWsInfos(0)


        If wrapProps.CFNotSet_IsVivante Then
            wrapProps.CF_IsVivante = CustomCondition("IsVivante", _
                New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVivante = False
        End If
        bCondition = wrapProps.CF_IsVivante

        If bCondition Then
            fltPrice = CustomValue("ReturnCustIntMullArchitecturalDetailListAddPrice", _
                New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            fltTreatedPrice = fltPrice
            m_CommonPriceMods.SetPriceModValue("Custom Interior Mull Casing", fltPrice)
            AddPricingHistory("Custom Interior Mull Casing", fltPrice, -1, -1, -1, -1, "=", 86725, fltTreatedPrice, False)
        End If


        Dim iWin As Integer = 0
        ' Last pass: sets Custom Astragal for each unit, after every other unit price in this
        ' method has been written.
        For iWin = 0 To iWindowCount - 1

            winPMC = m_lUnitPriceMods(iWin)

            wininfo = lWinInfos(iWin)

            ga = lGaInfos(iWin)

            Dim idx As Integer = 0
            For idx = 0 To iWindowsetCount - 1
                If lWsInfos(idx).windowSet.Windows.Contains(wininfo.oWindow) Then
                    wsinfo = lWsInfos(idx)

                    Exit For
                End If
            Next
            If wininfo.CFNotSet_IsVivante Then
                wininfo.CF_IsVivante = CustomCondition("IsVivante", _
                    New CustomPricingConditionParam(winPMC, m_iPriceBookID))
                wininfo.CFNotSet_IsVivante = False
            End If
            bCondition = wininfo.CF_IsVivante

            If bCondition Then
                fltPrice = CustomValue("ReturnCustomAstragalArchitecturalDetailPrice", _
                    New CustomPricingValueParam(winPMC, m_iPriceBookID))
                fltTreatedPrice = fltPrice
                winPMC.SetPriceModValue("Custom Astragal", fltPrice)
                AddPricingHistory("Custom Astragal", fltPrice, iWin, -1, -1, -1, "=", 86726, fltTreatedPrice, False)
            End If


        Next

    End Sub

End Class
