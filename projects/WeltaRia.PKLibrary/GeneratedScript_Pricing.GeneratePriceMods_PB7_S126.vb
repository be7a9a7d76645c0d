' Walks each window unit and runs seven rule groups, in a fixed order, that decide whether to
' apply a dimensional price lookup to that unit's price-mod container. Each group builds a Boolean
' from plain unit fields and from custom conditions that are cached on the unit. Alternative paths
' within a group are tried only while the earlier ones have failed. On a match the group reads a
' table by the unit's length and width: four groups add the result onto "Base Price" and three
' overwrite "Insulated Glass Deduct". Each applied change is logged through AddPricingHistory with
' the window index and a rule number from 86301 to 86307, and the cached CF_ values stay on the
' WindowInfo_PB7 objects after the method returns.
Imports WeltaRia.Data
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Pricing"
    ''' <summary>
    ''' Index i links m_lUnitPriceMods, lWinInfos and lGaInfos, so each must hold at least
    ''' iWindowCount entries in the same window order, and lWsInfos must hold at least
    ''' iWindowsetCount entries. With iWindowCount of zero the loop body never runs and nothing is
    ''' priced or logged. Only the window arrays, the window sets, m_lUnitPriceMods and
    ''' m_iPriceBookID are read. Results go into the per-unit PriceModContainer and the pricing
    ''' history.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S126(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
                                ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
                                ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' dBaseBaseCost keeps the raw table value so the history can record it next to dBaseCost,
        ' which is the value actually written. For the adding rules the two differ, because
        ' dBaseCost also includes the earlier Base Price. Both are Single, so table values and the
        ' Base Price sum carry Single precision.
        Dim dBaseCost, dBaseBaseCost As Single
        Dim oGA As GrilleAppInfo_PB7
        ' bDoIt holds the verdict of the rule group being evaluated. Each group assigns it fresh
        ' at its first test, so an earlier group's outcome never carries into the next group.
        Dim bDoIt As Boolean
        Dim oCurrentPriceMod As PriceModContainer
        Dim oCurrUnit As WindowInfo_PB7
        ' Declared outside the window loop and not reset per window. If no window set contains the
        ' current window, it keeps the set found for an earlier window, or Nothing when there was
        ' none.
        Dim oCurrWindowSet As WindowSetInfo_PB7 = Nothing
        'Window Counts assuming there is only 1 glass per Window
        For i As Integer = 0 To iWindowCount - 1
            'WRAP: BLUE
            oCurrentPriceMod = CType(m_lUnitPriceMods(i), PriceModContainer)
            'WRAP: GREEN
            oCurrUnit = lWinInfos(i)
            oGA = lGaInfos(i)
            'GET WINDOWSET
            For j As Integer = 0 To iWindowsetCount - 1
                ' The search stops at the first set whose Windows collection contains this unit's
                ' window. If a window is listed in two sets, the lower index in lWsInfos wins. For
                ' example, a window in sets 1 and 3 resolves to lWsInfos(1).
                If (lWsInfos(j).windowSet.Windows.Contains(oCurrUnit.oWindow)) Then
                    oCurrWindowSet = lWsInfos(j)
                    Exit For
                End If
            Next j

            'BEGIN WRAP
            bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 4 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bDoIt Then
                ' Lazy cache: CFNotSet_IsImpact starts out meaning "not yet computed". The first
                ' test that needs the value calls CustomCondition once, stores the answer in
                ' CF_IsImpact and clears the flag. Every later test in this method then reuses the
                ' stored value instead of calling CustomCondition again. The same pattern guards
                ' each CF_ value below.
                If oCurrUnit.CFNotSet_IsImpact Then
                    oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsImpact = False
                End If
                ' Rule 86301 is for units that are not impact. Because every path of this rule
                ' needs CF_IsImpact False, and rules 86302 and 86303 need it True from the same
                ' cached value, 86301 cannot fire together with either of those for one unit.
                bDoIt = Not oCurrUnit.CF_IsImpact
            End If
            ' Each later test runs only when all earlier ones passed. A unit that fails here never
            ' has IsLooseFrame evaluated in this step, and its CFNotSet flag stays set for a later
            ' group to fill in.
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrame Then
                    oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrame = False
                End If
                ' Unlike the impact test, this one keeps the condition as is: path one needs the
                ' unit to be a loose frame.
                bDoIt = oCurrUnit.CF_IsLooseFrame
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                ' A KVW pocket replacement unit is excluded from this path. The same exclusion
                ' ends every path in all seven rule groups.
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:GREEN-LINE: 4, 11, 14, 15, 16, 17, 18
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 11 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseFrame Then
                        oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseFrame = False
                    End If
                    bDoIt = oCurrUnit.CF_IsLooseFrame
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP:ORANGE-LINE: 4, 11, 14, 15, 16, 17, 18
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 9 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseFrame Then
                        oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseFrame = False
                    End If
                    bDoIt = oCurrUnit.CF_IsLooseFrame
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP:BROWN-LINE: 4, 11, 14, 15, 16, 17, 18
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 4 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' AndAlso short-circuits, so IsVisible on the glass question is called only when
                ' the product test and the "No Glass" answer both hold. The answer alone is not
                ' enough: the glass question must also be visible.
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    ' These paths check only impact and KVW pocket replacement. A no-glass unit
                    ' qualifies whether or not it is a loose frame.
                    bDoIt = Not oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP:CYAN-LINE: 4, 11, 23
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 11 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP:MINT-LINE: 4, 11, 23
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 9 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP:APRICOT-LINE: 4, 11, 23
            End If
            ' Reached when any of the six paths matched. Only one lookup is applied however many
            ' paths could have matched, because later paths are skipped once bDoIt is True.
            If bDoIt Then
                'WRAP: GREEN (142)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Length, "WindquestStudioInsDeduct-NonImpact", 0)
                dBaseCost = dBaseBaseCost
                ' Accumulates rather than replaces. If Base Price already holds 500 and the table
                ' returns 35, Base Price becomes 535. An earlier rule's addition is therefore
                ' kept, and the order of the adding rules decides the running totals shown in the
                ' history.
                dBaseCost = dBaseCost + oCurrentPriceMod.GetPriceModValue("Base Price")
                oCurrentPriceMod.SetPriceModValue("Base Price", dBaseCost)
                ' Logs the new Base Price total, the window index i, the "+" operator, rule number
                ' 86301 and the raw table value. From the history the earlier total can be
                ' recovered as the total minus the raw value.
                Call AddPricingHistory("Base Price", dBaseCost, i, -1, -1, -1, "+", 86301, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If


            'BEGIN WRAP
            bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 4 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsImpact Then
                    oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsImpact = False
                End If
                ' Here the unit must be impact, the opposite of rule 86301. For a unit that failed
                ' the size or product test in 86301, this may be the first time IsImpact is
                ' computed.
                bDoIt = oCurrUnit.CF_IsImpact
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrameOrSash Then
                    oCurrUnit.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Excludes units that are loose frame or loose sash, using its own cached
                ' condition, separate from IsLooseFrame.
                bDoIt = Not oCurrUnit.CF_IsLooseFrameOrSash
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseGlass Then
                    oCurrUnit.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseGlass = False
                End If
                ' Also excludes loose-glass units. The three exclusions together leave impact
                ' units with fixed glass in a complete frame and sash.
                bDoIt = Not oCurrUnit.CF_IsLooseGlass
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:ROSE-LINE: 4, 11, 23
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 9 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseFrameOrSash Then
                        oCurrUnit.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsLooseFrameOrSash
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseGlass Then
                        oCurrUnit.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseGlass = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsLooseGlass
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 11 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseFrameOrSash Then
                        oCurrUnit.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsLooseFrameOrSash
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseGlass Then
                        oCurrUnit.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseGlass = False
                    End If
                    bDoIt = Not oCurrUnit.CF_IsLooseGlass
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            ' Rule 86302 sets its own price-mod value rather than touching Base Price.
            If bDoIt Then
                'WRAP: GREEN (166)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Length, "WindquestStudioInsDeduct-Impact", 0)
                dBaseCost = dBaseBaseCost
                ' Overwrites any earlier "Insulated Glass Deduct". If the table returns 42, the
                ' stored value is 42 whatever it held before.
                oCurrentPriceMod.SetPriceModValue("Insulated Glass Deduct", dBaseCost)
                ' Logged with "=" to mark a replacement. dBaseCost and dBaseBaseCost are equal
                ' here, so both value arguments match.
                Call AddPricingHistory("Insulated Glass Deduct", dBaseCost, i, -1, -1, -1, "=", 86302, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If


            'BEGIN WRAP
            bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 4 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsImpact Then
                    oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsImpact = False
                End If
                ' Needs impact True, so for one unit this rule and 86301 are exclusive.
                bDoIt = oCurrUnit.CF_IsImpact
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrame Then
                    oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frame is required here, whereas rule 86302 excluded loose frame or sash
                ' through a separate cached condition.
                bDoIt = oCurrUnit.CF_IsLooseFrame
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:YELLOW-LINE: 4, 11, 14, 15, 16, 17, 18
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 9 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseFrame Then
                        oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseFrame = False
                    End If
                    bDoIt = oCurrUnit.CF_IsLooseFrame
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 11 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseFrame Then
                        oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseFrame = False
                    End If
                    bDoIt = oCurrUnit.CF_IsLooseFrame
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 4 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    ' Each path of this rule needs impact True.
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 9 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' Base type 9 no-glass path.
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iPType = 1 AndAlso oCurrUnit.iBasePType = 11 AndAlso oCurrUnit.iSeriesID = 37 AndAlso (oCurrUnit.iPConf <> ProductConfigurations.Wall) AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' Base type 11 no-glass path, the last chance for rule 86303.
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsImpact Then
                        oCurrUnit.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsImpact = False
                    End If
                    bDoIt = oCurrUnit.CF_IsImpact
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            ' Any matching path of rule 86303 leads to this single addition.
            If bDoIt Then
                'WRAP: GREEN (170)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Length, "WindquestStudioInsDeduct-Impact", 0)
                dBaseCost = dBaseBaseCost
                ' Added to whatever Base Price holds at this point.
                dBaseCost = dBaseCost + oCurrentPriceMod.GetPriceModValue("Base Price")
                oCurrentPriceMod.SetPriceModValue("Base Price", dBaseCost)
                ' Logged as "+" with rule number 86303.
                Call AddPricingHistory("Base Price", dBaseCost, i, -1, -1, -1, "+", 86303, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If


            'BEGIN WRAP
            bDoIt = (oCurrUnit.iSeriesID = 32 AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Insulated glass with a visible glass question is required before any custom
            ' condition is evaluated.
            bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsDoubleSlider Then
                    oCurrUnit.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsDoubleSlider = False
                End If
                ' Restricted to double-slider units through the cached IsDoubleSlider condition.
                bDoIt = oCurrUnit.CF_IsDoubleSlider
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrameOrSash Then
                    oCurrUnit.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Loose frame or sash and loose glass are excluded, as in rule 86302.
                bDoIt = Not oCurrUnit.CF_IsLooseFrameOrSash
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseGlass Then
                    oCurrUnit.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseGlass = False
                End If
                bDoIt = Not oCurrUnit.CF_IsLooseGlass
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:VIOLET-LINE: 11, 27
            If bDoIt Then
                'WRAP: GREEN (174)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Length, "LatitudeDSLInsDeduct", 0)
                dBaseCost = dBaseBaseCost
                ' Overwrites the deduct value. Rules 86304 and 86306 both write this key. If both
                ' matched one unit, the 86306 value would remain, since it runs later, and both
                ' writes would appear in the history.
                oCurrentPriceMod.SetPriceModValue("Insulated Glass Deduct", dBaseCost)
                ' Logged as "=" with rule number 86304.
                Call AddPricingHistory("Insulated Glass Deduct", dBaseCost, i, -1, -1, -1, "=", 86304, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If


            'BEGIN WRAP
            bDoIt = (oCurrUnit.iSeriesID = 32 AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsDoubleSlider Then
                    oCurrUnit.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsDoubleSlider = False
                End If
                bDoIt = oCurrUnit.CF_IsDoubleSlider
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrame Then
                    oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frame is required, not excluded, on this path.
                bDoIt = oCurrUnit.CF_IsLooseFrame
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:R-LINE: 14, 16, 21, 27
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iSeriesID = 32 AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' Alternative path, tried only when path one failed: insulated, visible glass on a
                ' double slider that is a loose sash.
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsDoubleSlider Then
                        oCurrUnit.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsDoubleSlider = False
                    End If
                    bDoIt = oCurrUnit.CF_IsDoubleSlider
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseSash Then
                        oCurrUnit.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseSash = False
                    End If
                    ' IsLooseSash is cached separately from IsLooseFrameOrSash, so both may end up
                    ' computed for the same unit.
                    bDoIt = oCurrUnit.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            ' Either path of rule 86305 leads to one addition.
            If bDoIt Then
                'WRAP: GREEN (178)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Length, "LatitudeDSLInsDeduct", 0)
                dBaseCost = dBaseBaseCost
                ' Added to the running Base Price. If 86301 or 86303 had already added for the
                ' unit, that sum would be kept, but those rules need series 37, so for a series 32
                ' unit only 86305 and 86307 add.
                dBaseCost = dBaseCost + oCurrentPriceMod.GetPriceModValue("Base Price")
                oCurrentPriceMod.SetPriceModValue("Base Price", dBaseCost)
                ' Logged as "+" with rule number 86305.
                Call AddPricingHistory("Base Price", dBaseCost, i, -1, -1, -1, "+", 86305, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If


            'BEGIN WRAP
            bDoIt = (oCurrUnit.iSeriesID = 32 AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrameOrSash Then
                    oCurrUnit.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The exclusions are tested before IsSingleHung. For a loose unit, IsSingleHung is
                ' therefore left unevaluated here.
                bDoIt = Not oCurrUnit.CF_IsLooseFrameOrSash
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseGlass Then
                    oCurrUnit.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseGlass = False
                End If
                bDoIt = Not oCurrUnit.CF_IsLooseGlass
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsSingleHung Then
                    oCurrUnit.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsSingleHung = False
                End If
                ' Single hung is required. No test of IsDoubleSlider is made.
                bDoIt = oCurrUnit.CF_IsSingleHung
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:SLATE-LINE: 11, 20, 25, 27
            If bDoIt Then
                'WRAP: GREEN (182)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Width, "LatitudeSHInsDeduct", 0)
                dBaseCost = dBaseBaseCost
                ' Overwrites the deduct value, replacing any value rule 86304 stored for the same
                ' unit.
                oCurrentPriceMod.SetPriceModValue("Insulated Glass Deduct", dBaseCost)
                ' Logged as "=" with rule number 86306.
                Call AddPricingHistory("Insulated Glass Deduct", dBaseCost, i, -1, -1, -1, "=", 86306, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If


            'BEGIN WRAP
            bDoIt = (oCurrUnit.iSeriesID = 32 AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsLooseFrame Then
                    oCurrUnit.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsLooseFrame = False
                End If
                bDoIt = oCurrUnit.CF_IsLooseFrame
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_IsSingleHung Then
                    oCurrUnit.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_IsSingleHung = False
                End If
                ' A cached value from rule 86306 is reused here if that rule reached the
                ' single-hung test.
                bDoIt = oCurrUnit.CF_IsSingleHung
            End If
            If bDoIt Then
                If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                    oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                    oCurrUnit.CFNotSet_KVWPocketReplacement = False
                End If
                bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
            End If
            'END WRAP:RED-LINE: 16, 20, 27
            If Not bDoIt Then
                'BEGIN WRAP
                bDoIt = (oCurrUnit.iSeriesID = 32 AndAlso oCurrUnit.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bDoIt = bDoIt AndAlso (oCurrUnit.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oCurrUnit.Q23_Glass_Glass))
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsLooseSash Then
                        oCurrUnit.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsLooseSash = False
                    End If
                    ' Loose sash is required here, which is the case rule 86306 excluded.
                    bDoIt = oCurrUnit.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_IsSingleHung Then
                        oCurrUnit.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_IsSingleHung = False
                    End If
                    bDoIt = oCurrUnit.CF_IsSingleHung
                End If
                If bDoIt Then
                    If oCurrUnit.CFNotSet_KVWPocketReplacement Then
                        oCurrUnit.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oCurrentPriceMod, m_iPriceBookID))
                        oCurrUnit.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDoIt = Not oCurrUnit.CF_KVWPocketReplacement
                End If
                'END WRAP
            End If
            ' Either path of rule 86307 leads to one addition.
            If bDoIt Then
                'WRAP: GREEN (186)
                'MODIFY PRICE
                'MATCHED LSTSTUDIOINSDEDUCTIONSIMPER--LatitudeStationaryPriceBook-IMPERIAL--AllSeries

                ''''' THIS LOOKUP POP'D DUE TO DIMENSIONAL LOOKUP W/ GLASS PRICING SPANNING FROM PCG TO PROD/COMP. FOR EXAMPLE LOOSEGLASSDED-INGLAS.

                dBaseBaseCost = DimensionalLookup(oCurrentPriceMod.ContainingUnit, Nothing, DimensionSets.LengthWidth, False, RoundFirst.Width, "LatitudeSHInsDeduct", 0)
                dBaseCost = dBaseBaseCost
                ' Adds to Base Price. For a series 32 unit that matched both 86305 and 86307, Base
                ' Price would grow by both table values. For example, 500 plus 20 plus 15 gives
                ' 535.
                dBaseCost = dBaseCost + oCurrentPriceMod.GetPriceModValue("Base Price")
                oCurrentPriceMod.SetPriceModValue("Base Price", dBaseCost)
                ' Logged as "+" with rule number 86307. This is the last change made for window i
                ' before the loop moves to the next unit.
                Call AddPricingHistory("Base Price", dBaseCost, i, -1, -1, -1, "+", 86307, dBaseBaseCost, False)
                'MATCHED LSTSTUDIOINSDEDUCTIONSMETR--LatitudeStationaryPriceBook-METRIC--AllSeries

                '********** no changes made for this price mod **********


            End If

        Next i
    End Sub 'GeneratePriceMods_PB7_S126
#End Region

End Class
