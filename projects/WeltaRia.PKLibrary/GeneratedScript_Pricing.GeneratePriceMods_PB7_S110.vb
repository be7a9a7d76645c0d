' Adds hardware-related price modifiers to each unit's price container. For each window index it
' walks a fixed series of rules, each tagged with a numeric id in its trailing comment. A rule
' checks questionnaire answers and their visibility and a chain of custom conditions. It then
' prices the item, through CustomValue or a DataAccess.LookupPricingAttr table lookup, and writes
' the result into a named modifier on the matching PriceModContainer from m_lUnitPriceMods. A "+"
' rule adds to the modifier's current value and an "=" rule overwrites it. Rule order therefore
' matters: an overwrite discards anything accumulated before it, and the doubling rules read a
' value set one rule earlier. Custom condition results are cached on the WindowInfo_PB7 through
' paired CFNotSet_/CF_ fields, so each condition is evaluated at most once per window.
#Region "Imports statements"

Imports WeltaRia.DataAccessInterface
Imports WeltaRia.ComponentInterface
Imports WeltaRia.Expressions
Imports WeltaRia.CADLibrary

#End Region

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs once per window for indexes 0 to iWindowCount - 1, and does nothing when iWindowCount
    ''' is 0. It reads m_lUnitPriceMods, lWinInfos and lGaInfos at the same index, so each must hold
    ''' at least iWindowCount entries. lWsInfos must hold at least iWindowsetCount entries. Every
    ''' AddPricingHistory call passes the window index, three -1 values and False, and differs only
    ''' in modifier name, operator, rule id and amounts.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S110(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
    ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7,
    ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, _
    ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' fBasePrice is the value written into the container. For "+" rules it is the new running
        ' total, so it differs from fUnRoundedPrice, which holds this rule's own amount. Example:
        ' a lookup of 25 on a modifier already at 10 stores 35 and records both 35 and 25.
        Dim fBasePrice As Single
        Dim fUnRoundedPrice As Single
        Dim oGaInfo As GrilleAppInfo_PB7
        Dim sCommonAttr As String
        Dim sSpecificAttr As String
        Dim sFormula As String
        ' Reused by every rule. Each rule starts it fresh, either by setting it True or by
        ' assigning it a condition result, and each gating check can only clear it.
        Dim bAddMod As Boolean
        Dim oPriceContainer As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB7
        ' Initialised once, outside the window loop. A window that matches no set therefore leaves
        ' the previous window's match in place.
        Dim oWindowSetInfo As WindowSetInfo_PB7 = Nothing
        For iIndex As Integer = 0 To iWindowCount - 1
            ' The price container is taken from the same index as the window info, so unit prices
            ' and window infos must stay aligned.
            oPriceContainer = m_lUnitPriceMods(iIndex)
            oWindowInfo = lWinInfos(iIndex)
            oGaInfo = lGaInfos(iIndex)
            ' Finds the first window set whose Windows collection contains this window and stops
            ' at that match.
            For iIndex2 As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iIndex2).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(iIndex2)
                    Exit For
                End If
            Next
            ' Rule 86148 applies when the operating hardware answer is "Stainless Steel" and the
            ' question is visible. It is skipped for component-parts hardware and for vinyl units.
            If oWindowInfo.QV167_HardwareAccessories_OperatingHardwareAnswer = "Stainless Steel" AndAlso IsVisible(oWindowInfo.Q167_HardwareAccessories_OperatingHardware) Then '86148
                bAddMod = True
                ' The caching pattern used throughout: a True CFNotSet_ flag means the condition
                ' has not been evaluated yet. The first evaluation stores the result in the CF_
                ' field and clears the flag. Later rules, and later code reading this window info,
                ' then reuse the stored result without calling CustomCondition again.
                If oWindowInfo.CFNotSet_IsComponentPartsHardware Then
                    oWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                If oWindowInfo.CF_IsComponentPartsHardware Then
                    bAddMod = False
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    If oWindowInfo.CF_IsVinyl Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    ' The price comes from the named custom value rather than a table lookup. It
                    ' is added to whatever "Operating\Locking Hardware" already holds.
                    fUnRoundedPrice = CustomValue("ReturnOperatingLockingHardwarePrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
                    fBasePrice = fUnRoundedPrice
                    fBasePrice = fBasePrice + oPriceContainer.GetPriceModValue("Operating\Locking Hardware")
                    oPriceContainer.SetPriceModValue("Operating\Locking Hardware", fBasePrice)
                    AddPricingHistory("Operating\Locking Hardware", fBasePrice, iIndex, -1, -1, -1, "+", 86148, fUnRoundedPrice, False)
                End If
            End If
            ' Rule 86149 matches any of six door-hardware answers with the question visible. The
            ' two "Single Point Lock w/ Keyed Cylinder" branches also require a visible hardware
            ' colour of "White" or "Beige". The unit must then be vinyl, a sliding door and two
            ' wide.
            If (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point w/o Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) OrElse _
            (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) OrElse _
            (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) AndAlso oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer = "White" AndAlso IsVisible(oWindowInfo.Q107_HardwareAccessories_HardwareColor)) OrElse _
            (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) AndAlso oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Beige" AndAlso IsVisible(oWindowInfo.Q107_HardwareAccessories_HardwareColor)) OrElse _
            (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Prep w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) OrElse _
            (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) Then '86149
                bAddMod = True
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                If Not oWindowInfo.CF_IsVinyl Then
                    bAddMod = False
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    If Not oWindowInfo.CF_IsSlidingDoor Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsTwoWide Then
                        oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    If Not oWindowInfo.CF_IsTwoWide Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    ' The answer text is the common attribute and the series id is the specific
                    ' one. This is the reverse of rule 86150. The integer series id is converted
                    ' to its string form, so series 32 becomes "32".
                    sCommonAttr = oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                    sSpecificAttr = oWindowInfo.iSeriesID
                    sFormula = "Hardware - Vinyl Sliding Patio Lock 2014"
                    ' Every lookup in this method passes "0" as the second argument. The result is
                    ' added on top of the existing "Hardware" modifier.
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    fBasePrice = fUnRoundedPrice
                    fBasePrice = fBasePrice + oPriceContainer.GetPriceModValue("Hardware")
                    oPriceContainer.SetPriceModValue("Hardware", fBasePrice)
                    AddPricingHistory("Hardware", fBasePrice, iIndex, -1, -1, -1, "+", 86149, fUnRoundedPrice, False)
                End If
            End If
            ' Rule 86150 applies only to series 32 with a visible "Dual Point w/ Keyed Cylinder"
            ' or "Dual Point Prep w/ Keyed Cylinder" answer. The unit must also be a sliding door
            ' and four wide.
            If (oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) OrElse _
            (oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Prep w/ Keyed Cylinder" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) Then '86150
                bAddMod = True
                If oWindowInfo.CFNotSet_IsSlidingDoor Then
                    oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                If Not oWindowInfo.CF_IsSlidingDoor Then
                    bAddMod = False
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    If Not oWindowInfo.CF_IsFourWide Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    sCommonAttr = oWindowInfo.iSeriesID
                    sSpecificAttr = oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                    sFormula = "Hardware - Vinyl Sliding Door Lock (4wd) 2014"
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    fBasePrice = fUnRoundedPrice
                    ' This rule uses "=", so the looked-up price replaces any "Hardware" value
                    ' accumulated so far for this unit instead of adding to it.
                    oPriceContainer.SetPriceModValue("Hardware", fBasePrice)
                    AddPricingHistory("Hardware", fBasePrice, iIndex, -1, -1, -1, "=", 86150, fUnRoundedPrice, False)
                End If
            End If
            ' Evaluated for every window, not only those that reached the two-wide check in rule
            ' 86149. The rule below therefore always has a cached answer to read.
            If oWindowInfo.CFNotSet_IsTwoWide Then
                oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsTwoWide = False
            End If
            ' Rule 86151 adds a handle-colour price to "Hardware" for two-wide units when the
            ' PriceVinylSlidingDoorHandleColor condition holds. The lookup is keyed by series id
            ' and hardware colour answer.
            If oWindowInfo.CF_IsTwoWide Then '86151
                If oWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor Then
                    oWindowInfo.CF_PriceVinylSlidingDoorHandleColor = CustomCondition("PriceVinylSlidingDoorHandleColor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor = False
                End If
                bAddMod = oWindowInfo.CF_PriceVinylSlidingDoorHandleColor
                If bAddMod Then
                    sCommonAttr = oWindowInfo.iSeriesID
                    sSpecificAttr = oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer
                    sFormula = "Hardware - Vinyl Sliding Door Handle Color 2014"
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    fBasePrice = fUnRoundedPrice
                    fBasePrice = fBasePrice + oPriceContainer.GetPriceModValue("Hardware")
                    oPriceContainer.SetPriceModValue("Hardware", fBasePrice)
                    AddPricingHistory("Hardware", fBasePrice, iIndex, -1, -1, -1, "+", 86151, fUnRoundedPrice, False)
                End If
            End If
            If oWindowInfo.CFNotSet_IsFourWide Then
                oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsFourWide = False
            End If
            ' Rule 86152 uses the same table as 86151 for four-wide units, with the price doubled.
            If oWindowInfo.CF_IsFourWide Then '86152
                If oWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor Then
                    oWindowInfo.CF_PriceVinylSlidingDoorHandleColor = CustomCondition("PriceVinylSlidingDoorHandleColor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor = False
                End If
                bAddMod = oWindowInfo.CF_PriceVinylSlidingDoorHandleColor
                If bAddMod Then
                    sCommonAttr = oWindowInfo.iSeriesID
                    sSpecificAttr = oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer
                    sFormula = "Hardware - Vinyl Sliding Door Handle Color 2014"
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    ' Doubling happens before the add, so a lookup of 15 adds 30 to "Hardware".
                    ' The history also records 30 as this rule's amount.
                    fUnRoundedPrice *= 2
                    fBasePrice = fUnRoundedPrice
                    fBasePrice = fBasePrice + oPriceContainer.GetPriceModValue("Hardware")
                    oPriceContainer.SetPriceModValue("Hardware", fBasePrice)
                    AddPricingHistory("Hardware", fBasePrice, iIndex, -1, -1, -1, "+", 86152, fUnRoundedPrice, False)
                End If
            End If
            ' Rule 86153 applies outside series 37 when the coastal hardware answer is "Yes" or
            ' "Yes - Rollers Only" and the question is visible. It skips component-parts hardware,
            ' and the unit must be a sliding door, two wide and vinyl.
            If (oWindowInfo.iSeriesID <> 37 AndAlso oWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q136_HardwareAccessories_CoastalHardware)) OrElse _
            (oWindowInfo.iSeriesID <> 37 AndAlso oWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes - Rollers Only" AndAlso IsVisible(oWindowInfo.Q136_HardwareAccessories_CoastalHardware)) Then '86153
                bAddMod = True
                If oWindowInfo.CFNotSet_IsComponentPartsHardware Then
                    oWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                If oWindowInfo.CF_IsComponentPartsHardware Then
                    bAddMod = False
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    If Not oWindowInfo.CF_IsSlidingDoor Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsTwoWide Then
                        oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    If Not oWindowInfo.CF_IsTwoWide Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    If Not oWindowInfo.CF_IsVinyl Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    ' The coastal table is keyed by the unit's pricing-lookup answer and the
                    ' coastal answer. The result accumulates into "Coastal Hardware".
                    sCommonAttr = oWindowInfo.QV16_Unit_PricingLookupAnswer
                    sSpecificAttr = oWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer
                    sFormula = "Hardware - Vinyl Sliding Dr 2wd Coastal Hrdw 2014"
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    fBasePrice = fUnRoundedPrice
                    fBasePrice = fBasePrice + oPriceContainer.GetPriceModValue("Coastal Hardware")
                    oPriceContainer.SetPriceModValue("Coastal Hardware", fBasePrice)
                    AddPricingHistory("Coastal Hardware", fBasePrice, iIndex, -1, -1, -1, "+", 86153, fUnRoundedPrice, False)
                End If
            End If
            ' Rule 86154 mirrors 86153 for four-wide units, using a separate 4wd table. It adds
            ' into the same "Coastal Hardware" modifier.
            If (oWindowInfo.iSeriesID <> 37 AndAlso oWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q136_HardwareAccessories_CoastalHardware)) OrElse _
            (oWindowInfo.iSeriesID <> 37 AndAlso oWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes - Rollers Only" AndAlso IsVisible(oWindowInfo.Q136_HardwareAccessories_CoastalHardware)) Then '86154
                bAddMod = True
                If oWindowInfo.CFNotSet_IsComponentPartsHardware Then
                    oWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                If oWindowInfo.CF_IsComponentPartsHardware Then
                    bAddMod = False
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    If Not oWindowInfo.CF_IsFourWide Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    If Not oWindowInfo.CF_IsSlidingDoor Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    If Not oWindowInfo.CF_IsVinyl Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    sCommonAttr = oWindowInfo.QV16_Unit_PricingLookupAnswer
                    sSpecificAttr = oWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer
                    sFormula = "Hardware - Vinyl Sliding Dr 4wd Coastal Hrdw 2014"
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    fBasePrice = fUnRoundedPrice
                    fBasePrice = fBasePrice + oPriceContainer.GetPriceModValue("Coastal Hardware")
                    oPriceContainer.SetPriceModValue("Coastal Hardware", fBasePrice)
                    AddPricingHistory("Coastal Hardware", fBasePrice, iIndex, -1, -1, -1, "+", 86154, fUnRoundedPrice, False)
                End If
            End If
            ' Rule 86155 sets "Bypass Handle" outright whenever the bypass handle answer is a
            ' visible "Yes". No custom conditions gate it, and it passes an empty specific
            ' attribute.
            If oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q168_HardwareAccessories_BypassHandle) Then '86155
                sCommonAttr = oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer
                sSpecificAttr = String.Empty
                sFormula = "Hardware - Vinyl Sliding Patio Bypass Handle 2014"
                fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                fBasePrice = fUnRoundedPrice
                oPriceContainer.SetPriceModValue("Bypass Handle", fBasePrice)
                AddPricingHistory("Bypass Handle", fBasePrice, iIndex, -1, -1, -1, "=", 86155, fUnRoundedPrice, False)
            End If
            ' Fills the IsFourWide cache only for units with a bypass handle. The CFNotSet_ check
            ' inside the condition keeps the custom condition from running twice.
            If oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q168_HardwareAccessories_BypassHandle) AndAlso oWindowInfo.CFNotSet_IsFourWide Then
                oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsFourWide = False
            End If
            ' Rule 86156 doubles the value rule 86155 has just stored, so it must stay after that
            ' rule. Example: 40 becomes 80, and the history amount is the doubled 80 rather than a
            ' lookup.
            If oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q168_HardwareAccessories_BypassHandle) AndAlso oWindowInfo.CF_IsFourWide Then '86156
                fBasePrice = oPriceContainer.GetPriceModValue("Bypass Handle")
                fBasePrice *= 2
                fUnRoundedPrice = fBasePrice
                oPriceContainer.SetPriceModValue("Bypass Handle", fBasePrice)
                AddPricingHistory("Bypass Handle", fBasePrice, iIndex, -1, -1, -1, "=", 86156, fUnRoundedPrice, False)
            End If
            ' Rule 86157 sets "Bypass Handle Finish" when both the bypass handle and exterior
            ' coating answers are a visible "Yes". The price is looked up by the pricing-lookup
            ' answer alone.
            If oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q168_HardwareAccessories_BypassHandle) AndAlso _
            oWindowInfo.QV169_SpeciesFinishColor_ExteriorCoatingAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q169_SpeciesFinishColor_ExteriorCoating) Then '86157
                sCommonAttr = oWindowInfo.QV16_Unit_PricingLookupAnswer
                sSpecificAttr = String.Empty
                sFormula = "Hardware - Vinyl Sliding Patio Bypass Finish 2014"
                fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                fBasePrice = fUnRoundedPrice
                oPriceContainer.SetPriceModValue("Bypass Handle Finish", fBasePrice)
                AddPricingHistory("Bypass Handle Finish", fBasePrice, iIndex, -1, -1, -1, "=", 86157, fUnRoundedPrice, False)
            End If
            ' Same lazy IsFourWide fill as before, needed here because the finish rule can be
            ' reached without the earlier bypass check having filled it.
            If oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q168_HardwareAccessories_BypassHandle) AndAlso _
            oWindowInfo.QV169_SpeciesFinishColor_ExteriorCoatingAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q169_SpeciesFinishColor_ExteriorCoating) AndAlso oWindowInfo.CFNotSet_IsFourWide Then
                oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsFourWide = False
            End If
            ' Rule 86158 doubles the finish price stored by 86157 for four-wide units, in the same
            ' way that 86156 doubles the handle.
            If oWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q168_HardwareAccessories_BypassHandle) AndAlso _
            oWindowInfo.QV169_SpeciesFinishColor_ExteriorCoatingAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q169_SpeciesFinishColor_ExteriorCoating) AndAlso oWindowInfo.CF_IsFourWide Then '86158
                fBasePrice = oPriceContainer.GetPriceModValue("Bypass Handle Finish")
                fBasePrice *= 2
                fUnRoundedPrice = fBasePrice
                oPriceContainer.SetPriceModValue("Bypass Handle Finish", fBasePrice)
                AddPricingHistory("Bypass Handle Finish", fBasePrice, iIndex, -1, -1, -1, "=", 86158, fUnRoundedPrice, False)
            End If
            ' Rule 86159 needs a visible "Multi-Point Prep" door hardware answer together with a
            ' visible "Bright Brass" strike answer. The unit must also be a loose astragal, a
            ' sliding door and not vinyl.
            If (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso _
            (oWindowInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer = "Bright Brass" AndAlso IsVisible(oWindowInfo.Q165_HardwareAccessories_ApplyNewStrikes)) Then '86159
                If oWindowInfo.CFNotSet_IsLooseAstragal Then
                    oWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseAstragal = False
                End If
                bAddMod = oWindowInfo.CF_IsLooseAstragal
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    ' The True/False branches simply copy CF_IsSlidingDoor into bAddMod.
                    If oWindowInfo.CF_IsSlidingDoor Then
                        bAddMod = True
                    Else
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    If oWindowInfo.CF_IsVinyl Then
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    sCommonAttr = oWindowInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer
                    sSpecificAttr = String.Empty
                    ' The strike price is looked up by the strike answer alone and replaces
                    ' "Strikes".
                    sFormula = "Hardware - GA Astragal Strike Mpt 2017"
                    fUnRoundedPrice = DataAccess.LookupPricingAttr(sFormula, "0", sCommonAttr, sSpecificAttr, m_iPriceBookID)
                    fBasePrice = fUnRoundedPrice
                    oPriceContainer.SetPriceModValue("Strikes", fBasePrice)
                    AddPricingHistory("Strikes", fBasePrice, iIndex, -1, -1, -1, "=", 86159, fUnRoundedPrice, False)
                End If
            End If
            ' Evaluated for every window, so both lift-and-slide rules below read a cached value.
            If oWindowInfo.CFNotSet_IsLiftandSlide Then
                oWindowInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsLiftandSlide = False
            End If
            ' Rule 86160 overwrites "Hardware" with the lift-and-slide price. Because it runs
            ' after rules 86149 to 86152, any Hardware amount those rules produced for the unit is
            ' discarded.
            If oWindowInfo.CF_IsLiftandSlide Then '86160
                fUnRoundedPrice = CustomValue("ReturnLSUnitHardwarePrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
                fBasePrice = fUnRoundedPrice
                oPriceContainer.SetPriceModValue("Hardware", fBasePrice)
                AddPricingHistory("Hardware", fBasePrice, iIndex, -1, -1, -1, "=", 86160, fUnRoundedPrice, False)
            End If
            ' Rule 86161 prices a hardware channel when the answer is a visible "Yes", the unit is
            ' lift-and-slide and the IsLooseSash condition holds.
            If oWindowInfo.QV170_HardwareAccessories_ApplyHardwareChannelAnswer = "Yes" AndAlso _
            IsVisible(oWindowInfo.Q170_HardwareAccessories_ApplyHardwareChannel) Then '86161
                If oWindowInfo.CFNotSet_IsLiftandSlide Then
                    oWindowInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLiftandSlide = False
                End If
                bAddMod = oWindowInfo.CF_IsLiftandSlide
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    If oWindowInfo.CF_IsLooseSash Then
                        bAddMod = True
                    Else
                        bAddMod = False
                    End If
                End If
                If bAddMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    ' The one-wide check only narrows the result when IsSUAll is true. When
                    ' IsSUAll is false, bAddMod keeps its True value and the channel is priced
                    ' regardless of width.
                    If oWindowInfo.CF_IsSUAll Then
                        If oWindowInfo.CFNotSet_IsOneWide Then
                            oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceContainer, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsOneWide = False
                        End If
                        bAddMod = oWindowInfo.CF_IsOneWide
                    End If
                End If
                If bAddMod Then
                    ' The channel price comes from a custom value and replaces "Hardware Channel"
                    ' rather than adding to it.
                    fUnRoundedPrice = CustomValue("ReturnLSPanelHardwareChannelPrice", New CustomPricingValueParam(oPriceContainer, m_iPriceBookID))
                    fBasePrice = fUnRoundedPrice
                    oPriceContainer.SetPriceModValue("Hardware Channel", fBasePrice)
                    AddPricingHistory("Hardware Channel", fBasePrice, iIndex, -1, -1, -1, "=", 86161, fUnRoundedPrice, False)
                End If
            End If
        Next
    End Sub

End Class
