' Sets the "Base Price" price mod of each window in a unit by running four rules in a fixed order.
' Each rule tests the window's series ID, its performance and nominal size answers and several
' named custom conditions. On a match it writes a price taken from a dimensional table or a custom
' value. A window's container in m_lUnitPriceMods and its entries in lWinInfos and lGaInfos share
' one index. Custom condition results are stored on WindowInfo through paired CF_ and CFNotSet_
' fields so later tests can reuse them, and each price is logged through AddPricingHistory with a
' number specific to its rule.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.GeneratedScript_Pricing
Imports WeltaRia.PKLibrary.NonCS_Pricing
Imports WeltaRia.PKLibrary.BASEScript_Pricing
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " GENERATED PRICING CODE "

#Region " Class ""Price_BookID8_Series14"" Pricing Methods "

    ''' <summary>
    ''' Returns nothing. Its effects are the Base Price values set through SetPriceModValue, the
    ''' pricing history entries, and the CF_ and CFNotSet_ fields it writes on each WindowInfo.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed from 0 to iWindowCount - 1, so each
    ''' needs at least iWindowCount items, and lWsInfos needs at least iWindowsetCount; with
    ''' iWindowCount at 0 nothing is read or written. Every clause requires iSeriesID to equal 37,
    ''' so windows of any other series get nothing set. If more than one rule matches a window, the
    ''' last matching rule makes the final SetPriceModValue call.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S14(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Class declarations that are dimensioned once per class call
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim iWindowIndex As Integer
        Dim iWindowsetIndex As Integer
        ' Single-precision price produced by whichever rule matches; each matching rule assigns it
        ' again.
        Dim dNewBasePrice As Single
        ' Set equal to dNewBasePrice just before each AddPricingHistory call, so the history entry
        ' receives the same figure in both the new and the old price positions.
        Dim dOldBasePrice As Single
        ' Running result of the current rule. Each step below runs only while it is still True,
        ' and a False result passes control to the rule's next alternative clause, if there is
        ' one.
        Dim bCondition As Boolean
        ' Price mod container of the current window. It is passed to every CustomCondition and
        ' CustomValue call and supplies the unit for DimensionalLookup.
        Dim oPMC As PriceModContainer
        Dim WindowInfo As WindowInfo_PB8
        ' Initialised to Nothing only here, once per call rather than once per window.
        Dim WindowSetInfo As WindowSetInfo_PB8 = Nothing
        Dim GrilleAppInfo As GrilleAppInfo_PB8
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Window Level Data - iterates for as many windows are in this unit
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        For iWindowIndex = 0 To iWindowCount - 1 Step 1

            ' CType converts this window's entry, and the conversion throws if the entry is not a
            ' PriceModContainer, which stops pricing for the remaining windows.
            oPMC = CType(m_lUnitPriceMods(iWindowIndex), PriceModContainer)

            ' Both arrays are read at the window index, so their order must match that of
            ' m_lUnitPriceMods.
            WindowInfo = lWinInfos(iWindowIndex)
            GrilleAppInfo = lGaInfos(iWindowIndex)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'WindowSet Level Data - iterates for as many windowsets are in this unit
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For iWindowsetIndex = 0 To iWindowsetCount - 1 Step 1

                ' Linear search for the first windowset whose Windows collection contains this
                ' window, and Exit For stops at the first hit. When no windowset contains the
                ' window, WindowSetInfo keeps the value it had for the previous window, or Nothing
                ' for the first window.
                If lWsInfos(iWindowsetIndex).windowSet.Windows.Contains(WindowInfo.oWindow) Then
                    WindowSetInfo = lWsInfos(iWindowsetIndex)
                    Exit For
                End If

            Next iWindowsetIndex

            ' First clause of the rule logged as 87936. In VB the = comparison binds tighter than
            ' Not, so each of these four lines requires the performance answer to differ from one
            ' named value. The clause therefore needs series 37, a visible performance question
            ' and an answer outside the four impact and hurricane values. A window answered
            ' "Impact Missile D - Zone 4" fails on this first line, and AndAlso keeps bCondition
            ' False through the next three lines.
            bCondition = WindowInfo.iSeriesID = 37 AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            ' IsVisible is repeated on each line, so a hidden performance question keeps this
            ' clause False whatever answer is stored.
            bCondition = bCondition AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            ' This is the caching pattern used throughout the method. CustomCondition runs only
            ' when bCondition is still True and the CFNotSet_ flag is set, and clearing the flag
            ' makes every later test of the same name read CF_IsCasement instead of calling again.
            ' Because the bCondition guard comes first, a window that already failed an earlier
            ' check never triggers the call.
            If bCondition Then
                If WindowInfo.CFNotSet_IsCasement Then
                    WindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsCasement = False
                End If
                ' This rule requires the casement condition to be True.
                bCondition = WindowInfo.CF_IsCasement
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsLooseGlass Then
                    WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass must be False here. The negation is applied when the cached value is
                ' read, so the cache always holds the raw condition result.
                bCondition = Not WindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsOversized Then
                    WindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsOversized = False
                End If
                ' The IsOversized custom condition must be False. It is a separate test from the
                ' nominal size answer "Oversized" that the later rules check.
                bCondition = Not WindowInfo.CF_IsOversized
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' Last requirement of this clause, and every clause in the method ends with it. If
                ' UseStandardVinylBasePrice is False, the alternative clause below is tried.
                bCondition = WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Alternative clause of rule 87936, reached only when the first clause failed. It
            ' ignores the performance answer and its visibility but adds an IsLooseFrame
            ' requirement. Any condition the first clause already evaluated is read from its CF_
            ' field here rather than called again.
            If Not bCondition Then
                ' Example: a window with series 37, answer "Impact Missile D - Zone 4", casement,
                ' loose frame, not loose glass, not oversized and standard vinyl price fails the
                ' first clause on its answer, and this clause then sets bCondition True.
                bCondition = WindowInfo.iSeriesID = 37
                If bCondition Then
                    If WindowInfo.CFNotSet_IsCasement Then
                        WindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCasement = False
                    End If
                    bCondition = WindowInfo.CF_IsCasement
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' This clause requires IsLooseFrame to be True, while rules 87937 and 87938
                    ' below require it to be False.
                    bCondition = WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsOversized Then
                        WindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = Not WindowInfo.CF_IsOversized
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' On a rule 87936 match, the price is looked up by height and width in the
            ' "WindquestCSBasePrices NI-EP" table with RoundFirst.W. It is then stored as "Base
            ' Price" on this window's container and recorded in the history against iWindowIndex
            ' and 87936.
            If bCondition Then
                dNewBasePrice = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Height_Width, False, RoundFirst.W, "WindquestCSBasePrices NI-EP" & "", 0)
                dOldBasePrice = dNewBasePrice
                oPMC.SetPriceModValue("Base Price", dNewBasePrice)
                Call AddPricingHistory("Base Price", dNewBasePrice, iWindowIndex, -1, -1, -1, "=", 87936, dOldBasePrice, False)

            End If

            ' Rule 87937 has four clauses, one for each performance answer that rule 87936's first
            ' clause excluded. Each clause also needs series 37, a visible performance question
            ' and a nominal size answer other than "Oversized". A window has only one answer, so
            ' at most one clause can pass its first two lines, and the If Not bCondition blocks
            ' below try the clauses in turn.
            bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If WindowInfo.CFNotSet_IsLooseFrame Then
                    WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsLooseFrame = False
                End If
                ' This rule needs IsLooseFrame to be False, the opposite of rule 87936's
                ' alternative clause.
                bCondition = Not WindowInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsLooseGlass Then
                    WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Every clause in the method requires IsLooseGlass to be False, so a window whose
                ' loose-glass condition holds gets no Base Price from any rule here.
                bCondition = Not WindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsSingleHung Then
                    WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsSingleHung = False
                End If
                ' Single hung is required here, where rule 87936 required casement.
                bCondition = WindowInfo.CF_IsSingleHung
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                    WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                End If
                ' This negated IsWindquestSHPricedAsUI test is the only point where rule 87937
                ' differs from rule 87938. Both rules read the same cached value, so a window
                ' cannot satisfy both.
                bCondition = Not WindowInfo.CF_IsWindquestSHPricedAsUI
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' Final check of the first clause; when it fails, the clause for "Impact Missile D
                ' - Zone 4 - Not Rated" is tried next.
                bCondition = WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Second clause, for the Zone 4 "Not Rated" answer, with the same checks in the same
            ' order as the first clause.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    bCondition = Not WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Third clause, for "High Velocity Hurricane Zone", reached only when both Zone 4
            ' clauses are False.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    bCondition = Not WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Fourth and last clause, for the "Not Rated" hurricane answer. If it also fails,
            ' bCondition stays False and this rule sets no price.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    bCondition = Not WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' On a rule 87937 match, the height-and-width lookup uses the "WindquestSHBasePrices
            ' IPD" table with RoundFirst.H, unlike the RoundFirst.W used by the other lookups. The
            ' result is then stored as "Base Price" and logged.
            If bCondition Then
                dNewBasePrice = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Height_Width, False, RoundFirst.H, "WindquestSHBasePrices IPD" & "", 0)
                dOldBasePrice = dNewBasePrice
                oPMC.SetPriceModValue("Base Price", dNewBasePrice)
                Call AddPricingHistory("Base Price", dNewBasePrice, iWindowIndex, -1, -1, -1, "=", 87937, dOldBasePrice, False)

            End If

            ' Rule 87938 repeats rule 87937's four clauses check for check, except that
            ' IsWindquestSHPricedAsUI must be True. Any condition already evaluated by an earlier
            ' rule for this window is read from its CF_ field instead of being called again.
            bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If WindowInfo.CFNotSet_IsLooseFrame Then
                    WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = Not WindowInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsLooseGlass Then
                    WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not WindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsSingleHung Then
                    WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsSingleHung = False
                End If
                bCondition = WindowInfo.CF_IsSingleHung
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                    WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                End If
                ' The cached IsWindquestSHPricedAsUI result is used here without Not, so a window
                ' that rule 87937 priced always fails at this step.
                bCondition = WindowInfo.CF_IsWindquestSHPricedAsUI
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Zone 4 "Not Rated" clause of rule 87938.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    bCondition = WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' "High Velocity Hurricane Zone" clause of rule 87938.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    bCondition = WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Last clause of rule 87938, for the "Not Rated" hurricane answer.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
                bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                        WindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                    End If
                    bCondition = WindowInfo.CF_IsWindquestSHPricedAsUI
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' On a rule 87938 match, the price comes from the CustomValue named
            ' "ReturnKVWPocketReplacementChargeUI", evaluated with this window's container, rather
            ' than from a dimensional table. It is then stored and logged like the other rules'
            ' prices.
            If bCondition Then
                dNewBasePrice = CustomValue("ReturnKVWPocketReplacementChargeUI", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                dOldBasePrice = dNewBasePrice
                oPMC.SetPriceModValue("Base Price", dNewBasePrice)
                Call AddPricingHistory("Base Price", dNewBasePrice, iWindowIndex, -1, -1, -1, "=", 87938, dOldBasePrice, False)

            End If

            ' First clause of rule 87939. It applies the same four answer exclusions and
            ' visibility checks as rule 87936 and adds a nominal size answer other than
            ' "Oversized". It then needs not loose glass, single hung and standard vinyl price.
            ' Unlike rules 87937 and 87938, this clause tests neither IsLooseFrame nor
            ' IsWindquestSHPricedAsUI.
            bCondition = WindowInfo.iSeriesID = 37 AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(WindowInfo.Q26_Performance_Performance)
            bCondition = bCondition AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If WindowInfo.CFNotSet_IsLooseGlass Then
                    WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not WindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_IsSingleHung Then
                    WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsSingleHung = False
                End If
                bCondition = WindowInfo.CF_IsSingleHung
            End If
            If bCondition Then
                If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                    WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = WindowInfo.CF_UseStandardVinylBasePrice
            End If
            ' Alternative clause of rule 87939. Before the custom conditions it needs only series
            ' 37 and a non-"Oversized" nominal size answer, so any performance answer, visible or
            ' not, can pass, but IsLooseFrame must be True. Example: a window with series 37,
            ' answer "High Velocity Hurricane Zone", loose frame, not loose glass, single hung and
            ' standard vinyl price fails rules 87937 and 87938 at their not-loose-frame step. It
            ' also fails this rule's first clause on its answer, and this clause then sets
            ' bCondition True.
            If Not bCondition Then
                bCondition = WindowInfo.iSeriesID = 37 AndAlso Not WindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseFrame Then
                        WindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' IsLooseFrame must be True here, the reverse of rules 87937 and 87938.
                    bCondition = WindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsLooseGlass Then
                        WindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not WindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_IsSingleHung Then
                        WindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = WindowInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If WindowInfo.CFNotSet_UseStandardVinylBasePrice Then
                        WindowInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = WindowInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' On a rule 87939 match, the width-first height-and-width lookup uses
            ' "WindquestSHBasePrices NI-EP". The result is stored as "Base Price" after any
            ' SetPriceModValue call the three rules above made for this window, then logged with
            ' 87939.
            If bCondition Then
                dNewBasePrice = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Height_Width, False, RoundFirst.W, "WindquestSHBasePrices NI-EP" & "", 0)
                dOldBasePrice = dNewBasePrice
                oPMC.SetPriceModValue("Base Price", dNewBasePrice)
                Call AddPricingHistory("Base Price", dNewBasePrice, iWindowIndex, -1, -1, -1, "=", 87939, dOldBasePrice, False)

            End If

        Next iWindowIndex

    End Sub

#End Region ' End "Class "Price_BookID8_Series14" Pricing Methods
#End Region ' End "GENERATED PRICING CODE "

End Class
