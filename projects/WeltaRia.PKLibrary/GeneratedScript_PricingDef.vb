' Computes the PriceBook 7 material, species and finish price modifiers for an order in one fixed
' sequence of rule sites: per glass sub-unit, per window, per mull, and order-wide on
' m_CommonPriceMods. Each site tests a chain of named custom conditions, then asks CustomValue for
' a named price. Each condition is memoised on its info object through a CFNotSet_ flag and CF_
' value pair, so it is evaluated at most once per object within the method. Each price is stored
' with SetPriceModValue on the matching PriceModContainer and logged through AddPricingHistory
' with the target's indices and a number that differs for each site. Window index l lines up
' m_lUnitPriceMods, lWinInfos, lGaInfos and lGlassInfos, and mull index k lines up
' m_lMullPriceMods with lMullInfos.
Option Strict Off
Option Explicit On

Imports System
Imports WeltaRia.JitInPKCachingAttribute

Imports WeltaRia.MULLDEF
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.SubUnitTypes


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " PriceBook 7 "


    ''' <summary>
    ''' Fills in PriceBook 7 price modifiers in a fixed order of sites, and that order matters where
    ''' a later site sets the same modifier name as an earlier one, as Interior Finish does at the
    ''' end. iWindowCount, iMullCount and iWindowsetCount bound the loops over the parallel arrays.
    ''' Index 0 of lWinInfos, lGaInfos and lWsInfos is read even when iWindowCount is zero, so each
    ''' of those arrays needs at least one element. The CF fields on wrapProps, the window infos and
    ''' the glass infos are written as conditions get evaluated, so those objects come back holding
    ''' cached results.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S137(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
                                            ByVal oWrap As AVSAWrapping, _
                                            ByVal wrapProps As WrapInfo_PB7, _
                                            ByVal lWsInfos() As WindowSetInfo_PB7, _
                                            ByVal lMullInfos() As MullInfo_PB7, _
                                            ByVal lWinInfos() As WindowInfo_PB7, _
                                            ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                            ByVal lGlassInfos()() As GlassInfo_PB7, _
                                            ByVal lSlabInfos()() As SlabInfo_PB7, _
                                            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' fTemp holds the price from the latest CustomValue call. Unit is set to the same value
        ' each time and passed as the last AddPricingHistory argument, so every history record
        ' carries that value twice.
        Dim fTemp As Single
        Dim Unit As Single
        Dim oGa As GrilleAppInfo_PB7
        Dim oMullPMC As PriceModContainer
        Dim oMullInfo As MullInfo_PB7
        Dim oSubUnitPMC As PriceModContainer
        ' bCondition is shared by every site, but each site assigns it, from a cached condition,
        ' from a question test or from True, before any branch reads it, so no result carries over
        ' from one site to the next.
        Dim bCondition As Boolean
        Dim oUnitPMC As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        Dim oWinSetInfo As WindowSetInfo_PB7 = Nothing

        ' First per-window pass: Glazing Bead Material for each glass sub-unit, then two Xjmb
        ' Material sites on the window's own container that can never both fire.
        For l As Integer = 0 To iWindowCount - 1
            oUnitPMC = m_lUnitPriceMods(l)
            oWinInfo = lWinInfos(l)
            oGa = lGaInfos(l)
            For n As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(n).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(n)
                    Exit For
                End If
            Next
            ' Walks the Glass sub-units of this window's container. lGlassInfos(l) is indexed by
            ' the same m, so it must hold at least as many entries as that list.
            For m As Integer = 0 To oUnitPMC.lSubUnits(WeltaRia.SubUnitTypes.Glass).Count - 1
                oSubUnitPMC = oUnitPMC.lSubUnits(WeltaRia.SubUnitTypes.Glass)(m)
                ' Conditions for a glass sub-unit are evaluated against the sub-unit's container,
                ' not the window's, and are cached on that sub-unit's own GlassInfo entry.
                With lGlassInfos(l)(m)
                    ' Memoisation pattern used throughout: while the CFNotSet_ flag is True,
                    ' CustomCondition computes the value once, it is stored in the CF_ field, and
                    ' the flag is cleared. Every later check on the same object, here or at
                    ' another site, then reads the stored value.
                    If .CFNotSet_IsCompleteUnit Then
                        .CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oSubUnitPMC, m_iPriceBookID))
                        .CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = .CF_IsCompleteUnit
                    ' This reads as IsCompleteUnit OrElse IsLooseSash. IsLooseSash is evaluated
                    ' and cached only when the unit is not complete, so it stays unset on entries
                    ' where IsCompleteUnit is True.
                    If Not bCondition Then
                        If .CFNotSet_IsLooseSash Then
                            .CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oSubUnitPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseSash = False
                        End If
                        bCondition = .CF_IsLooseSash
                    End If
                    If bCondition Then
                        ' CustomValue resolves the named price with the sub-unit container and
                        ' m_iPriceBookID as context. The result goes both to the container under
                        ' Glazing Bead Material and to the history.
                        fTemp = CustomValue("ReturnGlazingBeadMaterialPrice", New CustomPricingValueParam(oSubUnitPMC, m_iPriceBookID))
                        Unit = fTemp
                        oSubUnitPMC.SetPriceModValue("Glazing Bead Material", fTemp)
                        ' The history arguments after the value locate the target: window index,
                        ' sub-unit index, sub-unit type and mull index, with -1 where a level does
                        ' not apply. Here that is window l, glass sub-unit m.
                        AddPricingHistory("Glazing Bead Material", fTemp, l, m, WeltaRia.SubUnitTypes.Glass, -1, "=", 86388, Unit)
                    End If
                End With
            Next
            ' First Xjmb site: it fires only when IsBowBay is False,
            ' IsComponentPartsExtensionJambs is False, IsSubUnitIncludedFrame is True and
            ' MultiWideXjmbPricing is False. Each test runs only if the ones before it passed, so
            ' later conditions may stay unevaluated here.
            If oWinInfo.CFNotSet_IsBowBay Then
                oWinInfo.CF_IsBowBay = CustomCondition("IsBowBay", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsBowBay = False
            End If
            bCondition = Not oWinInfo.CF_IsBowBay
            If bCondition Then
                If oWinInfo.CFNotSet_IsComponentPartsExtensionJambs Then
                    oWinInfo.CF_IsComponentPartsExtensionJambs = CustomCondition("IsComponentPartsExtensionJambs", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsExtensionJambs = False
                End If
                bCondition = Not oWinInfo.CF_IsComponentPartsExtensionJambs
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                    oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_MultiWideXjmbPricing = False
                End If
                bCondition = Not oWinInfo.CF_MultiWideXjmbPricing
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnXjmbMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Xjmb Material", fTemp)
                AddPricingHistory("Xjmb Material", fTemp, l, -1, -1, -1, "=", 86389, Unit)
            End If
            ' The second Xjmb site needs MultiWideXjmbPricing True where the first needed it
            ' False, so at most one of the two sets Xjmb Material for a window. Example:
            ' IsFirstOfMultiWideCS True, IsSubUnitIncludedFrame True and MultiWideXjmbPricing True
            ' make the first site fail on its last test and this one record 86390.
            If oWinInfo.CFNotSet_IsFirstOfMultiWideCS Then
                oWinInfo.CF_IsFirstOfMultiWideCS = CustomCondition("IsFirstOfMultiWideCS", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsFirstOfMultiWideCS = False
            End If
            bCondition = oWinInfo.CF_IsFirstOfMultiWideCS
            If bCondition Then
                ' IsSubUnitIncludedFrame may already be cached from the first Xjmb site, in which
                ' case the flag check skips the CustomCondition call.
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                    oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_MultiWideXjmbPricing = False
                End If
                bCondition = oWinInfo.CF_MultiWideXjmbPricing
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnXjmbMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Xjmb Material", fTemp)
                AddPricingHistory("Xjmb Material", fTemp, l, -1, -1, -1, "=", 86390, Unit)
            End If
        Next

        ' Resets the window context to element 0 before the order-wide sites. These sites evaluate
        ' conditions against m_CommonPriceMods and cache the results on wrapProps rather than on a
        ' window.
        oWinInfo = lWinInfos(0)
        oGa = lGaInfos(0)
        oWinSetInfo = lWsInfos(0)

        ' Bow\Bay Xjmb Material is charged on the common container when IsVinyl is False and
        ' IsBowBay is True, and IsBowBay is not evaluated for vinyl. The order-wide site after the
        ' window loops can set the same name again.
        If wrapProps.CFNotSet_IsVinyl Then
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        bCondition = Not wrapProps.CF_IsVinyl
        If bCondition Then
            If wrapProps.CFNotSet_IsBowBay Then
                wrapProps.CF_IsBowBay = CustomCondition("IsBowBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsBowBay = False
            End If
            bCondition = wrapProps.CF_IsBowBay
        End If
        If bCondition Then
            fTemp = CustomValue("ReturnBowBayXjmbMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            Unit = fTemp
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Xjmb Material", fTemp)
            AddPricingHistory("Bow\Bay Xjmb Material", fTemp, -1, -1, -1, -1, "=", 86391, Unit)
        End If
        ' Casing Material applies when the order is a complete unit or, failing that, a loose
        ' frame. The same IsCompleteUnit OrElse IsLooseFrame test on wrapProps recurs at the Sill
        ' Nosing site.
        If wrapProps.CFNotSet_IsCompleteUnit Then
            wrapProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCompleteUnit = False
        End If
        bCondition = wrapProps.CF_IsCompleteUnit
        If Not bCondition Then
            If wrapProps.CFNotSet_IsLooseFrame Then
                wrapProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsLooseFrame = False
            End If
            bCondition = wrapProps.CF_IsLooseFrame
        End If
        If bCondition Then
            fTemp = CustomValue("ReturnCasingMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            Unit = fTemp
            m_CommonPriceMods.SetPriceModValue("Casing Material", fTemp)
            AddPricingHistory("Casing Material", fTemp, -1, -1, -1, -1, "=", 86392, Unit)
        End If
        ' Every mull gets Mull Casing Material with no condition, because bCondition is forced to
        ' True. The history call records only the mull index k.
        For k As Integer = 0 To iMullCount - 1
            oMullPMC = m_lMullPriceMods(k)
            oMullInfo = lMullInfos(k)
            oWinInfo = lWinInfos(0)
            oGa = lGaInfos(0)
            oWinSetInfo = lWsInfos(0)
            bCondition = True
            If bCondition Then
                fTemp = CustomValue("ReturnMullCasingMaterialPrice", New CustomPricingValueParam(oMullPMC, m_iPriceBookID))
                Unit = fTemp
                oMullPMC.SetPriceModValue("Mull Casing Material", fTemp)
                AddPricingHistory("Mull Casing Material", fTemp, -1, -1, -1, k, "=", 86393, Unit)
            End If
        Next
        ' Second per-window pass. mullCount serves as the window index: it runs over iWindowCount,
        ' indexes m_lUnitPriceMods and lWinInfos, and is recorded in the window position of the
        ' history.
        For mullCount As Integer = 0 To iWindowCount - 1
            oUnitPMC = m_lUnitPriceMods(mullCount)
            oWinInfo = lWinInfos(mullCount)
            oGa = lGaInfos(mullCount)
            For n As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(n).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(n)
                    Exit For
                End If
            Next
            ' Mull Csg Material 3 Wide SP is set on every window's container with no condition.
            bCondition = True
            If bCondition Then
                fTemp = CustomValue("ReturnMullCsgMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Mull Csg Material 3 Wide SP", fTemp)
                AddPricingHistory("Mull Csg Material 3 Wide SP", fTemp, mullCount, -1, -1, -1, "=", 86394, Unit)
            End If
            ' Frame Material uses the IsCompleteUnit OrElse IsLooseFrame test on the window. The
            ' values cached here are read again by the Blindstop site below and by the Clad Pro
            ' Nosing site in the next pass.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bCondition = oWinInfo.CF_IsCompleteUnit
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = oWinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnFrameMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Frame Material", fTemp)
                AddPricingHistory("Frame Material", fTemp, mullCount, -1, -1, -1, "=", 86395, Unit)
            End If
            ' Basic Jamb Material has two sites split on MultiWideXjmbPricing. This one needs it
            ' False, and the next needs IsFirstOfMultiWideCS and MultiWideXjmbPricing both True,
            ' so at most one sets the name per window. A window with MultiWideXjmbPricing True but
            ' IsFirstOfMultiWideCS False gets neither.
            If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_MultiWideXjmbPricing = False
            End If
            bCondition = Not oWinInfo.CF_MultiWideXjmbPricing
            If bCondition Then
                fTemp = CustomValue("ReturnBasicJambMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Basic Jamb Material", fTemp)
                AddPricingHistory("Basic Jamb Material", fTemp, mullCount, -1, -1, -1, "=", 86396, Unit)
            End If
            If oWinInfo.CFNotSet_IsFirstOfMultiWideCS Then
                oWinInfo.CF_IsFirstOfMultiWideCS = CustomCondition("IsFirstOfMultiWideCS", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsFirstOfMultiWideCS = False
            End If
            bCondition = oWinInfo.CF_IsFirstOfMultiWideCS
            If bCondition Then
                If oWinInfo.CFNotSet_MultiWideXjmbPricing Then
                    oWinInfo.CF_MultiWideXjmbPricing = CustomCondition("MultiWideXjmbPricing", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_MultiWideXjmbPricing = False
                End If
                bCondition = oWinInfo.CF_MultiWideXjmbPricing
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnBasicJambMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Basic Jamb Material", fTemp)
                AddPricingHistory("Basic Jamb Material", fTemp, mullCount, -1, -1, -1, "=", 86397, Unit)
            End If
            ' Blindstop Material and Inside Half Head Jamb Material share one test, the same
            ' complete-unit-or-loose-frame test as Frame Material, so they are set together or not
            ' at all. The conditions come from the cache at this point.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bCondition = oWinInfo.CF_IsCompleteUnit
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = oWinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnBlindstopMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Blindstop Material", fTemp)
                AddPricingHistory("Blindstop Material", fTemp, mullCount, -1, -1, -1, "=", 86398, Unit)
                fTemp = CustomValue("ReturnInsideHalfHeadJambMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Inside Half Head Jamb Material", fTemp)
                AddPricingHistory("Inside Half Head Jamb Material", fTemp, mullCount, -1, -1, -1, "=", 86399, Unit)
            End If
            ' Jamb Filler Material and Screen Material are set on every window with no condition.
            bCondition = True
            If bCondition Then
                fTemp = CustomValue("ReturnJambFillerMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Jamb Filler Material", fTemp)
                AddPricingHistory("Jamb Filler Material", fTemp, mullCount, -1, -1, -1, "=", 86400, Unit)
                fTemp = CustomValue("ReturnScreenMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Screen Material", fTemp)
                AddPricingHistory("Screen Material", fTemp, mullCount, -1, -1, -1, "=", 86401, Unit)
            End If
        Next

        oWinInfo = lWinInfos(0)
        oGa = lGaInfos(0)
        oWinSetInfo = lWsInfos(0)

        ' This chain takes the same path as the Casing Material site on the same wrapProps, so the
        ' conditions it reads are already cached and no CustomCondition call is made here.
        If wrapProps.CFNotSet_IsCompleteUnit Then
            wrapProps.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCompleteUnit = False
        End If
        bCondition = wrapProps.CF_IsCompleteUnit
        If Not bCondition Then
            If wrapProps.CFNotSet_IsLooseFrame Then
                wrapProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsLooseFrame = False
            End If
            bCondition = wrapProps.CF_IsLooseFrame
        End If
        If bCondition Then
            fTemp = CustomValue("ReturnSillNosingMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            Unit = fTemp
            m_CommonPriceMods.SetPriceModValue("Sill Nosing Material", fTemp)
            AddPricingHistory("Sill Nosing Material", fTemp, -1, -1, -1, -1, "=", 86402, Unit)
        End If
        ' Third per-window pass: Clad Pro Nosing, Sash Exterior Material, a Saddle Material price
        ' that depends on a sash-material answer, and the lift-and-slide species prices.
        For i As Integer = 0 To iWindowCount - 1
            oUnitPMC = m_lUnitPriceMods(i)
            oWinInfo = lWinInfos(i)
            oGa = lGaInfos(i)
            For n As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(n).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(n)
                    Exit For
                End If
            Next
            ' Clad Pro Nosing follows the same path as the Frame Material site in the previous
            ' pass, so both conditions it reads are already cached.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bCondition = oWinInfo.CF_IsCompleteUnit
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = oWinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnCladProNosingMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Clad Pro Nosing Material", fTemp)
                AddPricingHistory("Clad Pro Nosing Material", fTemp, i, -1, -1, -1, "=", 86403, Unit)
            End If
            ' Sash Exterior Material keeps IsCompleteUnit as the first test but falls back to
            ' IsLooseSash. Complete units qualify directly, and IsLooseSash is evaluated only for
            ' incomplete ones.
            If oWinInfo.CFNotSet_IsCompleteUnit Then
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
            End If
            bCondition = oWinInfo.CF_IsCompleteUnit
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bCondition = oWinInfo.CF_IsLooseSash
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnSashExteriorMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Sash Exterior Material", fTemp)
                AddPricingHistory("Sash Exterior Material", fTemp, i, -1, -1, -1, "=", 86404, Unit)
            End If
            ' Saddle Material needs the sash material answer to be Fiberglass and that question to
            ' be visible. AndAlso skips IsVisible when the answer differs, and IsCGIMyQ is
            ' evaluated only when both hold. Example: the answer Fiberglass, a visible question
            ' and IsCGIMyQ False give a price, while any other answer forces False.
            If oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial) Then
                If oWinInfo.CFNotSet_IsCGIMyQ Then
                    oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCGIMyQ = False
                End If
                bCondition = Not oWinInfo.CF_IsCGIMyQ
            Else
                bCondition = False
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnSaddleMaterialPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Saddle Material", fTemp)
                AddPricingHistory("Saddle Material", fTemp, i, -1, -1, -1, "=", 86405, Unit)
            End If
            ' Lift-and-slide windows get both Interior Nosing Species and Pocket Species from this
            ' one test.
            If oWinInfo.CFNotSet_IsLiftandSlide Then
                oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLiftandSlide = False
            End If
            bCondition = oWinInfo.CF_IsLiftandSlide
            If bCondition Then
                fTemp = CustomValue("ReturnInteriorNosingCoverSpeciesPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Interior Nosing Species", fTemp)
                AddPricingHistory("Interior Nosing Species", fTemp, i, -1, -1, -1, "=", 86406, Unit)
                fTemp = CustomValue("ReturnPocketSpeciesPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Pocket Species", fTemp)
                AddPricingHistory("Pocket Species", fTemp, i, -1, -1, -1, "=", 86407, Unit)
            End If
        Next
        ' Back to element 0 for two order-wide sites. At the second one the species questions are
        ' read from the first window only, whatever the other windows answered.
        oWinInfo = lWinInfos(0)
        oGa = lGaInfos(0)
        oWinSetInfo = lWsInfos(0)
        If wrapProps.CFNotSet_IsComponentParts Then
            wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsComponentParts = False
        End If
        ' Bow\Bay Material is charged on the common container whenever IsComponentParts is False.
        bCondition = Not wrapProps.CF_IsComponentParts
        If bCondition Then
            fTemp = CustomValue("ReturnBowBayMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            Unit = fTemp
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Material", fTemp)
            AddPricingHistory("Bow\Bay Material", fTemp, -1, -1, -1, -1, "=", 86408, Unit)
        End If
        ' Requires the change-species answer Leave All Pine and an extension jamb head/seat board
        ' species answer other than Pine, each with its question visible, before IsBay is
        ' evaluated. Otherwise bCondition is False and IsBay stays unset. When this passes,
        ' Bow\Bay Xjmb Material is set again, even if the earlier vinyl/bow-bay site already set
        ' it.
        If oWinInfo.QV207_SpeciesFinishColor_ChangeSpeciesAnswer = "Leave All Pine" AndAlso IsVisible(oWinInfo.Q207_SpeciesFinishColor_ChangeSpecies) AndAlso oWinInfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso IsVisible(oWinInfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies) Then
            If wrapProps.CFNotSet_IsBay Then
                wrapProps.CF_IsBay = CustomCondition("IsBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsBay = False
            End If
            bCondition = wrapProps.CF_IsBay
        Else
            bCondition = False
        End If
        If bCondition Then
            fTemp = CustomValue("ReturnBowBayXjmbMaterialPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            Unit = fTemp
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Xjmb Material", fTemp)
            AddPricingHistory("Bow\Bay Xjmb Material", fTemp, -1, -1, -1, -1, "=", 86409, Unit)
        End If
        ' Final per-window pass: the custom species add-on, then three Interior Finish sites.
        For l As Integer = 0 To iWindowCount - 1
            oUnitPMC = m_lUnitPriceMods(l)
            oWinInfo = lWinInfos(l)
            oGa = lGaInfos(l)
            For n As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(n).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(n)
                    Exit For
                End If
            Next
            ' This ElseIf chain is an OR over eleven species questions. The first one answered
            ' Custom with its question visible sets bCondition True and stops the checks, and the
            ' Else sets False when none matches. An answer of Custom on a hidden question does not
            ' count.
            If oWinInfo.QV208_SpeciesFinishColor_SpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q208_SpeciesFinishColor_Species) Then
                bCondition = True
            ElseIf oWinInfo.QV209_SpeciesFinishColor_SashSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q209_SpeciesFinishColor_SashSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV210_SpeciesFinishColor_FrameSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q210_SpeciesFinishColor_FrameSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV211_SpeciesFinishColor_ExtensionJambSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q211_SpeciesFinishColor_ExtensionJambSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV212_SpeciesFinishColor_InteriorCasingAccessoriesSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV213_SpeciesFinishColor_StopSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q213_SpeciesFinishColor_StopSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV214_SpeciesFinishColor_PocketFillerSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q214_SpeciesFinishColor_PocketFillerSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV215_SpeciesFinishColor_InteriorFrameNosingCoverSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV216_SpeciesFinishColor_ScreenSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q216_SpeciesFinishColor_ScreenSpecies) Then
                bCondition = True
            ElseIf oWinInfo.QV217_SpeciesFinishColor_ExteriorCasingAccessoriesSpeciesAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies) Then
                bCondition = True
            Else
                bCondition = False
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnCustomSpeciesAddonPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Custom Species", fTemp)
                AddPricingHistory("Custom Species", fTemp, l, -1, -1, -1, "=", 86410, Unit)
            End If
            ' Interior Finish has three sites, in this order: IsCGIMyQ False with a complete unit,
            ' then a loose frame, then IsCGIMyQ False with a loose sash. All three use the same
            ' modifier name, so when more than one applies, SetPriceModValue is called again with
            ' the later price and another history record is added.
            If oWinInfo.CFNotSet_IsCGIMyQ Then
                oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCGIMyQ = False
            End If
            bCondition = Not oWinInfo.CF_IsCGIMyQ
            If bCondition Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = oWinInfo.CF_IsCompleteUnit
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnInteriorFinishPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Interior Finish", fTemp)
                AddPricingHistory("Interior Finish", fTemp, l, -1, -1, -1, "=", 86411, Unit)
            End If
            ' The frame-only site does not check IsCGIMyQ. IsLooseFrame is evaluated here only if
            ' no earlier site on this window needed it.
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            bCondition = oWinInfo.CF_IsLooseFrame
            If bCondition Then
                fTemp = CustomValue("ReturnInteriorFinishFrameOnlyPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Interior Finish", fTemp)
                AddPricingHistory("Interior Finish", fTemp, l, -1, -1, -1, "=", 86412, Unit)
            End If
            ' IsCGIMyQ is read from the cache filled at the first Interior Finish site, and
            ' IsLooseSash is evaluated only when IsCGIMyQ is False.
            If oWinInfo.CFNotSet_IsCGIMyQ Then
                oWinInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCGIMyQ = False
            End If
            bCondition = Not oWinInfo.CF_IsCGIMyQ
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oUnitPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bCondition = oWinInfo.CF_IsLooseSash
            End If
            If bCondition Then
                fTemp = CustomValue("ReturnInteriorFinishSashOnlyPrice", New CustomPricingValueParam(oUnitPMC, m_iPriceBookID))
                Unit = fTemp
                oUnitPMC.SetPriceModValue("Interior Finish", fTemp)
                AddPricingHistory("Interior Finish", fTemp, l, -1, -1, -1, "=", 86413, Unit)
            End If
        Next

    End Sub

#End Region

End Class
