' Computes a "Base Price" modifier for each window whose data matches one of eight rule variants
' for a fixed-shape, series 37 unit. For every window index it takes the price-mod container and
' the window and grille info from parallel arrays, finds the first window set whose Windows list
' holds the window, then tries the variants in turn until one passes. Each variant combines the
' window's shape, series and performance answer with named custom conditions. The results of those
' conditions are cached on the window info through paired CF_ and CFNotSet_ fields, so later
' variants reuse a result instead of asking again. When any variant passes, a dimensional lookup
' in the base-price set supplies the value, which is stored on the container and recorded in the
' pricing history.
Option Explicit On
Option Strict Off

Imports System.Math
Imports ZALDETIA.Debug.PerformanceProfiling
Imports WeltaRia.Data
Imports WeltaRia.DataAccessInterface
Imports PKDatabaseDefines
Imports WeltaRia
Imports WeltaRia.PKLibrary.NonCS_Pricing

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs over windows 0 to iWindowCount-1, so with a count of zero or less the loop body never
    ''' runs and nothing is changed. m_lUnitPriceMods, lWinInfos and lGaInfos are read at the same
    ''' window index, so each must hold at least iWindowCount entries in matching order. lWsInfos
    ''' must hold at least iWindowsetCount entries, or the indexing raises IndexOutOfRangeException.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S16(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        Dim fPriceModifier As Single
        ' Result of the dimensional lookup; it is assigned only when a variant passes and is read
        ' only inside that same branch.
        Dim fBasePriceValue As Single
        Dim oWinGaInfo As GeneratedScript_Pricing.GrilleAppInfo_PB7
        Dim bContinue As Boolean
        ' Per-window container that every custom condition is evaluated against and that receives
        ' the Base Price value; it is taken from m_lUnitPriceMods at the current window index.
        Dim oPMC As NonCS_Pricing.PriceModContainer
        Dim oWinInfo As GeneratedScript_Pricing.WindowInfo_PB7
        ' Set to Nothing only here, before the window loop. If no window set contains the current
        ' window, it keeps the set found for an earlier window, or stays Nothing if none has
        ' matched yet.
        Dim oWsInfo As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing


        'SET_DEFAULT_BASE_57926
        'PriceMod:  Base Price,0,Initial Replace Base Price, Even Row
        'BP#:  EQ_VinylWindQuestTR
        'DEC0:IPD

        For iIndexWin As Integer = 0 To iWindowCount - 1
            oPMC = m_lUnitPriceMods(iIndexWin)
            ' The CF_ and CFNotSet_ fields written below are read and written on this window info,
            ' so cached condition results stay with the window at the current index.
            oWinInfo = lWinInfos(iIndexWin)
            oWinGaInfo = lGaInfos(iIndexWin)
            'Set the Window Set
            For iIndexWs As Integer = 0 To iWindowsetCount - 1
                ' Windows is cast to ArrayList and searched with Contains, which compares by
                ' Equals. Sets are scanned in array order, and Exit For keeps the first set that
                ' holds the window. A Windows value of another type makes the cast throw, and a
                ' Nothing value makes the Contains call throw.
                If CType(lWsInfos(iIndexWs).windowSet.Windows, ArrayList).Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iIndexWs)
                    Exit For
                End If
            Next iIndexWs

            ' First of eight alternative rule variants, tried in order until one leaves bContinue
            ' True. Every variant opens with the same window-only test: fixed shape, series ID 37,
            ' the Q26 performance answer equal to one literal, and the question visible. AndAlso
            ' stops at the first false part, so IsVisible is called only when the first three
            ' hold. Variants one to four use the Impact Missile answer; variants five to eight use
            ' the High Velocity Hurricane answer.
            bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
            If bContinue Then
                ' Lazy cache: the custom condition is evaluated only while its CFNotSet flag is
                ' True. The result is stored in the matching CF field and the flag is cleared, so
                ' later variants read the stored value instead of calling CustomCondition again.
                ' Each step runs only while bContinue is True, so a condition is not evaluated
                ' once an earlier step of the same variant has failed.
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                ' Variant one requires the double-hung transom condition to be True before it
                ' checks the three exclusions below.
                bContinue = oWinInfo.CF_IsDoubleHungTransom
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' The loose-frame, loose-glass and oversized results are negated: each must be
                ' False for the variant to go on, so any one of them being True rejects the
                ' variant.
                bContinue = Not oWinInfo.CF_IsLooseFrame
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bContinue = Not oWinInfo.CF_IsLooseGlass
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bContinue = Not oWinInfo.CF_IsOversized
            End If
            If bContinue Then
                ' UseStandardVinylBasePrice is the final gate of every variant. It is evaluated
                ' for a window only after that variant's transom and exclusion checks have all
                ' passed.
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' If this is False, variant one fails and control falls to the Not bContinue block
                ' below, which starts the next variant from scratch.
                bContinue = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            ' Each later variant runs only when all earlier ones failed. Once a variant succeeds,
            ' the remaining blocks are skipped and their conditions are never evaluated for this
            ' window.
            If Not bContinue Then
                ' Repeats the opening window test. Its result is the same as in variant one,
                ' because the window fields it reads are not assigned anywhere in this method.
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    ' Variant two checks the three exclusions first and the sliding-door transom
                    ' condition afterwards. Because every step must pass, the order changes only
                    ' which CustomCondition calls get made, not whether the variant succeeds.
                    If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bContinue = oWinInfo.CF_IsSlidingDoorTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Variant three uses the same Impact Missile window test and requires the
            ' casement/awning transom condition before the exclusions.
            If Not bContinue Then
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bContinue = oWinInfo.CF_IsCasementAwningTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Variant four uses the Impact Missile window test, then the three exclusions, then
            ' the single-hung transom condition and the standard vinyl base price condition.
            If Not bContinue Then
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsSingleHungTransom Then
                        oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    ' If the single-hung transom result is False, the last Impact Missile variant
                    ' fails and control moves on to the hurricane variants.
                    bContinue = oWinInfo.CF_IsSingleHungTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Variants five to eight repeat the four transom cases above in the same order; they
            ' differ only in the performance answer they require.
            If Not bContinue Then
                ' The window test now requires the High Velocity Hurricane answer, a different
                ' literal from variants one to four. So for any one window, the opening test can
                ' pass only in one of the two groups.
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                        oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bContinue = oWinInfo.CF_IsDoubleHungTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Variant six pairs the hurricane answer with the sliding-door transom condition,
            ' mirroring variant two.
            If Not bContinue Then
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bContinue = oWinInfo.CF_IsSlidingDoorTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Variant seven pairs the hurricane answer with the casement/awning transom condition,
            ' mirroring variant three.
            If Not bContinue Then
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bContinue = oWinInfo.CF_IsCasementAwningTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Variant eight pairs the hurricane answer with the single-hung transom condition.
            ' Worked case: take a fixed series 37 window with the hurricane answer visible, where
            ' only IsSingleHungTransom and UseStandardVinylBasePrice are True. It fails variants
            ' one to four at the answer test with no CustomCondition call, and fails variant five
            ' on IsDoubleHungTransom. It fails variant six on IsSlidingDoorTransom after caching
            ' the three exclusions, and variant seven on IsCasementAwningTransom. It then passes
            ' here, calling only the single-hung and standard vinyl conditions.
            If Not bContinue Then
                bContinue = (oWinInfo.iShape = WindowTypes.Fixed AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bContinue = Not oWinInfo.CF_IsLooseGlass
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bContinue = Not oWinInfo.CF_IsOversized
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsSingleHungTransom Then
                        oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bContinue = oWinInfo.CF_IsSingleHungTransom
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bContinue = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' bContinue is True here only if one of the eight variants passed. Otherwise this
            ' method leaves the window's container and the pricing history untouched for that
            ' index.
            If bContinue Then
                ' Reads the value from the base-price dimension set, using the unit that owns oPMC
                ' and the named price table. The remaining arguments are passed as the fixed
                ' values shown.
                fBasePriceValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.dsBasePrice, False, 0, "WindquestTransomBasePrices IPD", 0)
                'DEC0
                fPriceModifier = fBasePriceValue
                ' Writes the looked-up value under the key "Base Price" on this window's
                ' container, the same key name given to the history entry below.
                oPMC.SetPriceModValue("Base Price", fBasePriceValue)
                ' Records the change for this window index with operator "=", passing both the
                ' value and fPriceModifier, which are equal here. The three -1 arguments, the
                ' number 85728 and False are passed through as written.
                AddPricingHistory("Base Price", fBasePriceValue, iIndexWin, -1, -1, -1, "=", 85728, fPriceModifier, False)
            End If
        Next iIndexWin

    End Sub

End Class
