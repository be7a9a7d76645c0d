' Decides, window by window, whether a fixed base price taken from a width/height lookup table
' applies, and records it when it does. For each index below iWindowCount it pairs the price-mod
' container at that index in m_lUnitPriceMods with the WindowInfo_PB8 at the same index, then
' tests ten alternative rule branches joined by OR. Every branch needs shape 16, series 37, one of
' two performance answers with its question visible, and a chain of named custom conditions.
' Custom condition results are cached on the WindowInfo_PB8 in CFNotSet_/CF_ field pairs, so each
' is evaluated at most once per window and is reused across branches. When a branch holds, the
' looked-up price is stored as "Base Price" on the container and logged to the pricing history.
Option Explicit On

Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "PB8 private sub S**"
    ''' <summary>
    ''' Walks the first iWindowCount windows. m_lUnitPriceMods, lWinInfos and lGaInfos must each
    ''' have at least that many entries, matched by index, and lWsInfos at least iWindowsetCount
    ''' entries. The sub returns nothing: its only effects are the Base Price mods and history
    ''' entries it writes and the condition results it caches on each WindowInfo_PB8. If
    ''' iWindowCount is zero or less the loop body never runs and nothing is written.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S31(ByVal iWindowCount As Integer, _
            ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
            ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, _
            ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, _
            ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, _
            ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, _
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
' Both are Single, so the looked-up price is held at single precision before it is passed on to
' SetPriceModValue and AddPricingHistory.
Dim dBasePrice As Single, dbasepriceFinal As Single
Dim oGa As GrilleAppInfo_PB8
Dim m_Cond33 As Boolean
' Container for the current window's price mods. It is passed into every CustomCondition call and
' receives the Base Price, so the condition checks and the written price always refer to the same
' unit.
Dim oPMC As NonCS_Pricing.PriceModContainer
Dim oWinInfo As WindowInfo_PB8
Dim oWS As WindowSetInfo_PB8 = Nothing
' i indexes windows and price-mod containers together, and j indexes window sets.
Dim i As Integer, j As Integer
'Pre Base Price Condition32
For i = 0 To iWindowCount - 1
    ' Position i in m_lUnitPriceMods is taken to be the same unit as position i in lWinInfos. If
    ' the two lists are ordered differently, conditions are tested on one window and the price is
    ' written to another.
    oPMC = m_lUnitPriceMods.Item(i)
    oWinInfo = lWinInfos(i)
    oGa = lGaInfos(i)
    ' Linear search for the first window set whose Windows collection contains this window. The
    ' single-line If runs both the assignment and Exit For only on a match, so the search stops at
    ' the first set found.
    For j = 0 To iWindowsetCount - 1
        If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then oWS = lWsInfos(j) : Exit For
    Next
    ' Reset for every window, so a match on the previous window cannot carry over. The flag then
    ' accumulates the OR of the ten branches below.
    m_Cond33 = False
    ' Branch 1 base test: shape 16, series 37, the "Impact Missile D - Zone 4 - Not Rated" answer,
    ' and the performance question visible. AndAlso stops at the first false term, so IsVisible is
    ' only called when the cheaper field checks pass.
    If ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))) Then m_Cond33 = True

    ' Each "If m_Cond33" step below is one AND term of the branch. After the first term that
    ' fails, the later terms are neither checked nor computed.
    If m_Cond33 Then
        '			Is Casement/Awning Transom
        'Audit Version: B - 171[21] - ; Generic version: B - 4,816[21] - 
        If oWinInfo.CFNotSet_IsCasementAwningTransom Then
            ' Lazy cache: CustomCondition runs only while CFNotSet_IsCasementAwningTransom is
            ' True. The result is stored in CF_IsCasementAwningTransom and the flag is cleared, so
            ' branch 6 and any later check on this WindowInfo_PB8 read the stored value. The flag
            ' must be cleared after the store, or later branches would evaluate the condition
            ' again.
            oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasementAwningTransom = False
        End If
        ' The cached result replaces the flag outright instead of being ANDed with it. That is
        ' valid only because this step is reached while m_Cond33 is True.
        m_Cond33 = oWinInfo.CF_IsCasementAwningTransom
    End If
    ' The same caching pattern is used for every custom condition in this sub: check the CFNotSet_
    ' flag, compute into the CF_ field, clear the flag, then read the CF_ field.
    If m_Cond33 Then
        '			NOT= Q.Loose Frame
        'Audit Version: B - 172[20] - ; Generic version: B - 4,827[20] - 
        If oWinInfo.CFNotSet_IsLooseFrame Then
            oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseFrame = False
        End If
        ' The condition is negated, so the branch continues only when the custom condition reports
        ' False.
        m_Cond33 = Not oWinInfo.CF_IsLooseFrame
    End If
    If m_Cond33 Then
        '			NOT= Q.Loose Glass
        'Audit Version: B - 173[19] - ; Generic version: B - 4,830[19] - 
        If oWinInfo.CFNotSet_IsLooseGlass Then
            oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        m_Cond33 = Not oWinInfo.CF_IsLooseGlass
    End If
    ' Last term of branch 1. The branch passes only if the casement/awning, not-loose-frame,
    ' not-loose-glass and standard-round-top results all hold.
    If m_Cond33 Then
        '			Is Standard Round Top
        'Audit Version: B - 174[18] - ; Generic version: B - 4,871[18] - 
        If oWinInfo.CFNotSet_IsStandardRoundTop Then
            oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsStandardRoundTop = False
        End If
        m_Cond33 = oWinInfo.CF_IsStandardRoundTop
    End If
    ' Each "If Not m_Cond33" block is a further OR alternative. It runs only when every earlier
    ' branch has failed, and once any branch succeeds all later blocks are skipped.
    If Not m_Cond33 Then
        ' Each alternative recomputes the base test from scratch, because m_Cond33 may have been
        ' set False by a custom condition in the previous branch rather than by the base test.
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 175[20] - ; Generic version: B - 4,827[21] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 176[19] - ; Generic version: B - 4,830[20] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 177[18] - ; Generic version: B - 4,871[19] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
        ' Branch 2 checks the transom kind last, after loose frame, loose glass and round top.
        ' Those three are usually cached by branch 1 by now, so only this new condition may need
        ' computing.
        If m_Cond33 Then
            '			Is Swinging Door Transom
            'Audit Version: B - 178[19] - ; Generic version: B - 4,883[19] - 
            If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsSwingingDoorTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsSwingingDoorTransom
        End If
    End If
    ' Branch 3 is the Missile D base test with not-loose-frame, not-loose-glass, sliding door
    ' transom and standard round top.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 179[20] - ; Generic version: B - 4,827[24] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 180[19] - ; Generic version: B - 4,830[23] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        ' Sliding door transom is checked before round top here, unlike branch 2. Because every
        ' term is cached and only read, the order changes which conditions get computed, not the
        ' outcome.
        If m_Cond33 Then
            '			Is Sliding Door Transom
            'Audit Version: B - 181[18] - ; Generic version: B - 4,882[18] - 
            If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsSlidingDoorTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsSlidingDoorTransom
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 182[18] - ; Generic version: B - 4,871[20] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' Branch 4 is the Missile D base test with the single hung transom check in place of the
    ' sliding door check.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 183[20] - ; Generic version: B - 4,827[25] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 184[19] - ; Generic version: B - 4,830[24] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        ' Computed only if this window reaches this step; otherwise CFNotSet_IsSingleHungTransom
        ' stays True and the condition is never evaluated for it.
        If m_Cond33 Then
            '			Is Single Hung Transom
            'Audit Version: B - 185[18] - ; Generic version: B - 4,881[18] - 
            If oWinInfo.CFNotSet_IsSingleHungTransom Then
                oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsSingleHungTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsSingleHungTransom
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 186[18] - ; Generic version: B - 4,871[21] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' Branch 5, the last Missile D alternative, checks double hung transom first, before the
    ' loose-frame and loose-glass tests.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        ' If the double hung result is False, the branch ends without reading the cached
        ' loose-frame, loose-glass or round-top values.
        If m_Cond33 Then
            '			Is Double Hung Transom
            'Audit Version: B - 187[18] - ; Generic version: B - 4,884[18] - 
            If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsDoubleHungTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsDoubleHungTransom
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 188[20] - ; Generic version: B - 4,827[26] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 189[19] - ; Generic version: B - 4,830[25] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 190[18] - ; Generic version: B - 4,871[22] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' Branches 6 to 10 repeat branches 1 to 5 term for term. The only change is the performance
    ' answer "High Velocity Hurricane Zone - Not Rated" in the base test.
    If Not m_Cond33 Then
        ' A window whose answer matches neither string fails all ten base tests. Then no custom
        ' condition is computed at all and no price is written.
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			Is Casement/Awning Transom
            'Audit Version: B - 191[21] - ; Generic version: B - 4,816[26] - 
            If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCasementAwningTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsCasementAwningTransom
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 192[20] - ; Generic version: B - 4,827[27] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 193[19] - ; Generic version: B - 4,830[26] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 194[18] - ; Generic version: B - 4,871[23] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' Example: HVHZ answer, loose frame False, loose glass False, round top True, sliding door
    ' True, other transoms False. Branches 1 to 5 fail at the base test. Branch 6 fails on
    ' casement. Branch 7 computes loose frame, loose glass, round top and swinging door, and fails
    ' on swinging door. Branch 8 computes only the sliding door result and succeeds.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 195[20] - ; Generic version: B - 4,827[28] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 196[19] - ; Generic version: B - 4,830[27] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 197[18] - ; Generic version: B - 4,871[24] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
        If m_Cond33 Then
            '			Is Swinging Door Transom
            'Audit Version: B - 198[19] - ; Generic version: B - 4,883[20] - 
            If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                oWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsSwingingDoorTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsSwingingDoorTransom
        End If
    End If
    ' Branch 8 is the HVHZ version of branch 3, ending with the sliding door transom and standard
    ' round top checks.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 199[20] - ; Generic version: B - 4,827[29] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 200[19] - ; Generic version: B - 4,830[28] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Sliding Door Transom
            'Audit Version: B - 201[18] - ; Generic version: B - 4,882[26] - 
            If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsSlidingDoorTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsSlidingDoorTransom
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 202[18] - ; Generic version: B - 4,871[25] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' Branch 9 is the HVHZ version of branch 4, with the single hung transom check.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 203[20] - ; Generic version: B - 4,827[30] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 204[19] - ; Generic version: B - 4,830[29] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Single Hung Transom
            'Audit Version: B - 205[18] - ; Generic version: B - 4,881[19] - 
            If oWinInfo.CFNotSet_IsSingleHungTransom Then
                oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsSingleHungTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsSingleHungTransom
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 206[18] - ; Generic version: B - 4,871[26] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' Branch 10 is the HVHZ version of branch 5, checking double hung transom before the loose and
    ' round-top terms.
    If Not m_Cond33 Then
        m_Cond33 = ((oWinInfo.iShape = 16 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If m_Cond33 Then
            '			Is Double Hung Transom
            'Audit Version: B - 207[18] - ; Generic version: B - 4,884[19] - 
            If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsDoubleHungTransom = False
            End If
            m_Cond33 = oWinInfo.CF_IsDoubleHungTransom
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Frame
            'Audit Version: B - 208[20] - ; Generic version: B - 4,827[31] - 
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseFrame
        End If
        If m_Cond33 Then
            '			NOT= Q.Loose Glass
            'Audit Version: B - 209[19] - ; Generic version: B - 4,830[30] - 
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            m_Cond33 = Not oWinInfo.CF_IsLooseGlass
        End If
        If m_Cond33 Then
            '			Is Standard Round Top
            'Audit Version: B - 210[18] - ; Generic version: B - 4,871[27] - 
            If oWinInfo.CFNotSet_IsStandardRoundTop Then
                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            m_Cond33 = oWinInfo.CF_IsStandardRoundTop
        End If
    End If
    ' True when at least one of the ten branches held. Otherwise this window gets no Base Price
    ' from this sub and the loop moves to the next index.
    If m_Cond33 Then

'			Base Price
        dBasePrice = DimensionalLookup(oPMC.ContainingUnit, Nothing, _
    DimensionSets.WidthHeight, False, WeltaRia.Data.RoundFirst.Width, "WindquestTransomSegHeadBasePrices IPD", _
    0)

        ' No adjustment is applied between the lookup and the final value, so the final price
        ' equals the looked-up price.
        dbasepriceFinal = dBasePrice
        ' Writes the price under the name "Base Price" on this window's own container, the one the
        ' conditions above were evaluated against.
        oPMC.SetPriceModValue("Base Price", dBasePrice)

        ' Logs the step for window index i with the "=" operator, the looked-up price and the
        ' final price. The other arguments are passed as the fixed values shown.
        Me.AddPricingHistory("Base Price", dBasePrice, i, -1.0F, _
    -1, -1.0F, "=", 87969, dbasepriceFinal, False)

    End If
Next
End Sub

#End Region

End Class
