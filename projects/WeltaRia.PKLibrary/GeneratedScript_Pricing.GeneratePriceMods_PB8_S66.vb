' Applies an ordered series of price-modifier rules to every window unit under the current price
' book. Results are written into each unit's PriceModContainer from m_lUnitPriceMods, and each
' change is logged through AddPricingHistory. The method walks the units by index and tests each
' rule against the unit's WindowInfo_PB8 answers and against named custom conditions. When a rule
' matches, it reads a factor or charge with DataAccess.LookupPricingAttr and multiplies, adds to
' or replaces a named modifier. Custom conditions are computed lazily and cached on the
' WindowInfo_PB8 object through paired CFNotSet_ and CF_ fields, so rules asking the same question
' reuse one answer. Rule order matters because several rules write the same "Non-Standard Size
' Fiberglass Panel" modifier, and later rules scale or overwrite earlier ones.
Imports ZALDETIA.PK1.DataAccessLayer
Imports ZALDETIA.PK35.DataAccessLayer
Imports ZALDETIA.HelperLibrary
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.[Interface]
Imports ZALDETIA.PK3.DataAccessLayer


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed directly, so each must hold at least
    ''' iWindowCount entries, and lWsInfos must hold at least iWindowsetCount entries. A zero or
    ''' negative iWindowCount makes the outer loop do nothing. Within this method, the effects are
    ''' the changed containers, the added history rows and the cached condition fields on each
    ''' WindowInfo_PB8.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S66(
        ByVal iWindowCount As Integer, _
        ByVal iMullCount As Integer, _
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
        ' Working value for the current rule: first the looked-up factor or charge, then the
        ' combined result that is written back to the container.
        Dim fPrice_temp As Single
        ' Keeps the rule's own input (the lookup result, or the constant 2) before it is combined
        ' with the existing modifier, so AddPricingHistory receives both the input and the final
        ' value.
        Dim pricingForBasePriceMod As Single
        Dim pi As GrilleAppInfo_PB8
        Dim szSearchTerm As String
        Dim szSearchTermByClass As String
        Dim szAttrColName As String
        ' Match flag shared by every rule below. Each rule starts by reassigning it, and each "If
        ' Not" block retries an alternative condition set only while the flag is still False.
        Dim bIsSDLT As Boolean
        Dim PMC As PriceModContainer
        Dim wi As WindowInfo_PB8
        ' Declared outside the loop, so when no window set contains the current window it keeps
        ' the set found for the previous unit, or Nothing on the first unit.
        Dim iCurrentWS As WindowSetInfo_PB8 = Nothing

        ' The index i ties together the unit's price-mod container, its window info, its grille
        ' info and the unit index passed to AddPricingHistory.
        For i As Integer = 0 To iWindowCount - 1
            ' Every Get/SetPriceModValue call below reads and writes this unit's container by
            ' modifier name.
            PMC = m_lUnitPriceMods(i)
            wi = lWinInfos(i)
            pi = lGaInfos(i)
            ' Linear search for a window set whose Windows collection contains this unit's window.
            ' Exit For keeps the first match when several sets contain it.
            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(wi.oWindow) Then
                    iCurrentWS = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Rule 88135 needs series 32, custom sizing 2, 3 or 4, and the IsExteriorDoor custom
            ' condition true. The three blocks are alternatives joined by OR, each tried only if
            ' the previous one left the flag False.
            bIsSDLT = (wi.iSeriesID = 32 AndAlso wi.iCustomSizing = 2)
            If bIsSDLT Then
                ' Memoized check: CustomCondition runs at most once per unit in this method.
                ' Clearing the CFNotSet flag makes later tests, including the ones in rule 88140,
                ' read CF_IsExteriorDoor directly.
                If wi.CFNotSet_IsExteriorDoor Then
                    wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsExteriorDoor = False
                End If
                bIsSDLT = wi.CF_IsExteriorDoor
            End If
            ' Second alternative. Because CF_IsExteriorDoor is cached, reaching it again never
            ' triggers a second CustomCondition call for the same unit.
            If Not bIsSDLT Then
                bIsSDLT = (wi.iSeriesID = 32 AndAlso wi.iCustomSizing = 3)
                If bIsSDLT Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsSDLT = wi.CF_IsExteriorDoor
                End If
            End If
            If Not bIsSDLT Then
                bIsSDLT = (wi.iSeriesID = 32 AndAlso wi.iCustomSizing = 4)
                If bIsSDLT Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsSDLT = wi.CF_IsExteriorDoor
                End If
            End If
            ' Multiplies the existing Base Price by the factor looked up for the unit's series;
            ' for example, a factor of 1.1 on a Base Price of 500 gives 550 before rounding.
            If bIsSDLT Then
                ' Implicit Integer-to-String conversion: series 32 becomes the search key "32".
                szSearchTerm = wi.iSeriesID
                szSearchTermByClass = String.Empty
                szAttrColName = "Vinyl Non-std door multiplier"
                ' Every lookup in this method passes "0" as the second argument and m_iPriceBookID
                ' as the last one, so results depend on the active price book.
                fPrice_temp = DataAccess.LookupPricingAttr(szAttrColName, "0", szSearchTerm, szSearchTermByClass, m_iPriceBookID)
                pricingForBasePriceMod = fPrice_temp
                fPrice_temp = fPrice_temp * PMC.GetPriceModValue("Base Price")
                ' Rounded with Me.Round using 1 and RoundingDirections.Up_On_5 before storing, so
                ' the container and the history entry both carry the rounded value.
                fPrice_temp = Me.Round(fPrice_temp, 1, RoundingDirections.Up_On_5)
                PMC.SetPriceModValue("Base Price", fPrice_temp)
                ' History entry with operator "x", rule id 88135 and the raw factor. The -1
                ' arguments and FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE are the same in every entry
                ' this method writes.
                AddPricingHistory("Base Price", fPrice_temp, i, -1, Global.WeltaRia.SubUnitTypes.FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE, -1, "x", 88135, pricingForBasePriceMod, False)
            End If

            ' Rule 88136 needs a hinging answer other than "SDLT" with the hinging question
            ' visible, a Fiberglass sash answer that is visible, and both IsSubUnitIncludedSash
            ' and NewKDoor1CutDown true. AndAlso skips IsVisible once the answer comparison fails.
            bIsSDLT = (wi.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(wi.Q20_Unit_Hinging))
            bIsSDLT = (bIsSDLT AndAlso wi.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
            If bIsSDLT Then
                If wi.CFNotSet_IsSubUnitIncludedSash Then
                    wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bIsSDLT = wi.CF_IsSubUnitIncludedSash
            End If
            ' Reached only while the flag is still True, so NewKDoor1CutDown is computed only for
            ' units that passed the sash checks.
            If bIsSDLT Then
                If wi.CFNotSet_NewKDoor1CutDown Then
                    wi.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_NewKDoor1CutDown = False
                End If
                bIsSDLT = wi.CF_NewKDoor1CutDown
            End If
            ' Alternative with "Steel (Fire Rated)" in place of Fiberglass. It reuses any
            ' IsSubUnitIncludedSash and NewKDoor1CutDown answers cached by the Fiberglass attempt.
            If Not bIsSDLT Then
                bIsSDLT = (wi.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(wi.Q20_Unit_Hinging))
                bIsSDLT = (bIsSDLT AndAlso wi.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
                If bIsSDLT Then
                    If wi.CFNotSet_IsSubUnitIncludedSash Then
                        wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsSDLT = wi.CF_IsSubUnitIncludedSash
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_NewKDoor1CutDown Then
                        wi.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_NewKDoor1CutDown = False
                    End If
                    bIsSDLT = wi.CF_NewKDoor1CutDown
                End If
            End If
            ' Replaces the modifier (operator "="): the panel modifier becomes the one-cutdown
            ' charge looked up by the unit's QV16 pricing-lookup answer.
            If bIsSDLT Then
                szSearchTerm = wi.QV16_Unit_PricingLookupAnswer
                szSearchTermByClass = String.Empty
                szAttrColName = "Fiberglass Door Cutdown Charge 1 cutdown 2017"
                fPrice_temp = DataAccess.LookupPricingAttr(szAttrColName, "0", szSearchTerm, szSearchTermByClass, m_iPriceBookID)
                pricingForBasePriceMod = fPrice_temp
                PMC.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice_temp)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice_temp, i, -1, Global.WeltaRia.SubUnitTypes.FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE, -1, "=", 88136, pricingForBasePriceMod, False)
            End If

            ' Rule 88137 uses the same non-SDLT hinging and Fiberglass sash test as above but
            ' requires NewKDoor2CutDown. This rule has no Steel alternative.
            bIsSDLT = (wi.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(wi.Q20_Unit_Hinging))
            bIsSDLT = (bIsSDLT AndAlso wi.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
            If bIsSDLT Then
                If wi.CFNotSet_IsSubUnitIncludedSash Then
                    wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bIsSDLT = wi.CF_IsSubUnitIncludedSash
            End If
            If bIsSDLT Then
                If wi.CFNotSet_NewKDoor2CutDown Then
                    wi.CF_NewKDoor2CutDown = CustomCondition("NewKDoor2CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_NewKDoor2CutDown = False
                End If
                bIsSDLT = wi.CF_NewKDoor2CutDown
            End If
            ' Also an overwrite, so if the one-cutdown rule matched too, this two-cutdown charge
            ' is the value left in the container.
            If bIsSDLT Then
                szSearchTerm = wi.QV16_Unit_PricingLookupAnswer
                szSearchTermByClass = String.Empty
                szAttrColName = "Fiberglass Door Cutdown Charge 2 cutdowns 2017"
                fPrice_temp = DataAccess.LookupPricingAttr(szAttrColName, "0", szSearchTerm, szSearchTermByClass, m_iPriceBookID)
                pricingForBasePriceMod = fPrice_temp
                PMC.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice_temp)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice_temp, i, -1, Global.WeltaRia.SubUnitTypes.FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE, -1, "=", 88137, pricingForBasePriceMod, False)
            End If

            ' Rule 88138 needs a Fiberglass sash with any hinging, plus IsSubUnitIncludedSash,
            ' IsTwoWide and NewKDoor2CutDown, or the same set with NewKDoor1CutDown in the
            ' alternative below. It doubles whatever panel charge the earlier rules set, so it
            ' must stay after rules 88136 and 88137.
            bIsSDLT = (wi.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
            If bIsSDLT Then
                If wi.CFNotSet_IsSubUnitIncludedSash Then
                    wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bIsSDLT = wi.CF_IsSubUnitIncludedSash
            End If
            ' IsTwoWide is computed only after the sash checks pass, and its cached answer is
            ' reused by the alternative below.
            If bIsSDLT Then
                If wi.CFNotSet_IsTwoWide Then
                    wi.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsTwoWide = False
                End If
                bIsSDLT = wi.CF_IsTwoWide
            End If
            If bIsSDLT Then
                If wi.CFNotSet_NewKDoor2CutDown Then
                    wi.CF_NewKDoor2CutDown = CustomCondition("NewKDoor2CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_NewKDoor2CutDown = False
                End If
                bIsSDLT = wi.CF_NewKDoor2CutDown
            End If
            ' NewKDoor1CutDown alternative. IsSubUnitIncludedSash and IsTwoWide come from the
            ' cache filled by the first attempt whenever that attempt got far enough to compute
            ' them.
            If Not bIsSDLT Then
                bIsSDLT = (wi.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
                If bIsSDLT Then
                    If wi.CFNotSet_IsSubUnitIncludedSash Then
                        wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsSDLT = wi.CF_IsSubUnitIncludedSash
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsTwoWide Then
                        wi.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsTwoWide = False
                    End If
                    bIsSDLT = wi.CF_IsTwoWide
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_NewKDoor1CutDown Then
                        wi.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_NewKDoor1CutDown = False
                    End If
                    bIsSDLT = wi.CF_NewKDoor1CutDown
                End If
            End If
            ' Multiplies by the constant 2 rather than a looked-up value; for example, a panel
            ' charge of 120 becomes 240, and pricingForBasePriceMod records 2.
            If bIsSDLT Then
                fPrice_temp = 0
                fPrice_temp = fPrice_temp + 2
                pricingForBasePriceMod = fPrice_temp
                ' The doubling applies to whatever GetPriceModValue returns for this modifier,
                ' including for units where rules 88136 and 88137 wrote nothing.
                fPrice_temp = fPrice_temp * PMC.GetPriceModValue("Non-Standard Size Fiberglass Panel")
                PMC.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice_temp)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice_temp, i, -1, Global.WeltaRia.SubUnitTypes.FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE, -1, "x", 88138, pricingForBasePriceMod, False)
            End If

            ' Rule 88139 needs a visible hinging answer exactly "SDLT" and IsSubUnitIncludedSash,
            ' in three alternatives: Fiberglass with NewKDoor1CutDown, Steel (Fire Rated) with
            ' NewKDoor1CutDown, or Fiberglass with NewKDoor2CutDown. Rules 88136 and 88137 require
            ' a non-SDLT answer, so no unit matches both them and this rule.
            bIsSDLT = (wi.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wi.Q20_Unit_Hinging))
            bIsSDLT = (bIsSDLT AndAlso wi.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
            If bIsSDLT Then
                If wi.CFNotSet_IsSubUnitIncludedSash Then
                    wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bIsSDLT = wi.CF_IsSubUnitIncludedSash
            End If
            If bIsSDLT Then
                If wi.CFNotSet_NewKDoor1CutDown Then
                    wi.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_NewKDoor1CutDown = False
                End If
                bIsSDLT = wi.CF_NewKDoor1CutDown
            End If
            ' Steel (Fire Rated) alternative for one cutdown. The hinging test is recomputed
            ' because the flag was overwritten by the failed Fiberglass attempt.
            If Not bIsSDLT Then
                bIsSDLT = (wi.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wi.Q20_Unit_Hinging))
                bIsSDLT = (bIsSDLT AndAlso wi.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
                If bIsSDLT Then
                    If wi.CFNotSet_IsSubUnitIncludedSash Then
                        wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsSDLT = wi.CF_IsSubUnitIncludedSash
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_NewKDoor1CutDown Then
                        wi.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_NewKDoor1CutDown = False
                    End If
                    bIsSDLT = wi.CF_NewKDoor1CutDown
                End If
            End If
            ' Fiberglass two-cutdown alternative, the last chance for rule 88139.
            If Not bIsSDLT Then
                bIsSDLT = (wi.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wi.Q20_Unit_Hinging))
                bIsSDLT = (bIsSDLT AndAlso wi.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(wi.Q28_Unit_SashMaterial))
                If bIsSDLT Then
                    If wi.CFNotSet_IsSubUnitIncludedSash Then
                        wi.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsSDLT = wi.CF_IsSubUnitIncludedSash
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_NewKDoor2CutDown Then
                        wi.CF_NewKDoor2CutDown = CustomCondition("NewKDoor2CutDown", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_NewKDoor2CutDown = False
                    End If
                    bIsSDLT = wi.CF_NewKDoor2CutDown
                End If
            End If
            ' Overwrites the panel modifier with the SDLT cutdown charge. For an SDLT-hinged
            ' two-wide Fiberglass unit, the doubling from rule 88138 is therefore replaced by this
            ' looked-up value.
            If bIsSDLT Then
                szSearchTerm = wi.QV16_Unit_PricingLookupAnswer
                szSearchTermByClass = String.Empty
                szAttrColName = "Fiberglass Door Cutdown Charge sdlt 2017"
                fPrice_temp = DataAccess.LookupPricingAttr(szAttrColName, "0", szSearchTerm, szSearchTermByClass, m_iPriceBookID)
                pricingForBasePriceMod = fPrice_temp
                PMC.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice_temp)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice_temp, i, -1, Global.WeltaRia.SubUnitTypes.FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE, -1, "=", 88139, pricingForBasePriceMod, False)
            End If

            ' Rule 88140 needs custom sizing 2 or 4, a nominal size other than "Oversized", an
            ' exterior door, and none of IsRemodbyCustomSizeForPricingException, IsVinyl,
            ' IsVistaLuxe or RunNewXDFrame. It also needs either IsCompleteUnit (first two
            ' alternatives) or IsLooseFrame (last two).
            bIsSDLT = (wi.iCustomSizing = 2 AndAlso wi.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsSDLT Then
                If wi.CFNotSet_IsCompleteUnit Then
                    wi.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsCompleteUnit = False
                End If
                bIsSDLT = wi.CF_IsCompleteUnit
            End If
            If bIsSDLT Then
                ' For series-32 units, IsExteriorDoor may already be cached by rule 88135, in
                ' which case no new CustomCondition call is made.
                If wi.CFNotSet_IsExteriorDoor Then
                    wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsExteriorDoor = False
                End If
                bIsSDLT = wi.CF_IsExteriorDoor
            End If
            ' Negated conditions apply Not to the cached value, so a True answer here ends this
            ' alternative with the flag False.
            If bIsSDLT Then
                If wi.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    wi.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bIsSDLT = Not wi.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bIsSDLT Then
                If wi.CFNotSet_IsVinyl Then
                    wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsVinyl = False
                End If
                bIsSDLT = Not wi.CF_IsVinyl
            End If
            If bIsSDLT Then
                If wi.CFNotSet_IsVistaLuxe Then
                    wi.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_IsVistaLuxe = False
                End If
                bIsSDLT = Not wi.CF_IsVistaLuxe
            End If
            If bIsSDLT Then
                If wi.CFNotSet_RunNewXDFrame Then
                    wi.CF_RunNewXDFrame = CustomCondition("RunNewXDFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    wi.CFNotSet_RunNewXDFrame = False
                End If
                bIsSDLT = Not wi.CF_RunNewXDFrame
            End If
            ' Sizing-4 variant of the complete-unit set. A sizing-2 unit that failed the first set
            ' fails here at the sizing test, before any condition is computed.
            If Not bIsSDLT Then
                bIsSDLT = (wi.iCustomSizing = 4 AndAlso wi.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsSDLT Then
                    If wi.CFNotSet_IsCompleteUnit Then
                        wi.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsCompleteUnit = False
                    End If
                    bIsSDLT = wi.CF_IsCompleteUnit
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsSDLT = wi.CF_IsExteriorDoor
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        wi.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bIsSDLT = Not wi.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bIsSDLT = Not wi.CF_IsVinyl
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsVistaLuxe Then
                        wi.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsVistaLuxe = False
                    End If
                    bIsSDLT = Not wi.CF_IsVistaLuxe
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_RunNewXDFrame Then
                        wi.CF_RunNewXDFrame = CustomCondition("RunNewXDFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_RunNewXDFrame = False
                    End If
                    bIsSDLT = Not wi.CF_RunNewXDFrame
                End If
            End If
            ' Loose-frame variant for sizing 2: IsLooseFrame replaces IsCompleteUnit, and the
            ' exterior-door test comes first.
            If Not bIsSDLT Then
                bIsSDLT = (wi.iCustomSizing = 2 AndAlso wi.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsSDLT Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsSDLT = wi.CF_IsExteriorDoor
                End If
                ' IsLooseFrame is computed only for units that reach this point, and its cached
                ' answer serves the sizing-4 variant below.
                If bIsSDLT Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bIsSDLT = wi.CF_IsLooseFrame
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        wi.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bIsSDLT = Not wi.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bIsSDLT = Not wi.CF_IsVinyl
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsVistaLuxe Then
                        wi.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsVistaLuxe = False
                    End If
                    bIsSDLT = Not wi.CF_IsVistaLuxe
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_RunNewXDFrame Then
                        wi.CF_RunNewXDFrame = CustomCondition("RunNewXDFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_RunNewXDFrame = False
                    End If
                    bIsSDLT = Not wi.CF_RunNewXDFrame
                End If
            End If
            ' Loose-frame variant for sizing 4. It is the last alternative, so a False result here
            ' leaves rule 88140 unapplied for the unit.
            If Not bIsSDLT Then
                bIsSDLT = (wi.iCustomSizing = 4 AndAlso wi.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsSDLT Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsSDLT = wi.CF_IsExteriorDoor
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bIsSDLT = wi.CF_IsLooseFrame
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        wi.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bIsSDLT = Not wi.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bIsSDLT = Not wi.CF_IsVinyl
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_IsVistaLuxe Then
                        wi.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_IsVistaLuxe = False
                    End If
                    bIsSDLT = Not wi.CF_IsVistaLuxe
                End If
                If bIsSDLT Then
                    If wi.CFNotSet_RunNewXDFrame Then
                        wi.CF_RunNewXDFrame = CustomCondition("RunNewXDFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        wi.CFNotSet_RunNewXDFrame = False
                    End If
                    bIsSDLT = Not wi.CF_RunNewXDFrame
                End If
            End If
            ' Adds (operator "+") the frame charge looked up by series ID to the existing
            ' "Non-Standard Size Frame" modifier; for example, 35 added to an existing 15 gives
            ' 50. It is the only additive rule here and the last step for each unit.
            If bIsSDLT Then
                szSearchTerm = wi.iSeriesID
                szSearchTermByClass = String.Empty
                szAttrColName = "Non-std width XD frame 2017"
                fPrice_temp = DataAccess.LookupPricingAttr(szAttrColName, "0", szSearchTerm, szSearchTermByClass, m_iPriceBookID)
                pricingForBasePriceMod = fPrice_temp
                fPrice_temp = fPrice_temp + PMC.GetPriceModValue("Non-Standard Size Frame")
                PMC.SetPriceModValue("Non-Standard Size Frame", fPrice_temp)
                AddPricingHistory("Non-Standard Size Frame", fPrice_temp, i, -1, Global.WeltaRia.SubUnitTypes.FAKE_NON_UNIT_SKIN_OPTION_WALL_VALUE, -1, "+", 88140, pricingForBasePriceMod, False)
            End If
        Next
    End Sub

End Class
