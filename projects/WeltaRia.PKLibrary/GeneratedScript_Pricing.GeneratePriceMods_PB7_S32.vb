' Computes per-window price modifiers for one price book and stores them in each window's
' PriceModContainer from m_lUnitPriceMods, logging every stored value through AddPricingHistory.
' For each index i, the container, the WindowInfo_PB7 and the GrilleAppInfo_PB7 come from parallel
' collections, so all of them must be in the same order and hold at least iWindowCount entries.
' Product tests come from CustomCondition and are cached on the WindowInfo_PB7 in CF_/CFNotSet_
' field pairs, so each test runs at most once per window object while its flag stays cleared. For
' each window the steps run in a fixed order: a series 37 base price from a dimensional table, a
' possible Base Price override when the window passes the Is4500 test, perimeter and square-foot
' values for vinyl units, and then two series 32 passes that scale the Perimeter Foot value the
' vinyl step stored.
Imports WeltaRia.Data
Imports Paradigm.ShapeEngine.Interface
Imports Paradigm.ShapeEngine.DimensionType
Imports WeltaRia
Imports Paradigm.ShapeEngine
Imports Paradigm.ShapeEngine.Business

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks windows 0 through iWindowCount-1 and returns nothing. Its results are the values
    ''' written into each window's PriceModContainer and the matching pricing-history entries.
    ''' Within one window, a later SetPriceModValue on the same name replaces an earlier one, so the
    ''' order of the steps below decides the final values.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S32(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
'Does NOT cover Mulls
'Price Book 7
Dim dValue As Single
' Holds each step's input value: the raw figure before rounding, or the looked-up factor before
' multiplying. AddPricingHistory receives it next to the stored result, so the history shows both
' what was computed and what was saved.
Dim dSaveValue As Single
' Initialized once, outside the window loop. If no window set contains the current window, the
' variable keeps whatever an earlier window left in it, or Nothing on the first window.
Dim oWindowSet As WindowSetInfo_PB7 = Nothing
Dim i As Integer
Dim j As Integer
Dim oGrilleAppInfo As GrilleAppInfo_PB7
Dim sSeriesID As String
Dim sOptionID As String
Dim sLookupKey As String
' Running result of the current condition chain. Each chain overwrites it, and each following "If
' Not bCond" block reads it to decide whether to try the next alternative. A True result therefore
' skips every remaining alternative in the group and reaches the pricing step that follows.
Dim bCond As Boolean
' The window's price container. It receives the computed values and is also wrapped into every
' CustomPricingConditionParam and CustomPricingValueParam, so custom conditions and values are
' judged against this window's own container and m_iPriceBookID.
Dim [mod] As PriceModContainer
Dim oWindowInfo As WindowInfo_PB7

       ' With iWindowCount at zero the loop body never runs and no container or history is
       ' touched. Any positive count needs that many entries in m_lUnitPriceMods, lWinInfos and
       ' lGaInfos.
       For i = 0 To iWindowCount - 1
            ' Index i ties the container to lWinInfos(i) and lGaInfos(i). If the collections are
            ' ordered differently, one window's prices are computed from another window's data.
            [mod] = m_lUnitPriceMods.Item(i)
    'Checking Window Type

            oWindowInfo = lWinInfos(i)

            'Finding Grille Appl Info if any

            oGrilleAppInfo = lGaInfos(i)

    'Checking For Windowset Info

            For j = 0 To iWindowsetCount - 1
                ' Scans the window sets in index order and stops at the first set whose Windows
                ' collection holds this window's oWindow. If a window sits in two sets, the lower
                ' index wins. The scan repeats for every window, so it costs up to iWindowsetCount
                ' checks each time.
                If lWsInfos(j).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSet = lWsInfos(j)
                    Exit For
                End If
            Next

            'Geo-Radius Application Style (Round-Top or Segmental) (O32) - 6.29.2015 - /*O: Segmental Formula */
            '=IF(Shape=3,IF(SeriesID=37,IF(QV59_Performance_PerformanceAnswer="Impact Missile D - Zone 4",'WindquestTransomSegHeadBasePrices NI-EP'!$E174,IF(QV59_Performance_PerformanceAnswer="High Velocity Hurricane Zone",'WindquestTransomSegHeadBasePrices NI-EP'!J174,IF(QV59_Performance_PerformanceAnswer="Impact Missile D - Zone 4 - Not Rated",'WindquestTransomSegHeadBasePrices NI-EP'!O174,IF(QV59_Performance_PerformanceAnswer="High Velocity Hurricane Zone - Not Rated",'WindquestTransomSegHeadBasePrices NI-EP'!T174,0)))),IF(SeriesID=32,IF(CsmtAwning_Transom=1,IF(LooseGlass=0,IF(RoundTop_GBP=1,'Geo Radius Segmental'!$D16,IF(RoundTop_GBP=2,'Geo Radius Segmental'!$D16,0))),IF(LooseFrame=1,IF(LooseGlass=0,IF(RoundTop_GBP=1,'Geo Radius Segmental'!$D16,IF(RoundTop_GBP=2,'Geo Radius Segmental'!$D16,0))),IF(LooseGlass=0,IF(RoundTop_GBP=1,'Geo Radius Segmental'!$D16,IF(RoundTop_GBP=2,'Geo Radius Segmental'!$D16,0)))))),0))
            bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                    AndAlso (oWindowInfo.iSeriesID = 37) _
                    AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
                    AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
            ' IsVisible is repeated on each continuation line but runs only while bCond is still
            ' True. A hidden question therefore makes the chain fail on its first line, whatever
            ' the answer text.
            bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
                    AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
            bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
                    AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
            bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
                    AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
            ' Lazy cache: the first time any branch needs this test, CustomCondition runs and its
            ' result is stored in CF_IsCasementAwningTransom. Clearing the flag makes every later
            ' read, in this chain or a later one, reuse the stored value instead of calling
            ' CustomCondition again. Clearing the flag before storing the value would leave a
            ' stale default in place.
            If bCond Then
                If (oWindowInfo.CFNotSet_IsCasementAwningTransom) Then
                    oWindowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Plain assignment rather than AndAlso is enough here, because this block is
                ' entered only while bCond is True.
                bCond = oWindowInfo.CF_IsCasementAwningTransom
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Negated test: a loose-glass window ends the chain. In every chain the glass test
                ' comes before the round-top test, so IsStandardRoundTop is only queried for
                ' windows without loose glass.
                bCond = (Not oWindowInfo.CF_IsLooseGlass)
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                    oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCond = oWindowInfo.CF_IsStandardRoundTop
            End If
            ' Second alternative, reached only when chain one ended False. Conditions that chain
            ' one already cached, such as IsLooseGlass, are read from the cache here rather than
            ' recomputed.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37) _
                        AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                ' Order within this chain: glass, then round-top, then swinging-door transom.
                ' IsSwingingDoorTransom is therefore only asked for round-top windows without
                ' loose glass, which limits how many CustomCondition calls a window triggers.
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Third alternative: the same performance and visibility gate, then no loose glass, a
            ' sliding-door transom and a standard round top. The answer checks are listed in a
            ' different order than in the earlier chains, but they exclude the same four answers.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37) _
                        AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSlidingDoorTransom) Then
                        oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsSlidingDoorTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Fourth alternative: the same gate, then no loose glass, a single-hung transom and a
            ' standard round top.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37) _
                        AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSingleHungTransom) Then
                        oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsSingleHungTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Fifth alternative: the same gate, then a double-hung transom is tested before glass
            ' and round top. This is the last chain that depends on the performance answer.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37) _
                        AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCond = bCond AndAlso (oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
                        AndAlso (IsVisible(oWindowInfo.Q26_Performance_Performance))
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungTransom) Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsDoubleHungTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Chains six to ten test only shape and series before the custom conditions, so the
            ' performance answer and its visibility no longer matter. Each of them also requires
            ' IsLooseFrame. This one pairs it with a casement/awning transom, no loose glass and a
            ' standard round top.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsCasementAwningTransom) Then
                        oWindowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsCasementAwningTransom

                End If
                ' IsLooseFrame is first computed in this chain for windows that reach it. Chains
                ' seven to ten then reuse the cached value.
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = oWindowInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Seventh alternative: loose frame, no loose glass, standard round top and a
            ' swinging-door transom, tested in that order.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = oWindowInfo.CF_IsLooseFrame

                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Eighth alternative: loose frame, no loose glass, a sliding-door transom and a
            ' standard round top.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = oWindowInfo.CF_IsLooseFrame

                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSlidingDoorTransom) Then
                        oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsSlidingDoorTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Ninth alternative: loose frame, no loose glass, a single-hung transom and a standard
            ' round top.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = oWindowInfo.CF_IsLooseFrame

                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSingleHungTransom) Then
                        oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsSingleHungTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Tenth and last alternative: a double-hung transom, loose frame, no loose glass and a
            ' standard round top. If this also ends False, the window gets no base price from the
            ' dimensional table.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)

                'checking GBP Condition if true then setting as Base Price for the Window.

                bCond = (oWindowInfo.iShape = WeltaRia.WindowTypes.TopDownBottomUp) _
                        AndAlso (oWindowInfo.iSeriesID = 37)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungTransom) Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsDoubleHungTransom

                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = oWindowInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCond = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Reached with bCond True as soon as any one of the ten chains matched. The base price
            ' is read from the named dimensional table using the containing unit's unit
            ' dimensions, with RoundFirst.Height passed for the lookup. The value is stored
            ' unrounded, so dSaveValue equals the stored value.
            If bCond Then
                'Profile: WindquestTransomSegHeadBasePrices NI-EP Column: Price Table: GBP based on Size placed under mod.SetPriceModValue("Base Price")
                dValue = DimensionalLookup([mod].ContainingUnit, Nothing, DimensionSets.UnitDimensions, False, RoundFirst.Height, "WindquestTransomSegHeadBasePrices NI-EP", 0)
                dSaveValue = dValue
                [mod].SetPriceModValue("Base Price", dValue)
                ' The "=" operator marks a direct assignment in the history. The numeric argument
                ' is a constant for this step, and each AddPricingHistory call in this method
                ' passes a different one. The base-price entries pass False as the last argument,
                ' while the perimeter and square-foot entries pass True.
                AddPricingHistory("Base Price", dValue, i, -1, SubUnitTypes.NonSpecific, -1, "=", 85754, dSaveValue, False)
            End If

            'Vinyl Pricing Wqp2010r4 - Vinyl Pricing, especially Vinyl In-out
            'Controlling Code as of WQP2010r4:
            'Checking the wppps 4500 series condition, if true then return the value of 4500 series.
            If (oWindowInfo.CFNotSet_Is4500) Then
                oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam([mod], m_iPriceBookID))
                oWindowInfo.CFNotSet_Is4500 = False
            End If
            bCond = oWindowInfo.CF_Is4500
            ' When this test holds, Base Price is overwritten by the custom value. A series 37
            ' window that also passes the Is4500 test ends with this value, not the
            ' dimensional-table price, because this write comes later.
            If bCond Then
                dValue = CustomValue("ReturnVinyl4500SeriesBasePrice", New CustomPricingValueParam([mod], m_iPriceBookID))
                dSaveValue = dValue
                [mod].SetPriceModValue("Base Price", dValue)
                AddPricingHistory("Base Price", dValue, i, -1, SubUnitTypes.NonSpecific, -1, "=", 85443, dSaveValue, False)
            End If

            'Forgent condition.
            'if not Forgent
            If (oWindowInfo.CFNotSet_IsForgent) Then
                oWindowInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam([mod], m_iPriceBookID))
                oWindowInfo.CFNotSet_IsForgent = False
            End If
            bCond = (Not oWindowInfo.CF_IsForgent)
            If bCond Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' The cached IsLooseGlass value from the base-price chains is reused here if any
                ' of them already computed it.
                bCond = (Not oWindowInfo.CF_IsLooseGlass)
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsVinyl) Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCond = oWindowInfo.CF_IsVinyl
            End If
            ' Perimeter Foot is stored exactly as CalculateRoughOpeningPerFt4Sides returns it. The
            ' two series 32 passes below multiply this stored value, so they depend on this step
            ' having run first in the same iteration.
            If bCond Then
                dValue = CustomValue("CalculateRoughOpeningPerFt4Sides", New CustomPricingValueParam([mod], m_iPriceBookID))
                dSaveValue = dValue
                [mod].SetPriceModValue("Perimeter Foot", dValue)
                AddPricingHistory("Perimeter Foot", dValue, i, -1, SubUnitTypes.NonSpecific, -1, "=", 85755, dSaveValue, True)

                dValue = CustomValue("CalculateRoughOpeningSQFT", New CustomPricingValueParam([mod], m_iPriceBookID))
                dSaveValue = dValue
                ' Only Square Foot is rounded, with step 0.01 and direction NoRounding. dSaveValue
                ' keeps the raw figure for the history entry.
                dValue = Round(dValue, 0.01, RoundingDirections.NoRounding)
                [mod].SetPriceModValue("Square Foot", dValue)
                AddPricingHistory("Square Foot", dValue, i, -1, SubUnitTypes.NonSpecific, -1, "=", 85756, dSaveValue, True)
            End If


            'Check window series
            'Geo-Radius Application Style (Round-Top or Segmental) (O32)
            bCond = (oWindowInfo.iSeriesID = 32)
            If bCond Then
                If (oWindowInfo.CFNotSet_GeoPrice) Then
                    oWindowInfo.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_GeoPrice = False
                End If
                bCond = oWindowInfo.CF_GeoPrice
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsCasementProduct) Then
                    oWindowInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCasementProduct = False
                End If
                bCond = oWindowInfo.CF_IsCasementProduct
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCond = (Not oWindowInfo.CF_IsLooseGlass)
            End If
            ' Negated test: a window that passes KVWPocketReplacement is excluded from this
            ' scaling. It is checked last, so it is only computed for windows that passed every
            ' earlier test in the chain.
            If bCond Then
                If (oWindowInfo.CFNotSet_KVWPocketReplacement) Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCond = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative, reached only when the casement chain failed. It swaps
            ' IsCasementProduct for IsDoubleHungStudio and keeps the GeoPrice, loose-glass and
            ' pocket-replacement tests.
            If (Not (bCond)) Then
                'Geo-Radius Application Style (Round-Top or Segmental) (O32)
                bCond = (oWindowInfo.iSeriesID = 32)
                If bCond Then
                    If (oWindowInfo.CFNotSet_GeoPrice) Then
                        oWindowInfo.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_GeoPrice = False
                    End If
                    bCond = oWindowInfo.CF_GeoPrice
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungStudio) Then
                        oWindowInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCond = oWindowInfo.CF_IsDoubleHungStudio
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_KVWPocketReplacement) Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a double-hung transom in place of the studio test, with the same
            ' surrounding tests.
            If (Not (bCond)) Then
                'Geo-Radius Application Style (Round-Top or Segmental) (O32)
                bCond = (oWindowInfo.iSeriesID = 32)
                If bCond Then
                    If (oWindowInfo.CFNotSet_GeoPrice) Then
                        oWindowInfo.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_GeoPrice = False
                    End If
                    bCond = oWindowInfo.CF_GeoPrice
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungTransom) Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsDoubleHungTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_KVWPocketReplacement) Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCond = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when any of the three chains matched. Every chain required series 32, so
            ' sSeriesID is always "32" here.
            If bCond Then
                'Profile: Geo-Radius PF Vinyl Latitude CS-DH Column:Perimeter Foot Table: GRP based on Series
                sSeriesID = CStr(oWindowInfo.iSeriesID)
                sOptionID = CStr(String.Empty)
                sLookupKey = CStr("Geo-Radius PF Vinyl Latitude CS-DH")
                ' Looks up a pricing attribute by table name, the fixed "0" argument, series and
                ' an empty option string for the active price book. The result is used as a
                ' multiplier on the perimeter value.
                dValue = DataAccess.LookupPricingAttr(sLookupKey, "0", sSeriesID, sOptionID, m_iPriceBookID)
                dSaveValue = dValue
                ' Multiplies whatever Perimeter Foot the container currently holds. Example: a
                ' factor of 1.2 and a stored perimeter of 10 give 12, which is already on a 0.05
                ' step, so the rounding below leaves it at 12.
                dValue = dValue * [mod].GetPriceModValue("Perimeter Foot")
                ' Rounds to a 0.05 step with direction HCPLZero. The history records the factor,
                ' held in dSaveValue, rather than the pre-rounding product.
                dValue = Round(dValue, 0.05, RoundingDirections.HCPLZero)
                [mod].SetPriceModValue("Perimeter Foot", dValue)
                ' The "x" operator marks this entry as a multiplication of the existing Perimeter
                ' Foot value, unlike the "=" assignments above.
                AddPricingHistory("Perimeter Foot", dValue, i, -1, SubUnitTypes.NonSpecific, -1, "x", 85757, dSaveValue, True)
            End If

            'Geo-Radius Application Style Special Radius (GBP)
            'Profile:Geo-Radius Column: PF Table : GRP based on Series
            'PF*'Geo-Radius PF Casement'!$B$19
            bCond = (oWindowInfo.iSeriesID = 32)
            If bCond Then
                If (oWindowInfo.CFNotSet_IsCasementProduct) Then
                    oWindowInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCasementProduct = False
                End If
                bCond = oWindowInfo.CF_IsCasementProduct
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCond = (Not oWindowInfo.CF_IsLooseGlass)
            End If
            If bCond Then
                If (oWindowInfo.CFNotSet_IsSpecialRadius) Then
                    oWindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam([mod], m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSpecialRadius = False
                End If
                ' Checked last, so IsSpecialRadius is only computed for series 32 windows that
                ' passed the product test and have no loose glass.
                bCond = oWindowInfo.CF_IsSpecialRadius
            End If
            ' Alternative for double-hung studio windows, reached only when the casement chain
            ' failed.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)
                bCond = (oWindowInfo.iSeriesID = 32)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungStudio) Then
                        oWindowInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCond = oWindowInfo.CF_IsDoubleHungStudio
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSpecialRadius) Then
                        oWindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCond = oWindowInfo.CF_IsSpecialRadius
                End If

            End If
            ' Alternative for double-hung transom windows, reached only when both earlier chains
            ' in this pass failed.
            If (Not (bCond)) Then

                'Geo-Radius Application Style (Round-Top or Segmental) (O32)
                bCond = (oWindowInfo.iSeriesID = 32)
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungTransom) Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCond = oWindowInfo.CF_IsDoubleHungTransom
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCond = (Not oWindowInfo.CF_IsLooseGlass)
                End If
                If bCond Then
                    If (oWindowInfo.CFNotSet_IsSpecialRadius) Then
                        oWindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam([mod], m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCond = oWindowInfo.CF_IsSpecialRadius
                End If

            End If

            ' Applies the same lookup factor to the current Perimeter Foot. A window that matched
            ' the first series 32 pass is therefore scaled again. Example: a perimeter of 10 and a
            ' factor of 1.2 become 12 after the first pass and 14.40 after this one, and both
            ' values sit on 0.05 steps.
            If bCond Then
                'Profile: Geo-Radius Column: PF Table : GRP based on Series
                'SL# Code(s) from spreadsheet: PF*'Geo-Radius PF Casement'!$B$19 
                'x'Geo radius Casement & Awning BP'!$D34
                'Style=SpecialRadius, Sash=Casement
                sSeriesID = CStr(oWindowInfo.iSeriesID)
                sOptionID = CStr(String.Empty)
                sLookupKey = CStr("Geo-Radius PF Vinyl Latitude CS-DH")
                dValue = DataAccess.LookupPricingAttr(sLookupKey, "0", sSeriesID, sOptionID, m_iPriceBookID)
                dSaveValue = dValue
                dValue = dValue * [mod].GetPriceModValue("Perimeter Foot")
                dValue = Round(dValue, 0.05, RoundingDirections.HCPLZero)
                [mod].SetPriceModValue("Perimeter Foot", dValue)
                ' Logged with its own step constant, so history entries from the two series 32
                ' passes can be told apart even though they use the same table and operator.
                AddPricingHistory("Perimeter Foot", dValue, i, -1, SubUnitTypes.NonSpecific, -1, "x", 85758, dSaveValue, True)
            End If

        Next i

    End Sub

End Class
