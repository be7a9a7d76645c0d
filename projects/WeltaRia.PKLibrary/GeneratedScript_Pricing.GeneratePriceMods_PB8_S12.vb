' Sets the base price of each series-32 window unit from a width-by-height price table that a set
' of rules selects, and has no return value. For each window index the sub takes the price
' container, the window info and the grille info, finds the first window set that holds the
' window, then runs twelve rule blocks in a fixed order. Each block tests plain window fields and
' then custom conditions whose results are cached on the window info, so a condition is worked out
' once and later blocks read the stored result. Every rule requires series 32 and no loose glass.
' A passing block calls DimensionalLookup, stores the result as "Base Price" on the container and
' adds a history entry.
Imports ZALDETIA.DataModel
Imports ZALDETIA.LogicalUnitInterface
Imports ZALDETIA.DataServiceInterface
Imports ZALDETIA.BusinessLogicInterfaces
Imports ZALDETIA.Language
Imports System.Math
Imports ZALDETIA.NucleusPlus.Renderer2d3d

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

#Region "Pricing Subs"

    ''' <summary>
    ''' Prices the base cost of each window unit. Each block below is one rule. It starts with a
    ''' gate on plain fields (series 32, shape, nominal size), then runs a chain of custom
    ''' conditions that must all hold. If the chain ends true, the block looks up a width-by-height
    ''' table, sets "Base Price" and adds a history entry. The blocks are not exclusive and run in
    ''' file order, so a window that matches several rules gets "Base Price" set once per match, and
    ''' the last matching block's call comes after the others. A window that matches no rule has its
    ''' container left untouched here. m_lUnitPriceMods, lWinInfos and lGaInfos are all read by
    ''' index iWin, so each must hold at least iWindowCount entries; a count of zero does nothing.
    ''' </summary>
    <JitInPKCachingAttribute()> Private Sub GeneratePriceMods_PB8_S12(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Holds each lookup result, which goes unchanged to both SetPriceModValue and
        ' AddPricingHistory. Every block assigns it just before using it, so no value passes from
        ' one rule to the next.
        Dim dPriceModValue As Single
        ' Shared by all twelve blocks and assigned from dPriceModValue just before each history
        ' call, so at the point it is read it never holds a value from another rule.
        Dim dLastPriceModValue As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        ' Holds the running result of the current rule. Each block resets it from its own gate,
        ' and each later step in the chain runs only while it is still true.
        Dim boolElseCondition As Boolean
        ' The price container for the current window, taken from m_lUnitPriceMods by the same
        ' index as the window info. Every CustomCondition parameter and every lookup is built from
        ' this container, so the conditions, the table lookup (through ContainingUnit) and the
        ' stored Base Price all refer to the same unit.
        Dim oElementContainer As PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        ' Set to Nothing only once, before the loop, and assigned only when the search below finds
        ' a set that holds the window.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing

        ' Windows are visited by position from 0 to iWindowCount - 1. History entries carry this
        ' index iWin, so each history row matches a position in lWinInfos.
        For iWin = 0 To iWindowCount - 1
            ' The three arrays run in parallel by window index. Entry iWin of m_lUnitPriceMods,
            ' lWinInfos and lGaInfos must describe the same window, because the gates read the
            ' window info while the conditions and the lookup read the container.
            oElementContainer = m_lUnitPriceMods(iWin)
            oWinInfo = lWinInfos(iWin)
            oGaInfo = lGaInfos(iWin)
            ' A linear search over the window sets, so lWsInfos must hold at least iWindowsetCount
            ' entries. Each set's Windows collection is tested with Contains against the window
            ' object.
            For iWs = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWs)
                    ' Exit For leaves only the inner window-set loop. The first set in array order
                    ' that holds the window wins, and later sets are not checked even if they also
                    ' hold it.
                    Exit For
                End If
            Next

            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32
            ' All twelve rules, and each of their alternative sets, begin with the series-32 test.
            ' For a window of any other series every nested step is skipped, so no custom
            ' condition is evaluated for it anywhere in this sub.
            If boolElseCondition Then
                ' Custom conditions are cached on the window info. CustomCondition runs only while
                ' the matching CFNotSet flag is set, and clearing the flag makes every later
                ' block, and any later use of the same window info, reuse CF_IsHalfRound. A
                ' condition is never evaluated while an earlier step in its chain is false; it
                ' stays unevaluated until some block reaches it.
                If oWinInfo.CFNotSet_IsHalfRound Then
                    ' The condition is chosen by its name string and receives the container
                    ' together with m_iPriceBookID. Because the result is not computed again once
                    ' cached, it reflects the price book in effect when it was first evaluated for
                    ' this window info.
                    oWinInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    ' The flag is cleared only after the result is stored. If CustomCondition
                    ' throws, the flag stays set, and the next block that reaches this step tries
                    ' the evaluation again instead of reading a value that was never set.
                    oWinInfo.CFNotSet_IsHalfRound = False
                End If
                ' Because of the cache, this line reads the stored result, whether it was computed
                ' just now or by an earlier block for the same window info.
                boolElseCondition = oWinInfo.CF_IsHalfRound
            End If
            ' Each step is a separate If on the running flag rather than one AndAlso expression.
            ' This lets each condition be cached when first reached and keeps short-circuit order:
            ' for a half-round window whose IsLooseGlass is true, IsSlidingDoorTransom and
            ' IsStandardRoundTop are not computed by this set.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                ' The test passes only when IsLooseGlass is false, so loose-glass units never
                ' reach this table.
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' If this line leaves the flag true, all four steps of the first set held and the
                ' If Not section below is skipped.
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            ' An If Not section is an alternative condition set joined to the one above by OR. It
            ' runs when any step above failed, including the series gate, and its own result
            ' replaces the earlier one. Here the eyebrow test takes the place of the half-round
            ' test, while no loose glass, sliding-door transom and standard round top are still
            ' required.
            If Not boolElseCondition Then
                ' The series gate is repeated because this section also runs when the first set
                ' failed at that very gate. Without it, a window of another series with IsEyebrow
                ' true could reach the lookup.
                boolElseCondition = oWinInfo.iSeriesID = 32
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsEyebrow Then
                        oWinInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsEyebrow = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsEyebrow
                End If
                If boolElseCondition Then
                    ' When this step runs, IsLooseGlass is already cached only if some earlier
                    ' step or rule reached it. For a window that failed IsHalfRound above and met
                    ' no earlier test, it is computed here for the first time.
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsSlidingDoorTransom
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            ' True when either condition set held. Worked case: a series-32 eyebrow window with no
            ' loose glass, a sliding-door transom and a standard round top fails IsHalfRound, so
            ' the first set ends false. The eyebrow set then passes all four steps, and the lookup
            ' below runs.
            If boolElseCondition Then

                ' The table is chosen by its name string. Apart from that name and the RoundFirst
                ' value, every lookup here passes the same arguments: the container's unit,
                ' Nothing, the width-height dimension set, False and 0.
                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeSPTTransom HalfCircleBasePrices", 0)
                ' Both value arguments to AddPricingHistory carry the looked-up price, since this
                ' step records the assignment "=" rather than an adjustment of an earlier value.
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                ' Each block passes its own number in this position, from 87916 in the first block
                ' up to 87927 in the last, so history rows from different rules can be told apart.
                ' The index iWin ties the row to this window, and the -1 values and
                ' SubUnitTypes.None are the same in every block.
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87916, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32
            ' Second rule: series 32 with a casement-awning transom, no loose glass, a quarter
            ' round and a standard round top, with no alternative set. Its steps are tested again
            ' for every window, and only the cached condition results carry over from the first
            ' rule.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsCasementAwningTransom
            End If
            If boolElseCondition Then
                ' IsLooseGlass is tested in all twelve rules, and each rule requires it to be
                ' false. Once it is cached as true for a window, every later rule stops at this
                ' step for that window.
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsQuarterRound Then
                    oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsQuarterRound = False
                End If
                boolElseCondition = oWinInfo.CF_IsQuarterRound
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            ' This rule has no If Not section, so the four steps above are its only condition set.
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeCS-AWQuarterCircleTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87917, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 1
            ' The gate above short-circuits left to right, so the series and custom sizing are
            ' read only for shape-16 windows. Custom sizing must equal exactly 1, and any other
            ' value fails the gate.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsSingleHungTransom
            End If
            ' This rule has only two custom steps and no standard-round-top test, so its result
            ' does not depend on IsStandardRoundTop.
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeSHSegwithLegsTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87918, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32
            ' The fourth rule tests IsDoubleHungTransom before the half-round step, unlike the
            ' first rule. The order of the steps decides which conditions get computed when an
            ' early step fails, not the rule's outcome.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsDoubleHungTransom
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsHalfRound Then
                    oWinInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsHalfRound = False
                End If
                boolElseCondition = oWinInfo.CF_IsHalfRound
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            If Not boolElseCondition Then
                ' This alternative replaces the half-round test with shape 18 and keeps series 32,
                ' double-hung transom, no loose glass and standard round top.
                boolElseCondition = oWinInfo.iShape = 18 AndAlso oWinInfo.iSeriesID = 32
                ' In the gate above the shape test is to the left of AndAlso, so the series is
                ' read only for shape 18. This alternative has no half-round step, so a shape-18
                ' double-hung transom whose IsHalfRound is false can still reach the table.
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                        oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsDoubleHungTransom
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Worked case: a series-32 shape-18 double-hung transom that is not half round fails
            ' the first set at IsHalfRound. It then enters the shape-18 set, where
            ' IsDoubleHungTransom is read from the cache, and IsLooseGlass and IsStandardRoundTop
            ' are computed unless an earlier rule already reached them.
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeDHHalfCircleTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87919, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iShape = 1 AndAlso oWinInfo.iSeriesID = 32 AndAlso Not (oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized") AndAlso IsVisible(oWinInfo.Q17_Unit_NominalSize)
            ' The gate above calls IsVisible on the nominal-size question only after shape 1,
            ' series 32 and a nominal-size answer other than "Oversized" all hold, because AndAlso
            ' stops at the first false term.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsDoubleHungTransom
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            ' This rule has no standard-round-top step, unlike the round-top rules before it, so
            ' IsStandardRoundTop has no effect on whether it matches.
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeDHTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87920, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iShape = 1 AndAlso oWinInfo.iSeriesID = 32 AndAlso Not (oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized") AndAlso IsVisible(oWinInfo.Q17_Unit_NominalSize)
            ' The gate repeats the previous rule's test term for term. It is computed again rather
            ' than shared, so each rule's result depends only on its own steps.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsSingleHungTransom
            End If
            ' A shape-1 window for which both IsDoubleHungTransom and IsSingleHungTransom hold
            ' passes both this rule and the one before it. For such a window, the lookup and the
            ' Set call below come after those of the previous rule.
            If boolElseCondition Then

                ' This lookup passes RoundFirst.Height, where most blocks here pass Neither. The
                ' swinging-door half-circle and ellipse lookups below also pass Height.
                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Height, "LatitudeSHTBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87921, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "4-0x17 1/2"""
            ' The size literal ends with a doubled quote, which in a Visual Basic string stands
            ' for one quote character, so the answer must read 4-0x17 1/2 followed by an inch
            ' mark. The = operator compares the whole answer string, so a partial match fails.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsCasementAwningTransom
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsEyebrow Then
                    oWinInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsEyebrow = False
                End If
                ' The steps run in this order: casement-awning transom, eyebrow, no loose glass,
                ' standard round top. The size alternatives below repeat them in the same order
                ' and differ only in the size literal.
                boolElseCondition = oWinInfo.CF_IsEyebrow
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            If Not boolElseCondition Then
                ' Like the 4-0 set above, this alternative tests the series ID and the nominal
                ' size. It is reached whenever the first set fails for any reason.
                boolElseCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "5-0x17 1/2"""
                ' Worked case: for a series-32 window whose answer is 5-0x17 1/2 with the inch
                ' mark, the 4-0 set fails at its gate without evaluating any condition. This set
                ' then computes the conditions, or reads them from the cache if an earlier rule
                ' reached them.
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsCasementAwningTransom
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsEyebrow Then
                        oWinInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsEyebrow = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsEyebrow
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            If Not boolElseCondition Then
                ' A third alternative, again keyed on series and size. It is reached only when
                ' neither the 4-0 set nor the 5-0 set held.
                boolElseCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "6-0x17 1/2"""
                ' For a window whose answer is 4-0 or 5-0, this gate fails, since one answer
                ' cannot equal two literals. The repeated custom steps here are reached only by
                ' 6-0 windows.
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsCasementAwningTransom
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsEyebrow Then
                        oWinInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsEyebrow = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsEyebrow
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            ' True for a window that passes one of the three size sets. A nominal size other than
            ' 4-0, 5-0 or 6-0 never reaches this table.
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeCS-AWSegwithLegsTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87922, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 32
            ' Shape 16 with series 32, with no custom-sizing test, unlike the single-hung segment
            ' block above.
            If boolElseCondition Then
                ' Worked case: a series-32 shape-16 double-hung transom with no loose glass and a
                ' standard round top matches here, whatever its custom sizing value. The third
                ' rule, which requires custom sizing 1, uses a different table and requires
                ' IsSingleHungTransom instead.
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsDoubleHungTransom
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeDHSegwithLegsTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87923, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32
            ' Ninth rule: half round, no loose glass, standard round top and swinging-door
            ' transom. The swinging-door step comes last, so for a window that fails an earlier
            ' step, this rule does not compute IsSwingingDoorTransom.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsHalfRound Then
                    oWinInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsHalfRound = False
                End If
                boolElseCondition = oWinInfo.CF_IsHalfRound
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsSwingingDoorTransom
            End If
            If Not boolElseCondition Then
                ' An eyebrow alternative for the swinging-door half-circle table, playing the same
                ' role as the one in the first block.
                boolElseCondition = oWinInfo.iSeriesID = 32
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsEyebrow Then
                        oWinInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsEyebrow = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsEyebrow
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsStandardRoundTop
                End If
                If boolElseCondition Then
                    If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    boolElseCondition = oWinInfo.CF_IsSwingingDoorTransom
                End If
            End If
            If boolElseCondition Then

                ' The conditions match the first block except that a swinging-door transom
                ' replaces the sliding-door transom.
                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Height, "LatitudeXDTHalfCircleBasePrice", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87924, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32
            ' Tenth rule: ellipse, followed by the same three steps as the ninth rule's first set,
            ' with no alternative set.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsEllipse Then
                    oWinInfo.CF_IsEllipse = CustomCondition("IsEllipse", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsEllipse = False
                End If
                boolElseCondition = oWinInfo.CF_IsEllipse
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                boolElseCondition = oWinInfo.CF_IsStandardRoundTop
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsSwingingDoorTransom
            End If
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Height, "LatitudeXDTElipseBasePrice", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87925, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iSeriesID = 32 AndAlso Not (oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' The gate rules out an "Oversized" nominal size but, unlike the shape-1 rules, does
            ' not call IsVisible, so the answer is compared whether or not the question is
            ' visible.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' This step is negated: the table covers swinging-door transoms that are not
                ' standard round tops. It therefore cannot match a window that the half-circle and
                ' ellipse swinging-door blocks above price, because both of those require a
                ' standard round top.
                boolElseCondition = Not (oWinInfo.CF_IsStandardRoundTop)
            End If
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                boolElseCondition = oWinInfo.CF_IsSwingingDoorTransom
            End If
            ' Worked case: a series-32 swinging-door transom with no loose glass and a size other
            ' than Oversized, which is not a standard round top, passes every step and reaches
            ' this table. The same window with a standard round top fails at the negated step and
            ' can instead be priced by the half-circle or ellipse rule.
            If boolElseCondition Then

                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeSWTransomBasePrices", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87926, dLastPriceModValue, False)
            End If


            'RegularStart
            boolElseCondition = oWinInfo.iPType = 1 AndAlso oWinInfo.iBasePType = 34 AndAlso oWinInfo.iSeriesID = 32
            ' Last rule: the gate requires iPType 1, iBasePType 34 and series 32, and only the
            ' loose-glass step follows, with no transom step. Because it runs after the other
            ' eleven, a window that also matched an earlier rule gets this rule's Set and history
            ' calls last.
            If boolElseCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oElementContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                boolElseCondition = Not (oWinInfo.CF_IsLooseGlass)
            End If
            If boolElseCondition Then

                ' Like most lookups here, this one passes RoundFirst.Neither, so among the lookups
                ' that do the same, only the table name sets it apart.
                dPriceModValue = DimensionalLookup(oElementContainer.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Neither, "LatitudeSWBasePricesDSSdlt", 0)
                dLastPriceModValue = dPriceModValue
                oElementContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, iWin, -1, SubUnitTypes.None, -1, "=", 87927, dLastPriceModValue, False)
            End If

        Next

    End Sub


#End Region

#Region "PriceMethodFollower Subs"

#End Region

End Class
