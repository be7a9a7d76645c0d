' Sets a "Base Price" price mod for each window unit by running four rule blocks in a fixed order.
' Each block tests the window's series ID, its performance and nominal-size answers, and a set of
' named custom conditions, then takes a price from a dimensional lookup table or a custom value.
' Windows are matched by index across m_lUnitPriceMods, lWinInfos and lGaInfos. Custom conditions
' are evaluated lazily and stored on the WindowInfo_PB7 object through paired CF_ and CFNotSet_
' members, so each is evaluated at most once per window here even though many branches test it. A
' window that matches no block gets no Base Price call and no pricing history entry.
Imports WeltaRia.Data
Imports WeltaRia.PKBLLib
Imports System.reflection
Imports System.Runtime.InteropServices
Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing

#Region "EventMethods_Generated"
    #Region "GeneratePriceMods_PB7_S14"
    ''' <summary>
    ''' Runs once per call over windows 0 to iWindowCount - 1; with a count of zero nothing happens.
    ''' Every rule branch starts by requiring iSeriesID = 37, so any other series gets no Base Price
    ''' here and causes no CustomCondition call at all. Blocks 1 and 4 each have a primary branch
    ''' with a fallback branch. Blocks 2 and 3 each have four alternatives, one per named
    ''' performance answer. When more than one block matches a window, each one calls
    ''' SetPriceModValue and AddPricingHistory, and the later block's call comes last.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S14(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
        ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
        ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, _
        ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Both Singles hold the value just produced by the matching block and are read only inside
        ' that same If. They are not cleared between windows or blocks, so they must not be read
        ' outside those Ifs.
        Dim dUnitPrice As Single
        Dim dCalcValue As Single
        Dim o_ThisGaInfo As GrilleAppInfo_PB7
        Dim covered As Boolean

        Dim o_ThisPriceModContainer As PriceModContainer
        Dim o_WindowInfo As WindowInfo_PB7
        Dim o_ThisWindowset As WindowSetInfo_PB7 = Nothing
        ' m_lUnitPriceMods and lGaInfos must each hold at least iWindowCount entries, and
        ' lWinInfos must too, all in the same window order. A shorter list or array raises an
        ' out-of-range error for the missing index.
        For i As Integer = 0 To iWindowCount - 1

            ' CType throws InvalidCastException if the item at index i is not a PriceModContainer.
            o_ThisPriceModContainer = CType(m_lUnitPriceMods.Item(i), PriceModContainer)
            o_WindowInfo = lWinInfos(i)
            o_ThisGaInfo = lGaInfos(i)
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(o_WindowInfo.oWindow) Then
                    o_ThisWindowset = lWsInfos(j)
                    Exit For
                End If
            Next

            covered = o_WindowInfo.iSeriesID = 37 AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            ' Lazy-evaluation pattern used throughout: CFNotSet_X True means CF_X has not been
            ' computed yet. CustomCondition is called once, its result is stored in CF_X and the
            ' flag is cleared, so every later branch for this window reuses CF_X. If the flag is
            ' already False on entry, the stored value is used without a call.
            If covered Then
                If o_WindowInfo.CFNotSet_IsCasement Then
                    o_WindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsCasement = False
                End If
                ' Primary branch needs IsCasement true, IsLooseGlass false, IsOversized false and
                ' UseStandardVinylBasePrice true. IsLooseFrame is not consulted here.
                covered = o_WindowInfo.CF_IsCasement
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsLooseGlass Then
                    o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                covered = Not o_WindowInfo.CF_IsLooseGlass
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsOversized Then
                    o_WindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsOversized = False
                End If
                covered = Not o_WindowInfo.CF_IsOversized
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                covered = o_WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Block 1 fallback, tried only when the primary branch failed. It does not look at the
            ' performance answer or its visibility.
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37
                If covered Then
                    If o_WindowInfo.CFNotSet_IsCasement Then
                        o_WindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsCasement = False
                    End If
                    covered = o_WindowInfo.CF_IsCasement
                End If
                If covered Then
                    ' Unlike the primary branch, the fallback requires IsLooseFrame to be true.
                    ' Example: a series-37 casement with a loose frame, no loose glass, not
                    ' oversized and the standard vinyl flag set gets this price whatever its
                    ' performance answer.
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsOversized Then
                        o_WindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsOversized = False
                    End If
                    covered = Not o_WindowInfo.CF_IsOversized
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 1 result: a dimensional lookup on the unit in the "WindquestCSBasePrices
            ' NI-EP" table, rounding with UnrestrictedInch.
            If covered Then
                dCalcValue = DimensionalLookup(o_ThisPriceModContainer.ContainingUnit, Nothing, DimensionSets.UnitUI, False, WeltaRia.Data.RoundFirst.UnrestrictedInch, "WindquestCSBasePrices NI-EP", 0)
                dUnitPrice = dCalcValue
                o_ThisPriceModContainer.SetPriceModValue("Base Price", dCalcValue)
                ' Passes the window index i and this block's own constant. Each of the four blocks
                ' passes a different constant, which keeps their history entries apart.
                Me.AddPricingHistory("Base Price", dCalcValue, i, -1, -1, -1, "=", 85720, dUnitPrice, False)
            End If

            ' Block 2, first of four alternatives, each tied to one exact performance answer with
            ' the question visible. Because the answers differ, at most one alternative can pass
            ' its opening test. A later alternative re-reads only cached CF_ values, so this costs
            ' no extra CustomCondition calls.
            covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            ' Compares the answer text rather than the IsOversized custom condition that block 1
            ' uses. An answer of exactly "Oversized" excludes the window from blocks 2, 3 and 4.
            covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If covered Then
                If o_WindowInfo.CFNotSet_IsLooseFrame Then
                    o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Blocks 2 and 3 require IsLooseFrame to be false, while the block 4 fallback
                ' requires it to be true.
                covered = Not o_WindowInfo.CF_IsLooseFrame
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsLooseGlass Then
                    o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                covered = Not o_WindowInfo.CF_IsLooseGlass
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsSingleHung Then
                    o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsSingleHung = False
                End If
                covered = o_WindowInfo.CF_IsSingleHung
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                    o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                End If
                ' Block 2 requires IsWindquestSHPricedAsUI to be false and block 3 requires it to
                ' be true. The cached value cannot change between the two, so one window never
                ' gets both the IPD lookup and the custom value.
                covered = Not o_WindowInfo.CF_IsWindquestSHPricedAsUI
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                covered = o_WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Same checks as the alternative above for "Impact Missile D - Zone 4 - Not Rated",
            ' tried only if the previous alternative did not match.
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
                covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    covered = Not o_WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
                covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    covered = Not o_WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Last alternative of block 2, for "High Velocity Hurricane Zone - Not Rated".
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
                covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    covered = Not o_WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 2 result uses the "WindquestSHBasePrices IPD" table with NominalInch rounding.
            ' The NI-EP lookups in blocks 1 and 4 use UnrestrictedInch instead.
            If covered Then
                dCalcValue = DimensionalLookup(o_ThisPriceModContainer.ContainingUnit, Nothing, DimensionSets.UnitUI, False, WeltaRia.Data.RoundFirst.NominalInch, "WindquestSHBasePrices IPD", 0)
                dUnitPrice = dCalcValue
                o_ThisPriceModContainer.SetPriceModValue("Base Price", dCalcValue)
                Me.AddPricingHistory("Base Price", dCalcValue, i, -1, -1, -1, "=", 85721, dUnitPrice, False)
            End If

            ' Block 3 repeats block 2's four alternatives and checks, differing only in the
            ' IsWindquestSHPricedAsUI test and in how the price is produced.
            covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If covered Then
                If o_WindowInfo.CFNotSet_IsLooseFrame Then
                    o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsLooseFrame = False
                End If
                covered = Not o_WindowInfo.CF_IsLooseFrame
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsLooseGlass Then
                    o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                covered = Not o_WindowInfo.CF_IsLooseGlass
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsSingleHung Then
                    o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsSingleHung = False
                End If
                covered = o_WindowInfo.CF_IsSingleHung
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                    o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                End If
                covered = o_WindowInfo.CF_IsWindquestSHPricedAsUI
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                covered = o_WindowInfo.CF_UseStandardVinylBasePrice
            End If
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
                covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    covered = o_WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
                covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    covered = o_WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Final block 3 alternative, for "High Velocity Hurricane Zone - Not Rated".
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
                covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        o_WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    covered = o_WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 3 price comes from the named custom value rather than a table lookup. Its
            ' Single result goes through the same set-then-log steps as the other blocks.
            If covered Then
                dCalcValue = CustomValue("ReturnKVWPocketReplacementChargeUI", New CustomPricingValueParam(o_ThisPriceModContainer, m_iPriceBookID))
                dUnitPrice = dCalcValue
                o_ThisPriceModContainer.SetPriceModValue("Base Price", dCalcValue)
                Me.AddPricingHistory("Base Price", dCalcValue, i, -1, -1, -1, "=", 85722, dUnitPrice, False)
            End If

            ' Block 4, primary branch: series 37, a visible performance answer outside the four
            ' impact/hurricane answers, and a nominal size other than "Oversized". Its answer test
            ' is the opposite of blocks 2 and 3, so the primary branch never overlaps them.
            covered = o_WindowInfo.iSeriesID = 37 AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(o_WindowInfo.Q26_Performance_Performance)
            covered = covered AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If covered Then
                ' Primary branch needs IsLooseGlass false, IsSingleHung true and
                ' UseStandardVinylBasePrice true. Like block 1's primary branch, it does not
                ' consult IsLooseFrame.
                If o_WindowInfo.CFNotSet_IsLooseGlass Then
                    o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                covered = Not o_WindowInfo.CF_IsLooseGlass
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_IsSingleHung Then
                    o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_IsSingleHung = False
                End If
                covered = o_WindowInfo.CF_IsSingleHung
            End If
            If covered Then
                If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                    o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                covered = o_WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Block 4 fallback, tried when the primary branch failed. It ignores the performance
            ' answer and its visibility, and requires only series 37 and a non-"Oversized" nominal
            ' size before the custom conditions.
            If Not covered Then
                covered = o_WindowInfo.iSeriesID = 37 AndAlso Not o_WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseFrame Then
                        o_WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' Requires IsLooseFrame to be true, which blocks 2 and 3 reject, so this
                    ' fallback cannot match a window that those blocks priced. With the
                    ' performance question hidden, this fallback and block 1's are the only
                    ' branches that can match.
                    covered = o_WindowInfo.CF_IsLooseFrame
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsLooseGlass Then
                        o_WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    covered = Not o_WindowInfo.CF_IsLooseGlass
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_IsSingleHung Then
                        o_WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    covered = o_WindowInfo.CF_IsSingleHung
                End If
                If covered Then
                    If o_WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        o_WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(o_ThisPriceModContainer, m_iPriceBookID))
                        o_WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    covered = o_WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Block 4 result: the "WindquestSHBasePrices NI-EP" table with UnrestrictedInch
            ' rounding, the same lookup arguments as block 1 but a different table name.
            If covered Then
                dCalcValue = DimensionalLookup(o_ThisPriceModContainer.ContainingUnit, Nothing, DimensionSets.UnitUI, False, WeltaRia.Data.RoundFirst.UnrestrictedInch, "WindquestSHBasePrices NI-EP", 0)
                dUnitPrice = dCalcValue
                o_ThisPriceModContainer.SetPriceModValue("Base Price", dCalcValue)
                ' Last history call for this window. If block 1 also matched, both entries remain
                ' logged, and this block's SetPriceModValue call comes after block 1's.
                Me.AddPricingHistory("Base Price", dCalcValue, i, -1, -1, -1, "=", 85723, dUnitPrice, False)
            End If
        Next
    End Sub 'GeneratePriceMods_PB7_S14 : 
    #End Region

#End Region


End Class
