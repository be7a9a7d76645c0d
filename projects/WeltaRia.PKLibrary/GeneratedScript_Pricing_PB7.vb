' Sets the "Base Price" price modifier for arch-top windows of series 37. Each window runs through
' an ordered chain of ten rules, and the first rule that matches wins. The one method walks the
' windows by index and pairs each WindowInfo_PB7 with the price-mod container at the same index in
' m_lUnitPriceMods. Each rule tests shape and series, then optionally the performance answer and
' its visibility, then a run of named custom conditions whose results are cached on the window
' info. A match jumps to one shared step that reads a dimensional table, stores the value and
' records pricing history; a window that matches no rule gets no Base Price from this method.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Rules are written as labelled blocks joined by GoTo. A failing test jumps to the next rule's
    ''' label, and a passing rule jumps to S1_CrdnarSS. Callers must pass lWinInfos and lGaInfos
    ''' with at least iWindowCount entries, and m_lUnitPriceMods must hold as many containers,
    ''' aligned by index with lWinInfos; otherwise the indexing inside the loop throws. lWsInfos
    ''' needs at least iWindowsetCount entries. The mull, glass, slab, wood-panel and wrap arguments
    ''' are not read by this method.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S29(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, _
ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, _
ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        Dim dTemp1, dTemp2 As Single
        Dim oGaInfo As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' Running result of the rule being tested. Each rule overwrites it at its first test, so
        ' nothing carries over from an earlier rule or window.
        Dim bCondRet As Boolean

        Dim oPriceModContainer As NonCS_Pricing.PriceModContainer
        Dim oWinInfo As GeneratedScript_Pricing.WindowInfo_PB7
        Dim oWsInfo As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing
        Dim j As Integer

Base_PB7_0:
        ' One pass per window. An iWindowCount of zero or less skips the loop, and nothing is
        ' priced.
        For i = 0 To iWindowCount - 1
            ' The container is both where the Base Price is written and what the custom conditions
            ' and the dimensional lookup receive, so it must describe the same unit as oWinInfo.
            oPriceModContainer = m_lUnitPriceMods.Item(i)
            oWinInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)
            ' Linear search for the first window set whose Windows collection contains this
            ' window's oWindow. The search stops at the first hit, so if a window sits in several
            ' sets, the lowest index wins.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next
' Rule 0 requires an ARCHTOP shape and series ID 37. It also requires a visible performance
' question whose answer is none of four values: "High Velocity Hurricane Zone", "Impact Missile D
' - Zone 4" and the "- Not Rated" form of each. The custom conditions come last.
S0_Narrow_Crd_SS:
            ' AndAlso short-circuits, so IsVisible is only called once shape and series already
            ' match. Each later clause repeats the IsVisible test, so a hidden performance
            ' question fails the rule no matter what the answer string holds.
            bCondRet = oWinInfo.iShape = WeltaRia.WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37 _
AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            ' Any failing clause skips the rest of this rule, including its custom conditions, and
            ' moves on to rule 1 rather than leaving the window.
            If Not bCondRet Then GoTo PB7_S1_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S1_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S1_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            ' Only a window that passed every answer test reaches the custom conditions, so a
            ' window in one of the four excluded zones never triggers them from this rule.
            If bCondRet Then
                ' Lazy caching: CustomCondition runs only while the NotSet flag is True, then the
                ' flag is cleared. Any later rule that needs IsCasementAwningTransom for this
                ' window reuses the stored value instead of calling again.
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondRet = oWinInfo.CF_IsCasementAwningTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                ' The stored condition is inverted here, so this rule needs IsLooseGlass to be
                ' False. The same cached value serves the rules that also require it to be False.
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            ' All four custom conditions held, so the window goes straight to pricing and skips
            ' the remaining nine rules. For example, an eligible window that is a casement/awning
            ' transom, not loose glass and a standard round top is priced here.
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 1 uses the same shape, series and answer filter as rule 0 with the four answers tested in
' another order. It swaps the casement/awning test for IsSwingingDoorTransom alongside not loose
' glass and standard round top.
PB7_S1_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37 _
AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            ' Reaching this point means rule 0 failed. Either its filter failed or one of its
            ' custom conditions was False, and those results are now cached and reused below.
            If Not bCondRet Then GoTo PB7_S2_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S2_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S2_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCondRet = oWinInfo.CF_IsSwingingDoorTransom
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 2 keeps the same answer filter and requires not loose glass, IsSlidingDoorTransom and
' IsStandardRoundTop, in that order.
PB7_S2_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37 _
AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S3_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S3_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S3_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCondRet = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 3 keeps the same answer filter and requires not loose glass, IsSingleHungTransom and
' IsStandardRoundTop.
PB7_S3_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37 _
AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S4_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S4_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S4_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bCondRet = oWinInfo.CF_IsSingleHungTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 4 is the last rule that checks the performance answer. It requires IsDoubleHungTransom, not
' loose glass and IsStandardRoundTop.
PB7_S4_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37 _
AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            ' If any answer test fails here, the window may still be priced by rules 5 to 9, which
            ' do not look at the performance answer at all.
            If Not bCondRet Then GoTo PB7_S5_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S5_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If Not bCondRet Then GoTo PB7_S5_S0_S0_S0
            bCondRet = (oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") _
AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
            If bCondRet Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bCondRet = oWinInfo.CF_IsDoubleHungTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rules 5 to 9 mirror rules 0 to 4 with the performance filter dropped and IsLooseFrame required
' in addition. For example, a window answered "Impact Missile D - Zone 4" fails rules 0 to 4 at an
' answer test, and can then be priced only if IsLooseFrame holds along with one of the transom
' conditions.
PB7_S5_S0_S0_S0:
            ' This test has no visibility check, so a hidden performance question does not block
            ' rules 5 to 9.
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37
            If bCondRet Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondRet = oWinInfo.CF_IsCasementAwningTransom
            End If
            If bCondRet Then
                ' IsLooseFrame is first computed by whichever of rules 5 to 9 reaches it first,
                ' and is cached for the rest.
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' When IsLooseFrame is False, rules 5 to 9 can never match this window. Each of
                ' them still re-reads the cached flag rather than calling CustomCondition again.
                bCondRet = oWinInfo.CF_IsLooseFrame
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 6 needs a loose frame, not loose glass, a standard round top and IsSwingingDoorTransom.
PB7_S6_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondRet = oWinInfo.CF_IsLooseFrame
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCondRet = oWinInfo.CF_IsSwingingDoorTransom
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 7 needs a loose frame, not loose glass, IsSlidingDoorTransom and a standard round top.
PB7_S7_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondRet = oWinInfo.CF_IsLooseFrame
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCondRet = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 8 needs a loose frame, not loose glass, IsSingleHungTransom and a standard round top.
PB7_S8_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondRet = oWinInfo.CF_IsLooseFrame
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bCondRet = oWinInfo.CF_IsSingleHungTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            If bCondRet Then GoTo S1_CrdnarSS
' Rule 9 needs IsDoubleHungTransom, a loose frame, not loose glass and a standard round top.
PB7_S9_S0_S0_S0:
            bCondRet = oWinInfo.iShape = WindowTypes.ARCHTOP AndAlso oWinInfo.iSeriesID = 37
            If bCondRet Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bCondRet = oWinInfo.CF_IsDoubleHungTransom
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondRet = oWinInfo.CF_IsLooseFrame
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondRet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondRet Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCondRet = oWinInfo.CF_IsStandardRoundTop
            End If
            ' This is the last rule. A pass falls straight through into the pricing step below,
            ' and a failure skips pricing for this window.
            If Not bCondRet Then GoTo PB7_S10_S0_S0_S0
' Shared pricing step, reached from any of the ten rules. The price is the same whichever rule
' matched, so the rules only decide whether this window is priced.
S1_CrdnarSS:
            ' The value is read from the named base-price table using the container's unit and the
            ' NEW_INPUT dimension set, with rounding turned off. Whatever the lookup returns is
            ' held in a Single.
            dTemp2 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.NEW_INPUT, False, WeltaRia.Data.RoundFirst.DO_NOT_ROUND, "WindquestTransomHalfCircleBasePrices NI-EP", 0)
            ' The copy in dTemp1 is passed to the history call next to dTemp2. Both hold the same
            ' number.
            dTemp1 = dTemp2
            ' The value is written into the container for window i under "Base Price". It goes to
            ' the same container that was passed to every custom condition for this window.
            oPriceModContainer.SetPriceModValue("Base Price", dTemp2)
            ' History entry for window i with the same "Base Price" name and value, and -1 in the
            ' three positions after the window index.
            AddPricingHistory("Base Price", dTemp2, i, -1, -1, -1, "=", 85751, dTemp1, False)
' Target of the final rule's failure jump. A window that matches no rule arrives here without any
' price-mod or history change from this method.
PB7_S10_S0_S0_S0:
        Next i
    End Sub
End Class
