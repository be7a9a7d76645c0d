' Adds a batch of price modifiers to an order in a fixed sequence of passes over its windows,
' mulls and shared wrap settings. Each modifier is gated by a chain of named conditions.
' CustomCondition evaluates each condition lazily and stores the result on the per-item info
' object through a CFNotSet_/CF_ flag pair, so within this method a condition tested in several
' passes is computed at most once per item. When a gate holds, CustomValue computes the amount,
' SetPriceModValue stores it under a label on the unit, sub-unit or common container, and
' AddPricingHistory logs it with its indices. The slab and mull gates instead hand off to
' GeneratePriceMods_PB7_R84830 and GeneratePriceMods_PB7_R84831.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The arrays are parallel by window index: lWinInfos(i), lGaInfos(i), lGlassInfos(i),
    ''' lSlabInfos(i) and m_lUnitPriceMods(i) all describe window i, so iWindowCount must not exceed
    ''' any of their lengths. lMullInfos and m_lMullPriceMods pair up the same way for iMullCount.
    ''' Element 0 of lWinInfos, lGaInfos and lWsInfos is read unconditionally between passes, so
    ''' those three arrays need at least one entry.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S152(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
        ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Both values are Single, so CustomValue results are kept at single precision. dInvSum is
        ' always copied from dAvsaPrice here, so the sum passed to AddPricingHistory equals the
        ' value just set.
        Dim dAvsaPrice, dInvSum As Single
        Dim oWinfo As WindowInfo_PB7 = Nothing
        Dim oPM As PriceModContainer
        Dim oSubPM As PriceModContainer
        Dim oMullInfo As MullInfo_PB7
        Dim oGaInfo As GrilleAppInfo_PB7
        Dim bCondition As Boolean
        ' Starts as Nothing and is carried from one window iteration to the next, because the
        ' window-set lookup only assigns it on a match.
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        Dim i As Integer = 0
        Dim j As Integer

        Dim oSlabInfo As SlabInfo_PB7

        Dim oGlassInfo As GlassInfo_PB7

        Dim oGlassInfo2 As GlassInfo_PB7

        ' First pass: decides, for each slab sub-unit of each window, whether to run the
        ' collection-pricing routine for that slab.
        For i = 0 To iWindowCount - 1
            oPM = m_lUnitPriceMods(i)
            oWinfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            ' Takes the first window set whose Windows collection contains this window. A window
            ' listed in two sets therefore uses the lower-indexed set. If no set matches, oWsInfo
            ' keeps the previous window's value, or Nothing for window 0.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Slab sub-unit j of window i is paired with lSlabInfos(i)(j), so each inner slab
            ' array must be at least as long as that window's slab sub-unit list.
            For j = 0 To oPM.lSubUnits(SubUnitTypes.Slab).Count - 1
                oSubPM = oPM.lSubUnits(SubUnitTypes.Slab)(j)
                oSlabInfo = lSlabInfos(i)(j)
                ' Gate chain: series 39 additionally requires IsMultiSlide to be false, while
                ' other series skip that test. After that, IsSubUnitIncludedSash and then
                ' RunCollectionPricing must both hold. For example, with series 39 and
                ' IsMultiSlide True, bCondition becomes False, and the later two conditions are
                ' never evaluated or cached for that slab.
                bCondition = oSlabInfo.iSeriesID = 39
                If bCondition Then
                    ' CFNotSet_ stays True until the condition has been computed once. Clearing it
                    ' after storing CF_ makes any later test of the same slab reuse the stored
                    ' answer instead of calling CustomCondition again.
                    If oSlabInfo.CFNotSet_IsMultiSlide Then
                        ' Slab conditions are evaluated against the slab's own sub-unit container
                        ' rather than the window's container.
                        oSlabInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oSubPM, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bCondition = Not oSlabInfo.CF_IsMultiSlide
                End If
                If bCondition Then
                    If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oSubPM, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = oSlabInfo.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If oSlabInfo.CFNotSet_RunCollectionPricing Then
                        oSlabInfo.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oSubPM, m_iPriceBookID))
                        oSlabInfo.CFNotSet_RunCollectionPricing = False
                    End If
                    bCondition = oSlabInfo.CF_RunCollectionPricing
                End If

                If bCondition Then
                    ' Receives both the window index i and the slab index j, so the routine can
                    ' address this exact sub-unit.
                    Call GeneratePriceMods_PB7_R84830(oWrap, wrapProps, oWsInfo, oWinfo, oGaInfo, oPM, i, oSubPM, oSlabInfo, j)
                End If

            Next
        Next

        ' Second pass, over mulls. Every mull is tested against window 0's series and uses window
        ' 0's grille and window-set info. The conditions themselves are evaluated on the mull's
        ' own container and cached on its MullInfo. Unlike slabs, mulls have no included-sash
        ' step.
        For i = 0 To iMullCount - 1
            oPM = m_lMullPriceMods(i)
            oMullInfo = lMullInfos(i)
            oWinfo = lWinInfos(0)
            oGaInfo = lGaInfos(0)
            oWsInfo = lWsInfos(0)
            ' Example: if window 0 is series 39 and this mull's IsMultiSlide is False, the result
            ' of RunCollectionPricing alone decides the hand-off. If window 0 is another series,
            ' the IsMultiSlide test is skipped entirely.
            bCondition = oWinfo.iSeriesID = 39
            If bCondition Then
                If oMullInfo.CFNotSet_IsMultiSlide Then
                    oMullInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsMultiSlide = False
                End If
                bCondition = Not oMullInfo.CF_IsMultiSlide
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_RunCollectionPricing Then
                    oMullInfo.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_RunCollectionPricing = False
                End If
                bCondition = oMullInfo.CF_RunCollectionPricing
            End If

            If bCondition Then
                Call GeneratePriceMods_PB7_R84831(oWrap, wrapProps, oWsInfo, oWinfo, oGaInfo, oPM, oMullInfo, i)
            End If

        Next

        ' Third pass: window-level add-ons for panel automation, hardware, glass, bar profile,
        ' finish, labor and wood.
        For i = 0 To iWindowCount - 1
            oPM = m_lUnitPriceMods(i)
            oWinfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Requires the answer to differ from "No" and the question to be visible. Because of
            ' AndAlso, IsVisible is only called when the answer check passes.
            bCondition = oWinfo.QV275_HardwareAccessories_PanelAutomationAnswer <> "No" AndAlso IsVisible(oWinfo.Q275_HardwareAccessories_PanelAutomation)
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnPanelAutomationPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                ' Unit-level entries are logged with the window index and -1 in the sub-unit
                ' index, sub-unit type and remaining slots.
                oPM.SetPriceModValue("Panel Automation", dAvsaPrice)
                AddPricingHistory("Panel Automation", dAvsaPrice, i, -1, -1, -1, "=", 84985, dInvSum, False)

            End If

            ' Computes and caches the window's IsVivante if it is still unset. The hardware,
            ' finish, labor, exterior sticking, interior stops and astragal steps all read this
            ' one cached result.
            If oWinfo.CFNotSet_IsVivante Then
                oWinfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsVivante = False
            End If
            bCondition = oWinfo.CF_IsVivante
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnVivanteHardware", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Hardware", dAvsaPrice)
                AddPricingHistory("Hardware", dAvsaPrice, i, -1, -1, -1, "=", 84986, dInvSum, False)

            End If

            ' Each glass sub-unit j pairs with lGlassInfos(i)(j). IsVivante is evaluated on the
            ' glass sub-unit container and cached on the glass info, separately from the window's
            ' own flag.
            For j = 0 To oPM.lSubUnits(SubUnitTypes.Glass).Count - 1
                oSubPM = oPM.lSubUnits(SubUnitTypes.Glass)(j)
                oGlassInfo = lGlassInfos(i)(j)
                If oGlassInfo.CFNotSet_IsVivante Then
                    oGlassInfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oSubPM, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsVivante = False
                End If
                bCondition = oGlassInfo.CF_IsVivante
                If bCondition Then

                    dAvsaPrice = CustomValue("ReturnVivanteGlass", New CustomPricingValueParam(oSubPM, m_iPriceBookID))
                    dInvSum = dAvsaPrice
                    oSubPM.SetPriceModValue("Glass", dAvsaPrice)
                    ' Sub-unit entries also carry j and SubUnitTypes.Glass, so the history points
                    ' at the exact glass sub-unit.
                    AddPricingHistory("Glass", dAvsaPrice, i, j, SubUnitTypes.Glass, -1, "=", 84987, dInvSum, False)

                End If
            Next

            ' Needs an exact "Custom" answer on the window's grille info and a visible question.
            ' The amount is stored on the window container, not on a grille sub-unit.
            bCondition = oGaInfo.QV276_ga_BarProfileInteriorAnswer = "Custom" AndAlso IsVisible(oGaInfo.Q276_ga_BarProfileInterior)
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnCustomBarProfileInteriorAddonPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Custom Bar Profile-Interior", dAvsaPrice)
                AddPricingHistory("Custom Bar Profile-Interior", dAvsaPrice, i, -1, -1, -1, "=", 84988, dInvSum, False)

            End If

            ' Nothing between the hardware step and this point changes the cached flag, so Finish
            ' Price is added exactly for the windows that received Hardware.
            If oWinfo.CFNotSet_IsVivante Then
                oWinfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsVivante = False
            End If
            bCondition = oWinfo.CF_IsVivante
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnFinishPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Finish Price", dAvsaPrice)
                AddPricingHistory("Finish Price", dAvsaPrice, i, -1, -1, -1, "=", 84989, dInvSum, False)

            End If

            If oWinfo.CFNotSet_IsOtherMilenixItem Then
                oWinfo.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsOtherMilenixItem = False
            End If
            ' Labor and wood are priced only for Vivante units that are not other Milenix
            ' items. When IsOtherMilenixItem holds, IsVivante is not consulted in this step.
            bCondition = Not oWinfo.CF_IsOtherMilenixItem
            If bCondition Then
                If oWinfo.CFNotSet_IsVivante Then
                    oWinfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsVivante = False
                End If
                bCondition = oWinfo.CF_IsVivante
            End If
            If bCondition Then

                ' Labor and Wood share one gate and are set one after the other, so a window gets
                ' both or neither.
                dAvsaPrice = CustomValue("ReturnVivanteLabor", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Labor", dAvsaPrice)
                AddPricingHistory("Labor", dAvsaPrice, i, -1, -1, -1, "=", 84990, dInvSum, False)

                dAvsaPrice = CustomValue("ReturnVivanteWoodPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Wood", dAvsaPrice)
                AddPricingHistory("Wood", dAvsaPrice, i, -1, -1, -1, "=", 84991, dInvSum, False)

            End If

        Next

        ' Resets to element 0 before the order-level step. Wrap conditions are evaluated against
        ' m_CommonPriceMods and cached on wrapProps, independently of every window's flags.
        oWinfo = lWinInfos(0)
        oGaInfo = lGaInfos(0)
        oWsInfo = lWsInfos(0)


        ' The extension jamb requires ExtJambPriceRequired and a wrap-level IsVivante. The wrap's
        ' IsVivante is only computed here when ExtJambPriceRequired holds.
        If wrapProps.CFNotSet_ExtJambPriceRequired Then
            wrapProps.CF_ExtJambPriceRequired = CustomCondition("ExtJambPriceRequired", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_ExtJambPriceRequired = False
        End If
        bCondition = wrapProps.CF_ExtJambPriceRequired
        If bCondition Then
            If wrapProps.CFNotSet_IsVivante Then
                wrapProps.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVivante = False
            End If
            bCondition = wrapProps.CF_IsVivante
        End If
        If bCondition Then

            dAvsaPrice = CustomValue("ReturnVivanteExtensionJambPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dInvSum = dAvsaPrice
            m_CommonPriceMods.SetPriceModValue("Vivante Extension Jamb", dAvsaPrice)
            ' Order-level entries are logged with -1 in all four index slots, unlike unit-level
            ' entries, which carry the window index.
            AddPricingHistory("Vivante Extension Jamb", dAvsaPrice, -1, -1, -1, -1, "=", 84992, dInvSum, False)

        End If

        ' Fourth pass: window-level exterior sticking, color and film, glazing bead and interior
        ' stops add-ons.
        For i = 0 To iWindowCount - 1
            oPM = m_lUnitPriceMods(i)
            oWinfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            If oWinfo.CFNotSet_IsVivante Then
                oWinfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsVivante = False
            End If
            bCondition = oWinfo.CF_IsVivante
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnCustomExtStickArchitDetailAddonPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Custom Exterior Sticking", dAvsaPrice)
                AddPricingHistory("Custom Exterior Sticking", dAvsaPrice, i, -1, -1, -1, "=", 84993, dInvSum, False)

            End If

            ' The gate is (IsForgent and IsRectangle) or (Is4500 and IsSlidingDoor) or (Is4500 and
            ' IsSlidingDoorTransom), and each fallback runs only when everything before it was
            ' false. For example, with Forgent True, Rectangle False, Is4500 True, SlidingDoor
            ' False and Transom True, the result is True.
            If oWinfo.CFNotSet_IsForgent Then
                oWinfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsForgent = False
            End If
            bCondition = oWinfo.CF_IsForgent
            If bCondition Then
                If oWinfo.CFNotSet_IsRectangle Then
                    oWinfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsRectangle = False
                End If
                bCondition = oWinfo.CF_IsRectangle
            End If
            If Not bCondition Then
                If oWinfo.CFNotSet_Is4500 Then
                    oWinfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_Is4500 = False
                End If
                bCondition = oWinfo.CF_Is4500
                If bCondition Then
                    If oWinfo.CFNotSet_IsSlidingDoor Then
                        oWinfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                ' This block is only reached after the previous fallback has run, so Is4500 is
                ' already cached here and only IsSlidingDoorTransom may need a new evaluation.
                If oWinfo.CFNotSet_Is4500 Then
                    oWinfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_Is4500 = False
                End If
                bCondition = oWinfo.CF_Is4500
                If bCondition Then
                    If oWinfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = oWinfo.CF_IsSlidingDoorTransom
                End If
            End If
            If bCondition Then

                ' Base Color, Exterior Film and Exterior Both share one gate, so all three are set
                ' together on the window container.
                dAvsaPrice = CustomValue("ReturnBaseColor", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Base Color", dAvsaPrice)
                AddPricingHistory("Base Color", dAvsaPrice, i, -1, -1, -1, "=", 84994, dInvSum, False)

                dAvsaPrice = CustomValue("ReturnExteriorFilm", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Exterior Film", dAvsaPrice)
                AddPricingHistory("Exterior Film", dAvsaPrice, i, -1, -1, -1, "=", 84995, dInvSum, False)

                dAvsaPrice = CustomValue("ReturnExteriorBoth", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Exterior Both", dAvsaPrice)
                AddPricingHistory("Exterior Both", dAvsaPrice, i, -1, -1, -1, "=", 84996, dInvSum, False)

            End If

            ' The Interior Film gate has the same shape, with the FSC sliding-door variants
            ' swapped in. IsForgent, IsRectangle and Is4500 follow the same path as in the base
            ' color step and reuse its cached results, so only the FSC conditions can trigger new
            ' CustomCondition calls.
            If oWinfo.CFNotSet_IsForgent Then
                oWinfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsForgent = False
            End If
            bCondition = oWinfo.CF_IsForgent
            If bCondition Then
                If oWinfo.CFNotSet_IsRectangle Then
                    oWinfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsRectangle = False
                End If
                bCondition = oWinfo.CF_IsRectangle
            End If
            If Not bCondition Then
                If oWinfo.CFNotSet_Is4500 Then
                    oWinfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_Is4500 = False
                End If
                bCondition = oWinfo.CF_Is4500
                If bCondition Then
                    If oWinfo.CFNotSet_IsFSCSlidingDoor Then
                        oWinfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    bCondition = oWinfo.CF_IsFSCSlidingDoor
                End If
            End If
            If Not bCondition Then
                If oWinfo.CFNotSet_Is4500 Then
                    oWinfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_Is4500 = False
                End If
                bCondition = oWinfo.CF_Is4500
                If bCondition Then
                    If oWinfo.CFNotSet_IsFSCSlidingDoorTransom Then
                        oWinfo.CF_IsFSCSlidingDoorTransom = CustomCondition("IsFSCSlidingDoorTransom", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsFSCSlidingDoorTransom = False
                    End If
                    bCondition = oWinfo.CF_IsFSCSlidingDoorTransom
                End If
            End If
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnInteriorFilm", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Interior Film", dAvsaPrice)
                AddPricingHistory("Interior Film", dAvsaPrice, i, -1, -1, -1, "=", 84997, dInvSum, False)

            End If
            ' Walks the same lGlassInfos(i)(j) objects as the Vivante glass step, so that step's
            ' cached IsVivante decides which glass sub-units get a Custom Glazing Bead.
            For j = 0 To oPM.lSubUnits(SubUnitTypes.Glass).Count - 1
                oSubPM = oPM.lSubUnits(SubUnitTypes.Glass)(j)
                oGlassInfo2 = lGlassInfos(i)(j)
                If oGlassInfo2.CFNotSet_IsVivante Then
                    oGlassInfo2.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oSubPM, m_iPriceBookID))
                    oGlassInfo2.CFNotSet_IsVivante = False
                End If
                bCondition = oGlassInfo2.CF_IsVivante
                If bCondition Then

                    dAvsaPrice = CustomValue("ReturnCustGlazingBeadArchitectDetailListAddonPrice", New CustomPricingValueParam(oSubPM, m_iPriceBookID))
                    dInvSum = dAvsaPrice
                    oSubPM.SetPriceModValue("Custom Glazing Bead", dAvsaPrice)
                    AddPricingHistory("Custom Glazing Bead", dAvsaPrice, i, j, SubUnitTypes.Glass, -1, "=", 84998, dInvSum, False)

                End If
            Next

            ' Uses the window's cached IsVivante, so Custom Interior Stops goes to the same
            ' windows as Custom Exterior Sticking.
            If oWinfo.CFNotSet_IsVivante Then
                oWinfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsVivante = False
            End If
            bCondition = oWinfo.CF_IsVivante
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnCustIntStopsArchitectDetailListAddonPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Custom Interior Stops", dAvsaPrice)
                AddPricingHistory("Custom Interior Stops", dAvsaPrice, i, -1, -1, -1, "=", 84999, dInvSum, False)

            End If

        Next

        ' The wrap's IsVivante is already cached here if ExtJambPriceRequired held in the
        ' extension jamb step. Otherwise it is first computed here against m_CommonPriceMods.
        oWinfo = lWinInfos(0)
        oGaInfo = lGaInfos(0)
        oWsInfo = lWsInfos(0)


        If wrapProps.CFNotSet_IsVivante Then
            wrapProps.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVivante = False
        End If
        bCondition = wrapProps.CF_IsVivante
        If bCondition Then

            dAvsaPrice = CustomValue("ReturnCustIntMullArchitecturalDetailListAddPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dInvSum = dAvsaPrice
            m_CommonPriceMods.SetPriceModValue("Custom Interior Mull Casing", dAvsaPrice)
            AddPricingHistory("Custom Interior Mull Casing", dAvsaPrice, -1, -1, -1, -1, "=", 85000, dInvSum, False)

        End If

        ' Final pass: adds Custom Astragal to each window whose cached IsVivante holds, using the
        ' same flag as the earlier window-level Vivante steps.
        For i = 0 To iWindowCount - 1
            oPM = m_lUnitPriceMods(i)
            oWinfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            If oWinfo.CFNotSet_IsVivante Then
                oWinfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                oWinfo.CFNotSet_IsVivante = False
            End If
            bCondition = oWinfo.CF_IsVivante
            If bCondition Then

                dAvsaPrice = CustomValue("ReturnCustomAstragalArchitecturalDetailPrice", New CustomPricingValueParam(oPM, m_iPriceBookID))
                dInvSum = dAvsaPrice
                oPM.SetPriceModValue("Custom Astragal", dAvsaPrice)
                AddPricingHistory("Custom Astragal", dAvsaPrice, i, -1, -1, -1, "=", 85001, dInvSum, False)

            End If

        Next

    End Sub


End Class
