' Sets a base price for each window of a unit when the window is a series 37 half-circle-base
' transom with one of two not-rated performance answers and a matching set of custom conditions.
' For every window, the method takes its price-mod container from m_lUnitPriceMods by the same
' index used for lWinInfos and finds the window set that holds it. It then tests ten rules in
' order and stops at the first one that matches. The custom conditions behind the rules are
' computed lazily through CustomCondition and cached on the WindowInfo_PB7 object in CF_ and
' CFNotSet_ field pairs, so each is computed at most once per window however many rules ask for
' it. A match triggers a width-by-height table lookup, whose value is written to the container as
' "Base Price" and logged with AddPricingHistory; a window with no match is left untouched.
Option Explicit On
Option Strict On
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.Constants.ExplicitOnOff


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Custom Shape Formulas"

#Region "Section-25 Custom"

    ''' <summary>
    ''' Works over parallel per-window arrays: index i of lWinInfos, of lGaInfos and of the
    ''' m_lUnitPriceMods list must all describe the same window. Each must hold at least
    ''' iWindowCount entries or the indexing throws, and lWsInfos must hold at least iWindowsetCount
    ''' entries. With iWindowCount of zero the outer loop runs no times and nothing is priced.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S25(ByVal iWindowCount As Integer, _
                                      ByVal iMullCount As Integer, _
                                      ByVal iWindowsetCount As Integer, _
                                      ByVal oWrap As AVSAWrapping, _
                                      ByVal wrapProps As WrapInfo_PB7, _
                                      ByVal lWsInfos() As WindowSetInfo_PB7, _
                                      ByVal lMullInfos() As MullInfo_PB7, _
                                      ByVal lWinInfos() As WindowInfo_PB7, _
                                      ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                      ByVal lGlassInfos()() As GlassInfo_PB7, _
                                      ByVal lSlabInfos()() As SlabInfo_PB7, _
                                      ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)


        ' Both prices are declared outside the window loop and keep their last values between
        ' iterations, but each is read only right after it is assigned in the match branch, so no
        ' value from one window reaches another window's price.
        Dim lBasePriceCentral As Single
        Dim lBasePriceDNE As Single

        ' Holds the window set found for the current window. It is not cleared at the start of
        ' each window, so when no set contains a window it keeps the set found for an earlier
        ' window, or Nothing if none has been found yet.
        Dim CurrentWindowSet As WindowSetInfo_PB7 = Nothing

        ' Windows are processed by zero-based index, and winctr selects the container, the window
        ' info and the grille info together.
        For winctr As Integer = 0 To iWindowCount - 1

            ' Option Strict On forbids implicit narrowing, so m_lUnitPriceMods is cast to List(Of
            ' PriceModContainer) explicitly; CType raises InvalidCastException if the field holds
            ' another type, and the indexer throws if the list is shorter than iWindowCount.
            Dim pmcInstance As PriceModContainer = CType(m_lUnitPriceMods, List(Of PriceModContainer))(winctr)

            'is on window level
            Dim w As WindowInfo_PB7 = lWinInfos(winctr)
            ' Grille info is taken by the same index as the window info.
            Dim ga As GrilleAppInfo_PB7 = lGaInfos(winctr)

            ' Linear search over the window sets: the first set whose Windows list contains this
            ' window's oWindow wins and Exit For ends the scan, so a window listed in two sets
            ' gets the lower-index set.
            For icurwsctr As Integer = 0 To (iWindowsetCount - 1)

                ' ArrayList.Contains compares with Equals, so for a reference type without an
                ' Equals override this is an identity match on the window object; the CType
                ' requires Windows to actually be an ArrayList.
                If CType(lWsInfos(icurwsctr).windowSet.Windows, ArrayList).Contains(w.oWindow) = True Then
                    CurrentWindowSet = lWsInfos(icurwsctr)
                    Exit For
                Else
                    ' Moves on to the next set; this has the same effect as letting the loop body
                    ' finish.
                    Continue For
                End If

            Next

            ' Set by whichever of the ten rules below succeeds first. Every later rule is wrapped
            ' in If Not bMatch, so once it is True no further conditions are evaluated for this
            ' window and the price is set only once.
            Dim bMatch As Boolean = False

            ' Rule 1 of 10. All ten rules share the shape, series 37 and question-visibility gate;
            ' the first five require the Impact Missile D answer and the last five the High
            ' Velocity Hurricane Zone answer. AndAlso short-circuits, so IsVisible is called only
            ' when the answer already matches. This rule needs casement/awning transom, not loose
            ' frame, not loose glass and standard round top.
            If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                    AndAlso w.iSeriesID = 37 _
                    AndAlso w.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" _
                    AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                ' The lazy cache pattern used throughout works like this: CFNotSet_X True means
                ' CF_X has not been computed for this window. The condition is then evaluated
                ' through CustomCondition with this window's container and the price book ID, the
                ' result is stored, and the flag is cleared, so later rules reuse the stored
                ' result instead of calling CustomCondition again.
                If (w.CFNotSet_IsCasementAwningTransom) Then
                    w.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                    w.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Because conditions are nested, short-circuiting decides which ones are ever
                ' computed: if the casement/awning test fails here, IsLooseFrame is not evaluated
                ' in this rule and is first computed by rule 2.
                If w.CF_IsCasementAwningTransom Then
                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsStandardRoundTop) Then
                                w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsStandardRoundTop = False
                            End If
                            If w.CF_IsStandardRoundTop Then
                                bMatch = True
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 2 tests not loose frame, not loose glass, standard round top and swinging door
            ' transom, in that order. It repeats rule 1's gate because rule 1 can fail on its
            ' custom conditions after the gate has passed.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsStandardRoundTop) Then
                                w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsStandardRoundTop = False
                            End If
                            If w.CF_IsStandardRoundTop Then
                                ' Reached only when the three earlier conditions hold, so
                                ' IsSwingingDoorTransom stays uncomputed for any window that fails
                                ' them.
                                If (w.CFNotSet_IsSwingingDoorTransom) Then
                                    w.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsSwingingDoorTransom = False
                                End If
                                If w.CF_IsSwingingDoorTransom Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 3 is rule 2 with sliding door transom in place of swinging door, checked before
            ' the round-top test. Example: take a visible series 37 half-circle-base transom with
            ' the Impact Missile D answer that is not casement/awning, is neither loose frame nor
            ' loose glass, has a standard round top, and is a sliding door but not a swinging door
            ' transom. It fails rules 1 and 2 and matches here. LooseFrame, LooseGlass and
            ' StandardRoundTop come from the cache filled by rule 2, so only IsSlidingDoorTransom
            ' is newly computed.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsSlidingDoorTransom) Then
                                w.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsSlidingDoorTransom = False
                            End If
                            If w.CF_IsSlidingDoorTransom Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 4 is the single hung transom variant, with the same loose-frame, loose-glass
            ' and round-top requirements.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsSingleHungTransom) Then
                                w.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsSingleHungTransom = False
                            End If
                            If w.CF_IsSingleHungTransom Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 5, the last for the Impact Missile D answer, tests double hung transom first,
            ' then not loose frame, not loose glass and standard round top.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsDoubleHungTransom) Then
                        w.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsDoubleHungTransom = False
                    End If
                    If w.CF_IsDoubleHungTransom Then
                        If (w.CFNotSet_IsLooseFrame) Then
                            w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseFrame = False
                        End If
                        If Not w.CF_IsLooseFrame Then
                            If (w.CFNotSet_IsLooseGlass) Then
                                w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsLooseGlass = False
                            End If
                            If Not w.CF_IsLooseGlass Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 6 starts the High Velocity Hurricane Zone group, which repeats rules 1 to 5
            ' condition for condition with only the performance answer changed. The answer cannot
            ' equal both strings, so for a given window only one group's gates can pass.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsCasementAwningTransom) Then
                        w.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsCasementAwningTransom = False
                    End If
                    If w.CF_IsCasementAwningTransom Then
                        If (w.CFNotSet_IsLooseFrame) Then
                            w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseFrame = False
                        End If
                        If Not w.CF_IsLooseFrame Then
                            If (w.CFNotSet_IsLooseGlass) Then
                                w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsLooseGlass = False
                            End If
                            If Not w.CF_IsLooseGlass Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 7 mirrors rule 2: swinging door transom after the loose-frame, loose-glass and
            ' round-top checks.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsStandardRoundTop) Then
                                w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsStandardRoundTop = False
                            End If
                            If w.CF_IsStandardRoundTop Then
                                If (w.CFNotSet_IsSwingingDoorTransom) Then
                                    w.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsSwingingDoorTransom = False
                                End If
                                If w.CF_IsSwingingDoorTransom Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 8 mirrors rule 3 with the sliding door transom condition.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsSlidingDoorTransom) Then
                                w.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsSlidingDoorTransom = False
                            End If
                            If w.CF_IsSlidingDoorTransom Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 9 mirrors rule 4 with the single hung transom condition.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsLooseFrame) Then
                        w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsLooseFrame = False
                    End If
                    If Not w.CF_IsLooseFrame Then
                        If (w.CFNotSet_IsLooseGlass) Then
                            w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseGlass = False
                        End If
                        If Not w.CF_IsLooseGlass Then
                            If (w.CFNotSet_IsSingleHungTransom) Then
                                w.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsSingleHungTransom = False
                            End If
                            If w.CF_IsSingleHungTransom Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Rule 10 mirrors rule 5. If it also fails, bMatch stays False and this method writes
            ' no base price for the window.
            If Not bMatch Then
                If w.iShape = WindowTypes.Shape_Transom_HalfCircleBase _
                        AndAlso w.iSeriesID = 37 _
                        AndAlso w.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" _
                        AndAlso Me.IsVisible(w.Q26_Performance_Performance) Then

                    If (w.CFNotSet_IsDoubleHungTransom) Then
                        w.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                        w.CFNotSet_IsDoubleHungTransom = False
                    End If
                    If w.CF_IsDoubleHungTransom Then
                        If (w.CFNotSet_IsLooseFrame) Then
                            w.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                            w.CFNotSet_IsLooseFrame = False
                        End If
                        If Not w.CF_IsLooseFrame Then
                            If (w.CFNotSet_IsLooseGlass) Then
                                w.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                w.CFNotSet_IsLooseGlass = False
                            End If
                            If Not w.CF_IsLooseGlass Then
                                If (w.CFNotSet_IsStandardRoundTop) Then
                                    w.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcInstance, m_iPriceBookID))
                                    w.CFNotSet_IsStandardRoundTop = False
                                End If
                                If w.CF_IsStandardRoundTop Then
                                    bMatch = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' All ten rules lead to the same pricing action, so which rule matched has no effect
            ' on the value.
            If bMatch Then
                ' Looks up the price in the named table, keyed on the width and height of
                ' pmcInstance.ContainingUnit, with the rfWidth rounding option and the trailing
                ' argument fixed at zero.
                lBasePriceDNE = DimensionalLookup(pmcInstance.ContainingUnit, Nothing, DimensionSets.diWidth_Height, False, RoundFirst.rfWidth, "WindquestTransomHalfCircleBasePrices IPD", 0)
                ' The central price is set equal to the looked-up value, so the stored mod and the
                ' history entry carry the same figure.
                lBasePriceCentral = lBasePriceDNE
                ' Writes the result into this window's container under the "Base Price" key;
                ' windows without a match keep whatever that key already held.
                pmcInstance.SetPriceModValue("Base Price", lBasePriceDNE)
                ' Records the base price against window index winctr. The -1 arguments, including
                ' the one cast to SubUnitTypes, and the constant 85747 are passed as fixed
                ' literals.
                AddPricingHistory("Base Price", lBasePriceDNE, winctr, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 85747, lBasePriceCentral, False)
            End If

        Next
    End Sub

#End Region

#End Region

End Class
