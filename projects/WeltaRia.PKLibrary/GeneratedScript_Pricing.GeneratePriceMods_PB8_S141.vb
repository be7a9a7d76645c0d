' Adds Beige exterior colour surcharges to each window's Base Price for one price book. For each
' window index, the matching price-mod container is taken from m_lUnitPriceMods and run through a
' fixed sequence of rules. Each rule first tests plain fields and visible question answers on the
' WindowInfo_PB8. It then tests named custom conditions, whose results are cached on that same
' WindowInfo_PB8 through CF_/CFNotSet_ pairs. Every rule that passes reads an amount with
' LookupPricingAttr, adds it to Base Price and logs it with AddPricingHistory under its own
' number; rules run in source order and none stops another, so one window can receive several
' additions.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing : Inherits NonCS_Pricing

#Region "Script"

#Region "Pricing"

    ''' <summary>
    ''' Runs the rules once per window for indices 0 through iWindowCount - 1, so a count of zero or
    ''' less leaves every price unchanged. Window position i ties together lWinInfos(i), the i-th
    ''' entry of m_lUnitPriceMods and the window index passed to AddPricingHistory. Those
    ''' collections must therefore be in the same order and hold at least iWindowCount entries, or
    ''' indexing throws before the window is priced.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S141(ByVal iWindowCount As Integer _
                                    , ByVal iMullCount As Integer _
                                    , ByVal iWindowsetCount As Integer _
                                    , ByVal oWrap As AVSAWrapping _
                                    , ByVal wrapProps As WrapInfo_PB8 _
                                    , ByVal lWsInfos() As WindowSetInfo_PB8 _
                                    , ByVal lMullInfos() As MullInfo_PB8 _
                                    , ByVal lWinInfos() As WindowInfo_PB8 _
                                    , ByVal lGaInfos() As GrilleAppInfo_PB8 _
                                    , ByVal lGlassInfos()() As GlassInfo_PB8 _
                                    , ByVal lSlabInfos()() As SlabInfo_PB8 _
                                    , ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Container for the current window; every rule reads and writes its "Base Price" entry and
        ' also hands it to CustomCondition inside the condition parameter.
        Dim d As NonCS_Pricing.PriceModContainer
        Dim oWindowInfo As WindowInfo_PB8
        Dim oWindowSetInfo As WindowSetInfo_PB8 = Nothing
        ' Prices are held as Single. attrValue first holds the looked-up amount and, after the
        ' addition, the new Base Price total; attrValue2 keeps the looked-up amount so the history
        ' can record both figures.
        Dim attrValue As Single
        Dim attrValue2 As Single
        Dim oGrillApp As GrilleAppInfo_PB8
        ' Width, Pitch and Depreciated are the three varying lookup keys; each passing rule
        ' assigns all three just before its lookup, so no value leaks from an earlier rule into a
        ' later one.
        Dim Width As String
        Dim Pitch As String
        Dim Depreciated As String
        ' conditionMet builds one rule's verdict stage by stage: each later stage runs only while
        ' it is still True, and it is overwritten at the start of the next rule rather than reset.
        Dim conditionMet As Boolean
        For i As Integer = 0 To iWindowCount - 1

            ' DirectCast requires m_lUnitPriceMods to be a List(Of
            ' NonCS_Pricing.PriceModContainer) at run time; any other type throws
            ' InvalidCastException instead of yielding Nothing.
            d = DirectCast(m_lUnitPriceMods, List(Of NonCS_Pricing.PriceModContainer))(i)
            ' The custom-condition results cached on this object persist for the rest of the
            ' method, so a value computed in one rule is reused by every later rule for the same
            ' window.
            oWindowInfo = lWinInfos(i)
            oGrillApp = lGaInfos(i)

            For j As Integer = 0 To iWindowsetCount - 1
                If DirectCast(lWsInfos(j).windowSet.Windows, ArrayList).Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Rule 87696 (label "Beige Vinyl Add - Latitude SHT"): rectangular shape, series 32
            ' and a visible model answer of "New Construction". AndAlso stops at the first false
            ' test, so IsVisible is never called for windows that already fail on shape or series.
            conditionMet = oWindowInfo.iShape = WindowTypes.Rectangular AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            ' Windows whose nominal size answer is exactly "Oversized" are excluded; any other
            ' text, including an empty answer, passes this stage.
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' The colour answer counts only when its question is visible, so a "Beige" answer left
            ' on a hidden question adds nothing.
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                ' Lazy cache: CFNotSet_ stays True until the condition has been computed for this
                ' window. The first rule to reach this point calls CustomCondition and stores the
                ' result, and later rules read CF_ directly.
                If oWindowInfo.CFNotSet_IsSingleHungTransom Then
                    oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    ' The flag is cleared only after the result is stored. If CustomCondition
                    ' throws, the flag stays set and the next rule that reaches this check will
                    ' call it again.
                    oWindowInfo.CFNotSet_IsSingleHungTransom = False
                End If
                ' Takes the cached value as the verdict; a False here ends this rule for the
                ' window before the costlier IsLooseFrameOrSash check.
                conditionMet = oWindowInfo.CF_IsSingleHungTransom
            End If
            ' IsLooseFrameOrSash is the last gate of every rule in this method. Trace: a
            ' rectangular series 32 New Construction Beige window whose IsSingleHungTransom is
            ' False stops one stage earlier, so IsLooseFrameOrSash is not computed by this rule
            ' and nothing is added.
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            ' Apply step, the same in shape for every rule: choose the keys, look up the amount,
            ' add it to Base Price, then log the addition.
            If conditionMet Then

                ' The nominal size answer text is passed unchanged as the width key.
                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                ' No pitch distinction for this label, so an empty pitch key is sent.
                Pitch = String.Empty
                ' The label text selects the price table entry, so editing it changes which amount
                ' is read.
                Depreciated = "Beige Vinyl Add - Latitude SHT"

                ' DirectCast(Me, VSAPKLibrary) requires the running instance to be a VSAPKLibrary;
                ' the lookup receives the label, the fixed "0", the width and pitch keys and the
                ' current price book ID.
                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                ' Worked example: a Base Price of 500 and a looked-up 35 give attrValue 535 while
                ' attrValue2 stays 35. Writing 535 back makes this addition stack on whatever
                ' earlier rules or earlier code already stored.
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                ' History receives the new total, the window index, three -1 values, the "+"
                ' operator, this rule's number and the added amount. The 18 rules use the
                ' consecutive numbers 87696 through 87713, so each addition can be traced to its
                ' rule.
                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87696, attrValue2, False)

            End If

            ' Rule 87697 is an OR of three variants tried in order: MontecitoTM, RadiusTotal type,
            ' then Round on a Radius base. Each needs series 32, RadiusTotal configuration,
            ' bIsRadius, New Construction and visible Beige, then IsStandardRoundTop and
            ' IsLooseFrameOrSash.
            conditionMet = oWindowInfo.iPType = ProductTypes.MontecitoTM AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf = ProductConfigurations.RadiusTotal AndAlso oWindowInfo.bIsRadius AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsStandardRoundTop Then
                    oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                conditionMet = oWindowInfo.CF_IsStandardRoundTop
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            ' Also reached when the first variant passed its field tests but failed a custom
            ' condition. The cached results mean this variant re-reads them without any extra
            ' CustomCondition call.
            If Not conditionMet Then
                conditionMet = oWindowInfo.iPType = ProductTypes.RadiusTotal AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf = ProductConfigurations.RadiusTotal AndAlso oWindowInfo.bIsRadius AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
                If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsStandardRoundTop Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    conditionMet = oWindowInfo.CF_IsStandardRoundTop
                End If
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            If Not conditionMet Then
                ' This variant tests both iPType and iBasePType, so a Round product qualifies only
                ' when its base type is Radius.
                conditionMet = oWindowInfo.iPType = ProductTypes.Round AndAlso oWindowInfo.iBasePType = ProductTypes.Radius AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf = ProductConfigurations.RadiusTotal AndAlso oWindowInfo.bIsRadius AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
                If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsStandardRoundTop Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    conditionMet = oWindowInfo.CF_IsStandardRoundTop
                End If
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Shared apply step for whichever of the three variants matched.
            If conditionMet Then

                ' The width key joins the size answer and the numeric product type with "||": a
                ' size answer "S1" with an iPType whose underlying value is 4 gives "S1||4".
                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer & "||" & CStr(oWindowInfo.iPType)
                ' Pitch carries the numeric shape code, so the entry read for this label depends
                ' on size, product type and shape together.
                Pitch = CStr(oWindowInfo.iShape)
                Depreciated = "Beige Vinyl Add - Latitude Radius CS-XD-SP"

                ' Same lookup call as the other rules; only the three key strings differ.
                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                ' Logged as 87697 whichever variant matched; the history does not record which
                ' product type passed.
                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87697, attrValue2, False)

            End If

            ' Rule 87698 (Radius DHT) needs series 32 and bIsRadius with no product-type or shape
            ' test. It then checks IsDoubleHungTransom, IsStandardRoundTop and IsLooseFrameOrSash
            ' in that order. Nothing here stops a window that passed 87697 from passing this rule
            ' too, in which case both amounts are added.
            conditionMet = oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.bIsRadius AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                ' The first rule that can compute IsDoubleHungTransom; the octagon DH rule later
                ' reuses whatever is stored here.
                If oWindowInfo.CFNotSet_IsDoubleHungTransom Then
                    oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                conditionMet = oWindowInfo.CF_IsDoubleHungTransom
            End If
            If conditionMet Then
                ' IsStandardRoundTop may already be cached from rule 87697; if so, no call is made
                ' here.
                If oWindowInfo.CFNotSet_IsStandardRoundTop Then
                    oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                conditionMet = oWindowInfo.CF_IsStandardRoundTop
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                ' Plain size key again; the composite width form is used only by rule 87697.
                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                Depreciated = "Beige Vinyl Add - Latitude Radius DHT"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                ' The running total passed here already includes any amounts added by earlier
                ' rules for this window.
                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87698, attrValue2, False)

            End If

            ' Rule 87699 (Radius SHT) repeats the Radius DHT filter with IsSingleHungTransom in
            ' its place. That result may already be cached from rule 87696, which checks the same
            ' condition.
            conditionMet = oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.bIsRadius AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsSingleHungTransom Then
                    oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHungTransom = False
                End If
                ' Whether this rule or 87698 fires, or both, depends only on the two transom
                ' conditions, since the field filters are identical.
                conditionMet = oWindowInfo.CF_IsSingleHungTransom
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsStandardRoundTop Then
                    oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                conditionMet = oWindowInfo.CF_IsStandardRoundTop
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Depreciated is a lookup key; this text must match the price table exactly for
                ' the lookup to use it.
                Depreciated = "Beige Vinyl Add - Latitude Radius SHT"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87699, attrValue2, False)

            End If

            ' Rule 87700 (Octagon DH): octagonal shape, series 32, New Construction and visible
            ' Beige, then IsDoubleHungTransom and IsLooseFrameOrSash; there is no radius,
            ' product-type or size test.
            conditionMet = oWindowInfo.iShape = WindowTypes.Octagonal AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsDoubleHungTransom Then
                    oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                conditionMet = oWindowInfo.CF_IsDoubleHungTransom
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                ' Width comes from the same size answer the other Latitude rules use.
                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                Depreciated = "Beige Vinyl Add - Latitude DH Octagon"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87700, attrValue2, False)

            End If

            ' Rule 87701 (Octagon SH) has the same octagon filter with IsSingleHungTransom.
            ' Whether both octagon rules fire for one window depends only on the two cached
            ' transom results.
            conditionMet = oWindowInfo.iShape = WindowTypes.Octagonal AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsSingleHungTransom Then
                    oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHungTransom = False
                End If
                conditionMet = oWindowInfo.CF_IsSingleHungTransom
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Separate label from the DH octagon rule, so the two amounts come from different
                ' table entries.
                Depreciated = "Beige Vinyl Add - Latitude SH Octagon"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87701, attrValue2, False)

            End If

            ' Rule 87702 (French XD): FrenchUnit in series 32 with visible Beige. Unlike the rules
            ' above there is no model or size test, so any model answer qualifies.
            conditionMet = oWindowInfo.iPType = ProductTypes.FrenchUnit AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' The verdict needs IsFrenchHinged True; rule 87703 reads the same cached value
                ' but wants it False.
                conditionMet = oWindowInfo.CF_IsFrenchHinged
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Size-only key, as in most rules of this method.
                Depreciated = "Beige Vinyl Add - Latitude French XD"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87702, attrValue2, False)

            End If

            ' Rule 87703 (Non French XD): MontecitoTM or FrenchUnit in series 32 with a visible
            ' hinging answer other than "SDLT", and IsFrenchHinged False. Because IsFrenchHinged
            ' is cached, a FrenchUnit window gets either the French XD amount or this one, never
            ' both.
            conditionMet = oWindowInfo.iPType = ProductTypes.MontecitoTM AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' Negated test: the stored result is the same one other rules see, but this rule
                ' passes only when it is False.
                conditionMet = Not oWindowInfo.CF_IsFrenchHinged
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            ' FrenchUnit variant, reached whenever the MontecitoTM variant fails at any stage.
            If Not conditionMet Then
                conditionMet = oWindowInfo.iPType = ProductTypes.FrenchUnit AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
                ' There is no model check in either variant, matching rule 87702.
                If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsFrenchHinged Then
                        oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    ' Also negated, so the French-hinged split holds for FrenchUnit windows in
                    ' both rules.
                    conditionMet = Not oWindowInfo.CF_IsFrenchHinged
                End If
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                Depreciated = "Beige Vinyl Add - Latitude Non French XD"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                ' Logged as 87703 whichever variant matched.
                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87703, attrValue2, False)

            End If

            ' Rule 87704 (Sdlt XD): MontecitoTM whose visible hinging answer is exactly "SDLT".
            ' Its hinging test is the opposite of rule 87703's, so a MontecitoTM window gets at
            ' most one of the two, and no French-hinged check applies here.
            conditionMet = oWindowInfo.iPType = ProductTypes.MontecitoTM AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The only custom gate in this rule is IsLooseFrameOrSash.
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                Depreciated = "Beige Vinyl Add - Latitude Sdlt XD"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87704, attrValue2, False)

            End If

            ' Rule 87705 (XDT): rectangular MontecitoTM with RadiusTotal configuration, New
            ' Construction, not Oversized and visible Beige, then only IsLooseFrameOrSash.
            conditionMet = oWindowInfo.iPType = ProductTypes.MontecitoTM AndAlso oWindowInfo.iShape = WindowTypes.Rectangular AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf = ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            ' Same Oversized exclusion as rule 87696; it is applied before the colour test.
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' A rectangular MontecitoTM window in RadiusTotal configuration that is also
                ' bIsRadius can meet rule 87697's fields as well; the extra IsStandardRoundTop
                ' test there decides whether both add.
                Depreciated = "Beige Vinyl Add - Latitude XDT"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87705, attrValue2, False)

            End If

            ' Rule 87706 (SP) is an OR of CasementProjectedProduct, RadiusTotal and
            ' AwningProjectedProduct types. Each needs series 32, a configuration other than
            ' RadiusTotal and visible Beige, with no model or size test.
            conditionMet = oWindowInfo.iPType = ProductTypes.CasementProjectedProduct AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf <> ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' If this fails because IsLooseFrameOrSash is False, the next two variants fail on
                ' the same cached value without a new call.
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            ' RadiusTotal-type variant; the configuration test still excludes RadiusTotal
            ' configuration.
            If Not conditionMet Then
                conditionMet = oWindowInfo.iPType = ProductTypes.RadiusTotal AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf <> ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Awning variant, tried last.
            If Not conditionMet Then
                conditionMet = oWindowInfo.iPType = ProductTypes.AwningProjectedProduct AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf <> ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' One label covers all three product types; the type is not part of the key, since
                ' pitch is empty.
                Depreciated = "Beige Vinyl Add - Latitude SP"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87706, attrValue2, False)

            End If

            ' Rule 87707 (SPT): RadiusTotal type, rectangular, RadiusTotal configuration, New
            ' Construction, not Oversized and visible Beige. Its configuration test is the reverse
            ' of rule 87706's, so a RadiusTotal-type window cannot get both SP and SPT.
            conditionMet = oWindowInfo.iPType = ProductTypes.RadiusTotal AndAlso oWindowInfo.iShape = WindowTypes.Rectangular AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.iPConf = ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Different label from rule 87706, so the two configurations read separate table
                ' entries.
                Depreciated = "Beige Vinyl Add - Latitude SPT"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87707, attrValue2, False)

            End If

            ' Rule 87708 (PSL): the field tests are only series 32, New Construction and visible
            ' Beige, so which windows qualify rests on IsPictureSlider.
            conditionMet = oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsPictureSlider Then
                    oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsPictureSlider = False
                End If
                ' IsPictureSlider is used by this rule alone, so it is computed here or not at
                ' all.
                conditionMet = oWindowInfo.CF_IsPictureSlider
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Size-only key again.
                Depreciated = "Beige Vinyl Add - Latitude PSL"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87708, attrValue2, False)

            End If

            ' Rule 87709 (TSL) uses the same field filter with IsTripleSlider; if both slider
            ' conditions were True for one window, both the PSL and TSL amounts would be added.
            conditionMet = oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsTripleSlider Then
                    oWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsTripleSlider = False
                End If
                conditionMet = oWindowInfo.CF_IsTripleSlider
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Label for the triple-slider amount.
                Depreciated = "Beige Vinyl Add - Latitude TSL"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87709, attrValue2, False)

            End If

            ' Rule 87710 (Windquest Impact CS-AW): Blast or VueX in series 37, New Construction,
            ' not Oversized and visible Beige, then IsImpact True and IsLooseFrameOrSash. Every
            ' earlier rule required series 32, so from here on the earlier rules never applied to
            ' these windows.
            conditionMet = oWindowInfo.iPType = ProductTypes.Blast AndAlso oWindowInfo.iSeriesID = 37 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' IsImpact is first computed by this rule, or by a later one if this rule's field
                ' tests fail.
                conditionMet = oWindowInfo.CF_IsImpact
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If Not conditionMet Then
                ' VueX variant, with the same tests as the Blast one.
                conditionMet = oWindowInfo.iPType = ProductTypes.VueX AndAlso oWindowInfo.iSeriesID = 37 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
                If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    conditionMet = oWindowInfo.CF_IsImpact
                End If
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer
                ' Pitch holds the numeric product type, so the lookup can tell Blast from VueX
                ' under one label.
                Pitch = CStr(oWindowInfo.iPType)
                Depreciated = "Beige Vinyl Add - Windquest Impact CS-AW"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                ' Logged as 87710 whichever of the two types matched.
                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87710, attrValue2, False)

            End If

            ' Rule 87711 (Windquest Non Impact CS-AW) repeats the filter of rule 87710 with
            ' IsImpact False; the shared cached result keeps it exclusive with rule 87710.
            conditionMet = oWindowInfo.iPType = ProductTypes.Blast AndAlso oWindowInfo.iSeriesID = 37 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' Negated gate: a window with IsImpact True stops here, having already been
                ' handled by rule 87710 if its loose-frame check passed.
                conditionMet = Not oWindowInfo.CF_IsImpact
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If Not conditionMet Then
                conditionMet = oWindowInfo.iPType = ProductTypes.VueX AndAlso oWindowInfo.iSeriesID = 37 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
                ' Same Oversized exclusion in the VueX variant.
                If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    ' Negated here as well, so both variants keep the impact split.
                    conditionMet = Not oWindowInfo.CF_IsImpact
                End If
                If conditionMet Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
                End If
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer
                Pitch = CStr(oWindowInfo.iPType)
                ' Pitch again carries the product type, matching the impact rule's key layout.
                Depreciated = "Beige Vinyl Add - Windquest Non Impact CS-AW"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87711, attrValue2, False)

            End If

            ' Rule 87712 (Windquest Impact CSP): base type Radius, rectangular, series 37, a
            ' configuration other than RadiusTotal, New Construction, not Oversized and visible
            ' Beige, then IsImpact True and IsLooseFrameOrSash.
            conditionMet = oWindowInfo.iBasePType = ProductTypes.Radius AndAlso oWindowInfo.iShape = WindowTypes.Rectangular AndAlso oWindowInfo.iSeriesID = 37 AndAlso oWindowInfo.iPConf <> ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' IsImpact is probably cached already from rules 87710 and 87711 when this window
                ' reached that stage there.
                conditionMet = oWindowInfo.CF_IsImpact
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Size-only key, unlike the CS-AW rules which add the product type as pitch.
                Depreciated = "Beige Vinyl Add - Windquest Impact CSP"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87712, attrValue2, False)

            End If

            ' Rule 87713 (Windquest Non Impact CSP), the last rule: the same filter with IsImpact
            ' False, so it is exclusive with 87712. Nothing here stops a window that meets both a
            ' CS-AW filter and this one from receiving both amounts.
            conditionMet = oWindowInfo.iBasePType = ProductTypes.Radius AndAlso oWindowInfo.iShape = WindowTypes.Rectangular AndAlso oWindowInfo.iSeriesID = 37 AndAlso oWindowInfo.iPConf <> ProductConfigurations.RadiusTotal AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)
            If conditionMet Then conditionMet = oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If conditionMet Then conditionMet = oWindowInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' Negated check against the same cached impact result.
                conditionMet = Not oWindowInfo.CF_IsImpact
            End If
            If conditionMet Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(d, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                conditionMet = oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If conditionMet Then

                Width = oWindowInfo.QV17_Unit_NominalSizeAnswer

                Pitch = String.Empty
                ' Label for the non-impact CSP amount.
                Depreciated = "Beige Vinyl Add - Windquest Non Impact CSP"

                attrValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(Depreciated, "0", Width, Pitch, m_iPriceBookID)

                attrValue2 = attrValue
                attrValue += d.GetPriceModValue("Base Price")
                d.SetPriceModValue("Base Price", attrValue)

                ' Last history entry for this window; the loop then moves on to the next index
                ' with a fresh container and window info.
                AddPricingHistory("Base Price", attrValue, i, -1, -1, -1, "+", 87713, attrValue2, False)

            End If

        Next


    End Sub

#End Region


#End Region

End Class
