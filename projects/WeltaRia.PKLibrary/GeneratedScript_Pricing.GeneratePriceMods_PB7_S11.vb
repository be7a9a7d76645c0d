' Sets the "Base Price" price modifier for each window of a unit from a fixed, ordered list of
' pricing rules, each of which requires series ID 32. For each window index the method takes that
' window's price-mod container and window info and runs every rule's condition chain in turn. On a
' match, a rule writes a price from one of four sources: a nominal-size attribute lookup, a
' width/height table, a custom value, or a multiplier on the current base price. Each write is
' logged through AddPricingHistory. Custom conditions are computed lazily and cached on the window
' info through paired CFNotSet_/CF_ fields, so a condition shared by many rules is computed at
' most once per window. Rules run top to bottom and a later match overwrites an earlier one, so
' their order is part of the pricing result.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Method: GeneratePriceMods_PB7_S11 "

    ''' <summary>
    ''' The same index iWin selects the price-mod container, the window info and the grille info.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos must therefore hold at least iWindowCount entries
    ''' in matching order, or indexing fails partway through the unit. With iWindowCount = 0 the
    ''' loop body never runs and nothing is priced. A window that matches no rule keeps whatever
    ''' Base Price its container already held and gets no history entry from this method. A window
    ''' that matches several rules ends with the value from the last one that fired.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S11(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' fUnrounded is the value stored into the price mod. fPrice is the value handed to
        ' AddPricingHistory as the step's input: the raw price before any rounding, or the 1.5
        ' factor in the multiply rule.
        Dim fPrice, fUnrounded As Single
        Dim oGaInfo As GrilleAppInfo_PB7
        Dim sSize, sAnswer, sQuestion As String
        Dim bTempBool As Boolean
        Dim oPMC As NonCS_Pricing.PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        ' Each pass prices one window; iWin is also passed to every AddPricingHistory call so each
        ' entry is attributed to that window.
        For iWin As Integer = 0 To iWindowCount - 1
            oPMC = m_lUnitPriceMods(iWin)
            oWinInfo = lWinInfos(iWin)
            oGaInfo = lGaInfos(iWin)
            ' Linear search over the window sets that stops at the first set whose Windows
            ' collection contains this window's oWindow, so if a window belongs to several sets
            ' only the first one found is taken.
            For iWs As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWs)
                    Exit For
                End If
            Next

            ' Every rule below follows one pattern: bTempBool starts from plain field tests, then
            ' each custom-condition step runs only while bTempBool is still True. A False result
            ' therefore stops the chain before any later CustomCondition call.
            bTempBool = oWinInfo.iSeriesID = 32
            If bTempBool Then
                ' The condition is computed only while its CFNotSet_ flag is still True. It is
                ' computed through CustomCondition with this window's container and the price book
                ' ID. Clearing the flag after storing CF_IsKlearVue makes every later rule for
                ' this window reuse the cached value. Storing before clearing matters: if
                ' CustomCondition throws, the flag stays set and no default value is ever read as
                ' cached.
                If oWinInfo.CFNotSet_IsKlearVue Then
                    oWinInfo.CF_IsKlearVue = CustomCondition("IsKlearVue", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsKlearVue = False
                End If
                bTempBool = oWinInfo.CF_IsKlearVue
            End If
            If bTempBool Then
                ' Every rule in this method requires the loose-glass condition to be False, so a
                ' loose-glass window is never priced here at all.
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsSingleHungStudio Then
                    oWinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungStudio = False
                End If
                bTempBool = oWinInfo.CF_IsSingleHungStudio
            End If
            If bTempBool Then
                ' The unit's nominal-size answer is the key into the "Latitude Klear-Vue SH Base
                ' Prices" attribute table, together with the fixed "0" argument and the current
                ' price book. sAnswer is reset before each lookup so no value from an earlier rule
                ' is passed in.
                sSize = oWinInfo.QV17_Unit_NominalSizeAnswer
                sAnswer = String.Empty
                sQuestion = "Latitude Klear-Vue SH Base Prices"
                ' DirectCast needs the running instance to actually be a VSAPKLibrary; on any
                ' other subclass of this class the call throws InvalidCastException.
                fUnrounded = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sQuestion, "0", sSize, sAnswer, m_iPriceBookID)
                fPrice = fUnrounded
                ' Replaces any Base Price set earlier. The "=" operator in the history entry marks
                ' a replacement, and each rule passes its own distinct integer constant so entries
                ' from different rules can be told apart.
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85684, fPrice, False)
            End If

            ' This rule accepts either of two chains. The first needs double-hung, no loose glass
            ' and UseStandardVinylBasePrice, and it also excludes the "Oversized" nominal size.
            ' The second, below, needs double-hung bay and no loose glass, and it has no oversized
            ' test.
            bTempBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bTempBool Then
                If oWinInfo.CFNotSet_IsDoubleHung Then
                    oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHung = False
                End If
                bTempBool = oWinInfo.CF_IsDoubleHung
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bTempBool = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            ' Entering only when the first chain ended False turns the two chains into an OR. For
            ' example, a series-32 window whose IsDoubleHung is False falls through to here. It is
            ' still priced from the same table if IsDoubleHungBay is True and it is not loose
            ' glass.
            If Not bTempBool Then
                bTempBool = oWinInfo.iSeriesID = 32
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsDoubleHungBay Then
                        oWinInfo.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHungBay = False
                    End If
                    bTempBool = oWinInfo.CF_IsDoubleHungBay
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
            End If
            If bTempBool Then
                ' Reads the width/height table "LatitudeDHBasePrices" using the unit that contains
                ' this container. Nothing, False, RoundFirst.Width and 0 are fixed arguments
                ' shared by most table rules here.
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeDHBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85685, fPrice, False)
            End If

            ' A sliding patio built on a fixed-panel base type. Unlike the sliding-door rules that
            ' follow, this one has no oversized test, so every nominal size goes to the attribute
            ' lookup.
            bTempBool = oWinInfo.iPType = ProductTypes.SlidingPatio AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                sSize = oWinInfo.QV17_Unit_NominalSizeAnswer
                sAnswer = String.Empty
                sQuestion = "Latitude Sliding Patio Base Prices 4Wide"
                ' Same attribute-lookup form as the Klear-Vue rule, but using the "Latitude
                ' Sliding Patio Base Prices 4Wide" question.
                fUnrounded = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sQuestion, "0", sSize, sAnswer, m_iPriceBookID)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85686, fPrice, False)
            End If

            ' This rule and the next test the same product, base type and series and differ only
            ' in whether the nominal size is "Oversized". At most one of the two can fire for a
            ' window.
            bTempBool = oWinInfo.iPType = ProductTypes.SlidingDoor AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeSPBasePricesSdlt", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85687, fPrice, False)
            End If

            bTempBool = oWinInfo.iPType = ProductTypes.SlidingDoor AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                ' Oversized sliding doors take their price from CustomValue rather than a table.
                ' fPrice keeps the raw value for the history entry, while the stored Base Price is
                ' passed through Round with increment 1.0 and RoundNormal.
                fUnrounded = CustomValue("ReturnOversizedVinylSLPatioPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                fPrice = fUnrounded
                fUnrounded = Round(fUnrounded, 1.0!, RoundingDirections.RoundNormal)
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85688, fPrice, False)
            End If

            ' A fixed panel on a fixed-panel base with custom sizing 1 is priced from
            ' "LatitudeSPBasePrices2StdSize". The 1.5 multiplier rule further down depends on this
            ' rule having run first.
            bTempBool = oWinInfo.iPType = ProductTypes.FixedPanel AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 1
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeSPBasePrices2StdSize", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85689, fPrice, False)
            End If

            ' Custom sizing 2, 3 and 4 are joined into one OR across three chains by re-testing
            ' only while bTempBool is False. Since iCustomSizing holds a single value, at most one
            ' of the three branches can pass.
            bTempBool = oWinInfo.iPType = ProductTypes.FixedPanel AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            ' Reached for sizing 3 only when the sizing-2 chain failed, including a sizing-2
            ' window that is loose glass; the final bTempBool decides the lookup below.
            If Not bTempBool Then
                bTempBool = oWinInfo.iPType = ProductTypes.FixedPanel AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
            End If
            If Not bTempBool Then
                bTempBool = oWinInfo.iPType = ProductTypes.FixedPanel AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
            End If
            If bTempBool Then
                ' This lookup uses the same table as the sizing-1 rule but logs a different
                ' constant, so the history shows which sizing group produced the price.
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeSPBasePrices2StdSize", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85690, fPrice, False)
            End If

            ' This chain is a narrower version of the sizing-1 fixed-panel rule above, adding the
            ' nominal size "6-6 (Remod)x6-11 (Remod)". Whenever it passes, that rule has already
            ' set Base Price from its table. The sizing 2–4 rule in between cannot have matched
            ' either. So the multiplier always scales that table price, and moving this rule above
            ' that one would scale an earlier or unset value instead.
            bTempBool = oWinInfo.iPType = ProductTypes.FixedPanel AndAlso oWinInfo.iBasePType = ProductTypes.FixedPanel AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 1 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "6-6 (Remod)x6-11 (Remod)"
            ' Also requires the glass answer to differ from "Solar Low-E" and the glass question
            ' to be visible. Both tests are ANDed onto the previous result, so they only matter
            ' when the size test already passed.
            bTempBool = bTempBool AndAlso oWinInfo.QV23_Glass_GlassAnswer <> "Solar Low-E" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                ' Builds the factor 0 + 1.5 and multiplies the current Base Price by it. For
                ' example, a table price of 200 gives 1.5 × 200 = 300 before Round with increment
                ' 1.0. fPrice logs the factor 1.5, not a price, and the operator is "x".
                fUnrounded = 0.0!
                fUnrounded += 1.5!
                fPrice = fUnrounded
                fUnrounded *= oPMC.GetPriceModValue("Base Price")
                fUnrounded = Round(fUnrounded, 1.0!, RoundingDirections.RoundNormal)
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "x", 85691, fPrice, False)
            End If

            ' Prices non-oversized sliding-door transoms that are not standard round tops from
            ' "LatitudeSPTransomBasePrices". A half-circle sliding-door transom that is a standard
            ' round top is handled instead by the later rule using the segment table.
            bTempBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bTempBool = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Negated here: the standard-round-top condition must be False for this table,
                ' whereas the half-circle and quarter-circle rules below require it True.
                bTempBool = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeSPTransomBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85692, fPrice, False)
            End If

            ' Octagons with custom sizing 1 are split between a double-hung transom table and a
            ' single-hung transom table. If both transom conditions were True, the single-hung
            ' rule runs second and its price wins.
            bTempBool = oWinInfo.iShape = WindowTypes.Octagon AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 1
            If bTempBool Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bTempBool = oWinInfo.CF_IsDoubleHungTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                ' The octagon and transom-segment rules pass RoundFirst.Height where the other
                ' table rules pass RoundFirst.Width.
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Height, "Latitude DHT Octagon Base Price", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85693, fPrice, False)
            End If

            ' The steps run in a different order from the rule above, but every step is an AND
            ' over cached values, so only the order in which conditions are first computed
            ' changes, not the outcome.
            bTempBool = oWinInfo.iShape = WindowTypes.Octagon AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 1
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bTempBool = oWinInfo.CF_IsSingleHungTransom
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Height, "Latitude SHT Octagon Base Price", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85694, fPrice, False)
            End If

            ' The doubled quote inside the literal is a VB escape, so this nominal-size answer
            ' must end with a literal double-quote character. A missing quote in the stored answer
            ' means no match.
            bTempBool = oWinInfo.iShape = WindowTypes.HalfCircle_Quad AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "3-0x17 1/2"""
            If bTempBool Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bTempBool = oWinInfo.CF_IsCasementAwningTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bTempBool = oWinInfo.CF_IsStandardRoundTop
            End If
            ' Four chains are joined as an OR, one per nominal size "3-0x17 1/2""", "4-0x23
            ' 1/2""", "5-0x29 1/2""" and "6-0x35 1/2""". Each size also requires a casement/awning
            ' transom, no loose glass and a standard round top. After the first chain, those three
            ' conditions come from the cache.
            If Not bTempBool Then
                bTempBool = oWinInfo.iShape = WindowTypes.HalfCircle_Quad AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "4-0x23 1/2"""
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bTempBool = oWinInfo.CF_IsCasementAwningTransom
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempBool = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            ' Tried only when neither of the two smaller sizes matched with all conditions; a
            ' window of one size can only pass its own chain.
            If Not bTempBool Then
                bTempBool = oWinInfo.iShape = WindowTypes.HalfCircle_Quad AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "5-0x29 1/2"""
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bTempBool = oWinInfo.CF_IsCasementAwningTransom
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempBool = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            If Not bTempBool Then
                bTempBool = oWinInfo.iShape = WindowTypes.HalfCircle_Quad AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer = "6-0x35 1/2"""
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                        oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bTempBool = oWinInfo.CF_IsCasementAwningTransom
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempBool = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            If bTempBool Then
                ' The half-circle casement/awning transom table is keyed by width, like most table
                ' rules here.
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeCS-AWHalfCircleTransomBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85695, fPrice, False)
            End If

            ' Two chains are joined as an OR: a half-round shape or an eyebrow shape. Either one
            ' must also be a single-hung transom with no loose glass and a standard round top. The
            ' second chain only adds the IsEyebrow computation; the other conditions are usually
            ' already cached.
            bTempBool = oWinInfo.iSeriesID = 32
            If bTempBool Then
                If oWinInfo.CFNotSet_IsHalfRound Then
                    oWinInfo.CF_IsHalfRound = CustomCondition("IsHalfRound", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsHalfRound = False
                End If
                bTempBool = oWinInfo.CF_IsHalfRound
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bTempBool = oWinInfo.CF_IsSingleHungTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bTempBool = oWinInfo.CF_IsStandardRoundTop
            End If
            ' Entered when the half-round chain failed at any step, so an eyebrow window is tested
            ' here even if IsHalfRound was True but a later condition was False.
            If Not bTempBool Then
                bTempBool = oWinInfo.iSeriesID = 32
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsEyebrow Then
                        oWinInfo.CF_IsEyebrow = CustomCondition("IsEyebrow", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsEyebrow = False
                    End If
                    bTempBool = oWinInfo.CF_IsEyebrow
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bTempBool = Not oWinInfo.CF_IsLooseGlass
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsSingleHungTransom Then
                        oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bTempBool = oWinInfo.CF_IsSingleHungTransom
                End If
                If bTempBool Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bTempBool = oWinInfo.CF_IsStandardRoundTop
                End If
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeSHHalfCircleTransomBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85696, fPrice, False)
            End If

            ' Half-circle sliding-door transoms that are standard round tops use the segment table
            ' keyed by height. Because of the negated round-top test in the earlier transom rule,
            ' the two transom tables never both fire for one window.
            bTempBool = oWinInfo.iShape = WindowTypes.HalfCircle_Quad AndAlso oWinInfo.iSeriesID = 32
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bTempBool = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bTempBool = oWinInfo.CF_IsStandardRoundTop
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Height, "LatitudeSPTTransomSegmentBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85697, fPrice, False)
            End If

            ' Quarter-round single-hung transoms that are standard round tops. The next rule
            ' covers the double-hung case with the same quarter-round and round-top tests, so if
            ' both transom conditions were True the double-hung price written last wins.
            bTempBool = oWinInfo.iSeriesID = 32
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsQuarterRound Then
                    oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsQuarterRound = False
                End If
                bTempBool = oWinInfo.CF_IsQuarterRound
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bTempBool = oWinInfo.CF_IsSingleHungTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bTempBool = oWinInfo.CF_IsStandardRoundTop
            End If
            If bTempBool Then
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeSHQuarterCircleTransomBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85698, fPrice, False)
            End If

            ' This is the last rule in the list. Once it is done, the Base Price in oPMC is final
            ' for this method, and the loop moves on to the next window index.
            bTempBool = oWinInfo.iSeriesID = 32
            If bTempBool Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bTempBool = oWinInfo.CF_IsDoubleHungTransom
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bTempBool = Not oWinInfo.CF_IsLooseGlass
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsQuarterRound Then
                    oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsQuarterRound = False
                End If
                bTempBool = oWinInfo.CF_IsQuarterRound
            End If
            If bTempBool Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bTempBool = oWinInfo.CF_IsStandardRoundTop
            End If
            If bTempBool Then
                ' Reads "LatitudeDHQuarterCircleTransomBasePrices" by width; like every table rule
                ' here, it writes the value unrounded, with fPrice equal to fUnrounded.
                fUnrounded = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.WidthHeight, False, Data.RoundFirst.Width, "LatitudeDHQuarterCircleTransomBasePrices", 0)
                fPrice = fUnrounded
                oPMC.SetPriceModValue("Base Price", fUnrounded)
                AddPricingHistory("Base Price", fUnrounded, iWin, -1, SubUnitTypes.NA, CSng(-1), "=", 85699, fPrice, False)
            End If
        Next iWin
    End Sub

#End Region

End Class
