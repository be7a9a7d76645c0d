' Sets the unit-level "Base Price" price mod for series 32 windows by testing each window against
' a fixed sequence of twelve rule blocks. Each block starts with plain field tests on the window's
' info (series, shape, product type, nominal-size answer). It then narrows the match through named
' custom conditions, whose answers are cached on that window info. On a match it looks up a price
' in a named dimensional table, writes it into the window's price mod container and logs it to
' pricing history with a per-block number. Blocks run in order and do not stop at the first match,
' so a window matching several blocks is priced several times, in block order.
Imports System.Math
Imports WeltaRia.Data
Imports WeltaRia.Interfaces

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs one pass over the first iWindowCount windows. m_lUnitPriceMods, lWinInfos and lGaInfos
    ''' are indexed by the same window index, so each must hold at least iWindowCount entries or the
    ''' indexing throws. With iWindowCount of zero the loop body never runs and no price mod is
    ''' touched. Custom-condition answers are memoised through paired CF_/CFNotSet_ members on the
    ''' window info, so each named condition reaches CustomCondition at most once per window within
    ''' the call.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S12(ByVal iWindowCount As Int32, _
                                      ByVal iMullCount As Int32, _
                                      ByVal iWindowsetCount As Int32, _
                                      ByVal oWrap As AVSAWrapping, _
                                      ByVal wrapProps As WrapInfo_PB7, _
                                      ByVal lWsInfos() As WindowSetInfo_PB7, _
                                      ByVal lMullInfos() As MullInfo_PB7, _
                                      ByVal lWinInfos() As WindowInfo_PB7, _
                                      ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                      ByVal lGlassInfos()() As GlassInfo_PB7, _
                                      ByVal lSlabInfos()() As SlabInfo_PB7, _
                                      ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Holds the single-precision price from the most recent successful DimensionalLookup. It
        ' carries over between blocks and windows, but it is only read right after being assigned.
        Dim dBasePrice As Single
        ' Passed to AddPricingHistory as the previous value. Every block sets it equal to
        ' dBasePrice just before logging, so each history entry receives the same number in both
        ' slots.
        Dim dPrevBasePrice As Single
        ' Holds the current window's container, taken from m_lUnitPriceMods by window index. It is
        ' the target of SetPriceModValue, the context passed to every CustomCondition call, and
        ' the source of the ContainingUnit handed to DimensionalLookup.
        Dim priceModContainer As PriceModContainer
        Dim windowInfo As WindowInfo_PB7
        Dim windowSetInfo As WindowSetInfo_PB7 = Nothing
        Dim lInternalCounter1 As Int32
        Dim grilleAppInfo As GrilleAppInfo_PB7
        ' Holds the running verdict of the current rule block. Each base test assigns it fresh,
        ' and each custom-condition step runs only while it is True and then overwrites it with
        ' that condition's answer. The first False answer therefore ends the chain for that block.
        Dim bCalcPriceMod As Boolean
        '### Begin Unit-Level PriceMods ###
        For lCurWindow As Int32 = 0 To iWindowCount - 1
            ' Fetches this window's container; its position in m_lUnitPriceMods must line up with
            ' the window's position in lWinInfos.
            priceModContainer = Me.m_lUnitPriceMods.Item(lCurWindow)
            ' All later tests read and cache through windowInfo, so CF_ answers filled in by one
            ' block are reused by every later block for the same window.
            windowInfo = lWinInfos(lCurWindow)
            grilleAppInfo = lGaInfos(lCurWindow)
            For lInternalCounter1 = 0 To iWindowsetCount - 1
                If lWsInfos(lInternalCounter1).windowSet.Windows.Contains(windowInfo.oWindow) Then
                    windowSetInfo = lWsInfos(lInternalCounter1)
                    Exit For
                End If
            Next

            ' Block 85700 tries two chains joined as an OR. The first requires series 32,
            ' IsHalfRound, NOT IsLooseGlass, IsSlidingDoorTransom and IsStandardRoundTop. If it
            ' fails, the second repeats those requirements with IsEyebrow in place of IsHalfRound.
            bCalcPriceMod = windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsHalfRound")">
            If (bCalcPriceMod) Then
                ' The CFNotSet flag marks an answer that has not been fetched yet. Calling
                ' CustomCondition only while the flag is True, then clearing it, turns the
                ' condition into a once-per-window lookup that later blocks reuse.
                If (windowInfo.CFNotSet_IsHalfRound) Then
                    ' Evaluates the condition by name against the current container and price
                    ' book. The answer is stored before the flag is cleared, so the flag is False
                    ' only when CF_IsHalfRound holds a fetched answer.
                    windowInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    ' Later blocks rely on this flag being cleared after the assignment. Without
                    ' it, every block testing IsHalfRound would call CustomCondition again for the
                    ' same window.
                    windowInfo.CFNotSet_IsHalfRound = False
                End If
                ' Takes the cached answer, whether it was fetched just now or earlier. A False
                ' here skips every remaining step of this chain and leaves those conditions
                ' unfetched for now.
                bCalcPriceMod = windowInfo.CF_IsHalfRound
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                ' IsLooseGlass is fetched here only for windows that already passed series 32 and
                ' IsHalfRound. A window that failed earlier gets no cached answer here and is
                ' asked by whichever later block first reaches this test.
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' The cached answer is inverted, so a True from CustomCondition ends the chain.
                ' For example, series 32 with IsHalfRound True and IsLooseGlass True gives
                ' bCalcPriceMod False, and the block falls through to its second chain.
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsSlidingDoorTransom")">
            If (bCalcPriceMod) Then
                ' IsSlidingDoorTransom is tested only in this block's two chains, so it is fetched
                ' at most once and read back by whichever chain reaches it second.
                If (windowInfo.CFNotSet_IsSlidingDoorTransom) Then
                    windowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsSlidingDoorTransom
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    ' IsStandardRoundTop is tested in most blocks, so the first block to reach it
                    ' with bCalcPriceMod True makes the call and the rest read the cache.
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' This is the last test of the first chain; bCalcPriceMod reaches the lookup still
                ' True only when all four custom answers line up.
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            If (Not (bCalcPriceMod)) Then
                ' The second chain runs only when the first failed, which makes the two chains an
                ' OR. It restarts from the series test because the first chain may have ended
                ' False at any step. For example, a series 32 eyebrow unit failed at IsHalfRound,
                ' so here it restarts as True and goes on to IsEyebrow.
                bCalcPriceMod = windowInfo.iSeriesID = 32
                '<PK_Translation original_function="CustomCondition("IsEyebrow")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsEyebrow) Then
                        ' IsEyebrow is first fetched here for windows that reach this chain; later
                        ' blocks that test IsEyebrow read this cached answer.
                        windowInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsEyebrow = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsEyebrow
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsLooseGlass) Then
                        ' For windows that reached IsLooseGlass in the first chain, the CFNotSet
                        ' guard skips the call and the earlier answer is read back.
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsSlidingDoorTransom")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsSlidingDoorTransom) Then
                        windowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsSlidingDoorTransom
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    ' The trailing requirements match the first chain, so the two chains differ
                    ' only in the half-round versus eyebrow test.
                    bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
                End If
                '</PK_Translation>
            End If
            ' Reached with bCalcPriceMod True from either chain. Example: series 32 with
            ' IsHalfRound False, IsEyebrow True, IsLooseGlass False, IsSlidingDoorTransom True and
            ' IsStandardRoundTop True. That window fails the first chain at IsHalfRound, passes
            ' the second, and gets a price.
            If (bCalcPriceMod) Then
                ' Looks up the price for the containing unit in the named table with
                ' DimensionSets.Unit. Every block in this method passes Nothing, False and 0 in
                ' the same positions; only the table name and the RoundFirst value vary.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeSPTTransom HalfCircleBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                ' Writes the looked-up number under the "Base Price" name. Every block writes to
                ' this same name, so a window matching several blocks receives one
                ' SetPriceModValue call per matching block, in block order.
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                ' Logs the assignment against the window index, with -1 in the remaining index
                ' slots and the "=" operator. The number 85700 differs for each block (85700
                ' through 85711 in order), so the logged entries can be told apart by block; the
                ' trailing False is the same in every block.
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85700, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85701 has a single chain: series 32, IsCasementAwningTransom, NOT
            ' IsLooseGlass, IsQuarterRound and IsStandardRoundTop. bCalcPriceMod is reassigned
            ' from scratch, so block 85700's outcome has no effect here.
            bCalcPriceMod = windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsCasementAwningTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsCasementAwningTransom) Then
                    ' IsCasementAwningTransom is first fetched here for every series 32 window,
                    ' since it is this block's first custom test; block 85706 reuses the cached
                    ' answer.
                    windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsCasementAwningTransom
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' If an earlier block already fetched IsLooseGlass for this window, that answer is
                ' read back. Otherwise it is fetched now, once IsCasementAwningTransom has passed.
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsQuarterRound")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsQuarterRound) Then
                    ' IsQuarterRound is tested by no other block in this method.
                    windowInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsQuarterRound = False
                End If
                bCalcPriceMod = windowInfo.CF_IsQuarterRound
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                ' Looks up the table named in the call, passing RoundFirst.None as block 85700
                ' does.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeCS-AWQuarterCircleTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                ' If block 85700 also matched this window, history now holds two "Base Price"
                ' entries for it, and the later one comes from this block.
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85701, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85702 filters on plain fields first: shape WindowTypes.SingleHungTransom,
            ' series 32 and iCustomSizing exactly 1. AndAlso stops at the first False, so the
            ' sizing is not read for other shapes. Only after these pass do the cached
            ' IsLooseGlass and IsSingleHungTransom conditions run.
            bCalcPriceMod = windowInfo.iShape = WindowTypes.SingleHungTransom AndAlso windowInfo.iSeriesID = 32 AndAlso windowInfo.iCustomSizing = 1
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass again excludes the unit. For example, shape SingleHungTransom,
                ' series 32 and iCustomSizing 1 with IsLooseGlass True leaves bCalcPriceMod False
                ' and skips IsSingleHungTransom.
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsSingleHungTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsSingleHungTransom) Then
                    ' IsSingleHungTransom is first fetched here, but only for windows that passed
                    ' this block's field and loose-glass tests; block 85705 reuses it.
                    windowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsSingleHungTransom
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                ' Reached only for custom-sized single-hung transoms that are not loose glass and
                ' pass IsSingleHungTransom.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeSHSegwithLegsTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85702, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85703 is another two-chain OR. The first chain requires series 32,
            ' IsDoubleHungTransom, IsHalfRound, NOT IsLooseGlass and IsStandardRoundTop, with no
            ' shape field test.
            bCalcPriceMod = windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsDoubleHungTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsDoubleHungTransom) Then
                    ' IsDoubleHungTransom is fetched here for every series 32 window, because it
                    ' is the first custom test of this chain; blocks 85704 and 85707 read the same
                    ' cached answer.
                    windowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsDoubleHungTransom
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsHalfRound")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsHalfRound) Then
                    ' This step always reads a cached answer. Block 85700 fetched IsHalfRound for
                    ' every series 32 window, since it is that block's first custom test.
                    windowInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsHalfRound = False
                End If
                bCalcPriceMod = windowInfo.CF_IsHalfRound
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            If (Not (bCalcPriceMod)) Then
                ' The second chain runs only when the first fails, and it replaces the half-round
                ' test with a shape test for WindowTypes.SingleSlidingDoorTransom. A single
                ' sliding door transom with IsDoubleHungTransom True, not loose glass and
                ' IsStandardRoundTop True thus uses the same table without being half round.
                bCalcPriceMod = windowInfo.iShape = WindowTypes.SingleSlidingDoorTransom AndAlso windowInfo.iSeriesID = 32
                '<PK_Translation original_function="CustomCondition("IsDoubleHungTransom")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsDoubleHungTransom) Then
                        ' This is already cached, because the first chain of this block fetched
                        ' IsDoubleHungTransom right after the series test, which also passes here.
                        windowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsDoubleHungTransom
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsLooseGlass) Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
                End If
                '</PK_Translation>
            End If
            ' Example: series 32, shape SingleSlidingDoorTransom, IsDoubleHungTransom True and
            ' IsHalfRound False fails the first chain at IsHalfRound. The second chain then passes
            ' if IsLooseGlass is False and IsStandardRoundTop is True.
            If (bCalcPriceMod) Then
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeDHHalfCircleTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85703, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85704 needs shape WindowTypes.Unit, series 32, a nominal-size answer other
            ' than "Oversized", and IsVisible on the nominal-size question. IsVisible is called
            ' only when the first three tests pass. Unlike most blocks, this one has no
            ' IsStandardRoundTop test.
            bCalcPriceMod = windowInfo.iShape = WindowTypes.Unit AndAlso windowInfo.iSeriesID = 32 AndAlso (windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso IsVisible(windowInfo.Q17_Unit_NominalSize)
            '<PK_Translation original_function="CustomCondition("IsDoubleHungTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsDoubleHungTransom) Then
                    windowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                ' This reads the answer cached by block 85703, which fetched IsDoubleHungTransom
                ' for every series 32 window.
                bCalcPriceMod = windowInfo.CF_IsDoubleHungTransom
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                ' Prices from the table named in the call. Blocks 85704 and 85705 share the same
                ' base test and differ in which transom condition they demand.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeDHTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85704, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85705 repeats block 85704's base test exactly, then requires NOT IsLooseGlass
            ' and IsSingleHungTransom. A window passing both IsDoubleHungTransom and
            ' IsSingleHungTransom would be priced by both blocks, with 85705 writing last.
            bCalcPriceMod = windowInfo.iShape = WindowTypes.Unit AndAlso windowInfo.iSeriesID = 32 AndAlso (windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso IsVisible(windowInfo.Q17_Unit_NominalSize)
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsSingleHungTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsSingleHungTransom) Then
                    ' IsSingleHungTransom may already be cached by block 85702, but only for
                    ' windows that passed that block's shape, sizing and loose-glass tests; other
                    ' windows are asked here.
                    windowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsSingleHungTransom
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                ' Passes RoundFirst.Width where block 85704 passed RoundFirst.None; the other
                ' lookup arguments match.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.Width, _
                                               "LatitudeSHTBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85705, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85706 is a three-way OR keyed on the exact nominal-size answer text: "4-0x17
            ' 1/2", "5-0x17 1/2" and "6-0x17 1/2", each ending in a quote character written as a
            ' doubled quote. Each size chain then requires IsCasementAwningTransom, IsEyebrow, NOT
            ' IsLooseGlass and IsStandardRoundTop.
            bCalcPriceMod = windowInfo.iSeriesID = 32 AndAlso windowInfo.QV17_Unit_NominalSizeAnswer = "4-0x17 1/2"""
            '<PK_Translation original_function="CustomCondition("IsCasementAwningTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsCasementAwningTransom) Then
                    windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' No new call happens here: block 85701 cached IsCasementAwningTransom for every
                ' series 32 window.
                bCalcPriceMod = windowInfo.CF_IsCasementAwningTransom
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsEyebrow")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsEyebrow) Then
                    windowInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsEyebrow = False
                End If
                ' Block 85700's second chain fetched IsEyebrow only when its first chain failed. A
                ' window that passed block 85700 through IsHalfRound can reach this test with the
                ' eyebrow answer still unfetched.
                bCalcPriceMod = windowInfo.CF_IsEyebrow
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            If (Not (bCalcPriceMod)) Then
                ' Reached only when the 4-0 chain failed. The size strings differ, so at most one
                ' of the three base tests can be True for a window, and the repeated custom tests
                ' after it only change which size is allowed.
                bCalcPriceMod = windowInfo.iSeriesID = 32 AndAlso windowInfo.QV17_Unit_NominalSizeAnswer = "5-0x17 1/2"""
                '<PK_Translation original_function="CustomCondition("IsCasementAwningTransom")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsCasementAwningTransom) Then
                        windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsCasementAwningTransom
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsEyebrow")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsEyebrow) Then
                        windowInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsEyebrow = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsEyebrow
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsLooseGlass) Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
                End If
                '</PK_Translation>
            End If
            If (Not (bCalcPriceMod)) Then
                ' This is the third size alternative. For example, answer "6-0x17 1/2" with the
                ' four custom answers True, True, False and True fails both earlier base tests and
                ' passes here.
                bCalcPriceMod = windowInfo.iSeriesID = 32 AndAlso windowInfo.QV17_Unit_NominalSizeAnswer = "6-0x17 1/2"""
                '<PK_Translation original_function="CustomCondition("IsCasementAwningTransom")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsCasementAwningTransom) Then
                        windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsCasementAwningTransom
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsEyebrow")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsEyebrow) Then
                        windowInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsEyebrow = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsEyebrow
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsLooseGlass) Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
                End If
                '</PK_Translation>
            End If
            If (bCalcPriceMod) Then
                ' Every size alternative reads the same table, so the nominal size decides whether
                ' the block applies, not which table is used.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeCS-AWSegwithLegsTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85706, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85707 requires shape WindowTypes.SingleHungTransom and series 32, then
            ' IsDoubleHungTransom, NOT IsLooseGlass and IsStandardRoundTop. Unlike block 85702, it
            ' does not look at iCustomSizing or IsSingleHungTransom.
            bCalcPriceMod = windowInfo.iShape = WindowTypes.SingleHungTransom AndAlso windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsDoubleHungTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsDoubleHungTransom) Then
                    windowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsDoubleHungTransom
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                ' If a window meets both block 85702 and this block, it is priced twice, and this
                ' lookup is the later one.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeDHSegwithLegsTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85707, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85708 requires series 32, IsHalfRound, NOT IsLooseGlass, IsStandardRoundTop
            ' and IsSwingingDoorTransom, or the same with IsEyebrow in place of IsHalfRound. It
            ' mirrors block 85700 with the swinging-door condition in place of the sliding-door
            ' one.
            bCalcPriceMod = windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsHalfRound")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsHalfRound) Then
                    windowInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsHalfRound = False
                End If
                bCalcPriceMod = windowInfo.CF_IsHalfRound
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsSwingingDoorTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsSwingingDoorTransom) Then
                    ' IsSwingingDoorTransom is first fetched here, after three cached answers have
                    ' passed; blocks 85709 and 85710 reuse it.
                    windowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsSwingingDoorTransom
            End If
            '</PK_Translation>
            If (Not (bCalcPriceMod)) Then
                ' The eyebrow chain is reached whenever the half-round chain fails, at any step.
                ' That includes a half-round unit that fails only IsSwingingDoorTransom, which
                ' then restarts with IsEyebrow.
                bCalcPriceMod = windowInfo.iSeriesID = 32
                '<PK_Translation original_function="CustomCondition("IsEyebrow")">
                If (bCalcPriceMod) Then
                    ' IsEyebrow may still be unfetched here for windows that passed block 85700
                    ' through its half-round chain and never reached the eyebrow tests of block
                    ' 85706.
                    If (windowInfo.CFNotSet_IsEyebrow) Then
                        windowInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsEyebrow = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsEyebrow
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsLooseGlass) Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
                End If
                '</PK_Translation>
                '<PK_Translation original_function="CustomCondition("IsSwingingDoorTransom")">
                If (bCalcPriceMod) Then
                    If (windowInfo.CFNotSet_IsSwingingDoorTransom) Then
                        windowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", _
                        New CustomPricingConditionParam(priceModContainer, _
                                                        m_iPriceBookID))
                        windowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCalcPriceMod = windowInfo.CF_IsSwingingDoorTransom
                End If
                '</PK_Translation>
            End If
            If (bCalcPriceMod) Then
                ' Passes RoundFirst.Width here, as block 85705 does.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.Width, _
                                               "LatitudeXDTHalfCircleBasePrice", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85708, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85709 has one chain: series 32, IsEllipse, NOT IsLooseGlass,
            ' IsStandardRoundTop and IsSwingingDoorTransom.
            bCalcPriceMod = windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsEllipse")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsEllipse) Then
                    ' IsEllipse is tested only in this block.
                    windowInfo.CF_IsEllipse = CustomCondition("IsEllipse", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsEllipse = False
                End If
                bCalcPriceMod = windowInfo.CF_IsEllipse
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCalcPriceMod = windowInfo.CF_IsStandardRoundTop
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsSwingingDoorTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsSwingingDoorTransom) Then
                    windowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCalcPriceMod = windowInfo.CF_IsSwingingDoorTransom
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                ' Also passes RoundFirst.Width.
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.Width, _
                                               "LatitudeXDTElipseBasePrice", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85709, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' Block 85710 excludes "Oversized" nominal sizes in its base test, without the shape
            ' or IsVisible checks of blocks 85704 and 85705.
            bCalcPriceMod = windowInfo.iSeriesID = 32 AndAlso (windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsStandardRoundTop")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsStandardRoundTop) Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Unlike every earlier block, this one inverts the answer, so IsStandardRoundTop
                ' True ends the chain. A window that is a standard round top can therefore match
                ' 85708 or 85709 but never 85710.
                bCalcPriceMod = Not (windowInfo.CF_IsStandardRoundTop)
            End If
            '</PK_Translation>
            '<PK_Translation original_function="CustomCondition("IsSwingingDoorTransom")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsSwingingDoorTransom) Then
                    windowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                ' This is the final requirement. For example, series 32 with a size answer other
                ' than "Oversized", not loose glass, not a standard round top and
                ' IsSwingingDoorTransom True reaches the lookup.
                bCalcPriceMod = windowInfo.CF_IsSwingingDoorTransom
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeSWTransomBasePrices", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85710, _
                                  dPrevBasePrice, _
                                  False)
            End If
            ' The last block requires product type Window on base product type SillNose in series
            ' 32, followed only by the loose-glass exclusion and no shape conditions. Because it
            ' runs last, its lookup is the final "Base Price" write for any window it matches.
            bCalcPriceMod = windowInfo.iPType = ProductTypes.Window AndAlso windowInfo.iBasePType = ProductTypes.SillNose AndAlso windowInfo.iSeriesID = 32
            '<PK_Translation original_function="CustomCondition("IsLooseGlass")">
            If (bCalcPriceMod) Then
                If (windowInfo.CFNotSet_IsLooseGlass) Then
                    ' Product types come from plain fields, so the only CustomCondition call this
                    ' block can make is for IsLooseGlass, and only if no earlier block fetched it.
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                    New CustomPricingConditionParam(priceModContainer, _
                                                    m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCalcPriceMod = Not (windowInfo.CF_IsLooseGlass)
            End If
            '</PK_Translation>
            If (bCalcPriceMod) Then
                dBasePrice = DimensionalLookup(priceModContainer.ContainingUnit, _
                                               Nothing, _
                                               DimensionSets.Unit, _
                                               False, _
                                               RoundFirst.None, _
                                               "LatitudeSWBasePricesDSSdlt", _
                                               0)
                dPrevBasePrice = dBasePrice
                priceModContainer.SetPriceModValue("Base Price", dBasePrice)
                ' Logs with 85711, the highest of the block numbers used in this method.
                AddPricingHistory("Base Price", _
                                  dBasePrice, _
                                  lCurWindow, -1, _
                                  CType(-1, SubUnitTypes), _
                                  -1, _
                                  "=", _
                                  85711, _
                                  dPrevBasePrice, _
                                  False)
            End If
        Next
        '### End Unit-Level PriceMods ###
    End Sub

End Class
