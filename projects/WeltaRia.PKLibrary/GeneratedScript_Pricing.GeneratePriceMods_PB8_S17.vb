Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    'Auto generated method do not edit

    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S17(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        Dim ga As GrilleAppInfo_PB8
        Dim wsi As WindowSetInfo_PB8 = Nothing
        Dim winInfo As WindowInfo_PB8
        Dim pmc As PriceModContainer
        Dim logTrueStmt As Boolean
        Dim myBasePrice As Single
        Dim myPrevBasePrice As Single

        'This block generates the price mods for the windows in this window set.
        For i As Integer = 0 To iWindowCount - 1
            pmc = CType(m_lUnitPriceMods, System.Collections.Generic.List(Of PriceModContainer))(i)
            winInfo = lWinInfos(i)
            ga = lGaInfos(i)
            For j As Integer = 0 To iWindowsetCount - 1
                If CType(lWsInfos(j).windowSet.Windows, System.Collections.ArrayList).Contains(winInfo.oWindow) Then
                    wsi = lWsInfos(j)
                    Exit For
                End If
            Next

            logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
            If logTrueStmt Then
                If winInfo.CFNotSet_IsDoubleHungTransom Then
                    winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                logTrueStmt = winInfo.CF_IsDoubleHungTransom
            End If
            If logTrueStmt Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                logTrueStmt = Not winInfo.CF_IsLooseFrame
            End If
            If logTrueStmt Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                logTrueStmt = Not winInfo.CF_IsLooseGlass
            End If
            If logTrueStmt Then
                If winInfo.CFNotSet_IsOversized Then
                    winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_IsOversized = False
                End If
                logTrueStmt = Not winInfo.CF_IsOversized
            End If
            If logTrueStmt Then
                If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                    winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    winInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsSlidingDoorTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsCasementAwningTransom Then
                        winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsCasementAwningTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsSingleHungTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsDoubleHungTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsSlidingDoorTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsCasementAwningTransom Then
                        winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsCasementAwningTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If Not logTrueStmt Then
                logTrueStmt = winInfo.iShape = WindowTypes.Rectangle AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance)
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseFrame
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsLooseGlass
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsOversized Then
                        winInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsOversized = False
                    End If
                    logTrueStmt = Not winInfo.CF_IsOversized
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    logTrueStmt = winInfo.CF_IsSingleHungTransom
                End If
                If logTrueStmt Then
                    If winInfo.CFNotSet_UseStandardVinylBasePrice Then
                        winInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    logTrueStmt = winInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            If logTrueStmt Then
                myBasePrice = DimensionalLookup(pmc.ContainingUnit, Nothing, DimensionSets.Width_Height, False, RoundFirst.Neither, "WindquestTransomBasePrices IPD", 0)
                myPrevBasePrice = myBasePrice
                pmc.SetPriceModValue("Base Price", myBasePrice)
                AddPricingHistory("Base Price", myBasePrice, i, -1, SubUnitTypes.None, -1, "=", 87945, myPrevBasePrice, False)
            End If

        Next
    End Sub

End Class
