' For each window in the order it goes through m_lUnitPriceMods and lWinInfos, decides whether the
' "Perimeter Foot" price mod should be added into that window's "Base Price". The decision is an
' OR of eleven AND-chains, tried in order, and each chain's steps run only while the chain is
' still true. The chains combine answers held on the window info (nominal size, series, hinging,
' product type, frame width) with named custom conditions. Each custom condition is computed by
' CustomCondition at most once per window info and cached there through a CF_ value and a
' CFNotSet_ flag, so later chains reuse it. When a chain holds, the sum is rounded, written back
' and logged through AddPricingHistory.
Imports System.Math
Imports WeltaRia.AVSAWrapping


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Jit Compiled stuff for Price Book 7 PK135.683"

    'Pricing Book 7
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S38(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' fTmp first holds the Perimeter Foot amount, then the new Base Price that is written back
        ' and logged.
        Dim fTmp As Single
        ' fTmp2 keeps the Perimeter Foot amount alone so the history entry can record what was
        ' added, after fTmp has become the total.
        Dim fTmp2 As Single
        Dim GrilleAppInfo As GrilleAppInfo_PB7
        ' Running result of the current condition chain; whatever it holds after the eleventh
        ' chain decides whether the surcharge is applied.
        Dim blnCFResult As Boolean
        ' Price mod container of the window being priced; it is read for both values and receives
        ' the updated Base Price.
        Dim oPriceMods As PriceModContainer
        Dim WinInfo As WindowInfo_PB7
        ' Starts as Nothing so the variable is defined even when no window set contains the
        ' window.
        Dim oWinSetInfo As WindowSetInfo_PB7 = Nothing

        ' m_lUnitPriceMods, lWinInfos and lGaInfos are read with the same index, so index i must
        ' name the same window in all three; a zero iWindowCount does no work.
        For i As Integer = 0 To iWindowCount - 1
            oPriceMods = m_lUnitPriceMods.Item(i)
            WinInfo = lWinInfos(i)
            GrilleAppInfo = lGaInfos(i)
            'Find and assign the window set information for this window if there is a windowset that contains this window
            For jj As Integer = 0 To iWindowsetCount - 1
                ' Sets are scanned in lWsInfos order and the first one whose Windows collection
                ' contains this window's oWindow is kept; Exit For stops the scan, so later sets
                ' that also contain the window are not looked at.
                If lWsInfos(jj).windowSet.Windows.Contains(WinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(jj)
                    Exit For
                End If
            Next jj
            '------------------------------------------------------------
            'start of processing Perimeter Foot
            '------------------------------------------------------------
            blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' Chain 1: oversized AND IsCasementAwningPicture AND NOT IsLooseGlass AND IsRectangle
            ' AND IsVinyl AND NOT KVWPocketReplacement. A window whose nominal size answer is not
            ' "Oversized" skips every custom call in this chain.
            If blnCFResult Then
                ' A CFNotSet_ flag that is still true means the condition has not been computed
                ' for this window; after CustomCondition runs, the flag is cleared so any later
                ' chain reads the cached CF_ value instead of calling again.
                If WinInfo.CFNotSet_IsCasementAwningPicture Then
                    ' The condition is evaluated against this window's price mod container and the
                    ' current price book ID.
                    WinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    WinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                ' The chain continues only if the window is a casement/awning picture unit.
                blnCFResult = WinInfo.CF_IsCasementAwningPicture
            End If
            If blnCFResult Then
                ' IsLooseGlass is tested in all eleven chains, so it is usually computed here once
                ' and reused by the others.
                If WinInfo.CFNotSet_IsLooseGlass Then
                    WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    WinInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose-glass units are excluded, so a true cached value ends the chain.
                blnCFResult = Not (WinInfo.CF_IsLooseGlass)
            End If
            If blnCFResult Then
                If WinInfo.CFNotSet_IsRectangle Then
                    ' IsRectangle is shared with chains 2 to 10; chain 11 does not test it.
                    WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    WinInfo.CFNotSet_IsRectangle = False
                End If
                blnCFResult = WinInfo.CF_IsRectangle
            End If
            If blnCFResult Then
                If WinInfo.CFNotSet_IsVinyl Then
                    ' IsVinyl is shared with chains 2 to 8; chains 9 to 11 do not require vinyl.
                    WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVinyl = False
                End If
                blnCFResult = WinInfo.CF_IsVinyl
            End If
            If blnCFResult Then
                If WinInfo.CFNotSet_KVWPocketReplacement Then
                    WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    WinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' Last step of the chain; when KVWPocketReplacement is true, the window is
                ' excluded and the next chain is tried.
                blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
            End If
            If Not blnCFResult Then
                ' Chain 2 runs only when chain 1 failed, so the result is rebuilt from the size
                ' test. It matches chain 1 except that IsCasementAwningTransom replaces
                ' IsCasementAwningPicture. Example: for an oversized window, chain 1 computed
                ' IsCasementAwningPicture = False and stopped. Here only IsCasementAwningTransom
                ' is new; if it is true, IsLooseGlass, IsRectangle and IsVinyl are computed for
                ' the first time.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsCasementAwningTransom Then
                        WinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' The chain continues only when the window is a casement/awning transom.
                    blnCFResult = WinInfo.CF_IsCasementAwningTransom
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' If this is still false, chain 3 is tried; if it is true, every later chain
                    ' is skipped, because each one starts with If Not blnCFResult.
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 3 has the same shape, with IsDoubleHungStudio as the product-type test.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsDoubleHungStudio Then
                        WinInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    ' The chain continues only for a double-hung studio unit; the remaining four
                    ' steps are the same exclusions and requirements as in chain 1.
                    blnCFResult = WinInfo.CF_IsDoubleHungStudio
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 4 tests loose glass and rectangle before the product-type test
                ' IsSingleHungStudio. Because the steps are ANDed, the order does not change the
                ' result, only which conditions get computed for a window that fails early.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    ' IsSingleHungStudio is reached only for oversized, non-loose-glass,
                    ' rectangular windows.
                    If WinInfo.CFNotSet_IsSingleHungStudio Then
                        WinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    blnCFResult = WinInfo.CF_IsSingleHungStudio
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 5 has the same shape as chains 1 to 3, with IsDoubleHungTransom as the
                ' product-type test.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsDoubleHungTransom Then
                        WinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    ' The chain continues only for a double-hung transom unit.
                    blnCFResult = WinInfo.CF_IsDoubleHungTransom
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 6 mirrors chain 4's order, with IsSingleHungTransom tested after loose
                ' glass and rectangle.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    ' IsSingleHungTransom is computed only when the loose-glass and rectangle
                    ' steps of this chain have passed.
                    If WinInfo.CFNotSet_IsSingleHungTransom Then
                        WinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnCFResult = WinInfo.CF_IsSingleHungTransom
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 7 mirrors chain 4's order, with IsSwingingDoorTransom as the product-type
                ' test.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    ' IsSwingingDoorTransom is reached only for oversized, non-loose-glass,
                    ' rectangular windows.
                    If WinInfo.CFNotSet_IsSwingingDoorTransom Then
                        WinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    blnCFResult = WinInfo.CF_IsSwingingDoorTransom
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 8 first excludes windows for which Is4500 is true, then requires
                ' IsSlidingDoorTransom in the same position as chains 4, 6 and 7.
                blnCFResult = (WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If blnCFResult Then
                    If WinInfo.CFNotSet_Is4500 Then
                        WinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_Is4500 = False
                    End If
                    ' A window for which Is4500 is true fails here before any other custom
                    ' condition in this chain is computed.
                    blnCFResult = Not (WinInfo.CF_Is4500)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    ' IsSlidingDoorTransom is the product-type test of chain 8 and is evaluated
                    ' after the rectangle step.
                    If WinInfo.CFNotSet_IsSlidingDoorTransom Then
                        WinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    blnCFResult = WinInfo.CF_IsSlidingDoorTransom
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsVinyl Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    blnCFResult = WinInfo.CF_IsVinyl
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 9 starts from window answers rather than custom conditions: series 32, a
                ' hinging answer of "S", and the hinging question visible. AndAlso short-circuits,
                ' so IsVisible is called only when the first two hold.
                blnCFResult = ((((WinInfo.iSeriesID = 32) AndAlso (WinInfo.QV20_Unit_HingingAnswer = "S")) AndAlso IsVisible(WinInfo.Q20_Unit_Hinging)) = True)
                If blnCFResult Then
                    ' All eleven chains require the "Oversized" nominal size answer, so a window
                    ' that is not oversized never receives the surcharge.
                    blnCFResult = ((WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized") = True)
                End If
                If blnCFResult Then
                    ' IsAwning is the product-type test here; unlike chains 1 to 8, this chain has
                    ' no IsVinyl step.
                    If WinInfo.CFNotSet_IsAwning Then
                        WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsAwning = False
                    End If
                    blnCFResult = WinInfo.CF_IsAwning
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' A pocket replacement window is excluded here as in every other chain.
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 10 repeats chain 9's series, hinging and size tests, with IsCasement as
                ' the product-type test.
                blnCFResult = ((((WinInfo.iSeriesID = 32) AndAlso (WinInfo.QV20_Unit_HingingAnswer = "S")) AndAlso IsVisible(WinInfo.Q20_Unit_Hinging)) = True)
                If blnCFResult Then
                    blnCFResult = ((WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized") = True)
                End If
                If blnCFResult Then
                    ' IsCasement is computed only when series 32, a visible "S" hinging answer and
                    ' the oversized answer all hold.
                    If WinInfo.CFNotSet_IsCasement Then
                        WinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsCasement = False
                    End If
                    blnCFResult = WinInfo.CF_IsCasement
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsRectangle Then
                        WinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsRectangle = False
                    End If
                    blnCFResult = WinInfo.CF_IsRectangle
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            If Not blnCFResult Then
                ' Chain 11 requires a Frame product type in series 32 whose frame width is
                ' strictly greater than 36.0, with the free frame width field visible. A width of
                ' 36.5 passes; exactly 36 fails.
                blnCFResult = ((((WinInfo.iPType = ProductTypes.Frame) AndAlso (WinInfo.iSeriesID = 32)) AndAlso (WinInfo.DV19_FrameWidthValue > 36.0!)) AndAlso IsVisible(WinInfo.D19_FrameWidthFree))
                If blnCFResult Then
                    ' The hinging test is split from the frame test but is the same series-32
                    ' hinging check as chains 9 and 10.
                    blnCFResult = (((WinInfo.QV20_Unit_HingingAnswer = "S") AndAlso IsVisible(WinInfo.Q20_Unit_Hinging)) = True)
                End If
                If blnCFResult Then
                    ' The oversized requirement is checked after the frame and hinging tests in
                    ' this chain.
                    blnCFResult = ((WinInfo.QV17_Unit_NominalSizeAnswer = "Oversized") = True)
                End If
                If blnCFResult Then
                    ' IsCasementBay is the product-type test; this chain has neither a rectangle
                    ' step nor a vinyl step.
                    If WinInfo.CFNotSet_IsCasementBay Then
                        WinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsCasementBay = False
                    End If
                    blnCFResult = WinInfo.CF_IsCasementBay
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_IsLooseGlass Then
                        WinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnCFResult = Not (WinInfo.CF_IsLooseGlass)
                End If
                If blnCFResult Then
                    If WinInfo.CFNotSet_KVWPocketReplacement Then
                        WinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        WinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' After this step, blnCFResult holds the OR of all eleven chains for this
                    ' window.
                    blnCFResult = Not (WinInfo.CF_KVWPocketReplacement)
                End If
            End If
            ' The surcharge is applied at most once per window in this call, however many chains
            ' would have matched, because the first true chain stops the rest.
            If blnCFResult Then
                ' The Perimeter Foot amount read here is added as is; the code does not scale it
                ' by any size in this method.
                fTmp = oPriceMods.GetPriceModValue("Perimeter Foot")
                fTmp2 = fTmp
                ' Example: Perimeter Foot 12.34 and Base Price 100 give fTmp = 112.34 before
                ' rounding.
                fTmp = fTmp + oPriceMods.GetPriceModValue("Base Price")
                ' Round is called with one digit and the Up direction, and its result is what is
                ' stored and logged.
                fTmp = Round(fTmp, 1, RoundingDirections.Up)
                ' Overwrites Base Price in this window's container, so any later read of Base
                ' Price in the same container sees the surcharged amount.
                oPriceMods.SetPriceModValue("Base Price", fTmp)
                ' Logs the new base price for window index i with the "+" operator and the added
                ' amount fTmp2, and passes the numeric code 85778 along with fixed -1 and False
                ' arguments.
                AddPricingHistory("Base Price", fTmp, i, -1.0!, -1, -1.0!, "+", 85778, fTmp2, False)
            End If
        Next
    End Sub
#End Region

End Class
