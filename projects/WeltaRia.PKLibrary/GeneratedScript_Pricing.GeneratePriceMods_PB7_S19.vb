' Sets the "Base Price" modifier on each window's price-mod container from one of two dimensional
' price tables. The table is chosen by the window's series, its performance answer and a set of
' custom conditions. For each window index, the method pairs the container in m_lUnitPriceMods
' with the window's info record and finds the first window set holding that window. It then runs
' two independent groups of rule blocks. Each block is a short-circuit AND chain, and the blocks
' of a group are OR-ed by entering the next block only while the result is still False. Custom
' conditions are computed through CustomCondition at most once per window and cached on the
' WindowInfo_PB7 record through its CFNotSet_/CF_ field pairs. A passing first group prices from
' the "IP" table and a passing second group from the "NI-EP" table, and each write is also
' recorded with AddPricingHistory.
Imports WeltaRia.DataAccess
Imports WeltaRia.DBMappingInterface
Imports WeltaRia
Imports WeltaRia.Core

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
#Region "Pricing Methods"

#Region "Price Book Methods"

    ''' <summary>
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by window position from 0 to
    ''' iWindowCount - 1, so each must hold at least iWindowCount entries or the loop throws.
    ''' lWsInfos must hold at least iWindowsetCount entries. A window count of zero or less makes
    ''' the loop empty, and no price mod is touched.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S19(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        'DeclaredVariables
        Dim dfUnrounded As Single
        ' Receives the table value from whichever dimensional lookup fires for the current window.
        ' It is only meaningful directly after that lookup.
        Dim dfRetVal As Single
        ' The current window's info record. Its CF_ fields are written during evaluation, so
        ' cached condition results persist on this object after the method returns.
        Dim oWinfo As WindowInfo_PB7
        Dim oGAInfo As GrilleAppInfo_PB7
        ' Running result of the current rule chain. Both rule groups share it, but each group
        ' starts from a fresh value (False at the top of the window, a full reassignment before
        ' the second group).
        Dim bRetVal As Boolean
        ' Holds the window set found for the current window. It is initialised once, outside the
        ' window loop.
        Dim oWSInfo As WindowSetInfo_PB7 = Nothing
        Dim c_idx1 As System.Int32
        ' Upper bound for the window loop. For example, 3 windows give indices 0 to 2, and 0
        ' windows give -1, so the body never runs.
        Dim c_cnt As Integer = iWindowCount - 1
        Dim c_idx_win As System.Int32
        ' Upper bound for the window-set search. A count of 0 gives -1, which skips the search.
        Dim c_cnt_win As Integer = iWindowsetCount - 1
        Dim oPM As NonCS_Pricing.PriceModContainer
        ' Each pass handles one window independently of the others, except that oWSInfo is
        ' declared outside the loop.
        For c_idx1 = 0 To c_cnt
            ' The price-mod container at the same index as the window record. Prices are written
            ' to it and it is passed to every custom condition.
            oPM = m_lUnitPriceMods(c_idx1)
            oWinfo = lWinInfos(c_idx1)
            oGAInfo = lGaInfos(c_idx1)
            ' Linear search over window sets, testing membership of the window object itself in
            ' each set's Windows collection.
            For c_idx_win = 0 To c_cnt_win
                ' Check if the WindowSet contains the window
                If lWsInfos(c_idx_win).windowSet.Windows.Contains(oWinfo.oWindow) Then
                    oWSInfo = lWsInfos(c_idx_win)
                    ' The first set that contains the window wins, so a window listed in two sets
                    ' takes the lower-indexed one.
                    Exit For
                End If
            Next c_idx_win
            ' Reset per window so a True left by the previous window cannot let the first block
            ' pass without its own checks.
            bRetVal = False
            ' First group, block 1: series 37, performance answer "Impact Missile D - Zone 4 - Not
            ' Rated" and a visible performance question. If this fails, bRetVal stays False and
            ' every later check in the block is skipped.
            If (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance)) Then
                ' Lazy cache: CFNotSet_ is True until the condition has been evaluated once for
                ' this window. The result is then stored in the matching CF_ field and the flag is
                ' cleared, so later blocks reuse it without calling CustomCondition again.
                If (oWinfo.CFNotSet_IsCasementAwningPicture) Then
                    oWinfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsCasementAwningPicture = False
                End If
                ' Block 1 also needs the casement/awning/picture condition to be True.
                bRetVal = oWinfo.CF_IsCasementAwningPicture
            End If
            ' Each following check runs only while the chain is still True, so conditions after
            ' the first failure are never evaluated and stay uncached.
            If bRetVal Then
                If (oWinfo.CFNotSet_IsLooseFrame) Then
                    oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseFrame = False
                End If
                ' Inverted: a loose frame disqualifies the window from this group. Every block of
                ' the first group carries this check, which keeps the group apart from the last
                ' three blocks of the second group.
                bRetVal = Not oWinfo.CF_IsLooseFrame
            End If
            If bRetVal Then
                If (oWinfo.CFNotSet_IsLooseGlass) Then
                    oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseGlass = False
                End If
                ' A loose-glass condition disqualifies the window. Every block in both groups
                ' applies this same inverted check.
                bRetVal = Not oWinfo.CF_IsLooseGlass
            End If
            If bRetVal Then
                If (oWinfo.CFNotSet_IsOversized) Then
                    oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsOversized = False
                End If
                ' An oversized window is excluded by every block in both groups.
                bRetVal = Not oWinfo.CF_IsOversized
            End If
            If bRetVal Then
                If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                    oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' The final requirement of every block in both groups is that
                ' UseStandardVinylBasePrice holds.
                bRetVal = oWinfo.CF_UseStandardVinylBasePrice
            End If
            ' OR-ing of blocks: this block is entered only when block 1 ended False. If its
            ' opening test fails, bRetVal simply stays False for the next block.
            If Not bRetVal Then
                ' Block 2 repeats block 1's series, answer and visibility test, but swaps the
                ' casement test for the single-hung studio test, which it checks after the
                ' exclusions.
                If (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance)) Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsSingleHungStudio) Then
                        oWinfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    ' Single-hung studio is required True here, after loose frame, loose glass and
                    ' oversize have been ruled out.
                    bRetVal = oWinfo.CF_IsSingleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 3 uses the same answer as blocks 1 and 2, but with the double-hung studio
            ' condition checked first.
            If Not bRetVal Then
                If (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance)) Then
                    If (oWinfo.CFNotSet_IsDoubleHungStudio) Then
                        oWinfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    ' Evaluated before the exclusions, so a window that is not a double-hung
                    ' studio never triggers the loose-frame, loose-glass or oversize conditions in
                    ' this block.
                    bRetVal = oWinfo.CF_IsDoubleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Blocks 4 to 6 mirror blocks 1 to 3 exactly, with the answer "High Velocity Hurricane
            ' Zone - Not Rated" instead of the Impact Missile one.
            If Not bRetVal Then
                If (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance)) Then
                    If (oWinfo.CFNotSet_IsCasementAwningPicture) Then
                        oWinfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bRetVal = oWinfo.CF_IsCasementAwningPicture
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 5: the hurricane-zone "Not Rated" answer with the single-hung studio shape.
            If Not bRetVal Then
                If (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance)) Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsSingleHungStudio) Then
                        oWinfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bRetVal = oWinfo.CF_IsSingleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 6: the hurricane-zone "Not Rated" answer with the double-hung studio shape.
            ' This is the last chance for the first group.
            If Not bRetVal Then
                If (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance)) Then
                    If (oWinfo.CFNotSet_IsDoubleHungStudio) Then
                        oWinfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bRetVal = oWinfo.CF_IsDoubleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Any of the six blocks passing prices the window from the "IP" table with
            ' RoundFirst.Neither. Example: series 37, answer "High Velocity Hurricane Zone - Not
            ' Rated", visible, double-hung studio, no loose frame, glass or oversize, standard
            ' vinyl True. Blocks 1 to 3 fail on the answer, block 4 on the casement test and block
            ' 5 on single-hung, so block 6 passes.
            If (bRetVal) Then
                dfRetVal = DimensionalLookup( _
                       oPM.ContainingUnit, _
                       Nothing, _
                       DimensionSets.Income, _
                       False, _
                       Data.RoundFirst.Neither, _
                       "WindquestStudioBasePrices IP", _
                       0)
                ' No rounding step is applied here, so the unrounded value passed to the history
                ' equals the stored value.
                dfUnrounded = dfRetVal
                ' Written under the fixed name "Base Price". The second group below writes under
                ' the same name.
                oPM.SetPriceModValue("Base Price", dfRetVal)
                ' Records the write against window index c_idx1. The two lookups in this method
                ' are told apart in the history by their numeric argument (85732 here).
                AddPricingHistory("Base Price", dfRetVal, c_idx1, -1.0F, -1, -1.0F, "=", 85732, dfUnrounded, False)
            End If
            bRetVal = (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
            ' Each step ANDs in one more excluded answer. Once bRetVal is False it stays False,
            ' because AndAlso short-circuits.
            bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
            bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
            bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
            ' Second group, block 1: the casement/awning/picture shape for the remaining answers.
            If bRetVal Then
                If (oWinfo.CFNotSet_IsCasementAwningPicture) Then
                    oWinfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bRetVal = oWinfo.CF_IsCasementAwningPicture
            End If
            ' Unlike the first group, this block and the next two do not look at the loose-frame
            ' condition at all.
            If bRetVal Then
                If (oWinfo.CFNotSet_IsLooseGlass) Then
                    oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseGlass = False
                End If
                bRetVal = Not oWinfo.CF_IsLooseGlass
            End If
            If bRetVal Then
                If (oWinfo.CFNotSet_IsOversized) Then
                    oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_IsOversized = False
                End If
                bRetVal = Not oWinfo.CF_IsOversized
            End If
            If bRetVal Then
                If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                    oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bRetVal = oWinfo.CF_UseStandardVinylBasePrice
            End If
            ' Block 2 rebuilds the same four-answer exclusion (in a different order, same result)
            ' and then requires the double-hung studio condition.
            If Not bRetVal Then
                bRetVal = (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsDoubleHungStudio) Then
                        oWinfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bRetVal = oWinfo.CF_IsDoubleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 3: the same exclusion with the single-hung studio condition, checked after the
            ' loose-glass and oversize exclusions.
            If Not bRetVal Then
                bRetVal = (((oWinfo.iSeriesID = 37) AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                bRetVal = ((bRetVal AndAlso (oWinfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone")) AndAlso IsVisible(oWinfo.Q26_Performance_Performance))
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsSingleHungStudio) Then
                        oWinfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bRetVal = oWinfo.CF_IsSingleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Blocks 4 to 6 test only series 37, with no performance answer or visibility check,
            ' so they can match a window with any answer, including the four excluded above.
            If Not bRetVal Then
                bRetVal = (oWinfo.iSeriesID = 37)
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsCasementAwningPicture) Then
                        oWinfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bRetVal = oWinfo.CF_IsCasementAwningPicture
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' Here the loose-frame condition must be True, the opposite of every
                    ' first-group block. Together with the answer exclusion in blocks 1 to 3, this
                    ' means a window that passed the first group cannot also pass the second.
                    bRetVal = oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 5: series 37, double-hung studio and loose frame, with the usual loose-glass,
            ' oversize and standard-vinyl checks.
            If Not bRetVal Then
                bRetVal = (oWinfo.iSeriesID = 37)
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsDoubleHungStudio) Then
                        oWinfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bRetVal = oWinfo.CF_IsDoubleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' Loose frame is again required True, as in block 4.
                    bRetVal = oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 6: series 37 and loose frame, with single-hung studio checked after the
            ' exclusions.
            If Not bRetVal Then
                bRetVal = (oWinfo.iSeriesID = 37)
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseFrame) Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bRetVal = oWinfo.CF_IsLooseFrame
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsLooseGlass) Then
                        oWinfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRetVal = Not oWinfo.CF_IsLooseGlass
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsOversized) Then
                        oWinfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsOversized = False
                    End If
                    bRetVal = Not oWinfo.CF_IsOversized
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_IsSingleHungStudio) Then
                        oWinfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bRetVal = oWinfo.CF_IsSingleHungStudio
                End If
                If bRetVal Then
                    If (oWinfo.CFNotSet_UseStandardVinylBasePrice) Then
                        oWinfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bRetVal = oWinfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Any of the six second-group blocks passing prices the window from the "NI-EP" table,
            ' this time with RoundFirst.Numerator instead of Neither.
            If (bRetVal) Then
                dfRetVal = DimensionalLookup( _
                       oPM.ContainingUnit, _
                       Nothing, _
                       DimensionSets.Income, _
                       False, _
                       Data.RoundFirst.Numerator, _
                       "WindquestStudioBasePrices NI-EP", _
                       0)
                dfUnrounded = dfRetVal
                ' Sets the same "Base Price" name as the first group. Because the two groups
                ' exclude each other, at most one of the two lookups writes it for a given window.
                oPM.SetPriceModValue("Base Price", dfRetVal)
                ' Logged like the first lookup but with 85733 as the numeric argument, so history
                ' entries show which table priced the window.
                AddPricingHistory("Base Price", dfRetVal, c_idx1, -1.0F, -1, -1.0F, "=", 85733, dfUnrounded, False)
            End If
        Next c_idx1
    End Sub
#End Region
#End Region

End Class
