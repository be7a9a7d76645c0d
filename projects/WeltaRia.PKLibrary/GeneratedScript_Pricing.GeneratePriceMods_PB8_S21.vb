' Sets a Base Price for each window by going through the windows in index order and testing three
' rules, one after another, against one running flag. Each rule is an OR of alternatives, and each
' alternative is an AND chain. The chain tests plain fields on the window info first, then named
' custom conditions. Each custom condition result is kept on the window info in a CF_ field
' guarded by a CFNotSet_ flag, so a condition shared by several alternatives or rules reaches
' CustomCondition only the first time a chain gets to it. When a rule holds, a dimensional lookup
' on the containing unit gives the price, which is written to the window's container from
' m_lUnitPriceMods and recorded with AddPricingHistory.
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.PricingKernel

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Sets Base Price for each window matching one of three rules. Two rules are for shape 8
    ''' and use the octagon table; one is for shape 13 and uses the quarter-circle table. All
    ''' three need series 37 and a visible performance question with a listed answer. Windows
    ''' matching no rule get no Base Price here, though their CF_ caches may still be filled
    ''' along the way.
    ''' </summary>
    <[JitInPKCaching]()>
    Private Sub GeneratePriceMods_PB8_S21(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Holds the window set that the search below finds for the current window. The search
        ' assigns it only when a set contains the window.
        Dim curWinSet As WindowSetInfo_PB8 = Nothing
        ' Running result shared by every chain in the loop body. Each alternative is entered only
        ' through Not bCondition, so it begins with this flag False. Its first statement then
        ' overwrites the flag with the field test, so nothing from the failed alternative carries
        ' over.
        Dim bCondition As Boolean
        ' m_lUnitPriceMods, lWinInfos and lGaInfos are all indexed by the same i, so each
        ' needs at least iWindowCount entries. With a count of 0, nothing is priced.
        For i As Integer = 0 To iWindowCount - 1
            ' cont is the price-mod container for window i. It is passed to every custom
            ' condition and receives the Base Price.
            Dim cont = m_lUnitPriceMods(i)
            ' curWin supplies the shape, series, custom sizing and performance answer fields that
            ' every rule tests. Its CF_ and CFNotSet_ pairs hold this window's custom condition
            ' results. So rules 2 and 3 see the cache in whatever state the earlier rules left it
            ' for this window.
            Dim curWin = lWinInfos(i)
            Dim curGa = lGaInfos(i)

            ' Scans the window sets in index order and stops at the first one whose Windows
            ' collection contains this window. If a window appears in two sets, the lower index
            ' wins. With iWindowsetCount 0 the body never runs. lWsInfos must hold at least
            ' iWindowsetCount entries.
            For iWindowsetIterator As Integer = 0 To iWindowsetCount - 1
                If (lWsInfos(iWindowsetIterator).windowSet.Windows.Contains(curWin.oWindow)) Then
                    curWinSet = lWsInfos(iWindowsetIterator)
                    Exit For
                End If
            Next

            ' Rule 1 tests the cheap fields first. AndAlso stops at the first false test, so
            ' IsVisible and the custom conditions below run only for shape 8, series 37
            ' windows with iCustomSizing 1 and this exact answer.
            bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
            ' Each later test runs only while bCondition is still True, so one failing test
            ' skips the rest. A custom condition that is never reached stays unevaluated and
            ' is not cached for this window.
            If (bCondition) Then
                ' If this flag is already False when the chain gets here, no call is made and the
                ' CF_ value is used as it stands, whichever earlier chain stored it.
                If (curWin.CFNotSet_IsCasementAwningTransom) Then
                    ' CustomCondition runs at most once per window for each named condition.
                    ' The CFNotSet_ flag is cleared right after the result is stored in CF_.
                    ' Every later check of the same name on curWin then reads CF_ instead,
                    ' whether it comes later in this rule or in a later rule. Keep the store
                    ' and the flag clear together. A branch that sets CF_ without clearing the
                    ' flag calls CustomCondition again, and one that clears the flag without
                    ' setting CF_ reads whatever CF_ already held.
                    curWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsCasementAwningTransom = False
                End If
                ' The transom result is used as it is, not negated. True lets the loose frame test
                ' run next. False skips the rest of this alternative and moves on to the Not Rated
                ' answer.
                bCondition = curWin.CF_IsCasementAwningTransom
            End If
            If (bCondition) Then
                ' Example: a Zone 4 window whose transom result is True and whose loose frame
                ' result is True stops here with bCondition False. IsLooseGlass is then never
                ' asked for it in this alternative.
                If (curWin.CFNotSet_IsLooseFrame) Then
                    curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsLooseFrame = False
                End If
                ' The loose frame and loose glass results are negated. The alternative holds
                ' only when both are False and the transom test above was True.
                bCondition = Not curWin.CF_IsLooseFrame
            End If
            ' Reached only after the transom test passed and the loose frame result was False.
            ' This is the last test of the first alternative, so its negated result becomes the
            ' alternative's result.
            If (bCondition) Then
                If (curWin.CFNotSet_IsLooseGlass) Then
                    curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not curWin.CF_IsLooseGlass
            End If
            ' The alternatives are OR-ed. This one is tried only when the one above failed,
            ' and once any alternative holds, the rest are skipped. In this rule the four
            ' alternatives differ only in the performance answer text.
            If (Not bCondition) Then
                ' String = compares the whole value, so the "- Not Rated" answer needs its own
                ' alternative. The plain "Impact Missile D - Zone 4" test above does not match
                ' it.
                bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                ' Example: a shape 8, series 37, custom sizing 1 window answered "Impact Missile D
                ' - Zone 4 - Not Rated", with the question visible, fails the first alternative at
                ' its answer comparison before any custom condition runs. It passes the field test
                ' here, so any CustomCondition call made for it in rule 1 happens in this block.
                If (bCondition) Then
                    ' The four alternatives need four different exact answer texts, so for one
                    ' window at most one of them passes its field test and reaches these custom
                    ' conditions. Within rule 1 the CF_ cache therefore saves no call. It pays off
                    ' in rule 2, which asks IsLooseFrame and IsLooseGlass again.
                    If (curWin.CFNotSet_IsCasementAwningTransom) Then
                        curWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' This chain reads the same three cache slots as the first alternative, in the
                    ' same order. The four alternatives of rule 1 keep the same custom condition
                    ' chain and differ only in answer text.
                    bCondition = curWin.CF_IsCasementAwningTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    ' Negated like the first alternative. A True loose frame result ends this
                    ' alternative here.
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
            End If
            If (Not bCondition) Then
                ' Third alternative, for the plain hurricane answer. Example: a window answered
                ' "High Velocity Hurricane Zone - Not Rated" fails here because = compares the
                ' whole string. It then matches the fourth alternative below.
                bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsCasementAwningTransom) Then
                        curWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' For a hurricane window this is the first place in rule 1 where
                    ' IsCasementAwningTransom can be asked, since the two Zone 4 alternatives
                    ' failed at their answer comparison.
                    bCondition = curWin.CF_IsCasementAwningTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
            End If
            If (Not bCondition) Then
                ' Last alternative of rule 1. If its field test fails, or a custom test after it
                ' fails, bCondition stays False past the End If and rule 1 sets no price for this
                ' window.
                bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsCasementAwningTransom) Then
                        curWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = curWin.CF_IsCasementAwningTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
            End If
            ' True here only when some alternative's whole chain held. Later alternatives are
            ' entered only through Not bCondition, so the first one that holds ends the search.
            ' The lookup below takes nothing from which alternative matched, so all four give the
            ' same price.
            If (bCondition) Then
                ' The price is looked up from the dimensions of the unit that contains the
                ' window, with RoundFirst.Height. The value is stored unchanged.
                Dim dBasePrice As Single = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Height, "WindquestTransomOctagonBasePrice IPD", 0)
                Dim dOrigValue As Single = dBasePrice
                ' Rules 1 and 2 both set Base Price from the same table. A window matching
                ' both has it set twice, with one history entry per rule, and rule 2 runs
                ' last.
                cont.SetPriceModValue("Base Price", dBasePrice)
                ' dOrigValue is copied from the looked-up price and nothing changes it, so the
                ' new and original values in the history are equal. i ties the entry to this
                ' window.
                AddPricingHistory("Base Price", dBasePrice, i, -1, -1, -1, "=", 87957, dOrigValue, False)
            End If

            ' Rule 2 starts over: bCondition is reassigned here, so rule 1's result has no
            ' effect on it. It uses the same size fields and four answers as rule 1 but needs
            ' a single-hung transom instead of a casement/awning transom.
            bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
            ' Rule 2 asks about loose frame and loose glass before the transom kind, the reverse
            ' of rule 1. Example: for a Zone 4 window that failed the casement/awning test in rule
            ' 1, IsLooseFrame was never asked there, so this line is where IsLooseFrame is first
            ' computed for it.
            If (bCondition) Then
                If (curWin.CFNotSet_IsLooseFrame) Then
                    curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsLooseFrame = False
                End If
                ' Example: a window whose IsLooseFrame rule 1 cached as True is stopped here
                ' without a new CustomCondition call. The cached value is read and negated to
                ' False, so IsLooseGlass and IsSingleHungTransom are not asked for it in this
                ' alternative.
                bCondition = Not curWin.CF_IsLooseFrame
            End If
            If (bCondition) Then
                If (curWin.CFNotSet_IsLooseGlass) Then
                    curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsLooseGlass = False
                End If
                ' Passing here means both loose tests came out False, whether just computed or
                ' read from the cache, so only the transom kind remains.
                bCondition = Not curWin.CF_IsLooseGlass
            End If
            If (bCondition) Then
                ' IsSingleHungTransom is new in this rule. IsLooseFrame and IsLooseGlass are
                ' read from CF_ if rule 1 evaluated them for this window.
                If (curWin.CFNotSet_IsSingleHungTransom) Then
                    curWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsSingleHungTransom = False
                End If
                ' Unlike the loose tests, this result is not negated: the transom must be single
                ' hung. If it is False, the Not Rated alternative is tried next, though it cannot
                ' pass for a window with the plain Zone 4 answer.
                bCondition = curWin.CF_IsSingleHungTransom
            End If
            If (Not bCondition) Then
                ' Entered only when the first alternative of rule 2 failed. Its field test differs
                ' from the first one only in the answer text, and its chain uses the same order:
                ' loose frame, loose glass, single hung.
                bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSingleHungTransom) Then
                        curWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    ' Last test of the second alternative. False hands over to the hurricane
                    ' alternatives.
                    bCondition = curWin.CF_IsSingleHungTransom
                End If
            End If
            If (Not bCondition) Then
                ' Example: a window with the plain hurricane answer fails the two Zone 4
                ' alternatives at the answer comparison, with no custom calls, then runs its whole
                ' chain here. If rule 1's hurricane alternative already reached IsLooseFrame and
                ' IsLooseGlass for it, only IsSingleHungTransom may still call CustomCondition.
                bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSingleHungTransom) Then
                        curWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    ' Same single hung requirement as the Zone 4 alternatives.
                    bCondition = curWin.CF_IsSingleHungTransom
                End If
            End If
            If (Not bCondition) Then
                ' Fourth alternative of rule 2. If it fails too, the price block below is skipped
                ' and this rule sets no Base Price for the window.
                bCondition = (curWin.iShape = 8 AndAlso curWin.iSeriesID = 37 AndAlso curWin.iCustomSizing = 1 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSingleHungTransom) Then
                        curWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = curWin.CF_IsSingleHungTransom
                End If
            End If
            ' Reached when any of rule 2's four alternatives held: the window carries one of the
            ' four answer texts, is single hung, and has neither a loose frame nor loose glass.
            If (bCondition) Then
                ' The lookup is given the containing unit, not the window. Two windows of the same
                ' unit that both reach this line make the lookup with the same arguments.
                Dim dBasePrice As Single = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Height, "WindquestTransomOctagonBasePrice IPD", 0)
                Dim dOrigValue As Single = dBasePrice
                cont.SetPriceModValue("Base Price", dBasePrice)
                ' Same table and history call as rule 1, with a different fixed number passed.
                AddPricingHistory("Base Price", dBasePrice, i, -1, -1, -1, "=", 87958, dOrigValue, False)
            End If

            ' Rule 3 covers shape 13. Unlike rules 1 and 2 it does not test iCustomSizing, and
            ' it accepts only the two answers without "- Not Rated". There are ten
            ' alternatives: five transom kinds (casement/awning, swinging door, sliding door,
            ' single hung, double hung), each tried for Zone 4 and then for High Velocity
            ' Hurricane Zone. Every alternative also needs a standard round top and neither
            ' loose frame nor loose glass.
            bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
            ' First of the ten rule 3 alternatives. A shape 13 window fails every field test in
            ' rules 1 and 2, so no custom condition is asked for it there. Any of its CFNotSet_
            ' flags still set on entry to this method is first cleared in rule 3.
            If (bCondition) Then
                If (curWin.CFNotSet_IsCasementAwningTransom) Then
                    curWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsCasementAwningTransom = False
                End If
                ' The casement/awning result is used directly. If it is False, this alternative
                ' ends and the swinging door alternative below is tried.
                bCondition = curWin.CF_IsCasementAwningTransom
            End If
            If (bCondition) Then
                If (curWin.CFNotSet_IsLooseFrame) Then
                    curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsLooseFrame = False
                End If
                ' A True loose frame result ends this alternative, and is read back from the cache
                ' by each later alternative that reaches its loose frame test.
                bCondition = Not curWin.CF_IsLooseFrame
            End If
            If (bCondition) Then
                If (curWin.CFNotSet_IsLooseGlass) Then
                    curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not curWin.CF_IsLooseGlass
            End If
            If (bCondition) Then
                If (curWin.CFNotSet_IsStandardRoundTop) Then
                    curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                    curWin.CFNotSet_IsStandardRoundTop = False
                End If
                ' Round top is the last test here, so a window passes this alternative only with a
                ' casement/awning transom, no loose frame or loose glass, and a standard round
                ' top.
                bCondition = curWin.CF_IsStandardRoundTop
            End If
            ' The shape, series and answer test is repeated in each alternative because the
            ' failed chain above left bCondition False. Only the custom conditions differ from
            ' one alternative to the next.
            If (Not bCondition) Then
                ' Swinging door alternative. Example: a Zone 4 shape 13 window whose
                ' casement/awning result was False reaches here with IsLooseFrame still unasked.
                ' It is asked now, then IsLooseGlass, and IsStandardRoundTop before
                ' IsSwingingDoorTransom.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    ' If the first alternative cached IsLooseFrame as True, this reads it back and
                    ' fails at once. That same cached True ends every later rule 3 alternative at
                    ' its loose frame test, except the double hung ones, which ask
                    ' IsDoubleHungTransom first.
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    ' Round top is checked before the swinging door kind here, while the sliding
                    ' door and single hung alternatives check their kind first. For a window whose
                    ' round top result is False, this alternative never asks
                    ' IsSwingingDoorTransom.
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSwingingDoorTransom) Then
                        curWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    ' Last test of this alternative. False moves on to sliding door.
                    bCondition = curWin.CF_IsSwingingDoorTransom
                End If
            End If
            If (Not bCondition) Then
                ' Sliding door alternative, with the same field test. Its loose frame and loose
                ' glass checks come from the cache whenever an earlier alternative got that far
                ' for this window.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSlidingDoorTransom) Then
                        curWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    ' Kind is tested before round top here. Example: a window with a sliding door
                    ' transom whose round top result is False fails at the next block.
                    ' IsStandardRoundTop is read from the cache if the first two alternatives
                    ' already computed it.
                    bCondition = curWin.CF_IsSlidingDoorTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            If (Not bCondition) Then
                ' Single hung alternative. It has the same form as the sliding door one, with
                ' IsSingleHungTransom in place of IsSlidingDoorTransom.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSingleHungTransom) Then
                        curWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    ' Same cache slot as rule 2's single hung test, though a shape 13 window never
                    ' reaches that test in rule 2.
                    bCondition = curWin.CF_IsSingleHungTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            If (Not bCondition) Then
                ' This alternative tests the transom kind before loose frame and loose glass,
                ' unlike the others. For a window that fails early, this order decides which
                ' CustomCondition calls are made.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsDoubleHungTransom) Then
                        curWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    ' Because the double hung kind comes first, a window whose cached loose frame
                    ' result is True still gets IsDoubleHungTransom computed here, if not yet
                    ' cached, before failing at the loose frame test.
                    bCondition = curWin.CF_IsDoubleHungTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    ' Last Zone 4 alternative. If it fails, the five hurricane alternatives
                    ' follow, and none of them can pass for a Zone 4 window because their answer
                    ' text differs.
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            If (Not bCondition) Then
                ' From here the same five transom kinds are tried again for the High Velocity
                ' Hurricane Zone answer.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                ' Hurricane casement/awning alternative. A window with the Zone 4 answer fails
                ' here at the field test with no custom calls, so the five hurricane alternatives
                ' cost a Zone 4 window only field comparisons.
                If (bCondition) Then
                    If (curWin.CFNotSet_IsCasementAwningTransom) Then
                        curWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = curWin.CF_IsCasementAwningTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            If (Not bCondition) Then
                ' Swinging door for the hurricane answer, keeping the same order as its Zone 4
                ' twin: loose tests, then round top, then the door kind.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSwingingDoorTransom) Then
                        curWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = curWin.CF_IsSwingingDoorTransom
                End If
            End If
            If (Not bCondition) Then
                ' Sliding door for the hurricane answer. Kind before round top, as in its Zone 4
                ' twin.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSlidingDoorTransom) Then
                        curWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = curWin.CF_IsSlidingDoorTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            If (Not bCondition) Then
                ' Single hung for the hurricane answer.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsSingleHungTransom) Then
                        curWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = curWin.CF_IsSingleHungTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            If (Not bCondition) Then
                ' Final alternative of rule 3. For a hurricane window, each custom condition it
                ' needs here may already be cached from the four hurricane alternatives above,
                ' except IsDoubleHungTransom, which no other rule asks for such a window.
                bCondition = (curWin.iShape = 13 AndAlso curWin.iSeriesID = 37 AndAlso curWin.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(curWin.Q26_Performance_Performance))
                If (bCondition) Then
                    If (curWin.CFNotSet_IsDoubleHungTransom) Then
                        curWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = curWin.CF_IsDoubleHungTransom
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseFrame) Then
                        curWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not curWin.CF_IsLooseFrame
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsLooseGlass) Then
                        curWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not curWin.CF_IsLooseGlass
                End If
                If (bCondition) Then
                    If (curWin.CFNotSet_IsStandardRoundTop) Then
                        curWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(cont, m_iPriceBookID))
                        curWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = curWin.CF_IsStandardRoundTop
                End If
            End If
            ' A shape 13 window cannot match rules 1 or 2, which need shape 8. So for such a
            ' window this is the only Base Price set in this method.
            If (bCondition) Then
                ' Reached when any of the ten alternatives held. Uses the quarter-circle table
                ' instead of the octagon one, again keyed on the containing unit's dimensions,
                ' with the same RoundFirst.Height and trailing arguments as rules 1 and 2.
                Dim dBasePrice As Single = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.Unit, False, RoundFirst.Height, "WindquestTransomQuarterCircleBasePrices IPD", 0)
                Dim dOrigValue As Single = dBasePrice
                cont.SetPriceModValue("Base Price", dBasePrice)
                ' Same history pattern as rules 1 and 2, with the quarter-circle price and its
                ' own fixed number.
                AddPricingHistory("Base Price", dBasePrice, i, -1, -1, -1, "=", 87959, dOrigValue, False)
            End If
        Next
    End Sub


End Class
