' Sets a replacement base price on each window's price-modifier container when that window matches
' one of eight ordered transom pricing rules. For each window index, the method reads the
' container, window info and grille info at that index and records which window set holds the
' window. It then tries the rules in turn until one passes. Each rule first tests the window's
' shape, series, performance answer and question visibility, then walks a chain of named custom
' conditions. Each condition's result is cached on the window info with its not-set flag cleared,
' so later rules reuse it instead of calling CustomCondition again. A matching window gets a
' dimensional-lookup price stored as "Base Price" and logged to the pricing history.
Imports System.Collections.Generic
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "GeneratePriceMods Functions"


    ''' <summary>
    ''' Reads lWinInfos, lGaInfos and m_lUnitPriceMods at the same index iW, for iW from 0 to
    ''' iWindowCount - 1, so the three must stay in step and hold at least that many entries or an
    ''' index exception is raised. lWsInfos is read from 0 to iWindowsetCount - 1 under the same
    ''' rule. With iWindowCount of zero, nothing is read or written.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S16(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Value passed to the pricing history as the resulting modifier; it is set equal to the
        ' looked-up base price just before logging.
        Dim fltPriceModValue As Single


        ' Result of the dimensional lookup for a matched window; it is assigned only inside the
        ' final matched branch.
        Dim fltR_BasePrice As Single


        ' Grille info for the current window, taken from lGaInfos at the same index as the window.
        Dim oGrille As GrilleAppInfo_PB8


        ' Running outcome of the current rule. After the last rule it also means "a rule matched",
        ' because a True result makes every later rule block skip and reach the pricing step
        ' unchanged.
        Dim blnThen As Boolean


        ' Price-mod container for the current window. It is both the target of the new base price
        ' and the context handed to every CustomCondition call, so each condition is judged
        ' against this window's unit.
        Dim oPriceModContainer As PriceModContainer


        Dim oW As WindowInfo_PB8


        ' Assigned only when a window set containing the current window is found. It is declared
        ' before the window loop and not reset per window, so a window that belongs to no set
        ' leaves it holding the earlier match, or Nothing if none has matched yet.
        Dim oWs As WindowSetInfo_PB8 = Nothing



        '------------------------------------------

        '  BasePrice - windows
        '------------------------------------------
        For iW As Integer = 0 To iWindowCount - 1
            ' DirectCast throws InvalidCastException if m_lUnitPriceMods holds anything other than
            ' a List(Of PriceModContainer), and the list position must line up with window index
            ' iW.
            oPriceModContainer = DirectCast(m_lUnitPriceMods, List(Of PriceModContainer))(iW)
            oW = lWinInfos(iW)
            oGrille = lGaInfos(iW)


            'If windowset contains it then set windowset (used for windowset criteria)
            Dim iWs As Integer
            ' Linear search over the first iWindowsetCount sets; Exit For keeps the first set
            ' whose Windows collection contains this window, so a window listed in two sets is
            ' tied to the lower index.
            For iWs = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oW.oWindow) Then
                    oWs = lWsInfos(iWs)
                    Exit For
                End If
            Next

            '******************************
            'Q12_W Double-Hung Transom, Complete Unit
            '******************************
            If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("Impact Missile D - Zone 4") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                blnThen = True
            Else
                blnThen = False
            End If
            ' Each step below runs only while the rule still holds, so conditions after a failed
            ' one are not evaluated at all. A condition is computed through CustomCondition only
            ' while its CFNotSet_ flag is True. The result is then stored on oW and the flag
            ' cleared, so every later rule in this loop reads the cached value.
            If blnThen Then
                If oW.CFNotSet_IsDoubleHungTransom Then
                    oW.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oW.CFNotSet_IsDoubleHungTransom = False
                End If
                ' This rule needs the double-hung transom condition to be True, while the loose
                ' frame, loose glass and oversized conditions checked next must all be False.
                blnThen = oW.CF_IsDoubleHungTransom
            End If

            If blnThen Then
                If oW.CFNotSet_IsLooseFrame Then
                    oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oW.CFNotSet_IsLooseFrame = False
                End If
                blnThen = Not oW.CF_IsLooseFrame
            End If

            If blnThen Then
                If oW.CFNotSet_IsLooseGlass Then
                    oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oW.CFNotSet_IsLooseGlass = False
                End If
                blnThen = Not oW.CF_IsLooseGlass
            End If

            If blnThen Then
                If oW.CFNotSet_IsOversized Then
                    oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oW.CFNotSet_IsOversized = False
                End If
                blnThen = Not oW.CF_IsOversized
            End If

            If blnThen Then
                If oW.CFNotSet_UseStandardVinylBasePrice Then
                    oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oW.CFNotSet_UseStandardVinylBasePrice = False
                End If
                ' Every one of the eight rules ends on this same cached flag, so when
                ' UseStandardVinylBasePrice is False for a window, no rule can match and its base
                ' price is left as it was.
                blnThen = oW.CF_UseStandardVinylBasePrice
            End If

            ' Each later rule is attempted only when no earlier rule has matched; a failed rule
            ' leaves blnThen False, which is what lets control into the next block.
            If blnThen = False Then

                '******************************
                'Q16_W Slidnig Door Transom, Complete Unit
                '******************************
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("Impact Missile D - Zone 4") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    ' This attribute test is identical to the first rule's. A window that failed
                    ' it there fails it here too, so none of the four Zone 4 rules calls any
                    ' custom condition for that window.
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    ' Unlike the first rule, the loose frame, loose glass and oversized checks
                    ' come before the type check here. For a window that reached the first rule's
                    ' last step, these three are read from cache, and only IsSlidingDoorTransom
                    ' can trigger a new call.
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_IsSlidingDoorTransom Then
                        oW.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    ' The sliding door transom condition must be True for this rule, mirroring the
                    ' double-hung check in the first rule but placed after the exclusions.
                    blnThen = oW.CF_IsSlidingDoorTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            '******************************
            'Q20_W Casement / Awning Transom, Complete Unit
            '******************************
            If blnThen = False Then
                ' Worked case: a Zone 4 double-hung transom with UseStandardVinylBasePrice False
                ' fails rule one at its last step. Rule two calls only IsSlidingDoorTransom, and
                ' this rule calls only IsCasementAwningTransom, because the frame, glass,
                ' oversized and vinyl results are already cached on oW.
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("Impact Missile D - Zone 4") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    If oW.CFNotSet_IsCasementAwningTransom Then
                        oW.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' As in the double-hung rule, the type check comes first here, so a window
                    ' that is not a casement or awning transom skips the exclusion checks for this
                    ' rule.
                    blnThen = oW.CF_IsCasementAwningTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            '******************************
            'Q13_W Single Hung Transom, Complete Unit
            '******************************
            If blnThen = False Then
                ' Last of the four rules keyed on the "Impact Missile D - Zone 4" answer. The
                ' IsSingleHungTransom type check sits after the three exclusions, as in the
                ' sliding door rule.
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("Impact Missile D - Zone 4") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_IsSingleHungTransom Then
                        oW.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsSingleHungTransom = False
                    End If
                    ' If this type check passes, the outcome now rests only on the cached or
                    ' freshly computed vinyl base price flag below.
                    blnThen = oW.CF_IsSingleHungTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            '******************************
            'Q12_W Double-Hung Transom, Complete Unit
            '******************************
            If blnThen = False Then
                ' The remaining four rules repeat the same transom types and condition chains but
                ' require the "High Velocity Hurricane Zone" answer. A window answered Zone 4
                ' fails all four at this first test. A window with this answer failed every Zone 4
                ' test without touching a custom condition, so its conditions are computed here
                ' unless already cached on oW.
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("High Velocity Hurricane Zone") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    If oW.CFNotSet_IsDoubleHungTransom Then
                        oW.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsDoubleHungTransom = False
                    End If
                    ' Worked case: a hurricane-zone window whose IsDoubleHungTransom is False
                    ' stops here, and the sliding door rule next starts with the IsLooseFrame,
                    ' IsLooseGlass and IsOversized calls.
                    blnThen = oW.CF_IsDoubleHungTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            '******************************
            'Q16_W Slidnig Door Transom, Complete Unit
            '******************************
            If blnThen = False Then
                ' Mirrors the Zone 4 sliding door rule. The exclusion results computed here are
                ' reused by the casement and single hung rules that follow.
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("High Velocity Hurricane Zone") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_IsSlidingDoorTransom Then
                        oW.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    blnThen = oW.CF_IsSlidingDoorTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            '******************************
            'Q20_W Casement / Awning Transom, Complete Unit
            '******************************
            If blnThen = False Then
                ' Same casement or awning chain as the Zone 4 version. Only the performance answer
                ' differs, so cached results from the earlier hurricane-zone rules apply
                ' unchanged.
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("High Velocity Hurricane Zone") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    If oW.CFNotSet_IsCasementAwningTransom Then
                        oW.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsCasementAwningTransom = False
                    End If
                    blnThen = oW.CF_IsCasementAwningTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            '******************************
            'Q13_W Single Hung Transom, Complete Unit
            '******************************
            If blnThen = False Then
                ' If this final rule also fails, blnThen stays False, the pricing step is skipped,
                ' and the window's container is not modified.
                If oW.iShape = (1) AndAlso oW.iSeriesID = (37) AndAlso oW.QV26_Performance_PerformanceAnswer = ("High Velocity Hurricane Zone") AndAlso IsVisible(oW.Q26_Performance_Performance) Then
                    blnThen = True
                Else
                    blnThen = False
                End If
                If blnThen Then
                    If oW.CFNotSet_IsLooseFrame Then
                        oW.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseFrame = False
                    End If
                    blnThen = Not oW.CF_IsLooseFrame
                End If

                If blnThen Then
                    If oW.CFNotSet_IsLooseGlass Then
                        oW.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsLooseGlass = False
                    End If
                    blnThen = Not oW.CF_IsLooseGlass
                End If

                If blnThen Then
                    If oW.CFNotSet_IsOversized Then
                        oW.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsOversized = False
                    End If
                    blnThen = Not oW.CF_IsOversized
                End If

                If blnThen Then
                    If oW.CFNotSet_IsSingleHungTransom Then
                        oW.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnThen = oW.CF_IsSingleHungTransom
                End If

                If blnThen Then
                    If oW.CFNotSet_UseStandardVinylBasePrice Then
                        oW.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oW.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    blnThen = oW.CF_UseStandardVinylBasePrice
                End If

            End If

            ' True here only when some rule passed every step. The first matching rule ends the
            ' search, so at most one rule applies per window, and all eight lead to the same
            ' pricing action.
            If blnThen Then

                'Get the new base price
                fltR_BasePrice = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.ConfigBig, False, 0, "WindquestTransomBasePrices IPD", 0)

                'Assign the price mod value here
                fltPriceModValue = fltR_BasePrice
                ' The lookup result is stored under the "Base Price" key whichever rule matched;
                ' all eight rules share the one lookup table and dimension set.
                oPriceModContainer.SetPriceModValue("Base Price", fltR_BasePrice)
                ' Records the change for window index iW with the other three index arguments at
                ' -1 and the "=" operator. The constant 87944 is passed as given, and
                ' fltPriceModValue equals fltR_BasePrice at this point.
                AddPricingHistory("Base Price", fltR_BasePrice, iW, -1, -1, -1, "=", 87944, fltPriceModValue, False)
            End If


        Next 'iW

    End Sub

#End Region

End Class
