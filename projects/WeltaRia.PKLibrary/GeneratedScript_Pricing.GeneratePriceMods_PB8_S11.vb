' Sets the "Base Price" price modifier for each window unit in series 32 by running sixteen
' condition blocks in a fixed order, tagged with condition expression ids 87900 to 87915. For each
' window index, the price-mod container, window info and grille info are taken from parallel
' collections at that same index. Each block checks plain window fields first and then custom
' conditions; each custom condition is computed at most once per window and cached on the window
' info through CF_/CFNotSet_ field pairs. A matching block either replaces Base Price with a
' looked-up value or, in block 87907, scales it, and every change is logged through
' AddPricingHistory. Blocks run in order and most of them overwrite, so the last block that
' matches sets the final price.
Imports WeltaRia.Data
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.AVSAWrapping

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " PB8_S11 Pricing "

#Region " GeneratePriceMods_PB8_S11 "

    ''' <summary>
    ''' Only iWindowCount and iWindowsetCount bound the loops, so m_lUnitPriceMods, lWinInfos and
    ''' lGaInfos need at least iWindowCount entries, and lWsInfos needs at least iWindowsetCount, or
    ''' the indexing fails. Every block requires iSeriesID = 32 and a false IsLooseGlass, so a
    ''' window outside series 32, or one whose IsLooseGlass is true, leaves this method without any
    ''' Base Price change. Blocks that replace the price use only data from lookups, so running the
    ''' method twice on the same window gives the same replacements.
    ''' </summary>
    <JitInPKCaching()> _
        Private Sub GeneratePriceMods_PB8_S11(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, _
                                ByVal iWindowsetCount As Integer, _
                                ByVal oWrap As AVSAWrapping, _
                                ByVal wrapProps As WrapInfo_PB8, _
                                ByVal lWsInfos() As WindowSetInfo_PB8, _
                                ByVal lMullInfos() As MullInfo_PB8, _
                                ByVal lWinInfos() As WindowInfo_PB8, _
                                ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                ByVal lGlassInfos()() As GlassInfo_PB8, _
                                ByVal lSlabInfos()() As SlabInfo_PB8, _
                                ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' dValue is the amount written to Base Price. dBaseValue is the figure passed to the
        ' pricing history: the raw lookup result for replacing blocks, or the 1.5 factor for the
        ' scaling block. Both are Single, so lookup results are held at single precision.
        Dim dValue, dBaseValue As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        Dim sValue, sValue2, sValue3 As String
        Dim bCondition As Boolean
        ' The container for each window comes from m_lUnitPriceMods at the window index. Its
        ' ContainingUnit is the source of dimensions for the dimensional lookups, and it is also
        ' the context passed to every custom condition and custom value.
        Dim oMod As NonCS_Pricing.PriceModContainer
        Dim oWin As WindowInfo_PB8
        Dim oWs As WindowSetInfo_PB8
        oWs = Nothing
        ' One pass per window. iWin indexes all the per-window arrays and is also passed to
        ' AddPricingHistory, so each history entry points back to its window.
        For iWin As Integer = 0 To iWindowCount - 1
            oMod = Me.m_lUnitPriceMods(iWin)
            oWin = lWinInfos(iWin)
            oGaInfo = lGaInfos(iWin)
            ' Linear search for the window set that holds this window's oWindow. Exit For stops at
            ' the first set found, so if a window were listed in two sets, the lower index would
            ' win.
            For iWs As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(iWs)
                    Exit For
                End If
            Next

            ' Block 87900 matches only when all four tests pass: series 32, IsKlearVue true,
            ' IsLooseGlass false and IsSingleHungStudio true. Each custom test runs only if the
            ' test before it left bCondition true, so the cheap field comparison goes first and
            ' spares the custom calls for windows of other series.
            bCondition = (oWin.iSeriesID = 32) 'Condition Expression Id = 87900
            If bCondition Then
                ' Lazy cache: a true CFNotSet_ flag means the condition has not yet been evaluated
                ' for this window. The result is stored in the CF_ field, then the flag is
                ' cleared, so any later block that needs the same condition reads the stored
                ' answer instead of calling CustomCondition again. Setting the value before
                ' clearing the flag keeps the cached pair consistent.
                If oWin.CFNotSet_IsKlearVue Then
                    oWin.CF_IsKlearVue = Me.CustomCondition("IsKlearVue", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsKlearVue = False
                End If
                bCondition = oWin.CF_IsKlearVue
            End If
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                ' IsLooseGlass is inverted in every block. A window whose IsLooseGlass is true
                ' therefore fails every block, and its Base Price is left as it was before this
                ' method.
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsSingleHungStudio Then
                    oWin.CF_IsSingleHungStudio = Me.CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungStudio = False
                End If
                bCondition = oWin.CF_IsSingleHungStudio
            End If
            If bCondition Then
                ' The price list lookup uses the nominal size answer text as its key, with a fixed
                ' "0" argument and an empty second key. A different spelling of the size text
                ' would be a different key.
                sValue = oWin.QV17_Unit_NominalSizeAnswer 'Source = Q 17  Unit  NominalSize
                sValue2 = String.Empty
                sValue3 = "Latitude Klear-Vue SH Base Prices" 'Source = PriceListName
                dValue = Me.DataAccess.LookupPricingAttr(sValue3, "0", sValue, sValue2, Me.m_iPriceBookID)
                ' No rounding follows this lookup, so the base value and the applied value logged
                ' in the history are the same number.
                dBaseValue = dValue
                ' SetPriceModValue replaces the current Base Price rather than adding to it, so a
                ' later block that also matches this window will overwrite this value.
                oMod.SetPriceModValue("Base Price", dValue)
                ' The "=" operator marks a replacement in the history. 87900 links the entry to
                ' this block's condition, and dBaseValue carries the raw figure.
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87900, dBaseValue, False)
            End If

            ' Block 87901 is an OR of two alternatives. The first is double hung, not "Oversized",
            ' not loose glass and UseStandardVinylBasePrice. The second is double hung bay and not
            ' loose glass. The second alternative does not test the nominal size, so an oversized
            ' bay unit still qualifies.
            bCondition = (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer <> "Oversized") 'Condition Expression Id = 87901
            If bCondition Then
                If oWin.CFNotSet_IsDoubleHung Then
                    oWin.CF_IsDoubleHung = Me.CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsDoubleHung = False
                End If
                bCondition = oWin.CF_IsDoubleHung
            End If
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_UseStandardVinylBasePrice Then
                    oWin.CF_UseStandardVinylBasePrice = Me.CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWin.CF_UseStandardVinylBasePrice
            End If
            ' bCondition is false here only if the first alternative failed. The second
            ' alternative is then tested from scratch. For example, a series 32 double hung unit
            ' with UseStandardVinylBasePrice false falls through to the bay test.
            If Not bCondition Then
                bCondition = (oWin.iSeriesID = 32)
                If bCondition Then
                    If oWin.CFNotSet_IsDoubleHungBay Then
                        oWin.CF_IsDoubleHungBay = Me.CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungBay = False
                    End If
                    bCondition = oWin.CF_IsDoubleHungBay
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        ' If the first alternative had already reached the loose glass test, its
                        ' answer is cached, so this check reads the stored value without calling
                        ' CustomCondition again.
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
            End If
            If bCondition Then
                ' Unlike the price-list blocks, this price comes from the unit's own dimensions
                ' under the default dimension set, looked up in the LatitudeDHBasePrices table.
                ' The nominal size text plays no part in this lookup.
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeDHBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87901, dBaseValue, False)
            End If

            ' Block 87902 casts the stored integer type codes to ProductTypes before comparing. It
            ' requires a four-wide patio door built on a double hung base in series 32, and it
            ' prices from a price list keyed by nominal size.
            bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.PatioDoor4Wide) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) 'Condition Expression Id = 87902
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                sValue = oWin.QV17_Unit_NominalSizeAnswer 'Source = Q 17  Unit  NominalSize
                sValue2 = String.Empty
                sValue3 = "Latitude Sliding Patio Base Prices 4Wide" 'Source = PriceListName
                dValue = Me.DataAccess.LookupPricingAttr(sValue3, "0", sValue, sValue2, Me.m_iPriceBookID)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87902, dBaseValue, False)
            End If

            ' Blocks 87903 and 87904 test the same product, base type and series and split on the
            ' nominal size. "Oversized" goes to 87904's custom value; every other answer goes to
            ' this dimensional table. At most one of the two can match a given window.
            bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.PatioDoor) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer <> "Oversized") 'Condition Expression Id = 87903
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeSPBasePricesSdlt", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87903, dBaseValue, False)
            End If

            bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.PatioDoor) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "Oversized") 'Condition Expression Id = 87904
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                ' The custom value is taken unrounded into dBaseValue and then rounded, so the
                ' history keeps both figures. For example, if the custom value returned 412.37,
                ' the history would record 412.37 as the base value and the rounded figure as the
                ' applied price.
                dValue = Me.CustomValue("ReturnOversizedVinylSLPatioPrice", New CustomPricingValueParam(oMod, Me.m_iPriceBookID))
                dBaseValue = dValue
                dValue = Me.Round(dValue, 1, RoundingDirections.NearestRound)
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87904, dBaseValue, False)
            End If

            ' Block 87905 requires a double hung product on a double hung base with iCustomSizing
            ' = 1. It shares its table, LatitudeSPBasePrices2StdSize, with block 87906.
            bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 1) 'Condition Expression Id = 87905
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeSPBasePrices2StdSize", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87905, dBaseValue, False)
            End If

            ' Block 87906 covers iCustomSizing values 2, 3 and 4 as three OR'd alternatives.
            ' Together with 87905, sizings 1 to 4 all price from the same table and differ only in
            ' the condition id written to the history.
            bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 2) 'Condition Expression Id = 87906
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            ' The alternatives repeat the same product, base type and series tests, and only the
            ' sizing value changes. Once one alternative succeeds, bCondition stays true and the
            ' remaining alternatives are skipped.
            If Not bCondition Then
                bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 3)
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
            End If
            If Not bCondition Then
                bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 4)
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeSPBasePrices2StdSize", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87906, dBaseValue, False)
            End If

            ' Block 87907 narrows block 87905's case to one nominal size. Every test in 87905
            ' appears here as well, so whenever 87907 matches, 87905 has already set Base Price
            ' earlier in the same pass.
            bCondition = (CType(oWin.iPType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (CType(oWin.iBasePType, ProductTypes) = ProductTypes.DoubleHung) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 1) AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "6-6 (Remod)x6-11 (Remod)") 'Condition Expression Id = 87907
            ' These glass checks are appended with AndAlso, so IsVisible on the glass question
            ' runs only when the earlier tests passed. The block also requires the glass answer to
            ' differ from "Solar Low-E".
            bCondition = bCondition AndAlso (oWin.QV23_Glass_GlassAnswer <> "Solar Low-E") AndAlso (IsVisible(oWin.Q23_Glass_Glass))
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            ' This block scales the price instead of replacing it. The factor builds up as 0 + 1.5
            ' = 1.5, which is stored as the history base value and then multiplied by the current
            ' Base Price. For example, a Base Price of 240 from block 87905 becomes 360 before
            ' rounding. The history logs it with operator "x". The block must stay after 87905, or
            ' it would scale a different value.
            If bCondition Then
                dValue = 0.0
                dValue += 1.5
                dBaseValue = dValue
                dValue *= oMod.GetPriceModValue("Base Price")
                dValue = Me.Round(dValue, 1, RoundingDirections.NearestRound)
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "x", 87907, dBaseValue, False)
            End If

            ' Block 87908 requires a unit that is not "Oversized", not loose glass, a sliding door
            ' transom and, inverted here, not a standard round top. Block 87913 requires
            ' IsStandardRoundTop to be true, so these two blocks never both match the same window.
            bCondition = (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer <> "Oversized") 'Condition Expression Id = 87908
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsSlidingDoorTransom Then
                    oWin.CF_IsSlidingDoorTransom = Me.CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCondition = oWin.CF_IsSlidingDoorTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = Not oWin.CF_IsStandardRoundTop
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeSPTransomBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87908, dBaseValue, False)
            End If

            ' Blocks 87909 and 87910 share the same leading tests: half-circle double hung shape,
            ' series 32 and iCustomSizing = 1. They then split on IsDoubleHungTransom versus
            ' IsSingleHungTransom. If both conditions held, 87910 runs later and its value would
            ' stand.
            bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.DoubleHungHalfCircle) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 1) 'Condition Expression Id = 87909
            If bCondition Then
                If oWin.CFNotSet_IsDoubleHungTransom Then
                    oWin.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsDoubleHungTransom = False
                End If
                bCondition = oWin.CF_IsDoubleHungTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                ' This block, 87910 and 87913 pass RoundFirst.StandardRoundingFirstRound, while
                ' the other dimensional lookups here pass StandardRoundingFirstRounds.
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRound, "Latitude DHT Octagon Base Price", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87909, dBaseValue, False)
            End If

            ' The order of the custom tests differs from 87909, with loose glass checked first.
            ' All the tests are ANDed, so the order changes only which CustomCondition calls are
            ' made, not the outcome.
            bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.DoubleHungHalfCircle) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.iCustomSizing = 1) 'Condition Expression Id = 87910
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsSingleHungTransom Then
                    oWin.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungTransom = False
                End If
                bCondition = oWin.CF_IsSingleHungTransom
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRound, "Latitude SHT Octagon Base Price", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87910, dBaseValue, False)
            End If

            ' Block 87911 accepts an awning shape in one of four nominal sizes. Each size is its
            ' own alternative that repeats the IsCasementAwningTransom, not loose glass and
            ' IsStandardRoundTop tests. The doubled quote in each literal is the VB escape for one
            ' inch mark, so the answer must end with a single " character.
            bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.Awning) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "3-0x17 1/2""") 'Condition Expression Id = 87911
            If bCondition Then
                If oWin.CFNotSet_IsCasementAwningTransom Then
                    oWin.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = oWin.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = oWin.CF_IsStandardRoundTop
            End If
            ' Each "If Not bCondition" tries the next size only after every earlier alternative
            ' failed. Because the flags are cached, the repeated custom tests are computed at most
            ' once per window, whichever alternative reaches them first.
            If Not bCondition Then
                bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.Awning) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "4-0x23 1/2""")
                If bCondition Then
                    If oWin.CFNotSet_IsCasementAwningTransom Then
                        oWin.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = oWin.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = oWin.CF_IsStandardRoundTop
                End If
            End If
            If Not bCondition Then
                bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.Awning) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "5-0x29 1/2""")
                If bCondition Then
                    If oWin.CFNotSet_IsCasementAwningTransom Then
                        oWin.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = oWin.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = oWin.CF_IsStandardRoundTop
                End If
            End If
            If Not bCondition Then
                bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.Awning) AndAlso (oWin.iSeriesID = 32) AndAlso (oWin.QV17_Unit_NominalSizeAnswer = "6-0x35 1/2""")
                If bCondition Then
                    If oWin.CFNotSet_IsCasementAwningTransom Then
                        oWin.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = oWin.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = oWin.CF_IsStandardRoundTop
                End If
            End If
            If bCondition Then
                ' All four awning sizes price from one dimensional table, so the size strings only
                ' decide eligibility, not which table row is used.
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeCS-AWHalfCircleTransomBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87911, dBaseValue, False)
            End If

            ' Block 87912 accepts either a half round or, as a second alternative, an eyebrow.
            ' Each alternative must also be not loose glass, a single hung transom and a standard
            ' round top.
            bCondition = (oWin.iSeriesID = 32) 'Condition Expression Id = 87912
            If bCondition Then
                If oWin.CFNotSet_IsHalfRound Then
                    oWin.CF_IsHalfRound = Me.CustomCondition("IsHalfRound", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsHalfRound = False
                End If
                bCondition = oWin.CF_IsHalfRound
            End If
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsSingleHungTransom Then
                    oWin.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungTransom = False
                End If
                bCondition = oWin.CF_IsSingleHungTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = oWin.CF_IsStandardRoundTop
            End If
            ' This alternative is reached when the half round path fails at any step. It repeats
            ' the remaining tests after IsEyebrow, and their cached answers are reused when the
            ' first path already evaluated them.
            If Not bCondition Then
                bCondition = (oWin.iSeriesID = 32)
                If bCondition Then
                    If oWin.CFNotSet_IsEyebrow Then
                        oWin.CF_IsEyebrow = Me.CustomCondition("IsEyebrow", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsEyebrow = False
                    End If
                    bCondition = oWin.CF_IsEyebrow
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWin.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = oWin.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If oWin.CFNotSet_IsStandardRoundTop Then
                        oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        oWin.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = oWin.CF_IsStandardRoundTop
                End If
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeSHHalfCircleTransomBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87912, dBaseValue, False)
            End If

            ' Block 87913 requires an awning shape, a sliding door transom and a standard round
            ' top. It uses the singular StandardRoundingFirstRound rounding, as 87909 and 87910
            ' do.
            bCondition = (CType(oWin.iShape, WindowTypes) = WindowTypes.Awning) AndAlso (oWin.iSeriesID = 32) 'Condition Expression Id = 87913
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsSlidingDoorTransom Then
                    oWin.CF_IsSlidingDoorTransom = Me.CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCondition = oWin.CF_IsSlidingDoorTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = oWin.CF_IsStandardRoundTop
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRound, "LatitudeSPTTransomSegmentBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87913, dBaseValue, False)
            End If

            ' Blocks 87914 and 87915 both require a quarter round that is not loose glass and has
            ' a standard round top. They differ on single hung versus double hung transom and look
            ' up the SH or DH quarter-circle table.
            bCondition = (oWin.iSeriesID = 32) 'Condition Expression Id = 87914
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsQuarterRound Then
                    oWin.CF_IsQuarterRound = Me.CustomCondition("IsQuarterRound", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsQuarterRound = False
                End If
                bCondition = oWin.CF_IsQuarterRound
            End If
            If bCondition Then
                If oWin.CFNotSet_IsSingleHungTransom Then
                    oWin.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungTransom = False
                End If
                bCondition = oWin.CF_IsSingleHungTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = oWin.CF_IsStandardRoundTop
            End If
            If bCondition Then
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeSHQuarterCircleTransomBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87914, dBaseValue, False)
            End If

            ' This is the last block, so when it matches, its value is the window's final Base
            ' Price from this method. It overwrites 87914 if a window satisfied both transom
            ' conditions.
            bCondition = (oWin.iSeriesID = 32) 'Condition Expression Id = 87915
            If bCondition Then
                If oWin.CFNotSet_IsDoubleHungTransom Then
                    oWin.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsDoubleHungTransom = False
                End If
                bCondition = oWin.CF_IsDoubleHungTransom
            End If
            If bCondition Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWin.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWin.CFNotSet_IsQuarterRound Then
                    oWin.CF_IsQuarterRound = Me.CustomCondition("IsQuarterRound", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsQuarterRound = False
                End If
                bCondition = oWin.CF_IsQuarterRound
            End If
            If bCondition Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bCondition = oWin.CF_IsStandardRoundTop
            End If
            If bCondition Then
                ' A double hung quarter-circle transom gets its price from the
                ' LatitudeDHQuarterCircleTransomBasePrices table, using the default dimension set
                ' and the plural rounding option, like most of the other lookups here.
                dValue = Me.DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.DefaultDimensions, False, WeltaRia.Data.RoundFirst.StandardRoundingFirstRounds, "LatitudeDHQuarterCircleTransomBasePrices", 0)
                dBaseValue = dValue
                oMod.SetPriceModValue("Base Price", dValue)
                Me.AddPricingHistory("Base Price", dValue, iWin, -1, _
                        WeltaRia.SubUnitTypes.Unknown, -1, "=", 87915, dBaseValue, False)
            End If
        Next
    End Sub

#End Region 'GeneratePriceMods_PB8_S11

#End Region

End Class
