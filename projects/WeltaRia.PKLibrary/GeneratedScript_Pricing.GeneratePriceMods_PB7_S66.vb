' Applies a price book's door adjustments to each unit's price modifiers, one window index at a
' time. For each index it takes the matching PriceModContainer from m_lUnitPriceMods and the
' matching WindowInfo_PB7. It then tests series, custom-sizing values, question answers and named
' custom conditions. Where a rule holds, it gets an amount or factor from
' DataAccess.LookupPricingAttr or a constant, applies it to a named modifier, and records the step
' with AddPricingHistory. Rules run in a fixed order and several share one modifier, so later
' rules multiply, add to or overwrite what earlier ones left. Custom conditions are cached on the
' window info through paired CF_ and CFNotSet_ fields, so each one reaches CustomCondition at most
' once per window in this method.
Option Strict Off
Option Explicit On

Imports ZALDETIA.DataLayer.Interface
Imports ZALDETIA.PricingLayer
Imports WeltaRia
Imports WeltaRia.DataAccess
Imports WeltaRia.Interface
Imports WeltaRia.Guids
Imports WeltaRia.OptimizerLayer
Imports PK3 = PK3
Imports PK1 = PK1
Imports PK35 = PK35

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Function Pricing: GeneratePriceMods_PB7_S66"

    ''' <summary>
    ''' Loops over window indexes 0 to iWindowCount - 1 and uses the same index i for
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos, so each of them must hold at least iWindowCount
    ''' entries. With iWindowCount at 0 the body never runs and nothing is changed. Nothing is
    ''' returned; results live only in the per-unit containers and in the pricing history entries
    ''' added along the way.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S66(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' fPrice carries the value written to the modifier, while fPctIncrease keeps the raw
        ' looked-up factor or amount so the history entry can show what was applied as well as the
        ' result.
        Dim fPctIncrease, fPrice As Single
        Dim oWinGrille As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' Arguments for LookupPricingAttr. Option Strict Off lets Integer values such as iSeriesID
        ' be assigned into sKey without an explicit conversion.
        Dim sKey, sSubKey, sAttr As String
        ' Holds the verdict of the rule being evaluated. Each rule begins by reassigning it, and
        ' "If Not bResult" blocks act as OR alternatives that run only when every earlier
        ' alternative of the same rule failed.
        Dim bResult As Boolean
        Dim oPriceMods As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7

        ' Declared outside the window loop and never reset. If no window set contains a window,
        ' the value found for the previous window stays in place.
        Dim oCurWinSetInfo As WindowSetInfo_PB7 = Nothing

        For i As Integer = 0 To iWindowCount - 1
            ' The price modifiers for unit i. Every Get/SetPriceModValue call below reads and
            ' writes this container only, so one window's rules never touch another unit's
            ' modifiers.
            oPriceMods = m_lUnitPriceMods.Item(CInt(i))

            oWinInfo = lWinInfos(i)
            oWinGrille = lGaInfos(i)

            'Find the Windowset that contains this window
            For y As Integer = 0 To iWindowsetCount - 1
                ' Takes the first window set whose Windows collection contains this window object,
                ' and Exit For stops the search at that match.
                If lWsInfos(y).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oCurWinSetInfo = lWsInfos(y)
                    Exit For
                End If
            Next

            'Non-standard multiplier for Vinyl doors
            bResult = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2)
            ' Vinyl non-standard multiplier rule, first alternative: series 32 with custom sizing
            ' 2, which must also pass the IsExteriorDoor condition. The cheap field comparison
            ' runs first, so CustomCondition is only called for candidate units.
            If bResult Then
                ' Caching pattern used throughout: CFNotSet_ marks that a condition has not yet
                ' been evaluated for this window. The first evaluation stores the answer in the
                ' CF_ field and clears the flag, and every later check reads the stored answer.
                ' Clearing the flag is what prevents repeat CustomCondition calls.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bResult = oWinInfo.CF_IsExteriorDoor
            End If

            ' Second alternative: series 32 with custom sizing 3. If the first alternative already
            ' evaluated IsExteriorDoor, the cached value is reused here, so an exterior-door test
            ' that failed once fails again without a new call.
            If Not bResult Then
                bResult = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3)
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
            End If

            ' Third alternative: series 32 with custom sizing 4. Together the three alternatives
            ' mean series 32 with sizing 2, 3 or 4 and an exterior door.
            If Not bResult Then
                bResult = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4)
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
            End If

            If bResult Then
                ' The series ID becomes the lookup key, and the sub-key is empty, so the
                ' multiplier depends only on series and price book.
                sKey = oWinInfo.iSeriesID
                sSubKey = String.Empty
                sAttr = "Vinyl Non-std door multiplier"
                fPrice = Me.DataAccess.LookupPricingAttr(sAttr, "0", sKey, sSubKey, Me.m_iPriceBookID)
                fPctIncrease = fPrice
                ' Scales the current Base Price by the looked-up factor. For example, a factor of
                ' 1.1 on a Base Price of 2000 gives 2200, which is then rounded and written back.
                fPrice = fPrice * oPriceMods.GetPriceModValue("Base Price")
                ' Rounds through Round with step 1.0 and the half-up direction before storing, so
                ' the stored Base Price is the rounded figure, not the raw product.
                fPrice = Round(fPrice, 1.0!, RoundingDirections.roundHalfUp)
                oPriceMods.SetPriceModValue("Base Price", fPrice)
                ' Records a multiply step ("x") on Base Price for unit i, passing the factor as
                ' fPctIncrease and the new base price as the value.
                AddPricingHistory("Base Price", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "x", 85940, fPctIncrease, False)
            End If

            ' Fiberglass one-cutdown rule for non-SDLT units. Hinging must be visible and not
            ' SDLT, and sash material must be visible and Fiberglass. The IsVisible checks mean an
            ' answer on a hidden question does not trigger the rule.
            bResult = (Not (oWinInfo.QV20_Unit_HingingAnswer = "SDLT") AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
            bResult = bResult AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
            If bResult Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bResult = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            ' NewKDoor1CutDown is asked only after IsSubUnitIncludedSash passes, so its custom
            ' condition is never evaluated for units without an included sash.
            If bResult Then
                If oWinInfo.CFNotSet_NewKDoor1CutDown Then
                    oWinInfo.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_NewKDoor1CutDown = False
                End If
                bResult = oWinInfo.CF_NewKDoor1CutDown
            End If

            ' Second alternative of the same rule, with Steel (Fire Rated) sash in place of
            ' Fiberglass. The other requirements and conditions are the same.
            If Not bResult Then
                bResult = (Not (oWinInfo.QV20_Unit_HingingAnswer = "SDLT") AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
                bResult = bResult AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
                If bResult Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bResult = oWinInfo.CF_IsSubUnitIncludedSash
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_NewKDoor1CutDown Then
                        oWinInfo.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_NewKDoor1CutDown = False
                    End If
                    bResult = oWinInfo.CF_NewKDoor1CutDown
                End If
            End If

            ' Charge keyed by the pricing-lookup answer rather than the series, so different
            ' answers can carry different one-cutdown charges.
            If bResult Then
                'query prompt                   - Pricing Lookup
                sKey = oWinInfo.QV16_Unit_PricingLookupAnswer
                sSubKey = String.Empty
                sAttr = "Fiberglass Door Cutdown Charge 1 cutdown 2017"
                fPrice = Me.DataAccess.LookupPricingAttr(sAttr, "0", sKey, sSubKey, Me.m_iPriceBookID)
                fPctIncrease = fPrice
                ' Assigns (history operator "="), replacing whatever Non-Standard Size Fiberglass
                ' Panel held before rather than adding to it.
                oPriceMods.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "=", 85941, fPctIncrease, False)
            End If

            ' Two-cutdown rule for non-SDLT units. The structure matches the one-cutdown rule, but
            ' only Fiberglass sash qualifies and the final condition is NewKDoor2CutDown.
            bResult = (Not (oWinInfo.QV20_Unit_HingingAnswer = "SDLT") AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
            bResult = bResult AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
            If bResult Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bResult = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            If bResult Then
                If oWinInfo.CFNotSet_NewKDoor2CutDown Then
                    oWinInfo.CF_NewKDoor2CutDown = CustomCondition("NewKDoor2CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_NewKDoor2CutDown = False
                End If
                bResult = oWinInfo.CF_NewKDoor2CutDown
            End If

            If bResult Then
                'query prompt                   - Pricing Lookup
                sKey = oWinInfo.QV16_Unit_PricingLookupAnswer
                sSubKey = String.Empty
                sAttr = "Fiberglass Door Cutdown Charge 2 cutdowns 2017"
                fPrice = Me.DataAccess.LookupPricingAttr(sAttr, "0", sKey, sSubKey, Me.m_iPriceBookID)
                fPctIncrease = fPrice
                ' Also assigns, so a unit that passes both the one-cutdown and two-cutdown
                ' conditions ends up with the two-cutdown charge, because this rule runs later.
                oPriceMods.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "=", 85942, fPctIncrease, False)
            End If

            ' Doubling rule: a Fiberglass sash with an included sub-unit, the IsTwoWide condition
            ' and the two-cutdown condition. Unlike the rules above it does not test hinging, so
            ' it can also fire for SDLT units.
            bResult = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
            If bResult Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bResult = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsTwoWide Then
                    oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsTwoWide = False
                End If
                bResult = oWinInfo.CF_IsTwoWide
            End If
            ' IsTwoWide is checked before the cutdown condition, so NewKDoor2CutDown is only
            ' evaluated here for two-wide units.
            If bResult Then
                If oWinInfo.CFNotSet_NewKDoor2CutDown Then
                    oWinInfo.CF_NewKDoor2CutDown = CustomCondition("NewKDoor2CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_NewKDoor2CutDown = False
                End If
                bResult = oWinInfo.CF_NewKDoor2CutDown
            End If

            ' Alternative with the one-cutdown condition in place of the two-cutdown one. The rule
            ' therefore fires for two-wide fiberglass units with either cutdown condition.
            If Not bResult Then
                bResult = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
                If bResult Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bResult = oWinInfo.CF_IsSubUnitIncludedSash
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bResult = oWinInfo.CF_IsTwoWide
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_NewKDoor1CutDown Then
                        oWinInfo.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_NewKDoor1CutDown = False
                    End If
                    bResult = oWinInfo.CF_NewKDoor1CutDown
                End If
            End If

            ' The factor is a fixed 2 built from zero, not a lookup, and is stored in fPctIncrease
            ' for the history entry just like a looked-up factor.
            If bResult Then
                fPrice = 0
                fPrice = fPrice + 2

                fPctIncrease = fPrice
                ' Multiplies whatever the panel modifier currently holds. For example, a
                ' one-cutdown charge of 175 set above becomes 350. If no earlier rule set the
                ' modifier, the container's existing value is doubled instead.
                fPrice = fPrice * oPriceMods.GetPriceModValue("Non-Standard Size Fiberglass Panel")
                oPriceMods.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice)
                ' Recorded as a multiply step ("x") with factor 2 against unit i.
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "x", 85943, fPctIncrease, False)
            End If

            ' SDLT cutdown rule, first alternative: hinging must be visible and equal SDLT, with a
            ' visible Fiberglass sash, an included sub-unit and the one-cutdown condition.
            bResult = (oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
            bResult = bResult AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
            If bResult Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bResult = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            If bResult Then
                If oWinInfo.CFNotSet_NewKDoor1CutDown Then
                    oWinInfo.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_NewKDoor1CutDown = False
                End If
                bResult = oWinInfo.CF_NewKDoor1CutDown
            End If

            ' Second alternative: an SDLT unit with a Steel (Fire Rated) sash and the one-cutdown
            ' condition.
            If Not bResult Then
                bResult = (oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
                bResult = bResult AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
                If bResult Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bResult = oWinInfo.CF_IsSubUnitIncludedSash
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_NewKDoor1CutDown Then
                        oWinInfo.CF_NewKDoor1CutDown = CustomCondition("NewKDoor1CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_NewKDoor1CutDown = False
                    End If
                    bResult = oWinInfo.CF_NewKDoor1CutDown
                End If
            End If

            ' Third alternative: an SDLT unit with a Fiberglass sash and the two-cutdown
            ' condition. So fiberglass SDLT units qualify with either cutdown, while steel ones
            ' qualify only with one.
            If Not bResult Then
                bResult = (oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
                bResult = bResult AndAlso (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial))
                If bResult Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bResult = oWinInfo.CF_IsSubUnitIncludedSash
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_NewKDoor2CutDown Then
                        oWinInfo.CF_NewKDoor2CutDown = CustomCondition("NewKDoor2CutDown", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_NewKDoor2CutDown = False
                    End If
                    bResult = oWinInfo.CF_NewKDoor2CutDown
                End If
            End If

            ' Keyed by the pricing-lookup answer, using the SDLT charge attribute.
            If bResult Then
                'query prompt                   - Pricing Lookup
                sKey = oWinInfo.QV16_Unit_PricingLookupAnswer
                sSubKey = String.Empty
                sAttr = "Fiberglass Door Cutdown Charge sdlt 2017"
                fPrice = Me.DataAccess.LookupPricingAttr(sAttr, "0", sKey, sSubKey, Me.m_iPriceBookID)
                fPctIncrease = fPrice
                ' Assigns, so any value the doubling rule left for an SDLT two-wide unit is
                ' replaced by this SDLT charge.
                oPriceMods.SetPriceModValue("Non-Standard Size Fiberglass Panel", fPrice)
                AddPricingHistory("Non-Standard Size Fiberglass Panel", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "=", 85944, fPctIncrease, False)
            End If

            ' Non-standard width frame rule, first alternative: custom sizing 2, not Oversized,
            ' with a complete unit and an exterior door. The unit must also not match the remodel
            ' pricing exception, not be vinyl and not be VistaLuxe.
            bResult = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bResult Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bResult = oWinInfo.CF_IsCompleteUnit
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bResult = oWinInfo.CF_IsExteriorDoor
            End If
            If bResult Then
                ' These last three conditions are negated when read from the cache. A true answer
                ' from CustomCondition blocks the charge, while the cached CF_ field itself keeps
                ' the raw answer.
                If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bResult = Not oWinInfo.CF_IsVinyl
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsVistaLuxe Then
                    oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bResult = Not oWinInfo.CF_IsVistaLuxe
            End If

            ' Second alternative: the same checks with custom sizing 4.
            If Not bResult Then
                bResult = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bResult = oWinInfo.CF_IsCompleteUnit
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oWinInfo.CF_IsVinyl
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bResult = Not oWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' Third alternative: custom sizing 2 with IsLooseFrame in place of IsCompleteUnit. The
            ' remaining conditions are the same.
            If Not bResult Then
                bResult = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bResult = oWinInfo.CF_IsLooseFrame
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oWinInfo.CF_IsVinyl
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bResult = Not oWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' Fourth alternative: custom sizing 4 with a loose frame. Across all four
            ' alternatives, sizing 2 or 4 gets the width charge, provided the unit is either a
            ' complete unit or a loose frame.
            If Not bResult Then
                bResult = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bResult = oWinInfo.CF_IsLooseFrame
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oWinInfo.CF_IsVinyl
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bResult = Not oWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' The width charge is keyed by series ID, like the vinyl multiplier.
            If bResult Then
                'query prompt                   - Pricing Lookup
                sKey = oWinInfo.iSeriesID
                sSubKey = String.Empty
                sAttr = "Non-std width XD frame 2017"
                fPrice = Me.DataAccess.LookupPricingAttr(sAttr, "0", sKey, sSubKey, Me.m_iPriceBookID)
                fPctIncrease = fPrice
                ' Adds to the existing Non-Standard Size Frame value instead of replacing it, so
                ' the later height charge can stack on top of this one.
                fPrice = fPrice + oPriceMods.GetPriceModValue("Non-Standard Size Frame")
                oPriceMods.SetPriceModValue("Non-Standard Size Frame", fPrice)
                ' Recorded as an add step ("+"), with the looked-up charge as fPctIncrease and the
                ' running frame total as the value.
                AddPricingHistory("Non-Standard Size Frame", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "+", 85945, fPctIncrease, False)
            End If

            ' Non-standard height frame rule, first alternative: custom sizing 3 with a complete
            ' unit. The Oversized, exterior door, remodel exception, vinyl and VistaLuxe checks
            ' match the width rule.
            bResult = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bResult Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bResult = oWinInfo.CF_IsCompleteUnit
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bResult = oWinInfo.CF_IsExteriorDoor
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bResult = Not oWinInfo.CF_IsVinyl
            End If
            If bResult Then
                If oWinInfo.CFNotSet_IsVistaLuxe Then
                    oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bResult = Not oWinInfo.CF_IsVistaLuxe
            End If

            ' Second alternative: custom sizing 4 with a complete unit.
            If Not bResult Then
                bResult = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bResult = oWinInfo.CF_IsCompleteUnit
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oWinInfo.CF_IsVinyl
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bResult = Not oWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' Third alternative: custom sizing 4 with a loose frame. Its order differs from the
            ' width rule but gives the same OR result.
            If Not bResult Then
                bResult = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bResult = oWinInfo.CF_IsLooseFrame
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oWinInfo.CF_IsVinyl
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bResult = Not oWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' Fourth alternative: custom sizing 3 with a loose frame. So sizing 3 or 4 gets the
            ' height charge, and sizing 4 can get both width and height charges.
            If Not bResult Then
                bResult = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bResult = oWinInfo.CF_IsLooseFrame
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oWinInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    bResult = Not oWinInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oWinInfo.CF_IsVinyl
                End If
                If bResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bResult = Not oWinInfo.CF_IsVistaLuxe
                End If
            End If

            If bResult Then
                'query prompt                   - Pricing Lookup
                sKey = oWinInfo.iSeriesID
                sSubKey = String.Empty
                sAttr = "Non-std height XD frame 2017"
                fPrice = Me.DataAccess.LookupPricingAttr(sAttr, "0", sKey, sSubKey, Me.m_iPriceBookID)
                fPctIncrease = fPrice
                ' Accumulates onto the frame modifier. For a sizing-4 unit starting at 0 with a
                ' width charge of 60 and a height charge of 45, the frame ends at 105.
                fPrice = fPrice + oPriceMods.GetPriceModValue("Non-Standard Size Frame")
                oPriceMods.SetPriceModValue("Non-Standard Size Frame", fPrice)
                ' Recorded as a second add step, so a sizing-4 unit gets two frame history entries
                ' for the same unit index.
                AddPricingHistory("Non-Standard Size Frame", fPrice, CSng(i), -1.0!, CType(-1, WeltaRia.SubUnitTypes), -1.0!, "+", 85946, fPctIncrease, False)
            End If

        Next

    End Sub

#End Region

End Class
