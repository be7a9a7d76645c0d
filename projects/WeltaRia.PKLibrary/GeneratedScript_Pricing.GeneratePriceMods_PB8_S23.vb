' Decides, window by window, whether one price-book entry applies and, if it does, writes a
' dimensional base price into that window's price-mod container. The method walks the windows in
' index order and pairs m_lUnitPriceMods and lWinInfos by the same index. Ten rules are tried in
' sequence, each a chain of plain property tests followed by named custom conditions. The first
' rule that passes stops the rest, and every passing rule leads to the same lookup.
' Custom-condition results are cached on the WindowInfo_PB8 through paired CF_ and CFNotSet_
' fields, so within this method each one is evaluated at most once per window.
Imports ZALDETIA.PK
Imports WeltaRia.PKLibrary.Enumerations
Imports WeltaRia.Interface
Imports ZALDETIA.Data
Imports ZALDETIA.Data.Business
Imports WeltaRia.Interface.Helper
Imports WeltaRia.Interface.Enumerations
Imports WeltaRia.Language.Interface
Imports WeltaRia.DataAccessInterface


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "System Generated Code - Do not modify."

#Region "Window Pricing Mods"

    ''' <summary>
    ''' Precondition: m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least iWindowCount
    ''' entries, and lWsInfos at least iWindowsetCount, because all are indexed by loop counters
    ''' with no bounds check. A window count of zero makes the method do nothing. A window that
    ''' matches no rule is left untouched, so any Base Price it already carries stays as it was.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S23(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        'Null checks may exist that are inside the Properties, so no need to check here for non-assignment
        Dim windowInfo As WindowInfo_PB8
        Dim windowSetInfo As WindowSetInfo_PB8 = Nothing
        Dim dRetOnSale As Single
        Dim dRetail As Single
        Dim iMullIndex As Integer
        Dim gaInfo As GrilleAppInfo_PB8
        Dim bMatchFound As Boolean
        ' Holds the per-window price-mod container. It is both the target of SetPriceModValue and
        ' the context handed to every CustomCondition call for this window, so it must be the
        ' container for the same window as windowInfo.
        Dim container As NonCS_Pricing.PriceModContainer

        ' Assigned only inside the final match branch and read right after that, so a window that
        ' failed every rule never sees a stale value from an earlier window.
        Dim dBasePrice As Single

        'Variable initialization
        For iWindowIndex As Integer = 0 To iWindowCount - 1
            'Initialize commonly used objects
            container = m_lUnitPriceMods.Item(iWindowIndex)
            ' lWinInfos and m_lUnitPriceMods must list windows in the same order. Otherwise a
            ' window's cached conditions would be evaluated against, and its price written to,
            ' another window's container.
            windowInfo = lWinInfos(iWindowIndex)
            gaInfo = lGaInfos(iWindowIndex)
            For iWindowsetIndex As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowsetIndex).windowSet.Windows.Contains(windowInfo.oWindow) Then
                    windowSetInfo = lWsInfos(iWindowsetIndex)
                    Exit For
                End If
            Next

            ' Rule 1 starts here. The first five rules share a gate: the shape is Transom, the
            ' series is 37, the performance answer is none of the four hurricane or impact
            ' answers, and the performance question is visible. The four inequality tests are
            ' folded in one line at a time. Their order differs between rules 1 to 5 but the set
            ' is identical, so the gate gives the same result in each. Example: a visible answer
            ' of "Impact Missile D - Zone 4" fails here and in rules 2 to 5, which leaves only
            ' rules 6 to 10.
            bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37 AndAlso windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(windowInfo.Q26_Performance_Performance))
            ' AndAlso short-circuits, so once an earlier test fails, the remaining comparisons and
            ' IsVisible calls are skipped and bMatchFound stays False. A hidden performance
            ' question fails the gate whatever the stored answer is.
            bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
            bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
            bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
            ' Rule 1 needs IsCasementAwningTransom true, IsLooseGlass false and IsStandardRoundTop
            ' true, checked in that order. Each check runs only if every check before it passed.
            If bMatchFound Then
                ' Custom conditions run only after the cheap property gate passes, and each is
                ' guarded by its CFNotSet_ flag. The first evaluation stores the result in the CF_
                ' field and clears the flag, and later rules read the stored value instead of
                ' calling CustomCondition again.
                If windowInfo.CFNotSet_IsCasementAwningTransom Then
                    windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                    windowInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' The cached condition replaces the running result, so a False here ends rule 1
                ' and the following If blocks fall through.
                bMatchFound = windowInfo.CF_IsCasementAwningTransom
            End If
            If bMatchFound Then
                If windowInfo.CFNotSet_IsLooseGlass Then
                    windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                    windowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Negated, because the rule requires the window not to be loose glass. All ten
                ' rules carry this same negated test plus a positive IsStandardRoundTop test. Once
                ' either cached value fails, no later rule can match, although later rules may
                ' still evaluate their own door or frame conditions first.
                bMatchFound = Not windowInfo.CF_IsLooseGlass
            End If
            If bMatchFound Then
                ' Clearing the flag after storing the result means a window that reaches this test
                ' in several rules calls the IsStandardRoundTop condition only once.
                If windowInfo.CFNotSet_IsStandardRoundTop Then
                    windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                    windowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bMatchFound = windowInfo.CF_IsStandardRoundTop
            End If
            ' Rule 2 runs only if rule 1 failed. It repeats the rule 1 gate, then requires not
            ' loose glass, a standard round top and IsSwingingDoorTransom. Example: if rule 1
            ' failed on IsCasementAwningTransom, IsLooseGlass and IsStandardRoundTop are still
            ' unset, so this rule evaluates them for the first time.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37 AndAlso windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(windowInfo.Q26_Performance_Performance))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
                If bMatchFound Then
                    ' Reached only after the two shared conditions pass, so IsSwingingDoorTransom
                    ' is evaluated only for windows that are not loose glass and are standard
                    ' round tops.
                    If windowInfo.CFNotSet_IsSwingingDoorTransom Then
                        windowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Rule 3 uses the same gate and shared conditions as rule 2, with IsSlidingDoorTransom
            ' in place of IsSwingingDoorTransom, placed between the loose-glass and round-top
            ' tests.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37 AndAlso windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(windowInfo.Q26_Performance_Performance))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsSlidingDoorTransom Then
                        windowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsSlidingDoorTransom
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Rule 4 follows the rule 3 pattern with IsSingleHungTransom. Whenever this gate
            ' passes, IsLooseGlass is already cached, because rule 2 evaluates it right after the
            ' identical gate. The test below therefore only reads the stored value.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37 AndAlso windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(windowInfo.Q26_Performance_Performance))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsSingleHungTransom Then
                        windowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsSingleHungTransom
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Rule 5 checks IsDoubleHungTransom first, before the cached IsLooseGlass. So the
            ' double-hung condition can still be evaluated for a window whose cached IsLooseGlass
            ' or IsStandardRoundTop already rules out any match.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37 AndAlso windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(windowInfo.Q26_Performance_Performance))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                bMatchFound = (bMatchFound AndAlso (windowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(windowInfo.Q26_Performance_Performance)))
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsDoubleHungTransom Then
                        windowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsDoubleHungTransom
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Rules 6 to 10 drop the performance-answer and visibility tests and gate only on
            ' Transom shape and series 37. In their place, each also requires IsLooseFrame.
            ' Example: a series 37 transom answered "High Velocity Hurricane Zone" fails rules 1
            ' to 5 but can still be priced here. That needs it to be a casement-awning transom
            ' with a loose frame, not loose glass, and a standard round top.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37)
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsCasementAwningTransom Then
                        windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsCasementAwningTransom
                End If
                If bMatchFound Then
                    ' IsLooseFrame is first evaluated here only for windows whose casement-awning
                    ' condition passed. Other windows get it evaluated at the start of rule 7.
                    If windowInfo.CFNotSet_IsLooseFrame Then
                        windowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bMatchFound = windowInfo.CF_IsLooseFrame
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Rule 7 checks loose frame, not loose glass, standard round top and swinging-door
            ' transom, in that order. Since IsLooseFrame opens rules 7 to 9, any series 37 transom
            ' reaching this rule has it evaluated here at the latest. A False result then fails
            ' rules 7 to 10 without further condition calls except the double-hung test in rule
            ' 10.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37)
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseFrame Then
                        windowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bMatchFound = windowInfo.CF_IsLooseFrame
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsSwingingDoorTransom Then
                        windowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Rule 8 follows the rule 7 pattern, with IsSlidingDoorTransom tested between the
            ' loose-glass and round-top checks.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37)
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseFrame Then
                        windowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bMatchFound = windowInfo.CF_IsLooseFrame
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsSlidingDoorTransom Then
                        windowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsSlidingDoorTransom
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Rule 9 follows the same pattern again, with IsSingleHungTransom tested between the
            ' loose-glass and round-top checks.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37)
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseFrame Then
                        windowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bMatchFound = windowInfo.CF_IsLooseFrame
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsSingleHungTransom Then
                        windowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsSingleHungTransom
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Rule 10 is the last chance. Its double-hung condition comes before IsLooseFrame,
            ' mirroring rule 5. If this rule fails too, bMatchFound stays False and the window
            ' gets no price mod from this method.
            If Not bMatchFound Then
                bMatchFound = (windowInfo.iShape = WindowTypes.Transom AndAlso windowInfo.iSeriesID = 37)
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsDoubleHungTransom Then
                        windowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bMatchFound = windowInfo.CF_IsDoubleHungTransom
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseFrame Then
                        windowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bMatchFound = windowInfo.CF_IsLooseFrame
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsLooseGlass Then
                        windowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not windowInfo.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If windowInfo.CFNotSet_IsStandardRoundTop Then
                        windowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(container, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bMatchFound = windowInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Every rule leads to this single branch, so which rule matched does not change the
            ' price. Only the first match matters, and the lookup runs at most once per window.
            If bMatchFound Then
                'Perform Calculations
                dBasePrice = DimensionalLookup(container.ContainingUnit, Nothing, DimensionSets.Width_Height_Depth, False, Data.RoundFirst.Height, "WindquestTransomQuarterCircleBasePrices NI-EP", 0)
                ' The base price comes from a width, height and depth lookup on the container's
                ' unit in the named table, with height rounded first. It is copied into dRetail so
                ' the history entry below carries the same figure in its retail argument.
                dRetail = dBasePrice
                ' Stored under the name "Base Price" on the container taken from m_lUnitPriceMods
                ' at this index, so it lands on this window's price mods. The same name labels the
                ' history entry below.
                container.SetPriceModValue("Base Price", dBasePrice)
                ' Adds one history entry per matched window, keyed by iWindowIndex, with the
                ' looked-up value passed as both the amount and the retail figure. Windows that
                ' matched nothing get no entry.
                AddPricingHistory("Base Price", dBasePrice, iWindowIndex, -1.0F, CType(-1, WeltaRia.SubUnitTypes), -1.0F, "=", 87961, dRetail, False)
            End If
        Next
    End Sub

#End Region

#End Region


End Class
