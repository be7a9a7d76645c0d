' Adds a routine to the pricing class that walks the window units in order. For each unit it
' decides which price modifiers apply and writes them into that unit's price-mod container,
' logging each write with AddPricingHistory. Eligibility comes from CustomCondition results, which
' are computed on first use and stored on the unit's WindowInfo_PB8 object, so later rules reuse
' them. Values come from a dimensional table, from CustomValue calls, or from a pricing-attribute
' lookup through DataAccess. The order of the rules matters. A base price from the segmental table
' can be replaced by the series 4500 custom price. A perimeter-foot value written by the
' rough-opening rule is then multiplied by the geo-price step and by the special-radius step.
Imports System
Imports System.Math
Imports System.Security.Cryptography

Imports WeltaRia
Imports ZALDETIA.BasicClasses
Imports WeltaRia.PKLibrary.PKConstants
Imports WeltaRia.Data
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.DataAccessLibrary
Imports WeltaRia.PKLibrary.PKLibraryUtils
Imports WeltaRia.PKLibrary.PriceCostParams
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Sets price modifiers for each window unit in turn, using this price book. Each rule below
    ''' writes one or two modifiers and logs every write. Rules run in a fixed order and a later
    ''' rule can overwrite or scale what an earlier one wrote, so moving a rule changes prices.
    ''' </summary>
    <JitInPKCaching()> _
       Private Sub GeneratePriceMods_PB8_S32(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, _
            ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, _
            ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, _
            ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, _
            ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, _
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Both are Single, so lookups, custom values and the products below are held at single
        ' precision. dOldValue is only the figure passed to AddPricingHistory as the prior value,
        ' and what it holds differs by rule, as noted at each write.
        Dim dValue, dOldValue As Single
        ' iWindowIdx is also passed to every AddPricingHistory call, so each history entry is tied
        ' to the unit by its position in m_lUnitPriceMods.
        Dim iWindowIdx, iWindowsetIdx As Integer
        ' oContainer goes into every CustomCondition and CustomValue call, so conditions and
        ' values are worked out for this unit. Every SetPriceModValue and GetPriceModValue in the
        ' body acts on it.
        Dim oContainer As PriceModContainer
        Dim oWin As WindowInfo_PB8
        ' Declared once outside the unit loop and assigned only when a set contains the unit, so
        ' it is not cleared between units. With no window sets it stays Nothing.
        Dim oWindowSet As WindowSetInfo_PB8 = Nothing
        Dim oGrilleApp As GrilleAppInfo_PB8
        ' These three strings form the key for DataAccess.LookupPricingAttr in the two perimeter
        ' multiplier steps. They are assigned again before each lookup.
        Dim sDimension1, sDimension2, sFieldname As String
        ' One flag serves every rule. Each rule opens with a plain assignment rather than AndAlso,
        ' so a match or miss in one rule never carries into the next. Within a rule, a later
        ' alternative is entered only while the flag is still False.
        Dim bDoit As Boolean

        ' lWinInfos, lGaInfos and m_lUnitPriceMods are read at the same index, so each must hold
        ' at least iWindowCount entries in the same unit order. A count of zero prices nothing.
        For iWindowIdx = 0 To iWindowCount - 1
            ' The container at this index is the one every rule below reads and writes for this
            ' unit.
            oContainer = m_lUnitPriceMods(iWindowIdx)
            ' oWin supplies the shape, series and question answers. It also holds the cached CF_
            ' results and CFNotSet_ flags, so a condition set here stays on that object after this
            ' unit is done.
            oWin = lWinInfos(iWindowIdx)
            ' Read at the same index as lWinInfos, so lGaInfos must hold at least iWindowCount
            ' entries. Otherwise the array access throws an IndexOutOfRangeException.
            oGrilleApp = lGaInfos(iWindowIdx)

            ' The first window set whose windows contain this unit is taken, and the search stops
            ' there.
            For iWindowsetIdx = 0 To iWindowsetCount - 1
                ' lWsInfos must hold at least iWindowsetCount entries. Sets are tested in array
                ' order, so if a unit belonged to two sets, the one with the lower index is kept.
                If lWsInfos(iWindowsetIdx).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWindowSet = lWsInfos(iWindowsetIdx)
                    ' Exit For leaves only this inner set loop. Pricing of the current unit
                    ' continues below.
                    Exit For
                End If
            Next iWindowsetIdx

            ' Base-price rule for series 37 segmental-arch transoms. It is tried as nine
            ' alternatives, each entered only when the ones before it failed. The first five
            ' require a visible performance question whose answer is none of the four impact or
            ' hurricane ratings. The last four skip that check and require a loose frame instead.
            ' Every alternative also needs a standard round top, no loose glass and one operating
            ' type.
            bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37 _
                AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance)
            ' All four exclusions are joined by AndAlso, so their order does not matter. A hidden
            ' performance question fails the alternative whatever its answer.
            bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
            bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance)
            bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
            ' Each of the five rated alternatives repeats the same four exclusions in a different
            ' order. They are all AndAlso terms that call no custom condition, so the order
            ' changes neither the result nor which conditions get evaluated.
            If bDoit Then
                ' Each named condition is worked out at most once per unit. The NotSet flag is
                ' cleared after the first call and later rules reuse the stored result.
                ' Short-circuiting means a condition is only evaluated once the checks before it
                ' have passed.
                If oWin.CFNotSet_IsCasementAwningTransom Then
                    ' The answer is worked out against this unit's container and m_iPriceBookID.
                    ' Once stored, the loose-frame casement alternative further down reuses it
                    ' without a second call.
                    oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningTransom = False
                End If
                ' bDoit had to be True to get here, so this assignment just takes the condition's
                ' value. A False stops the remaining checks of this alternative.
                bDoit = oWin.CF_IsCasementAwningTransom
            End If
            If bDoit Then
                If oWin.CFNotSet_IsLooseGlass Then
                    ' This line is reached only when casement-awning held. A unit that failed that
                    ' check leaves IsLooseGlass unset here, and the next alternative evaluates it
                    ' for the first time.
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                ' The result is negated. A loose-glass unit fails here and in every later
                ' segmental alternative, since all nine require Not IsLooseGlass.
                bDoit = Not oWin.CF_IsLooseGlass
            End If
            If bDoit Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                ' A True here leaves bDoit True, so all eight Not bDoit blocks below are skipped
                ' and the table lookup runs.
                bDoit = oWin.CF_IsStandardRoundTop
            End If
            ' Same rating filter, swinging-door transom.
            If Not bDoit Then
                ' Only the custom conditions are cached. The shape, series, answer and visibility
                ' tests are recomputed in each alternative.
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37 _
                    AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                If bDoit Then
                    ' Example: a swinging-door unit that is not casement-awning failed the first
                    ' alternative at its casement check. IsLooseGlass is therefore called here for
                    ' the first time, and the stored result serves every later rule for this unit.
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    ' Here the round-top check comes before the operating type. Only the order in
                    ' which conditions are evaluated differs from the first alternative.
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsSwingingDoorTransom Then
                        ' This check is evaluated last, so it is only called for a unit already
                        ' known to pass the rating filter, to have no loose glass and to be a
                        ' standard round top.
                        oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bDoit = oWin.CF_IsSwingingDoorTransom
                End If
            End If
            ' Same rating filter, sliding-door transom.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37 _
                    AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    ' For a unit that is neither casement-awning, swinging-door nor sliding-door,
                    ' bDoit ends False here and the single-hung alternative is tried.
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bDoit = oWin.CF_IsSlidingDoorTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Same rating filter, single-hung transom.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37 _
                    AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    ' Loose glass is cached by now for any unit that passed the rating filter, so
                    ' this is normally the only new call in this alternative.
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bDoit = oWin.CF_IsSingleHungTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Same rating filter, double-hung transom. Here the operating type is tested before
            ' loose glass, which changes only which conditions get evaluated first.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37 _
                    AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                bDoit = bDoit AndAlso oWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin.Q26_Performance_Performance)
                If bDoit Then
                    ' Trace for a rated double-hung unit that is a standard round top with no
                    ' loose glass. The first alternative stops at casement-awning. The second
                    ' computes loose glass and round top, then fails on swinging-door. The third
                    ' fails on sliding-door and the fourth on single-hung. Here double-hung is
                    ' computed as True, and the two cached checks after it let the alternative
                    ' match.
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bDoit = oWin.CF_IsDoubleHungTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Loose-frame alternatives start here. They have no performance check, so they also
            ' match the impact and hurricane ratings that the first five alternatives exclude.
            If Not bDoit Then
                ' In VB the first = assigns and the second compares, so bDoit becomes the result
                ' of the shape and series test. A rated unit that is not a loose frame also runs
                ' through these four alternatives and fails each one.
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37
                If bDoit Then
                    If oWin.CFNotSet_IsCasementAwningTransom Then
                        oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bDoit = oWin.CF_IsCasementAwningTransom
                End If
                If bDoit Then
                    ' In this alternative IsLooseFrame is only reached by casement-awning units.
                    ' For any other unit it is first computed in the swinging-door alternative
                    ' that follows.
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bDoit = oWin.CF_IsLooseFrame
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Loose frame, swinging-door transom.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37
                If bDoit Then
                    ' From here on IsLooseFrame is the first custom check after shape and series.
                    ' A unit that is not a loose frame therefore fails each remaining alternative
                    ' on its cached value, with no further calls.
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bDoit = oWin.CF_IsLooseFrame
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
                ' As in the rated swinging-door alternative, the operating type is checked last,
                ' after frame, glass and round top.
                If bDoit Then
                    If oWin.CFNotSet_IsSwingingDoorTransom Then
                        oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bDoit = oWin.CF_IsSwingingDoorTransom
                End If
            End If
            ' Loose frame, sliding-door transom.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37
                If bDoit Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bDoit = oWin.CF_IsLooseFrame
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    ' A cached False from the rated sliding-door alternative is reused here, so
                    ' the condition is not evaluated twice for the unit.
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bDoit = oWin.CF_IsSlidingDoorTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Loose frame, single-hung transom.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37
                If bDoit Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bDoit = oWin.CF_IsLooseFrame
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    ' Single-hung may already be cached from the rated alternatives. It is
                    ' computed here only when those never reached it.
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bDoit = oWin.CF_IsSingleHungTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Loose frame, double-hung transom.
            If Not bDoit Then
                bDoit = oWin.iShape = WindowTypes.SingleTransom_Arch_Segemental AndAlso oWin.iSeriesID = 37
                If bDoit Then
                    ' The operating type is checked before the loose frame here, matching the
                    ' rated double-hung alternative. A non-double-hung unit stops before
                    ' IsLooseFrame is read.
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bDoit = oWin.CF_IsDoubleHungTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    bDoit = oWin.CF_IsLooseFrame
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    ' This is the last alternative. If bDoit is still False after it, this rule
                    ' writes no base price, and whatever "Base Price" the container already held
                    ' stays as it was.
                    bDoit = oWin.CF_IsStandardRoundTop
                End If
            End If
            ' Whichever alternative matched, the base price comes from the same single-dimension
            ' table. The unit is rounded first, then looked up.
            If bDoit Then
                ' The lookup uses one dimension of oContainer.ContainingUnit in the named table,
                ' with the unit rounded before the lookup. The returned value is stored with no
                ' rounding after the lookup.
                dValue = DimensionalLookup(oContainer.ContainingUnit, Nothing, _
                DimensionSets.SingleD, False, RoundFirst.Yes, "WindquestTransomSegHeadBasePrices NI-EP", 0)
                ' An "=" entry logs the same value as both old and new.
                dOldValue = dValue
                ' This overwrites the container's "Base Price" entry rather than adding to it.
                oContainer.SetPriceModValue("Base Price", dValue)
                ' Every write in this routine passes -1, SubUnitTypes.None and -1 in these
                ' positions, plus a different number per rule, so entries can be told apart by
                ' that number. The base-price entries pass False as the last argument, while the
                ' perimeter and square-foot entries pass True.
                AddPricingHistory("Base Price", dValue, iWindowIdx, -1, SubUnitTypes.None, -1, "=", 87970, dOldValue, False)
            End If

            ' This rule runs after the segmental base-price rule, so for a unit that meets both,
            ' this custom value replaces the table price. Its own bDoit assignment discards the
            ' earlier rule's result.
            If oWin.CFNotSet_Is4500 Then
                ' Is4500 is not gated on series or shape, so it is evaluated once for every unit.
                oWin.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                oWin.CFNotSet_Is4500 = False
            End If
            ' Worked case: a series 37 segmental unit that is also Is4500 gets two "Base Price"
            ' writes and two history entries, and the container keeps the custom value.
            bDoit = oWin.CF_Is4500
            If bDoit Then
                ' The custom base price is stored exactly as CustomValue returns it, with no
                ' rounding.
                dValue = CustomValue("ReturnVinyl4500SeriesBasePrice", New CustomPricingValueParam(oContainer, m_iPriceBookID))
                dOldValue = dValue
                oContainer.SetPriceModValue("Base Price", dValue)
                AddPricingHistory("Base Price", dValue, iWindowIdx, -1, SubUnitTypes.None, -1, "=", 87172, dOldValue, False)
            End If

            ' Perimeter-foot and square-foot rule: the unit must not be Forgent, must not be loose
            ' glass, and must be vinyl. The geo-radius rules below scale the perimeter value
            ' written here.
            If oWin.CFNotSet_IsForgent Then
                ' IsForgent is evaluated for every unit and is the first of this rule's three
                ' conditions, so a Forgent unit never reaches the loose-glass or vinyl checks
                ' here.
                oWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                oWin.CFNotSet_IsForgent = False
            End If
            bDoit = Not oWin.CF_IsForgent
            If bDoit Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass is often cached already by the base-price rule, in which case no new
                ' call is made here.
                bDoit = Not oWin.CF_IsLooseGlass
            End If
            If bDoit Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl gates both writes that follow. A non-vinyl unit keeps any perimeter-foot
                ' and square-foot values set before this routine.
                bDoit = oWin.CF_IsVinyl
            End If
            If bDoit Then
                ' The perimeter-foot value is stored as returned, without rounding.
                dValue = CustomValue("CalculateRoughOpeningPerFt4Sides", New CustomPricingValueParam(oContainer, m_iPriceBookID))
                dOldValue = dValue
                ' The geo-price and special-radius steps below read this value back through
                ' GetPriceModValue and replace it with a scaled figure.
                oContainer.SetPriceModValue("Perimeter Foot", dValue)
                AddPricingHistory("Perimeter Foot", dValue, iWindowIdx, -1, SubUnitTypes.None, -1, "=", 87971, dOldValue, True)
                ' Only the square-foot value is rounded, to the nearest 0.01, for example 15.678
                ' becomes 15.68. The history keeps the unrounded figure as the old value.
                dValue = CustomValue("CalculateRoughOpeningSQFT", New CustomPricingValueParam(oContainer, m_iPriceBookID))
                dOldValue = dValue
                ' The Normal direction rounds to the nearest step rather than always up.
                dValue = Round(dValue, 0.01F, RoundingDirections.Normal)
                oContainer.SetPriceModValue("Square Foot", dValue)
                ' Here dOldValue is the unrounded square-foot figure, so a history reader can see
                ' how much rounding changed it.
                AddPricingHistory("Square Foot", dValue, iWindowIdx, -1, SubUnitTypes.None, -1, "=", 87972, dOldValue, True)
            End If

            ' Geo-price perimeter multiplier for series 32. It is tried as three alternatives,
            ' each needing geo pricing, no loose glass and no KVW pocket replacement. The product
            ' must be casement in the first, double-hung studio in the second and double-hung
            ' transom in the third.
            bDoit = oWin.iSeriesID = 32
            If bDoit Then
                ' For series 32 units GeoPrice is first computed here. The other two alternatives
                ' reuse the cached answer.
                If oWin.CFNotSet_GeoPrice Then
                    oWin.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_GeoPrice = False
                End If
                bDoit = oWin.CF_GeoPrice
            End If
            If bDoit Then
                ' Casement is tested before loose glass and KVW pocket replacement, so a
                ' non-casement unit stops after two checks.
                If oWin.CFNotSet_IsCasementProduct Then
                    oWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementProduct = False
                End If
                bDoit = oWin.CF_IsCasementProduct
            End If
            If bDoit Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bDoit = Not oWin.CF_IsLooseGlass
            End If
            If bDoit Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                ' A True here ends the rule's search: both later alternatives are skipped and the
                ' multiplier step runs.
                bDoit = Not oWin.CF_KVWPocketReplacement
            End If
            ' Second alternative: double-hung studio.
            If Not bDoit Then
                ' Any series 32 unit that failed the casement alternative comes here, whatever
                ' condition it failed on.
                bDoit = oWin.iSeriesID = 32
                If bDoit Then
                    If oWin.CFNotSet_GeoPrice Then
                        oWin.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_GeoPrice = False
                    End If
                    bDoit = oWin.CF_GeoPrice
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsDoubleHungStudio Then
                        oWin.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungStudio = False
                    End If
                    ' Example: a double-hung studio unit with geo pricing fails the first
                    ' alternative on IsCasementProduct. Here GeoPrice comes from the cache and
                    ' IsDoubleHungStudio is called for the first time.
                    bDoit = oWin.CF_IsDoubleHungStudio
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoit = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: double-hung transom.
            If Not bDoit Then
                ' This is the last geo alternative. If it fails, the unit's perimeter-foot value
                ' is not multiplied by this rule.
                bDoit = oWin.iSeriesID = 32
                If bDoit Then
                    If oWin.CFNotSet_GeoPrice Then
                        oWin.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_GeoPrice = False
                    End If
                    bDoit = oWin.CF_GeoPrice
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bDoit = oWin.CF_IsDoubleHungTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' Loose glass and KVW pocket replacement are cached by now for any unit that
                    ' got this far in an earlier alternative.
                    bDoit = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' This step scales whatever perimeter-foot value the container holds now. For a vinyl
            ' unit that is the rough-opening value set above. For other units it is any value left
            ' from earlier pricing.
            If bDoit Then
                ' Assigning the integer series to a String gives its text, and this branch is only
                ' reached for series 32, so the lookup key is always "32".
                sDimension1 = oWin.iSeriesID
                ' The second dimension is passed empty in both multiplier lookups.
                sDimension2 = String.Empty
                sFieldname = "Geo-Radius PF Vinyl Latitude CS-DH"
                ' The factor is looked up for each qualifying unit with m_iPriceBookID, so a
                ' different price book can give a different factor for the same key.
                dValue = DataAccess.LookupPricingAttr(sFieldname, "0", sDimension1, sDimension2, m_iPriceBookID)
                ' Here the old value in the history is the looked-up factor, not the perimeter
                ' value before scaling.
                dOldValue = dValue
                ' The factor is multiplied by the container's current "Perimeter Foot" entry, read
                ' back through GetPriceModValue rather than taken from dValue.
                dValue = dValue * oContainer.GetPriceModValue("Perimeter Foot")
                ' The product is rounded up to the next 0.05. For example, a factor of 1.25 on
                ' 10.13 gives 12.6625, stored as 12.70.
                dValue = Round(dValue, 0.05F, RoundingDirections.Up)
                ' The scaled figure replaces the perimeter value in the container, and the
                ' special-radius step below multiplies from this new figure.
                oContainer.SetPriceModValue("Perimeter Foot", dValue)
                ' The entry is logged with "x" rather than "=", marking a multiplication, and the
                ' factor is passed in the old-value position.
                AddPricingHistory("Perimeter Foot", dValue, iWindowIdx, -1, SubUnitTypes.None, -1, "x", 87973, dOldValue, True)
            End If

            ' Special-radius perimeter multiplier for series 32. It is tried as three alternatives
            ' on product type: casement, double-hung studio or double-hung transom. Each also
            ' needs no loose glass and a special radius. Unlike the geo-price rule it does not
            ' require geo pricing or exclude KVW pocket replacement.
            bDoit = oWin.iSeriesID = 32
            If bDoit Then
                If oWin.CFNotSet_IsCasementProduct Then
                    oWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementProduct = False
                End If
                ' Casement is checked first here, so for non-casement units IsLooseGlass and
                ' IsSpecialRadius are not touched by this alternative.
                bDoit = oWin.CF_IsCasementProduct
            End If
            If bDoit Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bDoit = Not oWin.CF_IsLooseGlass
            End If
            If bDoit Then
                ' IsSpecialRadius is only reached by series 32 units of one of the three product
                ' types with no loose glass. Other units never evaluate it in this routine.
                If oWin.CFNotSet_IsSpecialRadius Then
                    oWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsSpecialRadius = False
                End If
                bDoit = oWin.CF_IsSpecialRadius
            End If
            ' Second alternative: double-hung studio.
            If Not bDoit Then
                bDoit = oWin.iSeriesID = 32
                If bDoit Then
                    If oWin.CFNotSet_IsDoubleHungStudio Then
                        oWin.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungStudio = False
                    End If
                    ' Example: a studio unit with a special radius but no geo pricing failed the
                    ' geo rule. It matches here, because this rule does not check GeoPrice.
                    bDoit = oWin.CF_IsDoubleHungStudio
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsSpecialRadius Then
                        oWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bDoit = oWin.CF_IsSpecialRadius
                End If
            End If
            ' Third alternative: double-hung transom.
            If Not bDoit Then
                bDoit = oWin.iSeriesID = 32
                If bDoit Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    ' If the unit is not a double-hung transom, bDoit stays False and no
                    ' special-radius multiplier is applied.
                    bDoit = oWin.CF_IsDoubleHungTransom
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDoit = Not oWin.CF_IsLooseGlass
                End If
                If bDoit Then
                    If oWin.CFNotSet_IsSpecialRadius Then
                        oWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A double-hung transom with no special radius ends the rule here with bDoit
                    ' False, after the cached loose-glass check.
                    bDoit = oWin.CF_IsSpecialRadius
                End If
            End If
            ' This uses the same field and key as the geo-price step and runs after it. A unit
            ' that meets both rules has the factor applied twice, with a round-up to 0.05 after
            ' each. For example, 10.13 at 1.25 becomes 12.70 and then 15.90.
            If bDoit Then
                sDimension1 = oWin.iSeriesID
                sDimension2 = String.Empty
                sFieldname = "Geo-Radius PF Vinyl Latitude CS-DH"
                ' The same field, key and price book are used as in the geo-price step, so the
                ' same factor is returned for the unit.
                dValue = DataAccess.LookupPricingAttr(sFieldname, "0", sDimension1, sDimension2, m_iPriceBookID)
                dOldValue = dValue
                ' The factor multiplies the perimeter value as the geo-price step left it, or as
                ' the rough-opening rule left it if geo pricing did not match.
                dValue = dValue * oContainer.GetPriceModValue("Perimeter Foot")
                dValue = Round(dValue, 0.05F, RoundingDirections.Up)
                ' Again the figure is rounded up to the next 0.05 before it replaces the
                ' container's perimeter value.
                oContainer.SetPriceModValue("Perimeter Foot", dValue)
                ' This entry also logs "x" with the factor as the old value, and its own number
                ' separates it from the geo-price entry.
                AddPricingHistory("Perimeter Foot", dValue, iWindowIdx, -1, SubUnitTypes.None, -1, "x", 87974, dOldValue, True)
            End If

        Next iWindowIdx
    End Sub

End Class
