' Sets a "Base Price" modifier for each window that matches any one of ten alternative rule
' blocks, using a price looked up from a width-by-height table. For every window index the code
' pairs that window's price-mod container, window info and grille info by the same index and looks
' for the window set holding the window. It then tests the rule blocks in order until one holds.
' Each block requires shape 12 and series 37 and combines custom conditions that are cached on the
' window info, so a later block reuses answers an earlier block already fetched. The first five
' blocks also exclude four performance answers, while the last five instead require the
' loose-frame condition.
Imports WeltaRia.PKLibrary.GeneratedScript_Pricing

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Script"
    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos must each hold
    ''' at least iWindowCount entries, or the indexing throws; a count of zero does nothing. Only
    ''' the "Base Price" value and pricing history of matching windows are changed. The only other
    ''' side effect is the cached CF_/CFNotSet_ flags on each window info.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S26(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        'declare scripting level variables
        Dim pbUnitPriceMod As PriceModContainer
        ' Set by the window-set search below; nothing later in this method reads it.
        Dim oWin1WSInfo As WindowSetInfo_PB8 = Nothing
        Dim oWin1Info As WindowInfo_PB8
        Dim oWin1GAInfo As GrilleAppInfo_PB8
        ' Carries the result of the current rule block. A block that ends True stops all later
        ' blocks from running.
        Dim pbWinCondition As Boolean
        For iWin1Count As Integer = 0 To iWindowCount - 1
            ' The price-mod container, window info and grille info for one window share the same
            ' index, so the three arrays must be ordered alike.
            pbUnitPriceMod = m_lUnitPriceMods(iWin1Count)
            oWin1Info = lWinInfos(iWin1Count)
            oWin1GAInfo = lGaInfos(iWin1Count)
            For iWS1Count As Integer = 0 To iWindowsetCount - 1
                ' Takes the first window set whose Windows collection holds this window object,
                ' then leaves the search.
                If lWsInfos(iWS1Count).windowSet.Windows.Contains(oWin1Info.oWindow) Then
                    oWin1WSInfo = lWsInfos(iWS1Count)
                    Exit For
                End If
            Next iWS1Count

            ' Block 1, performance part. This is a plain assignment, so no result carries over
            ' from the previous window. The answer must differ from all four excluded performance
            ' strings and the performance question must be visible. IsVisible is repeated on each
            ' line but gives the same test each time.
            pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37 AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
            pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
            pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
            pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
            ' Nested Ifs keep the custom conditions lazy. A condition is only requested once the
            ' earlier tests of the same block have passed.
            If pbWinCondition Then
                ' A CFNotSet_ flag of True means the condition has not been fetched yet. After one
                ' CustomCondition call the result is stored in CF_ and the flag is cleared. Every
                ' later block in this method then reads the stored value without calling again.
                If oWin1Info.CFNotSet_IsCasementAwningTransom Then
                    oWin1Info.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                    oWin1Info.CFNotSet_IsCasementAwningTransom = False
                End If
                pbWinCondition = oWin1Info.CF_IsCasementAwningTransom
            End If
            If pbWinCondition Then
                If oWin1Info.CFNotSet_IsLooseGlass Then
                    oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                    oWin1Info.CFNotSet_IsLooseGlass = False
                End If
                ' The loose-glass condition must be False for this block to hold, which is why its
                ' cached value is negated.
                pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
            End If
            If pbWinCondition Then
                If oWin1Info.CFNotSet_IsStandardRoundTop Then
                    oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                    oWin1Info.CFNotSet_IsStandardRoundTop = False
                End If
                pbWinCondition = oWin1Info.CF_IsStandardRoundTop
            End If

            ' Block 2 runs only if block 1 failed. It uses the same four exclusions in a different
            ' order, which gives the same test. Its custom conditions are loose glass absent,
            ' standard round top and swinging door transom.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37 AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                If pbWinCondition Then
                    ' If block 1 got as far as loose glass, this reads the value cached there
                    ' instead of calling CustomCondition again.
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
                ' The swinging-door-transom condition is only fetched here, after loose glass and
                ' standard round top have already passed for this window.
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsSwingingDoorTransom Then
                        oWin1Info.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsSwingingDoorTransom
                End If
            End If

            ' Block 3 repeats the performance exclusions. It needs loose glass absent, sliding
            ' door transom and standard round top.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37 AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsSlidingDoorTransom Then
                        oWin1Info.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsSlidingDoorTransom
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            ' Block 4 repeats the performance exclusions. It needs loose glass absent, single hung
            ' transom and standard round top.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37 AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsSingleHungTransom Then
                        oWin1Info.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsSingleHungTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsSingleHungTransom
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            ' Block 5 repeats the performance exclusions. Unlike blocks 2 to 4, it checks double
            ' hung transom before loose glass and standard round top, so IsDoubleHungTransom is
            ' fetched first.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37 AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                pbWinCondition = pbWinCondition AndAlso oWin1Info.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWin1Info.Q26_Performance_Performance)
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsDoubleHungTransom Then
                        oWin1Info.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsDoubleHungTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsDoubleHungTransom
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            ' Block 6 drops the performance exclusions and asks only for shape 12 and series 37.
            ' In their place it requires the loose-frame condition. Example: take shape 12, series
            ' 37, answer "High Velocity Hurricane Zone", casement awning transom True, loose frame
            ' True, loose glass False and standard round top True. Blocks 1 to 5 fail on their
            ' first line, and this block then holds.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsCasementAwningTransom Then
                        oWin1Info.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsCasementAwningTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsCasementAwningTransom
                End If
                If pbWinCondition Then
                    ' Loose frame is fetched only by blocks 6 to 10. A window that already matched
                    ' in blocks 1 to 5 never triggers this call.
                    If oWin1Info.CFNotSet_IsLooseFrame Then
                        oWin1Info.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseFrame = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsLooseFrame
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            ' Block 7 needs loose frame, loose glass absent, standard round top and swinging door
            ' transom, with no performance test.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseFrame Then
                        oWin1Info.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseFrame = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsLooseFrame
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsSwingingDoorTransom Then
                        oWin1Info.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsSwingingDoorTransom
                End If
            End If

            ' Block 8 needs loose frame, loose glass absent, sliding door transom and standard
            ' round top, with no performance test.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseFrame Then
                        oWin1Info.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseFrame = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsLooseFrame
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsSlidingDoorTransom Then
                        oWin1Info.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsSlidingDoorTransom
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            ' Block 9 needs loose frame, loose glass absent, single hung transom and standard
            ' round top, with no performance test.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseFrame Then
                        oWin1Info.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseFrame = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsLooseFrame
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsSingleHungTransom Then
                        oWin1Info.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsSingleHungTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsSingleHungTransom
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            ' Block 10 is the last alternative. It needs double hung transom, loose frame, loose
            ' glass absent and standard round top, with no performance test. If it fails,
            ' pbWinCondition stays False and the window gets no base price here.
            If Not (pbWinCondition) Then
                pbWinCondition = oWin1Info.iShape = CType(12, WeltaRia.WindowTypes) AndAlso oWin1Info.iSeriesID = 37
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsDoubleHungTransom Then
                        oWin1Info.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsDoubleHungTransom = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsDoubleHungTransom
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseFrame Then
                        oWin1Info.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseFrame = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsLooseFrame
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsLooseGlass Then
                        oWin1Info.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsLooseGlass = False
                    End If
                    pbWinCondition = Not (oWin1Info.CF_IsLooseGlass)
                End If
                If pbWinCondition Then
                    If oWin1Info.CFNotSet_IsStandardRoundTop Then
                        oWin1Info.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pbUnitPriceMod, m_iPriceBookID))
                        oWin1Info.CFNotSet_IsStandardRoundTop = False
                    End If
                    pbWinCondition = oWin1Info.CF_IsStandardRoundTop
                End If
            End If

            'Performance Window Condition: 26.Performance DependentParams: Window, GrilleAppInfo, PriceModContainer
            If pbWinCondition Then
                ' Looks up the price by the containing unit's width and height in the named
                ' base-price table. A Single is returned, so the value is held with single
                ' precision.
                Dim dBasePriceValue As Single = DimensionalLookup(pbUnitPriceMod.ContainingUnit, Nothing, DimensionSets.WidthByHeight, False, CType(1, WeltaRia.Data.RoundFirst), "WindquestTransomHalfCircleBasePrices NI-EP", 0)
                ' Keeps the looked-up value so the history entry can record the original price
                ' next to the applied one. Here both are equal because nothing changes the price
                ' in between.
                Dim dOriginalBasePrice As Single = dBasePriceValue
                ' Writes the looked-up price into this window's container under "Base Price". Any
                ' earlier value for that name on the container is replaced by whatever
                ' SetPriceModValue does.
                pbUnitPriceMod.SetPriceModValue("Base Price", dBasePriceValue)

                ' Records the assignment ("=") for this window index, with the applied and
                ' original prices. The -1 arguments and 87964 are passed as fixed values.
                AddPricingHistory("Base Price", dBasePriceValue, iWin1Count, -1, -1, -1, "=", 87964, dOriginalBasePrice, False)
            End If

        Next iWin1Count
    End Sub
#End Region

End Class
