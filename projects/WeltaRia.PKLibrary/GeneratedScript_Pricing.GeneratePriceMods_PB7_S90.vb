' Applies hardware-accessory price modifiers to each window of a quote for one price book. For
' each window index it takes that window's PriceModContainer from m_lUnitPriceMods and its
' WindowInfo_PB7, then runs a fixed sequence of rule blocks. Each block builds bCondition from the
' window's answers, which count only when IsVisible accepts their question, and from
' CustomCondition results cached on the window. When the condition holds, the block gets an amount
' from DataAccess.LookupPricingAttr or CustomValue. It then adds that amount to a named modifier
' in the container, writes over the modifier, or divides it, and logs the change through
' AddPricingHistory with the matching operator. Block order matters: a later block that writes
' over or divides a modifier acts on whatever earlier blocks left there.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' lWinInfos, lGaInfos and m_lUnitPriceMods are indexed by window position from 0 to
    ''' iWindowCount - 1, so each must hold at least iWindowCount entries; a count of zero runs no
    ''' blocks at all.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S90(iWindowCount As Int32, _
                                          iMullCount As Int32, _
                                          iWindowsetCount As Int32, _
                                          oWrap As WeltaRia.AVSAWrapping, _
                                          wrapProps As WrapInfo_PB7, _
                                          lWsInfos As WindowSetInfo_PB7(), _
                                          lMullInfos As MullInfo_PB7(), _
                                          lWinInfos As WindowInfo_PB7(), _
                                          lGaInfos As GrilleAppInfo_PB7(), _
                                          lGlassInfos As GlassInfo_PB7()(), _
                                          lSlabInfos As SlabInfo_PB7()(), _
                                          lWoodPanelInfos As WoodPanelInfo_PB7()())

        ' Scratch values shared by every block below. Each lookup block assigns sPLU, sAttr2 and
        ' sUCName afresh before its call. iFinalPriceMod keeps the block's own amount, while
        ' iPriceMod may grow into the combined total that gets stored.
        Dim iPriceMod As Single
        Dim sPLU As String
        Dim sAttr2 As String
        Dim sUCName As String
        Dim iFinalPriceMod As Single
        Dim bCondition As Boolean
        Dim wsiCurrent As WindowSetInfo_PB7 = Nothing

        ' One pass per window; each pass works only on the container and the info objects found at
        ' the same index iWI.
        For iWI As Int32 = 0 To iWindowCount - 1

            ' This container holds the named modifiers that this pass reads and writes. It is also
            ' handed, together with m_iPriceBookID, to every CustomCondition and CustomValue call.
            Dim ppmcCurrent As PriceModContainer = m_lUnitPriceMods.Item(iWI)
            Dim winiCurrent As WindowInfo_PB7 = lWinInfos(iWI)
            Dim gaiCurrent As GrilleAppInfo_PB7 = lGaInfos(iWI)

            ' Finds the first window set whose Windows collection contains this window's oWindow;
            ' Exit For stops the scan there, so if two sets held the same window the earlier one
            ' wins.
            For iWsI As Int32 = 0 To iWindowsetCount - 1
                If lWsInfos(iWsI).windowSet.Windows.Contains(winiCurrent.oWindow) Then
                    wsiCurrent = lWsInfos(iWsI)
                    Exit For
                End If
            Next

            'Lift Handle - DH-SH Bottom Lift Handles Add 2017
            bCondition = winiCurrent.iPType = ProductTypes.DoubleHung AndAlso winiCurrent.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Six alternative rules are tried in order, each only while bCondition is still False.
            ' They are double hung then single hung non-Majesta with two handles per bottom sash,
            ' double hung then single hung Magnum, double hung then single hung Old World Classic,
            ' and last any pocket window with two per sash. All six need a handle answer other
            ' than No and an included sash. Only the two-per-sash rules also require a non-vinyl
            ' window.
            bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
            bCondition = bCondition AndAlso winiCurrent.QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = "2 Per Bottom Sash" AndAlso IsVisible(winiCurrent.Q140_HardwareAccessories_SashLiftHandleQuantity)
            ' Reached only when every answer test above passed, because AndAlso stops at the first
            ' False; a window that fails the answer tests never triggers the custom check here.
            If bCondition Then
                ' Cache pattern used throughout: the CFNotSet_ flag stays True until the matching
                ' CustomCondition has been asked once for this window. The answer is then stored
                ' in CF_ and the flag cleared, so later blocks for the same window read the stored
                ' value instead of calling again.
                If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                    winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bCondition = winiCurrent.CF_IsSubUnitIncludedSash
            End If
            ' IsVinyl is asked only after IsSubUnitIncludedSash came back True, so a window
            ' without an included sash never causes the IsVinyl call at this point.
            If bCondition Then
                If winiCurrent.CFNotSet_IsVinyl Then
                    winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsVinyl = False
                End If
                bCondition = Not winiCurrent.CF_IsVinyl
            End If
            ' Fallback for single hung units, using the same three answer tests and the same two
            ' custom checks as the double hung rule above.
            If Not bCondition Then
                bCondition = winiCurrent.iPType = ProductTypes.SingleHung AndAlso winiCurrent.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
                bCondition = bCondition AndAlso winiCurrent.QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = "2 Per Bottom Sash" AndAlso IsVisible(winiCurrent.Q140_HardwareAccessories_SashLiftHandleQuantity)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                        winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = winiCurrent.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If winiCurrent.CFNotSet_IsVinyl Then
                        winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not winiCurrent.CF_IsVinyl
                End If
            End If
            ' The Magnum rule drops both the handle quantity test and the vinyl check; any visible
            ' handle answer other than No qualifies when the sash is included.
            If Not bCondition Then
                bCondition = winiCurrent.iPType = ProductTypes.DoubleHung AndAlso winiCurrent.QV35_Unit_ModelAnswer = "Magnum" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                        winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = winiCurrent.CF_IsSubUnitIncludedSash
                End If
            End If
            ' Same as the Magnum rule above, for single hung units.
            If Not bCondition Then
                bCondition = winiCurrent.iPType = ProductTypes.SingleHung AndAlso winiCurrent.QV35_Unit_ModelAnswer = "Magnum" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                        winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = winiCurrent.CF_IsSubUnitIncludedSash
                End If
            End If
            ' The Old World Classic rules mirror the Magnum ones: no quantity test and no vinyl
            ' check.
            If Not bCondition Then
                bCondition = winiCurrent.iPType = ProductTypes.DoubleHung AndAlso winiCurrent.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                        winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = winiCurrent.CF_IsSubUnitIncludedSash
                End If
            End If
            If Not bCondition Then
                bCondition = winiCurrent.iPType = ProductTypes.SingleHung AndAlso winiCurrent.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                        winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = winiCurrent.CF_IsSubUnitIncludedSash
                End If
            End If
            ' The last fallback ignores product type and model. It needs the handle answer and the
            ' two-per-sash answer, then IsPocketWindow, IsSubUnitIncludedSash and not IsVinyl,
            ' asked in that order and each only if the one before held.
            If Not bCondition Then
                bCondition = winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
                bCondition = bCondition AndAlso winiCurrent.QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = "2 Per Bottom Sash" AndAlso IsVisible(winiCurrent.Q140_HardwareAccessories_SashLiftHandleQuantity)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsPocketWindow Then
                        winiCurrent.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsPocketWindow = False
                    End If
                    bCondition = winiCurrent.CF_IsPocketWindow
                End If
                ' IsSubUnitIncludedSash may already be cached from an earlier rule in this chain,
                ' in which case no new CustomCondition call is made here.
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                        winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = winiCurrent.CF_IsSubUnitIncludedSash
                End If
                If bCondition Then
                    If winiCurrent.CFNotSet_IsVinyl Then
                        winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not winiCurrent.CF_IsVinyl
                End If
            End If
            ' The handle answer becomes the lookup's PLU and the handle colour its second
            ' attribute, under the named table with "0" in the second position.
            If bCondition Then
                sPLU = winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer
                sAttr2 = winiCurrent.QV118_HardwareAccessories_SashLiftHandleColorAnswer
                sUCName = "Hardware - DH-SH Bottom Lift Handles Add 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                ' Doubled for two handles: a lookup of 12.5 becomes 25 and iFinalPriceMod keeps
                ' that 25. If the container already held 10 under Lift Handle, the stored and
                ' logged total is 35.
                iPriceMod *= 2
                iFinalPriceMod = iPriceMod
                iPriceMod += ppmcCurrent.GetPriceModValue("Lift Handle")
                ppmcCurrent.SetPriceModValue("Lift Handle", iPriceMod)
                ' The "+" entry records both the new total and the amount this rule added, so the
                ' history shows the step as well as the result.
                AddPricingHistory("Lift Handle", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "+", 86037, iFinalPriceMod, False)
            End If

            'Lift Handle - Majesta Lift Handles Add 2017
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Majesta handles need the model, a visible handle answer other than No, and an
            ' included sash; there is no quantity test and no vinyl test here.
            bCondition = bCondition AndAlso winiCurrent.QV139_HardwareAccessories_BottomSashLiftHandlesAnswer <> "No" AndAlso IsVisible(winiCurrent.Q139_HardwareAccessories_BottomSashLiftHandles)
            If bCondition Then
                If winiCurrent.CFNotSet_IsSubUnitIncludedSash Then
                    winiCurrent.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bCondition = winiCurrent.CF_IsSubUnitIncludedSash
            End If
            If bCondition Then
                ' Unlike the DH-SH rule, the PLU here is the unit's pricing lookup answer, the
                ' second attribute is empty and the amount is not doubled.
                sPLU = winiCurrent.QV16_Unit_PricingLookupAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - Majesta Lift Handles Add 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                ' Writes over Lift Handle rather than adding to it. When the pocket-window rule
                ' above also fired for a Majesta unit, its sum is replaced by this amount.
                ppmcCurrent.SetPriceModValue("Lift Handle", iPriceMod)
                AddPricingHistory("Lift Handle", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86038, iFinalPriceMod, False)
            End If

            'Sash Limit Clips - DH-SH Sash Limit Clips Add 2017
            bCondition = winiCurrent.iPType = ProductTypes.DoubleHung AndAlso winiCurrent.QV141_HardwareAccessories_SashLimitClipsAnswer <> "None" AndAlso IsVisible(winiCurrent.Q141_HardwareAccessories_SashLimitClips)
            ' Sash limit clips apply to double hung units, else single hung ones. Each needs a
            ' visible clip answer other than None and a non-vinyl window, and reuses the cached
            ' IsVinyl when an earlier block already asked.
            If bCondition Then
                If winiCurrent.CFNotSet_IsVinyl Then
                    winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsVinyl = False
                End If
                bCondition = Not winiCurrent.CF_IsVinyl
            End If
            If Not bCondition Then
                bCondition = winiCurrent.iPType = ProductTypes.SingleHung AndAlso winiCurrent.QV141_HardwareAccessories_SashLimitClipsAnswer <> "None" AndAlso IsVisible(winiCurrent.Q141_HardwareAccessories_SashLimitClips)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsVinyl Then
                        winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not winiCurrent.CF_IsVinyl
                End If
            End If
            ' The clip answer is the PLU; the looked-up amount is added to any Sash Limit Clips
            ' value already in the container and logged with "+".
            If bCondition Then
                sPLU = winiCurrent.QV141_HardwareAccessories_SashLimitClipsAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - DH-SH Sash Limit Clips Add 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                iPriceMod += ppmcCurrent.GetPriceModValue("Sash Limit Clips")
                ppmcCurrent.SetPriceModValue("Sash Limit Clips", iPriceMod)
                AddPricingHistory("Sash Limit Clips", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "+", 86039, iFinalPriceMod, False)
            End If

            'Hardware - Old World DH Chain and Pulley 2017
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Chain and pulley apply to Old World Classic units that are a complete unit, else a
            ' loose sash, else a loose frame. Each custom check is asked only when the one before
            ' was False.
            If bCondition Then
                If winiCurrent.CFNotSet_IsCompleteUnit Then
                    winiCurrent.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = winiCurrent.CF_IsCompleteUnit
            End If
            If Not bCondition Then
                bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsLooseSash Then
                        winiCurrent.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = winiCurrent.CF_IsLooseSash
                End If
            End If
            If Not bCondition Then
                bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsLooseFrame Then
                        winiCurrent.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = winiCurrent.CF_IsLooseFrame
                End If
            End If
            If bCondition Then
                sPLU = winiCurrent.QV142_HardwareAccessories_ChainandPulleyandComplimentaryScrewsAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - Old World DH Chain and Pulley 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                ' Added to Hardware. The Majesta Hoppe block further down writes Hardware
                ' outright, but it needs a Majesta model, so it never fires for the same window as
                ' this Old World Classic rule.
                iPriceMod += ppmcCurrent.GetPriceModValue("Hardware")
                ppmcCurrent.SetPriceModValue("Hardware", iPriceMod)
                AddPricingHistory("Hardware", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "+", 86040, iFinalPriceMod, False)
            End If

            'Ogee Lugs
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Old World Classic" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Ogee lugs apply when the visible model is Old World Classic, or failing that
            ' Sterling.
            If Not bCondition Then
                bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            End If
            ' This lookup has no table name and passes "1763" in the second position, the series
            ' ID as text for the PLU and the ogee lug answer as the second attribute. Its amount
            ' is added to Ogee Lugs.
            If bCondition Then
                sPLU = CStr(winiCurrent.iSeriesID)
                sAttr2 = winiCurrent.QV143_HardwareAccessories_OgeeLugsAnswer
                sUCName = String.Empty
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "1763", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                iPriceMod += ppmcCurrent.GetPriceModValue("Ogee Lugs")
                ppmcCurrent.SetPriceModValue("Ogee Lugs", iPriceMod)
                AddPricingHistory("Ogee Lugs", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "+", 86041, iFinalPriceMod, False)
            End If

            'Ogee Lugs
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Second ogee rule, for Sterling only, needing lug answer Yes and exterior sash finish
            ' K-Kron2 with both questions visible. A unit meeting it also met the rule above, so
            ' Ogee Lugs ends as the prior value plus both lookups, e.g. 0 + 30 + 15 = 45.
            bCondition = bCondition AndAlso winiCurrent.QV143_HardwareAccessories_OgeeLugsAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q143_HardwareAccessories_OgeeLugs)
            bCondition = bCondition AndAlso winiCurrent.QV144_SpeciesFinishColor_ExteriorSashFinishAnswer = "K-Kron2" AndAlso IsVisible(winiCurrent.Q144_SpeciesFinishColor_ExteriorSashFinish)
            If bCondition Then
                ' Every string argument except "1764" is empty for this lookup.
                sPLU = String.Empty
                sAttr2 = String.Empty
                sUCName = String.Empty
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "1764", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                iPriceMod += ppmcCurrent.GetPriceModValue("Ogee Lugs")
                ppmcCurrent.SetPriceModValue("Ogee Lugs", iPriceMod)
                AddPricingHistory("Ogee Lugs", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "+", 86497, iFinalPriceMod, False)
            End If

            'Nite Latch
            If winiCurrent.CFNotSet_IsVinyl Then
                winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                winiCurrent.CFNotSet_IsVinyl = False
            End If
            ' Read after the cache fill just above, so CF_IsVinyl always holds an answer at this
            ' point.
            bCondition = winiCurrent.CF_IsVinyl
            If bCondition Then
                iPriceMod = CustomValue("ReturnNiteLatchPrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ' "=" in the history marks an overwrite of the modifier, unlike the "+" entries
                ' that record an added amount.
                ppmcCurrent.SetPriceModValue("Nite Latch", iPriceMod)
                AddPricingHistory("Nite Latch", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86042, iFinalPriceMod, False)
            End If

            'Window Opening Control Device - always included
            bCondition = True
            ' bCondition is forced True, so every window has Window Opening Control Device written
            ' over with the CustomValue result on each pass, whatever it held before.
            If bCondition Then
                iPriceMod = CustomValue("ReturnFallProtectionDevicePrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Window Opening Control Device", iPriceMod)
                AddPricingHistory("Window Opening Control Device", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86043, iFinalPriceMod, False)
            End If

            'Top Sash Handle and Sash Limiter
            If winiCurrent.CFNotSet_IsVinyl Then
                winiCurrent.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                winiCurrent.CFNotSet_IsVinyl = False
            End If
            bCondition = winiCurrent.CF_IsVinyl
            If bCondition Then
                iPriceMod = CustomValue("ReturnTopSashHandlePrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Top Sash Handle", iPriceMod)
                AddPricingHistory("Top Sash Handle", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86044, iFinalPriceMod, False)

                iPriceMod = CustomValue("ReturnSashLimiterPrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Sash Limiter", iPriceMod)
                AddPricingHistory("Sash Limiter", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86045, iFinalPriceMod, False)
            End If

            'Fixed Sash
            bCondition = winiCurrent.QV145_HardwareAccessories_FixedSashAnswer <> "None" AndAlso IsVisible(winiCurrent.Q145_HardwareAccessories_FixedSash)
            ' Fixed sash needs a visible answer other than None, then the custom IsDoubleHung
            ' check (separate from the iPType comparisons used above), then IsForgent. Each is
            ' asked only if the previous one passed.
            If bCondition Then
                If winiCurrent.CFNotSet_IsDoubleHung Then
                    winiCurrent.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsDoubleHung = False
                End If
                bCondition = winiCurrent.CF_IsDoubleHung
            End If
            If bCondition Then
                If winiCurrent.CFNotSet_IsForgent Then
                    winiCurrent.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsForgent = False
                End If
                bCondition = winiCurrent.CF_IsForgent
            End If
            If bCondition Then
                iPriceMod = CustomValue("ReturnFixedSashPrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Fixed Sash", iPriceMod)
                AddPricingHistory("Fixed Sash", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86046, iFinalPriceMod, False)
            End If

            'Balance Cover
            If winiCurrent.CFNotSet_IsLatitude Then
                winiCurrent.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                winiCurrent.CFNotSet_IsLatitude = False
            End If
            bCondition = winiCurrent.CF_IsLatitude
            If bCondition Then
                iPriceMod = CustomValue("ReturnBalanceCoverPrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Balance Cover", iPriceMod)
                AddPricingHistory("Balance Cover", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86047, iFinalPriceMod, False)

                'Pass Thru Channel
                iPriceMod = CustomValue("ReturnPassThruPrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Pass Thru", iPriceMod)
                AddPricingHistory("Pass Thru", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86048, iFinalPriceMod, False)
            End If

            'Custodial Lock - Majesta
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' The three custodial lock rules are exclusive. The first two need answer Yes on a
            ' non-4500 unit and split on a visible Majesta model versus any other model. The third
            ' needs Yes - Keyed Alike on a 4500 unit. So at most one of them writes Custodial Lock
            ' per pass.
            bCondition = bCondition AndAlso winiCurrent.QV146_HardwareAccessories_CustodialLockAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q146_HardwareAccessories_CustodialLock)
            If bCondition Then
                If winiCurrent.CFNotSet_Is4500 Then
                    winiCurrent.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_Is4500 = False
                End If
                bCondition = Not winiCurrent.CF_Is4500
            End If
            If bCondition Then
                ' The lock answer is the PLU; only the table name differs between the three
                ' custodial rules.
                sPLU = winiCurrent.QV146_HardwareAccessories_CustodialLockAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - Majesta Custodial\Rosette Lock 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Custodial Lock", iPriceMod)
                AddPricingHistory("Custodial Lock", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86049, iFinalPriceMod, False)
            End If

            'Custodial Lock - CS-AW
            bCondition = winiCurrent.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            bCondition = bCondition AndAlso winiCurrent.QV146_HardwareAccessories_CustodialLockAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q146_HardwareAccessories_CustodialLock)
            If bCondition Then
                If winiCurrent.CFNotSet_Is4500 Then
                    winiCurrent.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_Is4500 = False
                End If
                bCondition = Not winiCurrent.CF_Is4500
            End If
            If bCondition Then
                sPLU = winiCurrent.QV146_HardwareAccessories_CustodialLockAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - CS-AW Custodial Lock 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Custodial Lock", iPriceMod)
                AddPricingHistory("Custodial Lock", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86050, iFinalPriceMod, False)
            End If

            'Custodial Lock - 4500
            bCondition = winiCurrent.QV146_HardwareAccessories_CustodialLockAnswer = "Yes - Keyed Alike" AndAlso IsVisible(winiCurrent.Q146_HardwareAccessories_CustodialLock)
            ' Unlike the two custodial rules above, this one requires Is4500 to be True and has no
            ' model test.
            If bCondition Then
                If winiCurrent.CFNotSet_Is4500 Then
                    winiCurrent.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_Is4500 = False
                End If
                bCondition = winiCurrent.CF_Is4500
            End If
            If bCondition Then
                sPLU = winiCurrent.QV146_HardwareAccessories_CustodialLockAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - 4500 Custodial Lock 2014"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Custodial Lock", iPriceMod)
                AddPricingHistory("Custodial Lock", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86051, iFinalPriceMod, False)
            End If

            'Hardware - Majesta Hoppe Locks
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Hoppe hardware applies to a Majesta unit whose Hoppe lock answer is anything but Top
            ' and Bottom Locks, or failing that whose check rail lock count is not "0". Each
            ' answer counts only when its question is visible.
            bCondition = bCondition AndAlso winiCurrent.QV147_HardwareAccessories_HoppeLockAnswer <> "Top and Bottom Locks" AndAlso IsVisible(winiCurrent.Q147_HardwareAccessories_HoppeLock)
            If Not bCondition Then
                bCondition = winiCurrent.QV35_Unit_ModelAnswer = "Majesta" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV148_HardwareAccessories_AmountofCheckRailLocksAnswer <> "0" AndAlso IsVisible(winiCurrent.Q148_HardwareAccessories_AmountofCheckRailLocks)
            End If
            If bCondition Then
                iPriceMod = CustomValue("ReturnMajestaHardwarePrice", New CustomPricingValueParam(ppmcCurrent, m_iPriceBookID))
                iFinalPriceMod = iPriceMod
                ' Writes over Hardware; the CustomValue amount replaces anything already stored
                ' there for this window.
                ppmcCurrent.SetPriceModValue("Hardware", iPriceMod)
                AddPricingHistory("Hardware", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86052, iFinalPriceMod, False)
            End If

            'Class 5 Balance
            bCondition = winiCurrent.QV35_Unit_ModelAnswer <> "XL Sterling" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' Class 5 balance applies directly to any visible model other than XL Sterling with
            ' answer Yes. An XL Sterling unit with Yes also needs a loose jambliner, and then
            ' IsSUAllwithoutBalances, IsSULeftwithBalances and IsSURightwithBalances must all be
            ' False.
            bCondition = bCondition AndAlso winiCurrent.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q149_HardwareAccessories_Class5Balance)
            If Not bCondition Then
                bCondition = winiCurrent.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q149_HardwareAccessories_Class5Balance)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsLooseJambliner Then
                        winiCurrent.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsLooseJambliner = False
                    End If
                    bCondition = winiCurrent.CF_IsLooseJambliner
                End If
                ' Each negated check runs only if the one before left bCondition True, so this
                ' order fixes which custom conditions get asked and cached for the window.
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSUAllwithoutBalances Then
                        winiCurrent.CF_IsSUAllwithoutBalances = CustomCondition("IsSUAllwithoutBalances", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSUAllwithoutBalances = False
                    End If
                    bCondition = Not winiCurrent.CF_IsSUAllwithoutBalances
                End If
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSULeftwithBalances Then
                        winiCurrent.CF_IsSULeftwithBalances = CustomCondition("IsSULeftwithBalances", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSULeftwithBalances = False
                    End If
                    bCondition = Not winiCurrent.CF_IsSULeftwithBalances
                End If
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSURightwithBalances Then
                        winiCurrent.CF_IsSURightwithBalances = CustomCondition("IsSURightwithBalances", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSURightwithBalances = False
                    End If
                    bCondition = Not winiCurrent.CF_IsSURightwithBalances
                End If
            End If
            If bCondition Then
                ' The Yes answer is the PLU; the looked-up amount is written over Class 5 Balance.
                sPLU = winiCurrent.QV149_HardwareAccessories_Class5BalanceAnswer
                sAttr2 = String.Empty
                sUCName = "Hardware - Class 5 Balance 2017"
                iPriceMod = Me.DataAccess.LookupPricingAttr(sUCName, "0", sPLU, sAttr2, m_iPriceBookID)
                iFinalPriceMod = iPriceMod
                ppmcCurrent.SetPriceModValue("Class 5 Balance", iPriceMod)
                AddPricingHistory("Class 5 Balance", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "=", 86053, iFinalPriceMod, False)
            End If

            'XL Sterling Window
            bCondition = winiCurrent.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
            ' XL Sterling with a visible Yes and a loose jambliner qualifies when the sub-unit is
            ' left with balances, or failing that right with balances.
            bCondition = bCondition AndAlso winiCurrent.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q149_HardwareAccessories_Class5Balance)
            If bCondition Then
                If winiCurrent.CFNotSet_IsLooseJambliner Then
                    winiCurrent.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsLooseJambliner = False
                End If
                bCondition = winiCurrent.CF_IsLooseJambliner
            End If
            If bCondition Then
                If winiCurrent.CFNotSet_IsSULeftwithBalances Then
                    winiCurrent.CF_IsSULeftwithBalances = CustomCondition("IsSULeftwithBalances", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                    winiCurrent.CFNotSet_IsSULeftwithBalances = False
                End If
                ' A True result here ends the rule, so the right-hand balance check below is asked
                ' only when this one was False.
                bCondition = winiCurrent.CF_IsSULeftwithBalances
            End If
            If Not bCondition Then
                bCondition = winiCurrent.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(winiCurrent.Q35_Unit_Model)
                bCondition = bCondition AndAlso winiCurrent.QV149_HardwareAccessories_Class5BalanceAnswer = "Yes" AndAlso IsVisible(winiCurrent.Q149_HardwareAccessories_Class5Balance)
                If bCondition Then
                    If winiCurrent.CFNotSet_IsLooseJambliner Then
                        winiCurrent.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsLooseJambliner = False
                    End If
                    bCondition = winiCurrent.CF_IsLooseJambliner
                End If
                If bCondition Then
                    If winiCurrent.CFNotSet_IsSURightwithBalances Then
                        winiCurrent.CF_IsSURightwithBalances = CustomCondition("IsSURightwithBalances", New CustomPricingConditionParam(ppmcCurrent, m_iPriceBookID))
                        winiCurrent.CFNotSet_IsSURightwithBalances = False
                    End If
                    bCondition = winiCurrent.CF_IsSURightwithBalances
                End If
            End If
            If bCondition Then
                ' The divisor is built as 0 + 2 = 2 and kept in iFinalPriceMod for the history
                ' entry. The current Class 5 Balance is then halved, e.g. 40 becomes 20, and
                ' logged with "/".
                iPriceMod = 0
                iPriceMod += 2
                iFinalPriceMod = iPriceMod
                iPriceMod = ppmcCurrent.GetPriceModValue("Class 5 Balance") / iPriceMod
                ppmcCurrent.SetPriceModValue("Class 5 Balance", iPriceMod)
                AddPricingHistory("Class 5 Balance", iPriceMod, iWI, -1, SubUnitTypes.None, -1, "/", 86054, iFinalPriceMod, False)
            End If

        Next

    End Sub

End Class
