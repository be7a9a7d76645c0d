' Walks the order's windows in index order and applies seven pricing rules to each window's
' price-mod container: three for series 37, then four for series 32. Each rule first tests plain
' fields on the window info, then asks named custom conditions whose results are cached on that
' same window info. On a match it reads a dimensional table by width or height. Four matches add
' the table amount to "Base Price" and three overwrite "Insulated Glass Deduct", and each write is
' followed by a pricing-history entry with its own fixed number. All rules share one match flag
' and one container, so their run order decides which values are read back and kept.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Script "

    ''' <summary>
    ''' Runs the insulated-glass deduct rules for every unit in the order. Series 37 rules come
    ''' first, then series 32 rules. Each rule either adds a table value to "Base Price" or sets
    ''' "Insulated Glass Deduct", and logs pricing history. Rules run in a fixed order on shared
    ''' price mods, so reordering them can change which deduct value survives.
    ''' </summary>
    <Global.WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S127(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
        ' Single match flag shared by all seven rules. The opening If/Else of each rule assigns it
        ' on every path, so a True left by one rule never carries into the next. Inside a rule,
        ' the If Not bTrue1 wrappers let a later alternative run only after every earlier one came
        ' out False.
        Dim bTrue1 As Boolean
        ' Scratch value reused by every lookup. It first receives the raw table amount. For the
        ' "+" rules it is then replaced by that amount plus the current Base Price, which is the
        ' number stored and logged.
        Dim fDimLookupPriceModValue1 As Single
        ' Raw table amount kept for the history operand. For the "=" rules it equals the stored
        ' value. For the "+" rules the stored value differs from it by the Base Price read just
        ' before the write.
        Dim fPMVO1 As Single

        ' Price-mod container for the current window. All GetPriceModValue and SetPriceModValue
        ' calls, all CustomCondition parameters and all DimensionalLookup calls (through
        ' ContainingUnit) use it, so every rule in one iteration acts on this one unit.
        Dim oPMC As PriceModContainer
        ' Holds the field answers and the CF_ / CFNotSet_ cache for the current window. Condition
        ' results are therefore kept per window info object, not per rule.
        Dim oWindowInfo As WindowInfo_PB8
        Dim oWindowSetInfo As WindowSetInfo_PB8
        Dim oGrilleAppInfo As GrilleAppInfo_PB8
        ' Also passed to every AddPricingHistory call as the unit position, so history entries
        ' line up with the container position used for the writes.
        Dim iWindow As Integer
        Dim iWindowsets As Integer
        Dim iWindowset As Integer
        ' Starts at 0 because the containers and the info arrays are read by zero-based position.
        iWindow = 0
        ' Runs once for each index 0 to iWindowCount - 1, and does nothing when iWindowCount is 0.
        ' m_lUnitPriceMods, lWinInfos and lGaInfos are all indexed by that same position. Each
        ' must hold at least iWindowCount entries.
        Do While iWindow <= iWindowCount - 1
            oPMC = m_lUnitPriceMods.Item(iWindow)
            oWindowInfo = lWinInfos(iWindow)
            oGrilleAppInfo = lGaInfos(iWindow)
            ' Recomputed on each pass from the unchanged count. A count of 3 gives 2, so sets 0, 1
            ' and 2 are searched. A count of 0 gives -1, and the For body below does not run.
            iWindowsets = iWindowsetCount - 1
            ' The first window set whose Windows collection contains this window is taken, and the
            ' search stops there. lWsInfos must hold at least iWindowsetCount entries.
            For iWindowset = 0 To iWindowsets
                If lWsInfos(iWindowset).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(iWindowset)
                    Exit For
                End If
            Next
            ' This series 37 gate repeats in every block that follows, changing only iBasePType
            ' (4, 11 or 9). Units with iPConf 3 never match any series 37 rule. The same goes for
            ' units whose nominal size answer is "Oversized". A Nothing answer compares unequal to
            ' "Oversized" in VB, so it passes this gate.
            If ((((oWindowInfo.iPType = 1 AndAlso _
                oWindowInfo.iBasePType = 4) AndAlso _
                oWindowInfo.iSeriesID = 37) AndAlso _
                oWindowInfo.iPConf <> 3) AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                ' Each custom condition is computed at most once per window and cached on
                ' oWindowInfo. The CFNotSet_ flag is cleared straight after the result is stored.
                ' Every later rule in this pass then reads the cached CF_ value instead of calling
                ' CustomCondition again. If you add a new condition, set its value before clearing
                ' its flag, or later rules will read a stale default. Because the nested Ifs
                ' short-circuit, a condition is only evaluated when a rule actually reaches it, so
                ' some flags may still be unset when the loop moves on.
                If oWindowInfo.CFNotSet_IsImpact Then
                    ' The parameter pairs this window's container with m_iPriceBookID, so the
                    ' cached answer reflects this unit under the current price book. Every
                    ' CustomCondition call in the method builds the same pairing.
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' The first rule (history number 87556) wants non-impact units. An impact
                ' base-type 4 unit leaves this alternative False, then fails the base-type 11 and
                ' 9 gates that follow, so it only gets as far as the "No Glass" alternatives.
                If Not oWindowInfo.CF_IsImpact Then
                    If oWindowInfo.CFNotSet_IsLooseFrame Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' None of the first three alternatives look at the glass answer. A non-impact
                    ' loose frame that is not a pocket replacement matches whatever glass is
                    ' chosen, even when the glass question is hidden.
                    If oWindowInfo.CF_IsLooseFrame Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        ' Example: a non-impact loose frame whose KVWPocketReplacement is True
                        ' gives False here. The later alternatives are still tried, but any that
                        ' reach the pocket check read the cached True and fail as well.
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            ' Example: a non-impact base-type 4 unit that is not a loose frame fails the first
            ' alternative at IsLooseFrame. It then fails the base-type 11 and 9 gates, and matches
            ' the fourth alternative if its glass answer is a visible "No Glass" and it is not a
            ' pocket replacement.
            If Not bTrue1 Then
                ' A base-type 4 unit stops at the second test of this gate, so no condition is
                ' asked again. Only base-type 11 units can get past it.
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 11) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    ' For a base-type 11 unit, the gate of the first alternative failed before
                    ' IsImpact was asked, so this is where that condition is first computed for
                    ' it.
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If Not oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_IsLooseFrame Then
                            oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseFrame = False
                        End If
                        If oWindowInfo.CF_IsLooseFrame Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            If Not bTrue1 Then
                ' Last of the loose-frame alternatives. A base-type 9 unit reaches its conditions
                ' here for the first time, for the same reason as a base-type 11 unit above.
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 9) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If Not oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_IsLooseFrame Then
                            oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseFrame = False
                        End If
                        If oWindowInfo.CF_IsLooseFrame Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' The next three alternatives cover the same three base types again. They swap the
            ' loose-frame test for the glass answer, while still requiring non-impact and not
            ' pocket replacement.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 4) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    ' The glass answer counts only while its question is visible. A "No Glass"
                    ' answer left on a hidden question does not trigger the deduct.
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                ' bTrue1 first holds the type-and-glass test. Only if that is True does it get
                ' overwritten by the impact and pocket-replacement result. A unit with "No Glass"
                ' on a visible question is therefore priced here without any loose-frame check.
                If bTrue1 Then
                    ' A unit that passed the same gate in the first alternative already has
                    ' IsImpact cached, so this read costs no call. KVWPocketReplacement can be new
                    ' here only for units that failed at IsLooseFrame earlier.
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If Not oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' Example: a non-impact base-type 11 unit that is not a loose frame fails the second
            ' alternative. If it has a visible "No Glass" answer and is not a pocket replacement,
            ' it matches here.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 11) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If Not oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' Last alternative of the first rule, for base type 9. If it is False too, the first
            ' rule makes no change for this window.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 9) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    ' The same "No Glass" test is written out six times across the first and third
                    ' rules. Changing the answer text means editing every copy.
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If Not oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' Adds the non-impact Windquest table amount, looked up by width, onto the current
            ' Base Price. The sum is read back from oPMC at this point, so any earlier change to
            ' Base Price in this pass is kept.
            If bTrue1 Then
                ' Every lookup in this method passes Nothing, DimensionSets.Primary, False and 0
                ' in the same slots, and varies only the rounding dimension and the table name.
                ' The non-impact Windquest table here is therefore read against the unit's primary
                ' dimensions with width rounded first.
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Width, _
                    "WindquestStudioInsDeduct-NonImpact", 0)
                ' The raw lookup is copied before the next line overwrites
                ' fDimLookupPriceModValue1 with the running total. That way the history gets both
                ' the new Base Price and the amount added. Example: a lookup of 25 on a Base Price
                ' of 400 stores 425 and records 425 with operand 25 and operator "+".
                fPMVO1 = fDimLookupPriceModValue1
                ' The total is held as a Single, so it is rounded to Single precision before it is
                ' stored and logged.
                fDimLookupPriceModValue1 = (fDimLookupPriceModValue1 + oPMC.GetPriceModValue("Base Price"))
                oPMC.SetPriceModValue("Base Price", fDimLookupPriceModValue1)
                ' The entry carries window position iWindow, SubUnitTypes.None, -1 in the two
                ' other index slots, operator "+" and number 87556. The seven writes use 87556 to
                ' 87562 in order, so the number shows which rule produced an entry.
                AddPricingHistory("Base Price", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "+", 87556, fPMVO1, False)
            End If
            ' This rule covers impact units with a visible "Insulated" answer. The unit must not
            ' be a loose frame or sash, not loose glass, and not a pocket replacement. It is the
            ' same OR chain over iBasePType 4, 9 and 11 as above, but in a different order. The
            ' order does not change the outcome.
            If ((((oWindowInfo.iPType = 1 AndAlso _
                oWindowInfo.iBasePType = 4) AndAlso _
                oWindowInfo.iSeriesID = 37) AndAlso _
                oWindowInfo.iPConf <> 3) AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                ' Example: an impact base-type 4 unit with a visible "Insulated" answer passes
                ' here. If it is not loose frame or sash, not loose glass and not a pocket
                ' replacement, the Impact table then sets its deduct.
                bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            Else
                bTrue1 = False
            End If
            ' For an impact unit the first rule stopped at IsImpact, so IsLooseFrameOrSash and
            ' IsLooseGlass are first asked in this rule. Each is cached under its own flag,
            ' separate from IsLooseFrame.
            If bTrue1 Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' Unlike the first rule, this one needs CF_IsImpact True. A non-impact unit exits
                ' with False after one cached read.
                If oWindowInfo.CF_IsImpact Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    ' Loose frame or sash, and then loose glass, each exclude the unit. The checks
                    ' run in that order, so IsLooseGlass is asked only for units that are neither
                    ' a loose frame nor a loose sash.
                    If Not oWindowInfo.CF_IsLooseFrameOrSash Then
                        If oWindowInfo.CFNotSet_IsLooseGlass Then
                            oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseGlass = False
                        End If
                        If Not oWindowInfo.CF_IsLooseGlass Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            ' Reached only when the first alternative was False. A base-type 4 unit fails this
            ' gate and the next at once, so it never asks a condition twice within this rule.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 9) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                            oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                        End If
                        If Not oWindowInfo.CF_IsLooseFrameOrSash Then
                            If oWindowInfo.CFNotSet_IsLooseGlass Then
                                oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_IsLooseGlass = False
                            End If
                            If Not oWindowInfo.CF_IsLooseGlass Then
                                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                                End If
                                bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                            Else
                                bTrue1 = False
                            End If
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 11) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                            oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                        End If
                        If Not oWindowInfo.CF_IsLooseFrameOrSash Then
                            If oWindowInfo.CFNotSet_IsLooseGlass Then
                                oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_IsLooseGlass = False
                            End If
                            If Not oWindowInfo.CF_IsLooseGlass Then
                                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                                End If
                                bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                            Else
                                bTrue1 = False
                            End If
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' This rule (87557) touches only the container's "Insulated Glass Deduct". Base Price
            ' is left as the earlier rules set it.
            If bTrue1 Then
                ' The same Impact table also feeds the third rule's Base Price addition, so a
                ' change to this table moves both values.
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Width, _
                    "WindquestStudioInsDeduct-Impact", 0)
                fPMVO1 = fDimLookupPriceModValue1
                ' Unlike the Base Price rules, this one replaces "Insulated Glass Deduct" with the
                ' looked-up value rather than adding to it. The history records "=" with the same
                ' number as both result and operand. If another deduct rule matches the same
                ' window later in this pass, its value is the one left in place.
                oPMC.SetPriceModValue("Insulated Glass Deduct", fDimLookupPriceModValue1)
                ' Logged with operator "=" and number 87557. The operand equals the stored value,
                ' because nothing is added.
                AddPricingHistory("Insulated Glass Deduct", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "=", 87557, fPMVO1, False)
            End If
            ' Impact counterpart of the first rule. It is one OR of six blocks. In the first three
            ' the unit is impact, loose frame and not pocket. In the last three it is impact with
            ' a visible "No Glass" answer and not pocket. This rule and the first one need
            ' opposite values of CF_IsImpact, so at most one of them adds to Base Price for a
            ' window.
            If ((((oWindowInfo.iPType = 1 AndAlso _
                oWindowInfo.iBasePType = 4) AndAlso _
                oWindowInfo.iSeriesID = 37) AndAlso _
                oWindowInfo.iPConf <> 3) AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                ' The third rule (87558) opens with the same gate as the first two. For an impact
                ' unit IsImpact is cached by now, but IsLooseFrame is asked here for the first
                ' time, because the first rule left impact units at the IsImpact test.
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                If oWindowInfo.CF_IsImpact Then
                    If oWindowInfo.CFNotSet_IsLooseFrame Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' As in the first rule, the loose-frame alternatives ignore the glass answer.
                    ' Example: an impact loose frame with a hidden glass question that is not a
                    ' pocket replacement matches here.
                    If oWindowInfo.CF_IsLooseFrame Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            ' This rule checks base type 9 second and 11 third, unlike the first rule. Only one
            ' base type can pass a gate, so the result is the same.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 9) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_IsLooseFrame Then
                            oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseFrame = False
                        End If
                        If oWindowInfo.CF_IsLooseFrame Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 11) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_IsLooseFrame Then
                            oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseFrame = False
                        End If
                        If oWindowInfo.CF_IsLooseFrame Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' From here the alternatives need a visible "No Glass" answer plus impact and not
            ' pocket replacement. Loose frame is not tested.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 4) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    ' Example: an impact base-type 4 unit that is not a loose frame fails the
                    ' first alternative at IsLooseFrame and the next two at their gates. It
                    ' matches here with a visible "No Glass" answer if it is not a pocket
                    ' replacement.
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 9) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' Last alternative of the third rule, for base type 9's counterpart, base type 11. If
            ' it is False, Base Price keeps any value the first rule left.
            If Not bTrue1 Then
                If ((((oWindowInfo.iPType = 1 AndAlso _
                    oWindowInfo.iBasePType = 11) AndAlso _
                    oWindowInfo.iSeriesID = 37) AndAlso _
                    oWindowInfo.iPConf <> 3) AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                    bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                Else
                    bTrue1 = False
                End If
                If bTrue1 Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    If oWindowInfo.CF_IsImpact Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' Adds the impact Windquest table amount, looked up by width, to Base Price. This is
            ' the same pattern as the non-impact rule, with the addition done on the value read
            ' back from oPMC.
            If bTrue1 Then
                ' The arguments and the Width rounding match the non-impact lookup. Only the table
                ' name differs.
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Width, _
                    "WindquestStudioInsDeduct-Impact", 0)
                fPMVO1 = fDimLookupPriceModValue1
                fDimLookupPriceModValue1 = (fDimLookupPriceModValue1 + oPMC.GetPriceModValue("Base Price"))
                oPMC.SetPriceModValue("Base Price", fDimLookupPriceModValue1)
                ' Logged with operator "+" and number 87558. This is the last series 37 write for
                ' the window.
                AddPricingHistory("Base Price", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "+", 87558, fPMVO1, False)
            End If
            ' Series 32 rules check only the series and the size answer. They do not test iPType,
            ' iBasePType or iPConf, so any product type or configuration in series 32 can match.
            If (oWindowInfo.iSeriesID = 32 AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                ' Example: a series 32 unit that is not Oversized, with "Insulated" on a hidden
                ' question, gets False here, and no condition is asked for this rule.
                bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            Else
                bTrue1 = False
            End If
            ' Double-slider deduct applies only when the unit is a double slider. It must also be
            ' neither a loose frame or sash nor loose glass, and not a pocket replacement.
            If bTrue1 Then
                ' IsDoubleSlider is tested before the exclusions. For a unit that is not a double
                ' slider, the loose-frame-or-sash and loose-glass conditions are not asked in this
                ' rule.
                If oWindowInfo.CFNotSet_IsDoubleSlider Then
                    oWindowInfo.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleSlider = False
                End If
                If oWindowInfo.CF_IsDoubleSlider Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    If Not oWindowInfo.CF_IsLooseFrameOrSash Then
                        If oWindowInfo.CFNotSet_IsLooseGlass Then
                            oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseGlass = False
                        End If
                        If Not oWindowInfo.CF_IsLooseGlass Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            ' Sets "Insulated Glass Deduct" from the double-slider table by width, replacing any
            ' value already there.
            If bTrue1 Then
                ' The LatitudeDSLInsDeduct table is shared with the double-slider Base Price rule
                ' below, so changing it moves both values.
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Width, _
                    "LatitudeDSLInsDeduct", 0)
                fPMVO1 = fDimLookupPriceModValue1
                ' Stored with "=" and logged as 87559. Base Price is not touched by this rule.
                oPMC.SetPriceModValue("Insulated Glass Deduct", fDimLookupPriceModValue1)
                AddPricingHistory("Insulated Glass Deduct", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "=", 87559, fPMVO1, False)
            End If
            ' The double-slider Base Price rule (87560) has two alternatives. One is a loose frame
            ' with no glass test; the other is a loose sash with a visible "Insulated" answer.
            ' Both exclude pocket replacements.
            If (oWindowInfo.iSeriesID = 32 AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                ' IsDoubleSlider is already cached for a unit that passed the glass test in the
                ' deduct rule. A loose-frame unit with another glass answer has it asked here
                ' first.
                If oWindowInfo.CFNotSet_IsDoubleSlider Then
                    oWindowInfo.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleSlider = False
                End If
                If oWindowInfo.CF_IsDoubleSlider Then
                    If oWindowInfo.CFNotSet_IsLooseFrame Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' Example: a double-slider loose frame whose glass answer is "No Glass", and
                    ' that is not a pocket replacement, matches here and gets the double-slider
                    ' amount added to Base Price.
                    If oWindowInfo.CF_IsLooseFrame Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            If Not bTrue1 Then
                ' Here the glass test sits in the outer condition rather than in a separate bTrue1
                ' step. The effect is the same: the branch is skipped unless the answer is
                ' "Insulated" and the question is visible.
                If ((oWindowInfo.iSeriesID = 32 AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                    oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)) Then
                    If oWindowInfo.CFNotSet_IsDoubleSlider Then
                        oWindowInfo.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleSlider = False
                    End If
                    If oWindowInfo.CF_IsDoubleSlider Then
                        ' IsLooseSash is a condition of its own, cached separately from
                        ' IsLooseFrame and IsLooseFrameOrSash.
                        If oWindowInfo.CFNotSet_IsLooseSash Then
                            oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsLooseSash = False
                        End If
                        If oWindowInfo.CF_IsLooseSash Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            If bTrue1 Then
                ' Same table and Width rounding as the double-slider deduct. Here the amount is
                ' added rather than stored.
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Width, _
                    "LatitudeDSLInsDeduct", 0)
                fPMVO1 = fDimLookupPriceModValue1
                fDimLookupPriceModValue1 = (fDimLookupPriceModValue1 + oPMC.GetPriceModValue("Base Price"))
                oPMC.SetPriceModValue("Base Price", fDimLookupPriceModValue1)
                ' Logged with operator "+" and number 87560.
                AddPricingHistory("Base Price", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "+", 87560, fPMVO1, False)
            End If
            ' Single-hung deduct checks IsSingleHung, not IsDoubleSlider. The other requirements
            ' match the double-slider deduct: not loose frame or sash, not loose glass, not pocket
            ' replacement.
            If (oWindowInfo.iSeriesID = 32 AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                ' This is the same glass test as the double-slider deduct, so one series 32 unit
                ' can pass the glass test of both deduct rules.
                bTrue1 = oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            Else
                bTrue1 = False
            End If
            ' If both this rule and the double-slider deduct match, this one runs later. Its value
            ' is the one left in "Insulated Glass Deduct".
            If bTrue1 Then
                ' The exclusions are tested before IsSingleHung, the reverse of the double-slider
                ' deduct. IsLooseFrameOrSash and IsLooseGlass are therefore asked for any
                ' insulated series 32 unit, even one that is not single hung. A double slider that
                ' reached them earlier reads them from the cache.
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                If Not oWindowInfo.CF_IsLooseFrameOrSash Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    If Not oWindowInfo.CF_IsLooseGlass Then
                        If oWindowInfo.CFNotSet_IsSingleHung Then
                            oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSingleHung = False
                        End If
                        If oWindowInfo.CF_IsSingleHung Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            ' The single-hung table is looked up with RoundFirst.Height. The double-slider and
            ' Windquest tables use Width. Keep the same rounding dimension if these tables are
            ' changed.
            If bTrue1 Then
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Height, _
                    "LatitudeSHInsDeduct", 0)
                fPMVO1 = fDimLookupPriceModValue1
                oPMC.SetPriceModValue("Insulated Glass Deduct", fDimLookupPriceModValue1)
                ' Logged with operator "=" and number 87561. This is the last write to "Insulated
                ' Glass Deduct" for the window.
                AddPricingHistory("Insulated Glass Deduct", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "=", 87561, fPMVO1, False)
            End If
            ' The single-hung Base Price rule (87562) has two alternatives. One is loose frame and
            ' single hung with no glass test; the other is loose sash and single hung with a
            ' visible "Insulated" answer. The loose-frame or loose-sash condition is asked before
            ' IsSingleHung.
            If (oWindowInfo.iSeriesID = 32 AndAlso _
                oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then
                    oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                        New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Example: a single-hung loose frame that is not a pocket replacement matches here
                ' whatever its glass answer.
                If oWindowInfo.CF_IsLooseFrame Then
                    If oWindowInfo.CFNotSet_IsSingleHung Then
                        oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    If oWindowInfo.CF_IsSingleHung Then
                        If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                            oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            Else
                bTrue1 = False
            End If
            If Not bTrue1 Then
                If ((oWindowInfo.iSeriesID = 32 AndAlso _
                    oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                    oWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)) Then
                    ' IsLooseSash may already be cached from the double-slider Base Price rule,
                    ' but only for double sliders, because that rule asks IsDoubleSlider first.
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                            New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    If oWindowInfo.CF_IsLooseSash Then
                        If oWindowInfo.CFNotSet_IsSingleHung Then
                            oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", _
                                New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSingleHung = False
                        End If
                        If oWindowInfo.CF_IsSingleHung Then
                            If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                                oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", _
                                    New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                                oWindowInfo.CFNotSet_KVWPocketReplacement = False
                            End If
                            bTrue1 = Not oWindowInfo.CF_KVWPocketReplacement
                        Else
                            bTrue1 = False
                        End If
                    Else
                        bTrue1 = False
                    End If
                Else
                    bTrue1 = False
                End If
            End If
            ' Adds the single-hung table amount, looked up by height, onto Base Price. The history
            ' gets the new total and the raw lookup as its operand.
            If bTrue1 Then
                ' Same table and Height rounding as the single-hung deduct. The amount is added
                ' instead of stored.
                fDimLookupPriceModValue1 = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
                    DimensionSets.Primary, False, Global.WeltaRia.Data.RoundFirst.Height, _
                    "LatitudeSHInsDeduct", 0)
                fPMVO1 = fDimLookupPriceModValue1
                ' If a unit reports both double slider and single hung and meets both Base Price
                ' rules, both amounts add up. Example: 400 plus 20 from the double-slider table,
                ' then 15 from this one, stores 435.
                fDimLookupPriceModValue1 = (fDimLookupPriceModValue1 + oPMC.GetPriceModValue("Base Price"))
                oPMC.SetPriceModValue("Base Price", fDimLookupPriceModValue1)
                ' Logged with operator "+" and number 87562. This is the final write for the
                ' window before the index moves on.
                AddPricingHistory("Base Price", fDimLookupPriceModValue1, iWindow, _
                    -1, WeltaRia.SubUnitTypes.None, -1, "+", 87562, fPMVO1, False)
            End If
            ' The index is advanced by hand at the end of the body, because this is a Do While
            ' loop and not a For loop. Any early exit added inside the body must also advance
            ' iWindow, or the loop will not finish.
            iWindow = (iWindow + 1)
        Loop
    End Sub

#End Region 'End of script generated Subs

End Class
