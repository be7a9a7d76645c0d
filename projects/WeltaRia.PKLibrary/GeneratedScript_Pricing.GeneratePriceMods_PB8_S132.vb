' Applies two glass-related price adjustments to each window unit by testing fixed rule chains
' against the window's answers and against named custom conditions. For each window index, the
' method pairs the price-mod container in m_lUnitPriceMods with the WindowInfo_PB8 at the same
' index. It then evaluates an OR of AND-chains built from shape, series, nominal size, glass
' answer, question visibility and CustomCondition results. When the first rule group is met, it
' sets the "Insulated Glass Deduct" mod to a value from the "WindquestGEOInsDeduct-Impact"
' dimensional lookup; when the second, independent group is met, it adds a value from the same
' table to "Base Price". Custom conditions are cached on the window object through pairs of CF_
' values and CFNotSet_ flags, so all blocks share one result per condition and each condition is
' computed at most once here.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs the windows from 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos are
    ''' read by position, so each must hold at least iWindowCount entries, and lWsInfos must hold at
    ''' least iWindowsetCount. With iWindowCount of 0, nothing is read or changed. The two rule
    ''' groups run in order for every window and do not depend on each other's outcome, because the
    ''' second group rebuilds bCondition from scratch.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S132(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        Dim iIndex As Integer
        Dim sIndex As Integer
        Dim oPC As PriceModContainer = Nothing
        Dim oWSI As WindowSetInfo_PB8 = Nothing
        Dim oWin As WindowInfo_PB8
        Dim oGrilleApp As GrilleAppInfo_PB8
        
        ' Holds the running result of the current AND-chain. A False ends that chain, and the next
        ' "If bCondition = False" block then starts a new alternative, so each group acts as an OR
        ' of its alternatives.
        Dim bCondition As Boolean
        
        ' Keeps the raw looked-up amount for the history entry, while testval may be turned into a
        ' new total before it is stored, as in the Base Price rule.
        Dim origVal As Single
        Dim testval As Single
        
        ' One pass per window; all state read or cached in a pass belongs to that window's info
        ' object and container.
        For iIndex = 0 To iWindowCount - 1
            ' The container at the window's own index. Every CustomCondition call for this window
            ' receives it together with m_iPriceBookID, and both price changes are written into
            ' it.
            oPC = m_lUnitPriceMods.Item(iIndex)
            
            oWin = lWinInfos(iIndex)
            oGrilleApp = lGaInfos(iIndex)
            
            ' Finds the first window set whose Windows collection contains this window's oWindow.
            ' Exit For stops at the first match, so when sets overlap, the lowest index wins.
            For sIndex = 0 To iWindowsetCount - 1
                If lWsInfos(sIndex).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWSI = lWsInfos(sIndex)
                    Exit For
                End If
            Next
            
            ' This is the common guard for every alternative of the first group: GEOSQUARE shape,
            ' series 37, and a nominal size answer other than "Oversized". Each alternative
            ' recomputes the guard instead of reusing a stored value.
            bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' AndAlso short-circuits, so IsVisible is only called once the glass answer is
            ' "Insulated" and the guard has passed. An "Insulated" answer on a question that is
            ' not visible does not qualify.
            bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
            
            ' First alternative: IsCasementAwningTransom and IsImpact must be True, and
            ' IsLooseFrameOrSash, IsLooseGlass and KVWPocketReplacement must be False.
            If bCondition = True Then
                ' Lazy cache: CustomCondition runs only while CFNotSet_IsCasementAwningTransom is
                ' True. Clearing the flag makes every later block in both groups read
                ' CF_IsCasementAwningTransom instead of calling again. Each step runs only while
                ' bCondition is True, so conditions after a failed step are never computed in that
                ' chain.
                If oWin.CFNotSet_IsCasementAwningTransom Then
                    oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningTransom = False
                End If
                ' The cached value becomes the chain result directly. A False here skips the
                ' remaining steps of this alternative, without computing their conditions.
                bCondition = oWin.CF_IsCasementAwningTransom
            End If

            ' The same cache pattern is used for IsImpact. Whichever alternative first reaches
            ' this test fills the cache, and all the others reuse that result.
            If bCondition = True Then
                If oWin.CFNotSet_IsImpact Then
                    oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsImpact = False
                End If
                bCondition = oWin.CF_IsImpact
            End If
            
            ' Negated test: this alternative needs IsLooseFrameOrSash to be False. Every
            ' alternative in this group carries the same negated test, so a unit where it is True
            ' gets no deduct.
            If bCondition = True Then
                If oWin.CFNotSet_IsLooseFrameOrSash Then
                    oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCondition = Not (oWin.CF_IsLooseFrameOrSash)
            End If
            
            ' IsLooseGlass must also be False. It is computed only for units that have passed the
            ' transom, impact and loose-frame-or-sash steps.
            If bCondition = True Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not (oWin.CF_IsLooseGlass)
            End If
            
            ' The last step of every alternative in both groups excludes units where
            ' KVWPocketReplacement is True.
            If bCondition = True Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not (oWin.CF_KVWPocketReplacement)
            End If
            
            ' Second alternative, reached only when the first failed. It uses the same guard and
            ' glass test, with IsDoubleHungTransom in place of IsCasementAwningTransom. The later
            ' conditions come from the cache when the first chain got far enough to compute them.
            If bCondition = False Then
                ' The guard is re-tested because a False from the previous chain may have come
                ' from any step, not only from the guard.
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsDoubleHungTransom
                End If

                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseFrameOrSash Then
                        oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCondition = Not (oWin.CF_IsLooseFrameOrSash)
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not (oWin.CF_IsLooseGlass)
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Third alternative, using IsSingleHungTransom. Here the transom test comes after the
            ' impact and loose tests. Because the chain is an AND of the same terms, the order
            ' changes which CustomCondition calls happen, not the result.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseFrameOrSash Then
                        oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCondition = Not (oWin.CF_IsLooseFrameOrSash)
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not (oWin.CF_IsLooseGlass)
                End If
                
                ' A unit with impact glass that is not loose but is not a single-hung transom
                ' fails here and moves on to the sliding-door alternative.
                If bCondition = True Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsSingleHungTransom
                End If

                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Fourth and last alternative of the first group, using IsSlidingDoorTransom. If it
            ' also fails, bCondition stays False and no deduct is set for this window.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseFrameOrSash Then
                        oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCondition = Not (oWin.CF_IsLooseFrameOrSash)
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not (oWin.CF_IsLooseGlass)
                End If
                
                ' As in the third alternative, the transom test comes after the loose-glass test;
                ' a False here ends the first group for this window.
                If bCondition = True Then
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = oWin.CF_IsSlidingDoorTransom
                End If

                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Worked trace: a GEOSQUARE series-37 window of nominal size "Standard", with visible
            ' "Insulated" glass, IsCasementAwningTransom and IsImpact True, and the three negated
            ' conditions False, passes the first alternative. Its DoubleHung, SingleHung and
            ' SlidingDoor conditions are therefore never computed in this group.
            If bCondition = True Then
                ' Looks up an amount for the containing unit from the
                ' "WindquestGEOInsDeduct-Impact" table, using the BT_SQUARE dimension set and
                ' round-down. The Base Price rule below uses the same table and arguments.
                testval = DimensionalLookup(oPC.ContainingUnit, Nothing, DimensionSets.BT_SQUARE, False, WeltaRia.Data.RoundFirst.DIMENSIONAL_LOOKUP_ROUND_DOWN, "WindquestGEOInsDeduct-Impact", 0)
                
                origVal = testval
                
                ' Writes the looked-up value as it is, without reading the current mod first. In
                ' contrast, the Base Price rule adds to the value already present.
                oPC.SetPriceModValue("Insulated Glass Deduct", testval)
                ' The entry is logged with "=" and carries origVal, which here equals the stored
                ' value. This rule passes 87597, and the Base Price rule passes 87598.
                Me.AddPricingHistory("Insulated Glass Deduct", testval, iIndex, -1, WeltaRia.SubUnitTypes.INVALID_MODSET, -1, "=", 87597, origVal, False)
            End If


            ' The second rule group starts here and is independent of the first. bCondition is
            ' reset from the guard alone, with no glass test, so the first four alternatives of
            ' this group apply whatever the glass answer is.
            bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
            
            ' Casement/awning alternative of the loose-frame rule: IsCasementAwningTransom,
            ' IsImpact and IsLooseFrame must be True, and KVWPocketReplacement must be False.
            If bCondition = True Then
                If oWin.CFNotSet_IsCasementAwningTransom Then
                    oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = oWin.CF_IsCasementAwningTransom
            End If

            If bCondition = True Then
                If oWin.CFNotSet_IsImpact Then
                    oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsImpact = False
                End If
                bCondition = oWin.CF_IsImpact
            End If
            
            If bCondition = True Then
                ' Unlike the first group, these alternatives require IsLooseFrame to be True. It
                ' is a separate condition from IsLooseFrameOrSash, with its own cache flag, and
                ' these alternatives do not test IsLooseGlass.
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bCondition = oWin.CF_IsLooseFrame
            End If
            
            If bCondition = True Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not (oWin.CF_KVWPocketReplacement)
            End If
            
            ' Double-hung variant of the loose-frame alternative. Conditions cached by either
            ' group are reused; for example, an IsImpact result computed in the first group is not
            ' computed again here.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsDoubleHungTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
            
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = oWin.CF_IsLooseFrame
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Single-hung variant of the loose-frame alternative, with IsSingleHungTransom tested
            ' after IsLooseFrame.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
            
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = oWin.CF_IsLooseFrame
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsSingleHungTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Sliding-door variant, the last of the four alternatives that ignore the glass
            ' answer.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
            
                If bCondition = True Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = oWin.CF_IsLooseFrame
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = oWin.CF_IsSlidingDoorTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' The remaining four alternatives replace the loose-frame test with a visible "No
            ' Glass" glass answer. They require IsImpact and a transom condition, exclude
            ' KVWPocketReplacement, and test neither IsLooseFrame nor IsLooseGlass.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' As in the first group, IsVisible is reached only when the answer text is "No
                ' Glass" and the guard has passed.
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsCasementAwningTransom Then
                        oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = oWin.CF_IsCasementAwningTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Double-hung variant of the "No Glass" alternative.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsDoubleHungTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Single-hung variant of the "No Glass" alternative, with impact tested before the
            ' transom condition.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsSingleHungTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' Sliding-door variant of the "No Glass" alternative. If it fails too, Base Price is
            ' left unchanged for this window.
            If bCondition = False Then
                bCondition = (oWin.iShape = WeltaRia.WindowTypes.ENUM_WINDOW_GEOSQUARE AndAlso oWin.iSeriesID = 37 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(oWin.Q23_Glass_Glass))
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsImpact Then
                        oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsImpact = False
                    End If
                    bCondition = oWin.CF_IsImpact
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = oWin.CF_IsSlidingDoorTransom
                End If
                
                If bCondition = True Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not (oWin.CF_KVWPocketReplacement)
                End If
            End If
            
            ' The addition applies if any of the eight alternatives held. For example, a
            ' loose-frame casement/awning impact unit with "Insulated" glass passes the first
            ' alternative of this group, whatever the loose-frame-or-sash result. If that result
            ' was False and the other first-group conditions held, the same unit receives both the
            ' deduct above and this Base Price addition.
            If bCondition = True Then
                ' The lookup is repeated rather than reusing testval from the first group, so a
                ' value from that group never carries over into this one.
                testval = DimensionalLookup(oPC.ContainingUnit, Nothing, DimensionSets.BT_SQUARE, False, WeltaRia.Data.RoundFirst.DIMENSIONAL_LOOKUP_ROUND_DOWN, "WindquestGEOInsDeduct-Impact", 0)
                
                origVal = testval
                ' Adds the looked-up amount to the current Base Price. For example, a Base Price
                ' of 500 and a lookup of -40 give 460, which is then stored. Because the rule
                ' reads and writes the same mod, calling this method again on the same containers
                ' adds the amount again.
                testval = testval + oPC.GetPriceModValue("Base Price")
                oPC.SetPriceModValue("Base Price", testval)
                ' The entry is logged with "+", with testval as the new total and origVal as the
                ' added amount (460 and -40 in the example above).
                Me.AddPricingHistory("Base Price", testval, iIndex, -1, WeltaRia.SubUnitTypes.INVALID_MODSET, -1, "+", 87598, origVal, False)
            End If
            
        Next
    End Sub

End Class
