' Sets material and species price modifiers for one wrapping of windows, mulls and glass subunits.
' The work alternates between per-window loops over m_lUnitPriceMods, common-level steps on
' m_CommonPriceMods, and one loop over m_lMullPriceMods, in a fixed order. Along that order the
' history ids rise from 87643 to 87668. Each rule first settles a chain of named conditions. Each
' CustomCondition result is cached on the matching info object through its CFNotSet_/CF_ pair, so
' a condition already settled for that object is read back instead of evaluated again. When a rule
' passes, CustomValue supplies the price, which is stored under a modifier name and logged with
' AddPricingHistory.
Option Strict Off
Imports System
Imports ZALDETIA.Language

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The per-window collections m_lUnitPriceMods, lWinInfos, lGaInfos and lGlassInfos must hold
    ''' at least iWindowCount entries, and m_lMullPriceMods and lMullInfos at least iMullCount.
    ''' lWinInfos, lGaInfos and lWsInfos are also read at index 0 even when the counts are zero, so
    ''' each needs at least one element. lWsInfos must hold iWindowsetCount entries for the
    ''' window-set search.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S138(ByVal iWindowCount As Integer _
            , ByVal iMullCount As Integer _
            , ByVal iWindowsetCount As Integer _
            , ByVal oWrap As AVSAWrapping _
            , ByVal wrapProps As WrapInfo_PB8 _
            , ByVal lWsInfos() As WindowSetInfo_PB8 _
            , ByVal lMullInfos() As MullInfo_PB8 _
            , ByVal lWinInfos() As WindowInfo_PB8 _
            , ByVal lGaInfos() As GrilleAppInfo_PB8 _
            , ByVal lGlassInfos()() As GlassInfo_PB8 _
            , ByVal lSlabInfos()() As SlabInfo_PB8 _
            , ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' lOrigPrice holds what CustomValue returns, and lNewPrice is set equal to it before every
        ' AddPricingHistory call, so each history entry records the same value as both original
        ' and new price.
        Dim lOrigPrice As Single
        Dim lNewPrice As Single

        Dim oPMC As PriceModContainer 'temp price container
        Dim iCounter As Integer 'for use in loop structures, and other temp things
        Dim oMullInfo As MullInfo_PB8
        ' Container for the current glass subunit, taken from the window container's subunit list
        ' under the GLASS key; glass conditions and the glazing bead price are evaluated against
        ' it rather than the window.
        Dim oPMCSU As PriceModContainer

        ' Shared gate for every rule. An AND chain tests the next condition only while the gate is
        ' True; an OR chain tests the next one only while it is False.
        Dim bDoPricing As Boolean

        Dim oWinInfo As WindowInfo_PB8
        ' Starts as Nothing, so if the first window of the first loop matches no window set,
        ' oWsInfo is Nothing for that window.
        oWinInfo = Nothing
        Dim oWsInfo As WindowSetInfo_PB8
        oWsInfo = Nothing
        Dim oGaInfo As GrilleAppInfo_PB8

        Dim iWindowIndex, iSubUnitIndex, iMullIndex As Integer
        Dim oGlassInfo As GlassInfo_PB8
        Dim iMyWsIndex As Integer
        'Window Loop
        For iWindowIndex = 0 To iWindowCount - 1 Step 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed in parallel by iWindowIndex, so
            ' entry i of each must describe the same window.
            oPMC = m_lUnitPriceMods.Item(iWindowIndex)
            oWinInfo = lWinInfos(iWindowIndex)

            oGaInfo = lGaInfos(iWindowIndex)
            'this code is to determine what wsInfo goes with this window
            'we need the wsInfo for checking the grid type
            'if the window isn't part of a windowset, it doesn't have a wsInfo (besides 0)
            For iMyWsIndex = 0 To iWindowsetCount - 1 Step 1
                ' Takes the first window set whose Windows collection contains this window's
                ' oWindow; Exit For stops at that match. With no match, oWsInfo keeps its earlier
                ' value, which is the previous window's set or whatever the last reset assigned.
                If lWsInfos(iMyWsIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iMyWsIndex)
                    Exit For
                End If
            Next iMyWsIndex
            ' The bound comes from the window's GLASS subunit list, and lGlassInfos(iWindowIndex)
            ' is indexed by the same position, so that inner array needs at least as many entries
            ' as the window has glass subunits.
            For iSubUnitIndex = 0 To oPMC.lSubUnits(WeltaRia.SubUnitTypes.GLASS).Count - 1 Step 1
                oPMCSU = oPMC.lSubUnits(WeltaRia.SubUnitTypes.GLASS).Item(iSubUnitIndex)
                oGlassInfo = lGlassInfos(iWindowIndex)(iSubUnitIndex)

                ' Cached on the glass info, per subunit; once CFNotSet_IsCompleteUnit is cleared,
                ' later reads use CF_IsCompleteUnit without calling CustomCondition again.
                If oGlassInfo.CFNotSet_IsCompleteUnit Then
                    oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMCSU, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsCompleteUnit = False
                End If
                bDoPricing = oGlassInfo.CF_IsCompleteUnit
                ' OR chain: IsLooseSash is evaluated, and its cache filled, only when
                ' IsCompleteUnit is False, so a complete unit leaves CFNotSet_IsLooseSash
                ' untouched.
                If Not bDoPricing Then
                    If oGlassInfo.CFNotSet_IsLooseSash Then
                        oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMCSU, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseSash = False
                    End If
                    bDoPricing = oGlassInfo.CF_IsLooseSash
                End If
                If bDoPricing Then
                    ' The history call passes the window index, subunit index and GLASS type, so
                    ' this entry can be traced to one pane of one window.
                    lOrigPrice = CustomValue("ReturnGlazingBeadMaterialPrice", New CustomPricingValueParam(oPMCSU, m_iPriceBookID))
                    lNewPrice = lOrigPrice
                    oPMCSU.SetPriceModValue("Glazing Bead Material", lOrigPrice)
                    AddPricingHistory("Glazing Bead Material", lOrigPrice, iWindowIndex, iSubUnitIndex, WeltaRia.SubUnitTypes.GLASS, , , 87643, lNewPrice)
                End If
            Next iSubUnitIndex

            ' The first Xjmb rule is an AND chain: not bow/bay, not component-parts extension
            ' jambs, subunit-included frame, and not MultiWideXjmbPricing. Each later condition is
            ' evaluated only if the earlier ones passed, so for a bow/bay window none of the other
            ' three is settled here.
            If oWinInfo.CFNotSet_IsBowBay Then
                oWinInfo.CF_IsBowBay = CustomCondition("IsBowBay", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsBowBay = False
            End If
            bDoPricing = Not oWinInfo.CF_IsBowBay
            If bDoPricing Then
                If oWinInfo.CFNotSet_IsComponentPartsExtensionJambs Then
                    oWinInfo.CF_IsComponentPartsExtensionJambs = CustomCondition("IsComponentPartsExtensionJambs", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsExtensionJambs = False
                End If
                bDoPricing = Not oWinInfo.CF_IsComponentPartsExtensionJambs
            End If
            If bDoPricing Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bDoPricing = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bDoPricing Then
                If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                    oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_MultiWideXjmbPricing = False
                End If
                bDoPricing = Not oWinInfo.CF_MultiWideXjmbPricing
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnXjmbMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Xjmb Material", lOrigPrice)
                AddPricingHistory("Xjmb Material", lOrigPrice, iWindowIndex, , , , , 87644, lNewPrice)
            End If

            ' The second Xjmb rule needs IsFirstOfMultiWideCS, IsSubUnitIncludedFrame and
            ' MultiWideXjmbPricing all True. The first rule requires MultiWideXjmbPricing to be
            ' False and this one requires it True, so a window logs at most one of ids 87644 and
            ' 87645.
            If oWinInfo.CFNotSet_IsFirstOfMultiWideCS Then
                oWinInfo.CF_IsFirstOfMultiWideCS = CustomCondition("IsFirstOfMultiWideCS", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsFirstOfMultiWideCS = False
            End If
            bDoPricing = oWinInfo.CF_IsFirstOfMultiWideCS
            If bDoPricing Then
                ' May already be cached by the first rule. Example: when IsBowBay is True the
                ' first chain stops at its first step, so for a first-of-multi-wide window
                ' IsSubUnitIncludedFrame is first evaluated here.
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bDoPricing = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bDoPricing Then
                If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                    oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_MultiWideXjmbPricing = False
                End If
                bDoPricing = oWinInfo.CF_MultiWideXjmbPricing
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnXjmbMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Xjmb Material", lOrigPrice)
                AddPricingHistory("Xjmb Material", lOrigPrice, iWindowIndex, , , , , 87645, lNewPrice)
            End If
        Next iWindowIndex

        '-------------- End Unit Level Pricing Mods ------------------

        'reset these:
        oWinInfo = lWinInfos(0)

        ' Together with the oWinInfo reset just above, this points the common-level section at
        ' entry 0 instead of at what the last loop iteration left behind.
        oGaInfo = lGaInfos(0)
        oWsInfo = lWsInfos(0)

        '-------------- Start Common Level Pricing Mods ------------------
        If wrapProps.CFNotSet_IsVinyl Then
            ' Common-level conditions are evaluated against m_CommonPriceMods and cached on
            ' wrapProps, so they are settled once for the whole wrapping, not per window.
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        ' Bow\Bay Xjmb Material is priced only for a non-vinyl wrapping that IsBowBay; for a vinyl
        ' wrapping IsBowBay is never evaluated at this step.
        bDoPricing = Not wrapProps.CF_IsVinyl
        If bDoPricing Then
            If wrapProps.CFNotSet_IsBowBay Then
                wrapProps.CF_IsBowBay = CustomCondition("IsBowBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsBowBay = False
            End If
            bDoPricing = wrapProps.CF_IsBowBay
        End If
        If bDoPricing Then
            lOrigPrice = CustomValue("ReturnBowBayXjmbMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            lNewPrice = lOrigPrice
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Xjmb Material", lOrigPrice)
            AddPricingHistory("Bow\Bay Xjmb Material", lOrigPrice, , , , , , 87646, lNewPrice)
        End If

        ' IsCompleteUnit OR IsLooseFrame: for a complete unit, casing is priced without consulting
        ' IsLooseFrame.
        If wrapProps.CFNotSet_IsCompleteUnit Then
            wrapProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCompleteUnit = False
        End If
        bDoPricing = wrapProps.CF_IsCompleteUnit
        If Not bDoPricing Then
            If wrapProps.CFNotSet_IsLooseFrame Then
                wrapProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsLooseFrame = False
            End If
            bDoPricing = wrapProps.CF_IsLooseFrame
        End If
        If bDoPricing Then
            lOrigPrice = CustomValue("ReturnCasingMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            lNewPrice = lOrigPrice
            m_CommonPriceMods.SetPriceModValue("Casing Material", lOrigPrice)
            AddPricingHistory("Casing Material", lOrigPrice, , , , , , 87647, lNewPrice)
        End If


        '-------------- End Common Level Pricing Mods ------------------

        '-------------- Start Mull Level Pricing Mods ------------------
        For iMullIndex = 0 To iMullCount - 1 Step 1
            ' Each mull's container and info are taken by the same index. The window, grille and
            ' window-set variables stay fixed to entry 0 for every mull.
            oPMC = m_lMullPriceMods.Item(iMullIndex)
            oMullInfo = lMullInfos(iMullIndex)
            oWinInfo = lWinInfos(0)

            oGaInfo = lGaInfos(0)
            oWsInfo = lWsInfos(0)

            ' No condition applies, so every mull gets a Mull Casing Material price. The mull
            ' index goes in the sixth argument of AddPricingHistory, and the window and subunit
            ' slots stay empty.
            bDoPricing = True
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnMullCasingMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Mull Casing Material", lOrigPrice)
                AddPricingHistory("Mull Casing Material", lOrigPrice, , , , iMullIndex, , 87648, lNewPrice)
            End If
        Next iMullIndex

        '-------------- End Mull Level Pricing Mods ------------------

        '-------------- Start Unit Level Pricing Mods ------------------

        For iWindowIndex = 0 To iWindowCount - 1 Step 1
            ' Second pass over the windows. It repeats the window-set search, and conditions
            ' cached in the first pass, such as MultiWideXjmbPricing, are read back rather than
            ' evaluated again.
            oPMC = m_lUnitPriceMods.Item(iWindowIndex)
            oWinInfo = lWinInfos(iWindowIndex)

            oGaInfo = lGaInfos(iWindowIndex)
            'this code is to determine what wsInfo goes with this window
            'we need the wsInfo for checking the grid type
            'if the window isn't part of a windowset, it doesn't have a wsInfo (besides 0)
            For iMyWsIndex = 0 To iWindowsetCount - 1 Step 1
                If lWsInfos(iMyWsIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iMyWsIndex)
                    Exit For
                End If
            Next iMyWsIndex

            ' Unconditional: every window gets a Mull Csg Material 3 Wide SP price, whatever its
            ' conditions.
            bDoPricing = True
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnMullCsgMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Mull Csg Material 3 Wide SP", lOrigPrice)
                AddPricingHistory("Mull Csg Material 3 Wide SP", lOrigPrice, iWindowIndex, , , , , 87649, lNewPrice)
            End If

            ' Frame Material goes to a complete unit or, failing that, to a loose frame;
            ' IsLooseFrame is evaluated only when IsCompleteUnit is False.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bDoPricing = oWinInfo.CF_IsCompleteUnit
            If Not bDoPricing Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bDoPricing = oWinInfo.CF_IsLooseFrame
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnFrameMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Frame Material", lOrigPrice)
                AddPricingHistory("Frame Material", lOrigPrice, iWindowIndex, , , , , 87650, lNewPrice)
            End If

            ' Basic Jamb Material splits like Xjmb. Id 87651 is for windows not using
            ' MultiWideXjmbPricing, and id 87652 only for the first of a multi-wide unit that
            ' does, so a window logs at most one of them.
            If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_MultiWideXjmbPricing = False
            End If
            bDoPricing = Not oWinInfo.CF_MultiWideXjmbPricing
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnBasicJambMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Basic Jamb Material", lOrigPrice)
                AddPricingHistory("Basic Jamb Material", lOrigPrice, iWindowIndex, , , , , 87651, lNewPrice)
            End If

            If oWinInfo.CFNotSet_IsFirstOfMultiWideCS Then
                oWinInfo.CF_IsFirstOfMultiWideCS = CustomCondition("IsFirstOfMultiWideCS", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsFirstOfMultiWideCS = False
            End If
            bDoPricing = oWinInfo.CF_IsFirstOfMultiWideCS
            If bDoPricing Then
                If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                    oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_MultiWideXjmbPricing = False
                End If
                bDoPricing = oWinInfo.CF_MultiWideXjmbPricing
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnBasicJambMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Basic Jamb Material", lOrigPrice)
                AddPricingHistory("Basic Jamb Material", lOrigPrice, iWindowIndex, , , , , 87652, lNewPrice)
            End If

            ' Same complete-unit-or-loose-frame test as Frame Material. Every value it needs was
            ' cached by that rule, so this step makes no CustomCondition call.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bDoPricing = oWinInfo.CF_IsCompleteUnit
            If Not bDoPricing Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bDoPricing = oWinInfo.CF_IsLooseFrame
            End If
            If bDoPricing Then
                ' One passing test prices two modifiers, Blindstop and Inside Half Head Jamb,
                ' logged with consecutive ids.
                lOrigPrice = CustomValue("ReturnBlindstopMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Blindstop Material", lOrigPrice)
                AddPricingHistory("Blindstop Material", lOrigPrice, iWindowIndex, , , , , 87653, lNewPrice)
                lOrigPrice = CustomValue("ReturnInsideHalfHeadJambMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Inside Half Head Jamb Material", lOrigPrice)
                AddPricingHistory("Inside Half Head Jamb Material", lOrigPrice, iWindowIndex, , , , , 87654, lNewPrice)
            End If

            ' Unconditional pair: Jamb Filler and Screen material are priced for every window.
            bDoPricing = True
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnJambFillerMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Jamb Filler Material", lOrigPrice)
                AddPricingHistory("Jamb Filler Material", lOrigPrice, iWindowIndex, , , , , 87655, lNewPrice)
                lOrigPrice = CustomValue("ReturnScreenMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Screen Material", lOrigPrice)
                AddPricingHistory("Screen Material", lOrigPrice, iWindowIndex, , , , , 87656, lNewPrice)
            End If
        Next iWindowIndex

        '-------------- End Unit Level Pricing Mods ------------------

        '-------------- Start Common Level Pricing Mods ------------------
        oWinInfo = lWinInfos(0)

        oGaInfo = lGaInfos(0)
        oWsInfo = lWsInfos(0)

        ' Reuses the wrapping's cached IsCompleteUnit and IsLooseFrame from the Casing Material
        ' rule, so Sill Nosing is priced exactly when casing was.
        If wrapProps.CFNotSet_IsCompleteUnit Then
            wrapProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCompleteUnit = False
        End If
        bDoPricing = wrapProps.CF_IsCompleteUnit
        If Not bDoPricing Then
            If wrapProps.CFNotSet_IsLooseFrame Then
                wrapProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsLooseFrame = False
            End If
            bDoPricing = wrapProps.CF_IsLooseFrame
        End If
        If bDoPricing Then
            lOrigPrice = CustomValue("ReturnSillNosingMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            lNewPrice = lOrigPrice
            m_CommonPriceMods.SetPriceModValue("Sill Nosing Material", lOrigPrice)
            AddPricingHistory("Sill Nosing Material", lOrigPrice, , , , , , 87657, lNewPrice)
        End If

        '-------------- End Common Level Pricing Mods ------------------

        '-------------- Start Window Level Pricing Mods ------------------

        For iWindowIndex = 0 To iWindowCount - 1 Step 1
            ' Third window pass. Per-window conditions cached in earlier passes, such as
            ' IsCompleteUnit and IsLooseFrame, are reused by the first test below.
            oPMC = m_lUnitPriceMods.Item(iWindowIndex)
            oWinInfo = lWinInfos(iWindowIndex)

            oGaInfo = lGaInfos(iWindowIndex)
            'this code is to determine what wsInfo goes with this window
            'we need the wsInfo for checking the grid type
            'if the window isn't part of a windowset, it doesn't have a wsInfo (besides 0)
            For iMyWsIndex = 0 To iWindowsetCount - 1 Step 1
                If lWsInfos(iMyWsIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iMyWsIndex)
                    Exit For
                End If
            Next iMyWsIndex

            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bDoPricing = oWinInfo.CF_IsCompleteUnit
            If Not bDoPricing Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bDoPricing = oWinInfo.CF_IsLooseFrame
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnCladProNosingMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Clad Pro Nosing Material", lOrigPrice)
                AddPricingHistory("Clad Pro Nosing Material", lOrigPrice, iWindowIndex, , , , , 87658, lNewPrice)
            End If

            ' Same OR pattern as the nosing rule, but IsLooseSash takes IsLooseFrame's place, so a
            ' loose sash gets the sash exterior price and a loose frame does not.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bDoPricing = oWinInfo.CF_IsCompleteUnit
            If Not bDoPricing Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bDoPricing = oWinInfo.CF_IsLooseSash
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnSashExteriorMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Sash Exterior Material", lOrigPrice)
                AddPricingHistory("Sash Exterior Material", lOrigPrice, iWindowIndex, , , , , 87659, lNewPrice)
            End If

            ' Saddle Material needs the sash material answer to equal "Fiberglass" and its
            ' question to be visible; AndAlso skips IsVisible when the answer differs. IsCGIMyQ is
            ' evaluated only after that test passes, and the window must not be IsCGIMyQ.
            bDoPricing = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
            If bDoPricing Then
                If oWinInfo.CFNotSet_IsCGIMyQ Then
                    oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCGIMyQ = False
                End If
                bDoPricing = Not oWinInfo.CF_IsCGIMyQ
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnSaddleMaterialPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Saddle Material", lOrigPrice)
                AddPricingHistory("Saddle Material", lOrigPrice, iWindowIndex, , , , , 87660, lNewPrice)
            End If

            ' From one test, lift-and-slide windows get two species prices, Interior Nosing
            ' Species and Pocket Species.
            If oWinInfo.CFNotSet_IsLiftandSlide Then
                oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLiftandSlide = False
            End If
            bDoPricing = oWinInfo.CF_IsLiftandSlide
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnInteriorNosingCoverSpeciesPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Interior Nosing Species", lOrigPrice)
                AddPricingHistory("Interior Nosing Species", lOrigPrice, iWindowIndex, , , , , 87661, lNewPrice)
                lOrigPrice = CustomValue("ReturnPocketSpeciesPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Pocket Species", lOrigPrice)
                AddPricingHistory("Pocket Species", lOrigPrice, iWindowIndex, , , , , 87662, lNewPrice)
            End If
        Next iWindowIndex


        '-------------- End Window Level Pricing Mods ------------------

        '-------------- Start Common Level Pricing Mods ------------------
        oWinInfo = lWinInfos(0)

        oGaInfo = lGaInfos(0)
        oWsInfo = lWsInfos(0)

        ' Bow\Bay Material is priced for any wrapping that is not IsComponentParts, with the
        ' condition evaluated against m_CommonPriceMods.
        If wrapProps.CFNotSet_IsComponentParts Then
            wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsComponentParts = False
        End If
        bDoPricing = Not wrapProps.CF_IsComponentParts
        If bDoPricing Then
            lOrigPrice = CustomValue("ReturnBowBayMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            lNewPrice = lOrigPrice
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Material", lOrigPrice)
            AddPricingHistory("Bow\Bay Material", lOrigPrice, , , , , , 87663, lNewPrice)
        End If

        ' These answers come from lWinInfos(0) because of the reset above, so the first window
        ' decides for the whole wrapping. The ChangeSpecies answer must be "Leave All Pine" and
        ' the extension jamb head/seat board species must be anything but "Pine", with both
        ' questions visible. Only then is IsBay evaluated.
        bDoPricing = (oWinInfo.QV207_SpeciesFinishColor_ChangeSpeciesAnswer = "Leave All Pine" AndAlso IsVisible(oWinInfo.Q207_SpeciesFinishColor_ChangeSpecies))
        bDoPricing = (bDoPricing AndAlso oWinInfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso IsVisible(oWinInfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
        If bDoPricing Then
            If wrapProps.CFNotSet_IsBay Then
                wrapProps.CF_IsBay = CustomCondition("IsBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsBay = False
            End If
            bDoPricing = wrapProps.CF_IsBay
        End If
        ' Same modifier name as the earlier Bow\Bay Xjmb rule, but the two tests are independent,
        ' so both can run for one wrapping and log 87646 and 87664.
        If bDoPricing Then
            lOrigPrice = CustomValue("ReturnBowBayXjmbMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            lNewPrice = lOrigPrice
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Xjmb Material", lOrigPrice)
            AddPricingHistory("Bow\Bay Xjmb Material", lOrigPrice, , , , , , 87664, lNewPrice)
        End If

        '-------------- End Common Level Pricing Mods ------------------

        '-------------- Start Unit Level Pricing Mods ------------------

        For iWindowIndex = 0 To iWindowCount - 1 Step 1
            oPMC = m_lUnitPriceMods.Item(iWindowIndex)
            oWinInfo = lWinInfos(iWindowIndex)

            oGaInfo = lGaInfos(iWindowIndex)
            'this code is to determine what wsInfo goes with this window
            'we need the wsInfo for checking the grid type
            'if the window isn't part of a windowset, it doesn't have a wsInfo (besides 0)
            For iMyWsIndex = 0 To iWindowsetCount - 1 Step 1
                If lWsInfos(iMyWsIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iMyWsIndex)
                    Exit For
                End If
            Next iMyWsIndex

            ' OR chain over the species questions. The first one answered "Custom" and visible
            ' sets bDoPricing, and each later check runs only while none before it matched.
            ' Example: main and sash species not custom but frame species custom stops at the
            ' third check, and the add-on is priced once.
            bDoPricing = (oWinInfo.QV208_SpeciesFinishColor_SpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q208_SpeciesFinishColor_Species))
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV209_SpeciesFinishColor_SashSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q209_SpeciesFinishColor_SashSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV210_SpeciesFinishColor_FrameSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q210_SpeciesFinishColor_FrameSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV211_SpeciesFinishColor_ExtensionJambSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q211_SpeciesFinishColor_ExtensionJambSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV212_SpeciesFinishColor_InteriorCasingAccessoriesSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV213_SpeciesFinishColor_StopSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q213_SpeciesFinishColor_StopSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV214_SpeciesFinishColor_PocketFillerSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q214_SpeciesFinishColor_PocketFillerSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV215_SpeciesFinishColor_InteriorFrameNosingCoverSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV216_SpeciesFinishColor_ScreenSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q216_SpeciesFinishColor_ScreenSpecies))
            End If
            If Not bDoPricing Then
                bDoPricing = (oWinInfo.QV217_SpeciesFinishColor_ExteriorCasingAccessoriesSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies))
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnCustomSpeciesAddonPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Custom Species", lOrigPrice)
                AddPricingHistory("Custom Species", lOrigPrice, iWindowIndex, , , , , 87665, lNewPrice)
            End If

            ' Interior Finish has three variants that share one modifier name. The first is for a
            ' complete unit that is not IsCGIMyQ (87666), the second for a loose frame (87667),
            ' and the third for a loose sash that is not IsCGIMyQ (87668). The tests are not made
            ' exclusive, so each passing one calls SetPriceModValue with its own price and history
            ' id.
            If oWinInfo.CFNotSet_IsCGIMyQ Then
                oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCGIMyQ = False
            End If
            bDoPricing = Not oWinInfo.CF_IsCGIMyQ
            If bDoPricing Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bDoPricing = oWinInfo.CF_IsCompleteUnit
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnInteriorFinishPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Interior Finish", lOrigPrice)
                AddPricingHistory("Interior Finish", lOrigPrice, iWindowIndex, , , , , 87666, lNewPrice)
            End If

            ' Evaluated on its own, with no IsCGIMyQ check, unlike the other two Interior Finish
            ' variants.
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            bDoPricing = oWinInfo.CF_IsLooseFrame
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnInteriorFinishFrameOnlyPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Interior Finish", lOrigPrice)
                AddPricingHistory("Interior Finish", lOrigPrice, iWindowIndex, , , , , 87667, lNewPrice)
            End If

            ' IsCGIMyQ was cached by the first Interior Finish test, so this step only reads it
            ' before the IsLooseSash check.
            If oWinInfo.CFNotSet_IsCGIMyQ Then
                oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCGIMyQ = False
            End If
            bDoPricing = Not oWinInfo.CF_IsCGIMyQ
            If bDoPricing Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bDoPricing = oWinInfo.CF_IsLooseSash
            End If
            If bDoPricing Then
                lOrigPrice = CustomValue("ReturnInteriorFinishSashOnlyPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                lNewPrice = lOrigPrice
                oPMC.SetPriceModValue("Interior Finish", lOrigPrice)
                AddPricingHistory("Interior Finish", lOrigPrice, iWindowIndex, , , , , 87668, lNewPrice)
            End If
        Next iWindowIndex

        '-------------- End Unit Level Pricing Mods ------------------
    End Sub
End Class
