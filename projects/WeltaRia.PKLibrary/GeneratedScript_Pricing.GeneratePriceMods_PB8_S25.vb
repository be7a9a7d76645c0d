' Decides, window by window, whether a unit qualifies for a base price read from a dimensional
' price table, and if so stores that price on the unit's price-mod container and writes a
' pricing-history entry. Qualification is a chain of ten rule groups joined by OR. Each group
' re-tests a composite condition on shape, series, performance answer and question visibility,
' then ANDs a run of named custom conditions. Each custom condition goes through CustomCondition
' only while its CFNotSet_ flag on the window's info object is True; the result is then kept in
' the matching CF_ field, so later groups reuse it. Only after the chain finishes does the method
' read the table and record the result.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports WeltaRia.Data
Imports System.Runtime.InteropServices

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing
    ''' <summary>
    ''' Walks the first iWindowCount entries of lWinInfos, lGaInfos and m_lUnitPriceMods by one
    ''' shared index, so each of them must hold at least that many items. With a count of zero the
    ''' loop body never runs and nothing is priced.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S25(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        Dim iWinArrayIndex As Integer
        Dim iWindowSetArrayIndex As Integer
        Dim dblBasePrice As Single
        Dim dblCalculatedPrice As Single
        Dim oWindowSet As WindowSetInfo_PB8 = Nothing
        Dim oGa As GrilleAppInfo_PB8
        ' Running result of the rule chain for the current window. The first composite test of
        ' each iteration overwrites it, and once a group leaves it True, every later group is
        ' skipped.
        Dim blnExecuteBasePriceScript As Boolean
        Dim oPMod As NonCS_Pricing.PriceModContainer
        Dim oWinProps As WindowInfo_PB8

        For iWinArrayIndex = 0 To iWindowCount - 1
            ' The container at the same index as the window is passed to every custom condition,
            ' and it is also the one that receives the base price.
            oPMod = m_lUnitPriceMods.Item(iWinArrayIndex)
            ' oWinProps holds the cached custom-condition results for this window; a CFNotSet_
            ' flag that is True means that condition has not yet been asked.
            oWinProps = lWinInfos(iWinArrayIndex)
            oGa = lGaInfos(iWinArrayIndex)
            For iWindowSetArrayIndex = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowSetArrayIndex).windowSet.Windows.Contains(oWinProps.oWindow) Then
                    oWindowSet = lWsInfos(iWindowSetArrayIndex)
                    Exit For
                End If
            Next

            'Composite Conditional Expression
            blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
            ' Group 1 of the "Impact Missile D - Zone 4 - Not Rated" family passes when the
            ' composite holds, IsCasementAwningTransom is True, IsLooseFrame and IsLooseGlass are
            ' False, and IsStandardRoundTop is True. AndAlso in the composite means IsVisible is
            ' only called once shape, series and answer already match. A False composite leaves
            ' every custom condition in this group unevaluated.
            If blnExecuteBasePriceScript Then
                'IsCasementAwningTransom Boolean
                If oWinProps.CFNotSet_IsCasementAwningTransom Then
                    ' CustomCondition runs only the first time this condition is needed for the
                    ' window. The value is stored so that every later group reads it instead of
                    ' asking again.
                    oWinProps.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                    ' Clearing the flag is what marks the stored value as filled. If the flag
                    ' stayed True, the condition would be evaluated again in each group that tests
                    ' it.
                    oWinProps.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Each step overwrites the running result with its own test, and a step is only
                ' reached while the result is still True. The chain therefore acts as an AND that
                ' stops at the first failing condition.
                blnExecuteBasePriceScript = oWinProps.CF_IsCasementAwningTransom
            End If
            If blnExecuteBasePriceScript Then
                'IsLooseFrame Boolean
                If oWinProps.CFNotSet_IsLooseFrame Then
                    oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                    oWinProps.CFNotSet_IsLooseFrame = False
                End If
                ' This test is negated, so the window qualifies only when IsLooseFrame is False.
                ' Example: IsLooseFrame True gives Not True = False, so IsLooseGlass and
                ' IsStandardRoundTop are not evaluated in this group.
                blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
            End If
            If blnExecuteBasePriceScript Then
                'IsLooseGlass Boolean
                If oWinProps.CFNotSet_IsLooseGlass Then
                    oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                    oWinProps.CFNotSet_IsLooseGlass = False
                End If
                ' IsLooseGlass is cached once per window like IsLooseFrame, so its negated value
                ' gives the same answer in every group that reaches it.
                blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
            End If
            If blnExecuteBasePriceScript Then
                'IsStandardRoundTop Boolean
                If oWinProps.CFNotSet_IsStandardRoundTop Then
                    oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                    oWinProps.CFNotSet_IsStandardRoundTop = False
                End If
                ' IsStandardRoundTop is asked only after the transom condition and both loose
                ' checks have passed in this group.
                blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
            End If

            ' Group 2 runs only when group 1 failed, and it repeats the same composite. If group 1
            ' failed on shape, series or answer, this test fails the same way, and the group makes
            ' no custom-condition calls.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                ' Worked trace: take a round series-37 window with the Impact Missile D answer
                ' visible and IsCasementAwningTransom False. It fails group 1 after one call. Here
                ' IsLooseFrame, IsLooseGlass and IsStandardRoundTop are computed for the first
                ' time, and groups 3 to 10 reuse those cached values.
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
                ' Group 2 differs from group 1 only in its transom condition,
                ' IsSwingingDoorTransom, which comes after IsStandardRoundTop instead of first.
                If blnExecuteBasePriceScript Then
                    'IsSwingingDoorTransom Boolean
                    If oWinProps.CFNotSet_IsSwingingDoorTransom Then
                        oWinProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsSwingingDoorTransom
                End If
            End If

            ' Group 3 follows the same pattern, with IsSlidingDoorTransom checked between the
            ' loose-glass test and IsStandardRoundTop. Because each condition is cached per
            ' window, a value computed here is the one every other group sees.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsSlidingDoorTransom Boolean
                    If oWinProps.CFNotSet_IsSlidingDoorTransom Then
                        oWinProps.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsSlidingDoorTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' Group 4 uses IsSingleHungTransom in the same position. If earlier groups already
            ' cached IsLooseFrame, IsLooseGlass and IsStandardRoundTop, the only new call this
            ' group can make is for IsSingleHungTransom.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsSingleHungTransom Boolean
                    If oWinProps.CFNotSet_IsSingleHungTransom Then
                        oWinProps.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsSingleHungTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' Group 5 tests its transom condition, IsDoubleHungTransom, first, before the loose
            ' checks. A False there ends this group without reading the other three.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsDoubleHungTransom Boolean
                    If oWinProps.CFNotSet_IsDoubleHungTransom Then
                        oWinProps.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsDoubleHungTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsDoubleHungTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' Groups 6 to 10 repeat groups 1 to 5 condition for condition, but their composite
            ' requires the answer "High Velocity Hurricane Zone - Not Rated" instead. The answer
            ' cannot equal both strings, so a window can pass the composite of at most one family,
            ' and the other family's five groups fall through at the string comparison.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                ' Example: a round series-37 window whose visible answer is the High Velocity
                ' string failed all five earlier composites. None of those groups called
                ' CustomCondition, so any condition still flagged as unset is computed here for
                ' the first time.
                If blnExecuteBasePriceScript Then
                    'IsCasementAwningTransom Boolean
                    If oWinProps.CFNotSet_IsCasementAwningTransom Then
                        oWinProps.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsCasementAwningTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsCasementAwningTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' Group 7 is paired with group 2 and tests IsSwingingDoorTransom after
            ' IsStandardRoundTop.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
                If blnExecuteBasePriceScript Then
                    'IsSwingingDoorTransom Boolean
                    If oWinProps.CFNotSet_IsSwingingDoorTransom Then
                        oWinProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsSwingingDoorTransom
                End If
            End If

            ' Group 8 is paired with group 3 through IsSlidingDoorTransom. Its loose and round-top
            ' checks reuse the cached values whenever group 7 reached them.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsSlidingDoorTransom Boolean
                    If oWinProps.CFNotSet_IsSlidingDoorTransom Then
                        oWinProps.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsSlidingDoorTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' Group 9 is paired with group 4 through IsSingleHungTransom, placed after the loose
            ' checks.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsSingleHungTransom Boolean
                    If oWinProps.CFNotSet_IsSingleHungTransom Then
                        oWinProps.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsSingleHungTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' Group 10 is paired with group 5 and again tests IsDoubleHungTransom before the loose
            ' checks. It is the last chance for the window: a False result here leaves the
            ' price-mod container untouched.
            If Not blnExecuteBasePriceScript Then
                'Composite Conditional Expression
                blnExecuteBasePriceScript = (oWinProps.iShape = WeltaRia.WindowTypes.elRound AndAlso oWinProps.iSeriesID = 37 AndAlso oWinProps.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinProps.Q26_Performance_Performance))
                If blnExecuteBasePriceScript Then
                    'IsDoubleHungTransom Boolean
                    If oWinProps.CFNotSet_IsDoubleHungTransom Then
                        oWinProps.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsDoubleHungTransom = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsDoubleHungTransom
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseFrame Boolean
                    If oWinProps.CFNotSet_IsLooseFrame Then
                        oWinProps.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseFrame = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseFrame
                End If
                If blnExecuteBasePriceScript Then
                    'IsLooseGlass Boolean
                    If oWinProps.CFNotSet_IsLooseGlass Then
                        oWinProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsLooseGlass = False
                    End If
                    blnExecuteBasePriceScript = Not oWinProps.CF_IsLooseGlass
                End If
                If blnExecuteBasePriceScript Then
                    'IsStandardRoundTop Boolean
                    If oWinProps.CFNotSet_IsStandardRoundTop Then
                        oWinProps.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMod, m_iPriceBookID))
                        oWinProps.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnExecuteBasePriceScript = oWinProps.CF_IsStandardRoundTop
                End If
            End If

            ' True here means at least one of the ten groups passed. Windows that fail every group
            ' get no Base Price value and no history entry from this method.
            If blnExecuteBasePriceScript Then
                '[87963] New price formula
                dblBasePrice = DimensionalLookup(oPMod.ContainingUnit, Nothing, DimensionSets.misc, False, Data.RoundFirst.e_ROUND_NO_PREFERENCE, "WindquestTransomHalfCircleBasePrices IPD", 0)
                ' The lookup above reads the misc dimension set of the named table for the unit
                ' that holds the price mod, with no rounding preference. The calculated price
                ' starts equal to the base price because no modifier is applied after the lookup
                ' in this method.
                dblCalculatedPrice = dblBasePrice
                ' Stores the looked-up value under the key "Base Price" on the container whose
                ' index matches the window.
                oPMod.SetPriceModValue("Base Price", dblBasePrice)
                ' The history entry is tied to the window index and carries the "=" operator and
                ' the calculated price, which here equals the base price. The -1 arguments and the
                ' trailing False are the same for every window.
                AddPricingHistory("Base Price", dblBasePrice, iWinArrayIndex, -1, CType(-1, SubUnitTypes), -1, "=", 87963, dblCalculatedPrice, False)
            End If
        Next
    End Sub
End Class
