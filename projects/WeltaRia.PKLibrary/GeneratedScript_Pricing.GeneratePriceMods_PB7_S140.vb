' Adds Beige exterior colour surcharges to the Base Price of each window in the Unit price mods.
' For each window index the loop takes the window info and its PriceModContainer, then tests a
' fixed sequence of rules. Each rule combines product type, series, shape, configuration, the
' model, size and colour answers and question visibility with named custom conditions. Custom
' condition results are computed lazily and cached on the window info, so later rules reuse them.
' When a rule passes, an amount from DataAccess.LookupPricingAttr is added to the container's
' stored Base Price and logged through AddPricingHistory. Variants chained with If Not bApplies
' form alternatives that add one shared amount at most once.
Imports WeltaRia.Interface


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Generate PriceMods for the Unit product.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S140(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Running Base Price for the current window. Each applying rule reads the container's
        ' stored value, adds its looked-up amount in Single precision and writes the sum back.
        Dim curBasePrice As Single
        ' Amount returned by the lookup for the rule being applied. It is kept apart from the
        ' running total so AddPricingHistory can log both the increment and the new total.
        Dim origBasePrice As Single

        Dim oGaInfo As GrilleAppInfo_PB7
        ' The three keys handed to DataAccess.LookupPricingAttr. sHD is a fixed label chosen per
        ' rule. sWH carries the nominal size answer, and one rule joins the product type to it.
        ' sDT is empty for most rules and holds an integer shape or product type for three of
        ' them.
        Dim sWH As String, sDT As String, sHD As String

        ' Verdict of the rule being tested. Each rule starts by assigning it afresh. The exception
        ' is the If Not bApplies alternates, which read the verdict left by the previous variant
        ' and run only when it is False.
        Dim bApplies As Boolean

        ' The window's price mod container. It holds the Base Price that every applying rule adds
        ' to, and it is also passed to every custom condition evaluated for this window.
        Dim oPMC As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7

        ' Holds the window set found for the current window by the search at the top of the loop
        ' body.
        Dim currentWindowSetInfo As WindowSetInfo_PB7 = Nothing
        ' i indexes windows and is also the window index passed to AddPricingHistory; j indexes
        ' window sets.
        Dim i As Integer, j As Integer
        ' lWinInfos, lGaInfos and m_lUnitPriceMods are read with the same index. All three must
        ' therefore list the windows in the same order and hold at least iWindowCount entries. A
        ' count of zero or less skips the loop and changes nothing.
        For i = 0 To iWindowCount - 1
            ' The container is fetched once per window, so every rule below adds to the same Base
            ' Price entry for this window.
            oPMC = m_lUnitPriceMods(i)
            oWinInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)
            'find the window set for the current window
            For j = 0 To iWindowsetCount - 1
                ' Exit For keeps the first set, in lWsInfos order, whose Windows collection
                ' contains this window object.
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    currentWindowSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Rule tagged 86441: a rectangle in series 32 whose model answer is New Construction,
            ' whose size answer is not Oversized and whose exterior colour is Beige. AndAlso
            ' short-circuits, so IsVisible runs only after the plain property tests ahead of it
            ' have passed.
            bApplies = oWinInfo.iShape = WindowTypes.Rectangle AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' The visibility check means a hidden colour question blocks the rule even when its
            ' stored answer is Beige. The same holds for every visibility test in this method.
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                ' Custom conditions are computed lazily. The CFNotSet flag marks that the cached
                ' CF value has not been filled yet. CustomCondition therefore runs at most once
                ' per window for each name, and every later rule for the same window reuses the
                ' stored result. Clearing the flag after storing the value is what makes the cache
                ' stick.
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    ' The result is stored on the window info rather than in the container. A new
                    ' CustomPricingConditionParam is built from this window's container and the
                    ' price book.
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                ' Reached only with bApplies True, so from here the rule depends on the custom
                ' condition alone.
                bApplies = oWinInfo.CF_IsSingleHungTransom
            End If


            If bApplies Then
                ' Every rule in this method ends with IsLooseFrameOrSash. It is therefore
                ' evaluated only for windows that have already met everything else in some rule.
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                ' The size answer alone is the row key, and sDT stays empty.
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude SHT"


                ' The looked-up amount is added, not assigned. For example, a stored Base Price of
                ' 200 and a lookup of 15 leave 215 in the container. History then logs 215 as the
                ' new value and 15 as the amount, tagged 86441 with the + operator.
                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                ' GetPriceModValue returns the value already stored, including additions made by
                ' earlier rules for this window. Rules therefore stack: a window that passes
                ' several rules gets each amount added in turn.
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                ' The three -1 position arguments are the same in every AddPricingHistory call
                ' here; only the window index i varies.
                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86441, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86442 has three variants joined by If Not bApplies. They are a single
            ' radius sliding door, a single radius picture, and a single radius unit of type
            ' Radius whose base type is Fixed. Each variant also needs series 32, New Construction
            ' and Beige. A later variant is tried only when the earlier ones failed, so the price
            ' is added at most once even if several could match.
            bApplies = oWinInfo.iPType = ProductTypes.SlidingDoor AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf = ProductConfigurations.Single AndAlso oWinInfo.bIsRadius AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                ' Because IsStandardRoundTop is cached, the second and third variants read the
                ' stored result. They call CustomCondition again only if no earlier rule got that
                ' far.
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApplies = oWinInfo.CF_IsStandardRoundTop
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            ' Reached when the sliding door variant failed at any step, including its custom
            ' conditions.
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.Picture AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf = ProductConfigurations.Single AndAlso oWinInfo.bIsRadius AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplies = oWinInfo.CF_IsStandardRoundTop
                End If


                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            ' Third variant. The base product type must be Fixed, in addition to the product type
            ' being Radius.
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.Radius AndAlso oWinInfo.iBasePType = ProductTypes.Fixed AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf = ProductConfigurations.Single AndAlso oWinInfo.bIsRadius AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsStandardRoundTop Then
                        oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplies = oWinInfo.CF_IsStandardRoundTop
                End If


                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            If bApplies Then
                ' Unlike most rules, the row key joins the size answer and the product type as an
                ' integer with ||. For example, a size answer A and a product type converting to 7
                ' give A||7. sDT takes the shape as an integer string, so the amount can differ by
                ' product type and shape under one label.
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer & "||" & CInt(oWinInfo.iPType)
                sDT = CInt(oWinInfo.iShape)
                sHD = "Beige Vinyl Add - Latitude Radius CS-XD-SP"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                ' Logged with 86442 whichever of the three variants matched.
                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86442, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86443 has no product type or shape test. Any radius unit in series 32
            ' with New Construction and Beige goes on to IsDoubleHungTransom, IsStandardRoundTop
            ' and IsLooseFrameOrSash, in that order.
            bApplies = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.bIsRadius AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bApplies = oWinInfo.CF_IsDoubleHungTransom
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApplies = oWinInfo.CF_IsStandardRoundTop
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude Radius DHT"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86443, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86444 repeats the property test of 86443 but needs IsSingleHungTransom.
            ' The two rules are independent, so a window for which both transom conditions hold
            ' would receive both amounts.
            bApplies = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.bIsRadius AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bApplies = oWinInfo.CF_IsSingleHungTransom
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApplies = oWinInfo.CF_IsStandardRoundTop
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude Radius SHT"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86444, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86445 applies to octagon units in series 32. Unlike 86441 there is no
            ' size exclusion, so an Oversized answer still qualifies.
            bApplies = oWinInfo.iShape = WindowTypes.Octagon AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bApplies = oWinInfo.CF_IsDoubleHungTransom
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude DH Octagon"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86445, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86446 is the single hung counterpart of 86445, with the same property
            ' test.
            bApplies = oWinInfo.iShape = WindowTypes.Octagon AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bApplies = oWinInfo.CF_IsSingleHungTransom
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude SH Octagon"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86446, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86447 needs only the EntryDoor type, series 32 and Beige before its
            ' custom conditions; the model answer is not tested.
            bApplies = oWinInfo.iPType = ProductTypes.EntryDoor AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                bApplies = oWinInfo.CF_IsFrenchHinged
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude French XD"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86447, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86448 takes a sliding door, or failing that an entry door, with a
            ' visible hinging answer other than SDLT. The door must not be French hinged. For an
            ' entry door this is the opposite of the IsFrenchHinged test in 86447, so such a door
            ' gets at most one of the two amounts.
            bApplies = oWinInfo.iPType = ProductTypes.SlidingDoor AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' Not: the rule passes only when the cached IsFrenchHinged result is False.
                bApplies = Not oWinInfo.CF_IsFrenchHinged
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            ' The entry door variant is tried only when the sliding door variant failed.
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.EntryDoor AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging)
                bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bApplies = Not oWinInfo.CF_IsFrenchHinged
                End If


                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude Non French XD"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86448, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86449 takes sliding doors whose hinging answer is SDLT. The sliding door
            ' variant of 86448 excludes exactly these, so a sliding door receives at most one of
            ' those two amounts.
            bApplies = oWinInfo.iPType = ProductTypes.SlidingDoor AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If


            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude Sdlt XD"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86449, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86450: single rectangular sliding doors in series 32, New Construction,
            ' not Oversized, Beige. Only IsLooseFrameOrSash is consulted, so such a door can also
            ' collect 86448 or 86449 when their conditions hold.
            bApplies = oWinInfo.iPType = ProductTypes.SlidingDoor AndAlso oWinInfo.iShape = WindowTypes.Rectangle AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf = ProductConfigurations.Single AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude XDT"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86450, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86451 covers any configuration other than Single of PatioDoor, then
            ' Picture, then SlidingWindow, in series 32 with Beige. No model or size test applies.
            ' The alternates stop at the first variant that passes, so the amount is added once.
            bApplies = oWinInfo.iPType = ProductTypes.PatioDoor AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf <> ProductConfigurations.Single AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            ' Runs only when the PatioDoor variant failed; the SlidingWindow variant below is
            ' likewise a last resort.
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.Picture AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf <> ProductConfigurations.Single AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.SlidingWindow AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf <> ProductConfigurations.Single AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude SP"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86451, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86452 is the single rectangular Picture counterpart of 86450, with the
            ' same model, size and colour tests.
            bApplies = oWinInfo.iPType = ProductTypes.Picture AndAlso oWinInfo.iShape = WindowTypes.Rectangle AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iPConf = ProductConfigurations.Single AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude SPT"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86452, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rules tagged 86453 and 86454 gate only on series 32, New Construction and Beige.
            ' They leave the product choice to IsPictureSlider and IsTripleSlider respectively.
            bApplies = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                ' IsPictureSlider is not read by any other rule in this method, so this is where
                ' its cache is filled for the window.
                If oWinInfo.CFNotSet_IsPictureSlider Then
                    oWinInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsPictureSlider = False
                End If
                bApplies = oWinInfo.CF_IsPictureSlider
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude PSL"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86453, origBasePrice, False)
            End If 'check if PriceMod applies

            bApplies = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                ' Same caching pattern for IsTripleSlider, which is likewise read only by this
                ' rule here.
                If oWinInfo.CFNotSet_IsTripleSlider Then
                    oWinInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsTripleSlider = False
                End If
                bApplies = oWinInfo.CF_IsTripleSlider
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Latitude TSL"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86454, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86455 switches to series 37: an AWindow or, failing that, a Casement,
            ' with New Construction, not Oversized and Beige, for which IsImpact holds.
            bApplies = oWinInfo.iPType = ProductTypes.AWindow AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                bApplies = oWinInfo.CF_IsImpact
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            ' The Casement variant reuses the IsImpact and IsLooseFrameOrSash values cached by the
            ' AWindow attempt when that attempt reached them.
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.Casement AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsImpact Then
                        oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsImpact = False
                    End If
                    bApplies = oWinInfo.CF_IsImpact
                End If


                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                ' sDT carries the product type as an integer string, so the AWindow and Casement
                ' variants can read different entries under the same label and size.
                sDT = CInt(oWinInfo.iPType)
                sHD = "Beige Vinyl Add - Windquest Impact CS-AW"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86455, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86456 repeats the 86455 test with IsImpact inverted. Both rules read the
            ' same cached IsImpact value, so a window that passes the property test and
            ' IsLooseFrameOrSash gets exactly one of the two amounts.
            bApplies = oWinInfo.iPType = ProductTypes.AWindow AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                ' Not: the rule passes only when the cached IsImpact result is False.
                bApplies = Not oWinInfo.CF_IsImpact
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            ' Casement alternate of the non-impact rule, tried only when the AWindow variant
            ' failed.
            If Not bApplies Then
                bApplies = oWinInfo.iPType = ProductTypes.Casement AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bApplies Then
                    If oWinInfo.CFNotSet_IsImpact Then
                        oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsImpact = False
                    End If
                    bApplies = Not oWinInfo.CF_IsImpact
                End If


                If bApplies Then
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplies = oWinInfo.CF_IsLooseFrameOrSash
                End If

            End If
            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = CInt(oWinInfo.iPType)
                sHD = "Beige Vinyl Add - Windquest Non Impact CS-AW"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86456, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86457: series 37 rectangles whose base product type is Fixed and whose
            ' configuration is not Single, New Construction, not Oversized, Beige and impact.
            bApplies = oWinInfo.iBasePType = ProductTypes.Fixed AndAlso oWinInfo.iShape = WindowTypes.Rectangle AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.iPConf <> ProductConfigurations.Single AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                bApplies = oWinInfo.CF_IsImpact
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                ' The size answer alone is the row key here; sDT stays empty, so the amount does
                ' not vary by product type.
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Windquest Impact CSP"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86457, origBasePrice, False)
            End If 'check if PriceMod applies

            ' Rule tagged 86458 mirrors 86457 with IsImpact inverted, the same pairing as 86455
            ' and 86456.
            bApplies = oWinInfo.iBasePType = ProductTypes.Fixed AndAlso oWinInfo.iShape = WindowTypes.Rectangle AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.iPConf <> ProductConfigurations.Single AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bApplies = bApplies AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bApplies = bApplies AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bApplies Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                ' Inverted test on the cached value, so 86457 and 86458 never both apply to one
                ' window.
                bApplies = Not oWinInfo.CF_IsImpact
            End If


            If bApplies Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplies = oWinInfo.CF_IsLooseFrameOrSash
            End If

            If bApplies Then
                sWH = oWinInfo.QV17_Unit_NominalSizeAnswer
                sDT = String.Empty
                sHD = "Beige Vinyl Add - Windquest Non Impact CSP"


                origBasePrice = DataAccess.LookupPricingAttr(sHD, "0", sWH, sDT, m_iPriceBookID)
                curBasePrice = origBasePrice
                curBasePrice += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", curBasePrice)

                ' Last rule for this window. The container then holds its prior Base Price plus
                ' the sum of every amount that applied, and the history holds one entry per
                ' addition in rule order.
                AddPricingHistory("Base Price", curBasePrice, i, -1, -1, -1, "+", 86458, origBasePrice, False)
            End If 'check if PriceMod applies

        Next
    End Sub


End Class
