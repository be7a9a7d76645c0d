Imports System.Math
Imports WeltaRia.BasePricingEngine
Imports WeltaRia.VSAMath
Imports WeltaRia.AVSABase
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Sets the price modifiers for each unit from 0 to iWindowCount - 1. Every rule is an OR of
    ''' AND groups: one group is tested, and the next is tried only while cCond is still False. If
    ''' iWindowCount is 0, nothing is priced.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S102(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' staticValue keeps the amount this rule contributes, while unitValue is what gets stored.
        ' They differ only where a rule adds to an existing modifier.
        Dim staticValue As Single
        Dim unitValue As Single
        Dim oWin As WindowInfo_PB7
        Dim oGA As GrilleAppInfo_PB7
        Dim strAnswer As String
        Dim strExtra As String
        Dim strPatternName As String
        Dim oPricing As NonCS_Pricing.PriceModContainer
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing

        'window
        For iUnit As Integer = 0 To iWindowCount - 1

            ' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by the same unit number. Each
            ' must hold at least iWindowCount entries, or this throws IndexOutOfRangeException.
            oPricing = m_lUnitPriceMods(iUnit)
            oWin = lWinInfos(iUnit)
            oGA = lGaInfos(iUnit)

            'Get window set info
            For iWindowSet As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowSet).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWsInfo = lWsInfos(iWindowSet)
                    Exit For
                End If
            Next

            ' cCond is Boolean. The later "cCond = 1" and "cCond = 0" assignments convert to True
            ' and False.
            Dim cCond As Boolean

            'Pricing Information : Is Exterior Door AND Is Loose Sash AND NOT Is Vinyl
            'Condition: Is Exterior Door AND Is Loose Sash AND NOT Is Vinyl
            If oWin.CFNotSet_IsExteriorDoor Then
                ' Custom conditions are computed lazily and cached on oWin. A CustomCondition call
                ' happens only when the earlier AND terms were true, so a unit may never evaluate
                ' some conditions at all.
                oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                ' The flag is cleared only after the result is stored. Every later rule for this
                ' unit then reads CF_IsExteriorDoor instead of calling CustomCondition again.
                oWin.CFNotSet_IsExteriorDoor = False
            End If
            cCond = oWin.CF_IsExteriorDoor
            If cCond Then
                If oWin.CFNotSet_IsLooseSash Then
                    oWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseSash = False
                End If
                cCond = oWin.CF_IsLooseSash
            End If
            If cCond Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                cCond = (Not oWin.CF_IsVinyl)
            End If
            ' This is the second OR alternative. It runs only when the first group failed, and it
            ' reuses any condition already cached by that group.
            If (Not cCond) Then
                ' Pricing Information : Is Exterior Door AND Is Loose Frame AND NOT Is Vinyl
                ' Condition: Is Exterior Door AND Is Loose Frame AND NOT Is Vinyl

                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                cCond = oWin.CF_IsExteriorDoor
                If cCond Then
                    If oWin.CFNotSet_IsLooseFrame Then
                        oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrame = False
                    End If
                    cCond = oWin.CF_IsLooseFrame
                End If
                If cCond Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    cCond = (Not oWin.CF_IsVinyl)
                End If
            End If
            ' In this third alternative Is Vista Luxe must be true. The other two groups instead
            ' require NOT Is Vinyl.
            If (Not cCond) Then
                ' Pricing Information : Is Exterior Door AND Is Loose Sash AND Is Vista Luxe
                ' Condition: Is Exterior Door AND Is Loose Sash AND Is Vista Luxe

                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                cCond = oWin.CF_IsExteriorDoor
                If cCond Then
                    If oWin.CFNotSet_IsLooseSash Then
                        oWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseSash = False
                    End If
                    cCond = oWin.CF_IsLooseSash
                End If
                If cCond Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    cCond = oWin.CF_IsVistaLuxe
                End If
            End If
            ' The "=" operation replaces any Astragal value already on this unit instead of adding
            ' to it.
            If cCond Then
                'window script
                'calculate unitprice
                unitValue = CustomValue("ReturnAstragalOnlyPrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                'done:1st PricingAttrFormula(PricingCodeWSP.ReturnAstragalOnlyPrice) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Astragal", unitValue)
                'write the current value into the history
                AddPricingHistory("Astragal", unitValue, iUnit, , , , "=", 86121, staticValue)
            End If


            'Pricing Information: Is Exterior Door AND NOT Is Vinyl
            'Condition: Is Exterior Door AND NOT Is Vinyl

            If oWin.CFNotSet_IsVinyl Then
                ' Here Is Vinyl is tested before Is Exterior Door, the reverse of the comment
                ' above. Because of short-circuiting, a vinyl unit never evaluates Is Exterior
                ' Door in this rule.
                oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                oWin.CFNotSet_IsVinyl = False
            End If
            cCond = (Not oWin.CF_IsVinyl)
            If cCond Then
                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                cCond = oWin.CF_IsExteriorDoor
            End If
            ' The seal and the margin cover share one condition, so a unit gets both modifiers or
            ' neither.
            If cCond Then
                'window script
                'calculate unitprice
                unitValue = CustomValue("ReturnCenterClosureSealPrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                'done:1st PricingAttrFormula(PricingCodeWSP.ReturnCenterClosureSealPrice) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Center Closure Seal", unitValue)
                'write the current value into the history
                AddPricingHistory("Center Closure Seal", unitValue, iUnit, , , , "=", 86122, staticValue)


                'calculate unitprice
                unitValue = CustomValue("ReturnAstragalMarginCoverPrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                'done:1st PricingAttrFormula(PricingCodeWSP.ReturnAstragalMarginCoverPrice) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Astragal Margin Cover", unitValue)
                'write the current value into the history
                AddPricingHistory("Astragal Margin Cover", unitValue, iUnit, , , , "=", 86123, staticValue)
            End If


            'Pricing Information: Door Hardware Is Single Point Prep
            'Condition: Hardware and Accessories: Door Hardware is Single Point Prep

            If (oWin.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            ' The Apply New Strikes question is consulted only when door hardware is Single Point
            ' Prep. A hidden question counts as a mismatch.
            If cCond Then
                'Pricing Information: Strikes Answer is Not No
                'Condition: Hardware and accessories: Apply New Strikes is not No

                If (oWin.QV165_HardwareAccessories_ApplyNewStrikesAnswer <> "No" AndAlso IsVisible(oWin.Q165_HardwareAccessories_ApplyNewStrikes)) Then cCond = 1 Else cCond = 0
            End If
            ' This AND group adds the custom conditions to the two answer checks. All five terms
            ' must hold before a strike price is looked up.
            If cCond Then
                'Pricing Information : Is Exterior Door AND Is Loose Astragal AND NOT Is Vinyl
                'Condition: Is Exterior Door AND Is Loose Astragal AND NOT Is Vinyl

                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                cCond = oWin.CF_IsExteriorDoor
                If cCond Then
                    If oWin.CFNotSet_IsLooseAstragal Then
                        oWin.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseAstragal = False
                    End If
                    cCond = oWin.CF_IsLooseAstragal
                End If
                If cCond Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    cCond = (Not oWin.CF_IsVinyl)
                End If
            End If
            ' The strike answer is passed as the lookup value, so the price depends on which
            ' non-"No" answer was chosen. The extra key is empty.
            If cCond Then
                'window script
                'calculate unitprice
                strAnswer = oWin.QV165_HardwareAccessories_ApplyNewStrikesAnswer
                strExtra = String.Empty
                strPatternName = "Hardware - XD Astragal Strikes Sgl 2014"
                ' DirectCast throws InvalidCastException unless this instance is a VSAPKLibrary.
                unitValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strPatternName, "0", strAnswer, strExtra, m_iPriceBookID)
                'done:4th PricingAttrFormlua(PricingCodeWSP.StrikeAnswer_EQ_39569_S56673) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Strikes", unitValue)
                'write the current value into the history
                AddPricingHistory("Strikes", unitValue, iUnit, , , , "=", 86124, staticValue)
            End If
            'Pricing Information: Multi-Point Prep
            'Condition: Multi-Point Prep

            If (oWin.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            ' Door hardware holds one answer at a time. It cannot equal both "Single Point Prep"
            ' and a multi-point answer, so at most one of the two Strikes rules applies to a unit.
            If cCond Then
                'Pricing Information: Strikes Answer is Not No
                'Condition: Hardware and accessories: Apply New Strikes is not No

                If (oWin.QV165_HardwareAccessories_ApplyNewStrikesAnswer <> "No" AndAlso IsVisible(oWin.Q165_HardwareAccessories_ApplyNewStrikes)) Then cCond = 1 Else cCond = 0
            End If
            If cCond Then
                'Pricing Information : Is Exterior Door AND Is Loose Astragal AND NOT Is Vinyl
                'Condition: Is Exterior Door AND Is Loose Astragal AND NOT Is Vinyl

                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                cCond = oWin.CF_IsExteriorDoor
                If cCond Then
                    If oWin.CFNotSet_IsLooseAstragal Then
                        oWin.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseAstragal = False
                    End If
                    cCond = oWin.CF_IsLooseAstragal
                End If
                If cCond Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    cCond = (Not oWin.CF_IsVinyl)
                End If
            End If
            ' This is the alternative for "Multi-Point Lock w/ 2 Point Flush Bolt". It repeats the
            ' strike answer and custom condition tests of the multi-point group.
            If (Not cCond) Then
                'Pricing Information:Multi-Point Lock w/ 2 Point Flush Bolt
                'Condition: Multi-Point Lock w/ 2 Point Flush Bolt

                If (oWin.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
                If cCond Then
                    'Pricing Information: Strikes Answer is Not No
                    'Condition: Hardware and accessories: Apply New Strikes is not No

                    If (oWin.QV165_HardwareAccessories_ApplyNewStrikesAnswer <> "No" AndAlso IsVisible(oWin.Q165_HardwareAccessories_ApplyNewStrikes)) Then cCond = 1 Else cCond = 0
                End If
                If cCond Then
                    'Pricing Information : Is Exterior Door AND Is Loose Astragal AND NOT Is Vinyl
                    'Condition: Is Exterior Door AND Is Loose Astragal AND NOT Is Vinyl

                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    cCond = oWin.CF_IsExteriorDoor
                    If cCond Then
                        If oWin.CFNotSet_IsLooseAstragal Then
                            oWin.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                            oWin.CFNotSet_IsLooseAstragal = False
                        End If
                        cCond = oWin.CF_IsLooseAstragal
                    End If
                    If cCond Then
                        If oWin.CFNotSet_IsVinyl Then
                            oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                            oWin.CFNotSet_IsVinyl = False
                        End If
                        cCond = (Not oWin.CF_IsVinyl)
                    End If
                End If
            End If
            ' The "=" operation overwrites Strikes. The multi-point rule uses a different pattern
            ' name than the single-point rule but the same lookup value and empty extra key.
            If cCond Then
                'window script
                'calculate unitprice
                strAnswer = oWin.QV165_HardwareAccessories_ApplyNewStrikesAnswer
                strExtra = String.Empty
                strPatternName = "Hardware - XD Astragal Strikes Mpt 2014"
                unitValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strPatternName, "0", strAnswer, strExtra, m_iPriceBookID)
                'done:4th PricingAttrFormlua(PricingCodeWSP.StrikeAnswer_EQ_9752_S56673) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Strikes", unitValue)
                'write the current value into the history
                AddPricingHistory("Strikes", unitValue, iUnit, , , , "=", 86125, staticValue)
            End If


            ' Hinge Left and Hinge Right are separate OR groups with identical custom-condition
            ' terms. Only the sidelite operation answer differs between them.
            If (oWin.QV2_Unit_SideliteOperationAnswer = "Venting - Hinge Left" AndAlso IsVisible(oWin.Q2_Unit_SideliteOperation)) Then cCond = 1 Else cCond = 0
            If cCond Then
                'Pricing Information : Is Exterior Door AND NOT Is Vinyl AND NOT Is Vista Luxe
                'Condition: Is Exterior Door AND NOT Is Vinyl AND NOT Is Vista Luxe

                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                cCond = oWin.CF_IsExteriorDoor
                If cCond Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    cCond = (Not oWin.CF_IsVinyl)
                End If
                If cCond Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    cCond = (Not oWin.CF_IsVistaLuxe)
                End If
            End If
            ' This group is tried only when the Hinge Left group failed.
            If (Not cCond) Then
                'Pricing Information: Is Exterior Door AND NOT Is Vinyl AND NOT Is Vista Luxe
                'Condition: Is Exterior Door AND NOT Is Vinyl AND NOT Is Vista Luxe

                If (oWin.QV2_Unit_SideliteOperationAnswer = "Venting - Hinge Right" AndAlso IsVisible(oWin.Q2_Unit_SideliteOperation)) Then cCond = 1 Else cCond = 0
                If cCond Then
                    'Pricing Information : Is Exterior Door AND NOT Is Vinyl AND NOT Is Vista Luxe
                    'Condition: Is Exterior Door AND NOT Is Vinyl AND NOT Is Vista Luxe

                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    cCond = oWin.CF_IsExteriorDoor
                    If cCond Then
                        If oWin.CFNotSet_IsVinyl Then
                            oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                            oWin.CFNotSet_IsVinyl = False
                        End If
                        cCond = (Not oWin.CF_IsVinyl)
                    End If
                    If cCond Then
                        If oWin.CFNotSet_IsVistaLuxe Then
                            oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                            oWin.CFNotSet_IsVistaLuxe = False
                        End If
                        cCond = (Not oWin.CF_IsVistaLuxe)
                    End If
                End If
            End If
            ' The modifier is set when either hinge side passed together with Is Exterior Door,
            ' NOT Is Vinyl and NOT Is Vista Luxe.
            If cCond Then
                'window script
                'calculate unitprice
                unitValue = CustomValue("ReturnVentingSidelitePrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Venting Sidelite", unitValue)
                'write the current value into the history
                AddPricingHistory("Venting Sidelite", unitValue, iUnit, , , , "=", 86126, staticValue)
            End If


            ' Only the sash material answer is tested here, with no custom condition. Any unit
            ' with a visible Fiberglass answer gets a Dentil Shelf price.
            If (oWin.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWin.Q28_Unit_SashMaterial)) Then cCond = 1 Else cCond = 0
            If cCond Then
                'window script
                'calculate unitprice
                unitValue = CustomValue("ReturnDentilShelfPrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Dentil Shelf", unitValue)
                'write the current value into the history
                AddPricingHistory("Dentil Shelf", unitValue, iUnit, , , , "=", 86127, staticValue)
            End If


            'Pricing Information : Is Complete Unit AND Is Folding Door
            'Condition: Is Complete Unit AND Is Folding Door

            If oWin.CFNotSet_IsCompleteUnit Then
                oWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                oWin.CFNotSet_IsCompleteUnit = False
            End If
            ' The first group needs both Is Complete Unit and Is Folding Door.
            cCond = oWin.CF_IsCompleteUnit
            If cCond Then
                If oWin.CFNotSet_IsFoldingDoor Then
                    oWin.CF_IsFoldingDoor = CustomCondition("IsFoldingDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsFoldingDoor = False
                End If
                cCond = oWin.CF_IsFoldingDoor
            End If
            ' Is Folding Door with Is Loose Sash also qualifies when the unit is not complete.
            If (Not cCond) Then
                'Pricing Information : Is Folding Door AND Is Loose Sash
                'Condition: Is Folding Door AND Is Loose Sash

                If oWin.CFNotSet_IsFoldingDoor Then
                    oWin.CF_IsFoldingDoor = CustomCondition("IsFoldingDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsFoldingDoor = False
                End If
                cCond = oWin.CF_IsFoldingDoor
                If cCond Then
                    If oWin.CFNotSet_IsLooseSash Then
                        oWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseSash = False
                    End If
                    cCond = oWin.CF_IsLooseSash
                End If
            End If
            If cCond Then
                'window script
                'calculate unitprice
                unitValue = CustomValue("ReturnFoldingDoorHardwarePrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Folding Door Hardware", unitValue)
                'write the current value into the history
                AddPricingHistory("Folding Door Hardware", unitValue, iUnit, , , , "=", 86128, staticValue)
            End If


            'Pricing Information : Is Complete Unit AND Is Folding Window
            'Condition: Is Complete Unit AND Is Folding Window

            If oWin.CFNotSet_IsCompleteUnit Then
                oWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                oWin.CFNotSet_IsCompleteUnit = False
            End If
            cCond = oWin.CF_IsCompleteUnit
            If cCond Then
                If oWin.CFNotSet_IsFoldingWindow Then
                    oWin.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsFoldingWindow = False
                End If
                cCond = oWin.CF_IsFoldingWindow
            End If
            If (Not cCond) Then
                'Pricing Information : Is Folding Window AND Is Loose Sash
                'Condition: Is Folding Window AND Is Loose Sash

                If oWin.CFNotSet_IsFoldingWindow Then
                    oWin.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsFoldingWindow = False
                End If
                cCond = oWin.CF_IsFoldingWindow
                If cCond Then
                    If oWin.CFNotSet_IsLooseSash Then
                        oWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseSash = False
                    End If
                    cCond = oWin.CF_IsLooseSash
                End If
            End If
            ' The value comes from the same custom value call as the folding door rule but is
            ' stored under "Folding Window Hardware". A unit that passes both rules carries two
            ' separate modifiers.
            If cCond Then
                'window script
                'calculate unitprice
                unitValue = CustomValue("ReturnFoldingDoorHardwarePrice", New CustomPricingValueParam(oPricing, m_iPriceBookID))
                staticValue = unitValue
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Folding Window Hardware", unitValue)
                'write the current value into the history
                AddPricingHistory("Folding Window Hardware", unitValue, iUnit, , , , "=", 86129, staticValue)
            End If


            'Pricing Information : Series is NOT 29
            'Condition: NOT Series 29

            'Pricing Information : Multi-Point Prep
            'Condition: Multi-Point Prep

            'Pricing Information : Multi-Point Lock w/ Guts Only
            'Condition: Multi-Point Lock w/ Guts Only

            'Pricing Information : Single Point Prep
            'Condition: Single Point Prep

            'Pricing Information : Single Point Lock w/ Guts Only
            'Condition: Single Point Lock w/ Guts Only

            'Pricing Information : Hardware Is Guts Only
            'Condition:  Hardware Is Guts Only

            If (oWin.iSeriesID <> 29 AndAlso oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            ' Each link keeps cCond True only if every earlier test passed. The door hardware
            ' question must also be visible, so a hidden question makes the whole chain False even
            ' though its stored answer differs.
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV107_HardwareAccessories_HardwareColorAnswer <> "Guts Only" AndAlso IsVisible(oWin.Q107_HardwareAccessories_HardwareColor)) Then cCond = 1 Else cCond = 0
            ' Units flagged as component parts hardware are excluded here.
            If cCond Then
                'Pricing Information: Is Component Parts Hardware
                'Condition: Is Component Parts Hardware

                If oWin.CFNotSet_IsComponentPartsHardware Then
                    oWin.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsComponentPartsHardware = False
                End If
                cCond = (Not oWin.CF_IsComponentPartsHardware)
            End If
            'Pricing Information : Is Component Parts Sill Only
            'Condition: Is Component Parts Sill Only

            If cCond Then
                If oWin.CFNotSet_IsComponentPartsSillOnly Then
                    oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsComponentPartsSillOnly = False
                End If
                cCond = (Not oWin.CF_IsComponentPartsSillOnly)
            End If
            'Pricing Information : Is Sliding Door
            'Condition: Is Sliding Door

            If cCond Then
                If oWin.CFNotSet_IsSlidingDoor Then
                    oWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsSlidingDoor = False
                End If
                cCond = oWin.CF_IsSlidingDoor
            End If
            'Pricing Information : Is Two Wide
            'Condition: Is Two Wide

            If cCond Then
                If oWin.CFNotSet_IsTwoWide Then
                    oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsTwoWide = False
                End If
                cCond = oWin.CF_IsTwoWide
            End If
            'Pricing Information : NOT Is Vinyl
            'Condition: NOT Is Vinyl

            If cCond Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                cCond = (Not oWin.CF_IsVinyl)
            End If
            ' This alternative covers three-wide sliding doors. Its answer chain also excludes "C
            ' Handle Single Point Lock w/ Guts Only", which the two-wide group does not test.
            If (Not cCond) Then
                'Pricing Information : Series is NOT 29
                'Condition: NOT Series 29

                If (oWin.iSeriesID <> 29 AndAlso oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
                If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
                If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0

                ' Like every link in this chain, this needs the question visible as well as the
                ' answer different.
                If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "C Handle Single Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
                If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
                If cCond AndAlso (oWin.QV107_HardwareAccessories_HardwareColorAnswer <> "Guts Only" AndAlso IsVisible(oWin.Q107_HardwareAccessories_HardwareColor)) Then cCond = 1 Else cCond = 0
                If cCond Then
                    'Pricing Information: Is Component Parts Hardware
                    'Condition: Is Component Parts Hardware

                    If oWin.CFNotSet_IsComponentPartsHardware Then
                        oWin.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsHardware = False
                    End If
                    cCond = (Not oWin.CF_IsComponentPartsHardware)
                End If
                'Pricing Information : Is Component Parts Sill Only
                'Condition: Is Component Parts Sill Only

                If cCond Then
                    If oWin.CFNotSet_IsComponentPartsSillOnly Then
                        oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    cCond = (Not oWin.CF_IsComponentPartsSillOnly)
                End If
                'Pricing Information : Is Sliding Door
                'Condition: Is Sliding Door

                If cCond Then
                    If oWin.CFNotSet_IsSlidingDoor Then
                        oWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoor = False
                    End If
                    cCond = oWin.CF_IsSlidingDoor
                End If
                'Pricing Information : Is Three Wide
                'Condition: Is Three Wide

                If cCond Then
                    If oWin.CFNotSet_IsThreeWide Then
                        oWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsThreeWide = False
                    End If
                    cCond = oWin.CF_IsThreeWide
                End If
                'Pricing Information : NOT Is Vinyl
                'Condition: NOT Is Vinyl

                If cCond Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    cCond = (Not oWin.CF_IsVinyl)
                End If
            End If
            ' This runs if either the two-wide or the three-wide group passed. Both groups use the
            ' same lookup.
            If cCond Then
                'window script
                'calculate unitprice
                strAnswer = oWin.QV112_HardwareAccessories_DoorHardwareAnswer
                strExtra = oWin.QV107_HardwareAccessories_HardwareColorAnswer
                strPatternName = String.Empty
                ' The pattern name is empty, and "1725" is passed in the second argument. The door
                ' hardware answer and the hardware color answer both feed the lookup, so the price
                ' varies with both.
                unitValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strPatternName, "1725", strAnswer, strExtra, m_iPriceBookID)
                'done:4th PricingAttrFormlua(PricingCodeWSP.DoorHardwareAndColor_EQ_1725_UN2) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' Hardware accumulates instead of being overwritten. staticValue keeps only this
                ' lookup, and unitValue becomes the running total. For example, with an existing
                ' Hardware of 40 and a lookup of 25, Hardware becomes 65, and the history records
                ' 65 with a static part of 25 under "+".
                unitValue += oPricing.GetPriceModValue("Hardware")
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Hardware", unitValue)
                'write the current value into the history
                AddPricingHistory("Hardware", unitValue, iUnit, , , , "+", 86131, staticValue)
            End If


            'Pricing Information : Series is NOT 29
            'Condition: NOT Series 29

            'Pricing Information : Multi-Point Prep
            'Condition: Multi-Point Prep

            'Pricing Information : Multi-Point Lock w/ Guts Only
            'Condition: Multi-Point Lock w/ Guts Only

            'Pricing Information : Single Point Prep
            'Condition: Single Point Prep

            'Pricing Information : Single Point Lock w/ Guts Only
            'Condition: Single Point Lock w/ Guts Only

            'Pricing Information : Hardware Is Guts Only
            'Condition:  Hardware Is Guts Only

            If (oWin.iSeriesID <> 29 AndAlso oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            ' The four-wide rule uses the same exclusion list as the three-wide group, including
            ' the C Handle answer.
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV112_HardwareAccessories_DoorHardwareAnswer <> "C Handle Single Point Lock w/ Guts Only" AndAlso IsVisible(oWin.Q112_HardwareAccessories_DoorHardware)) Then cCond = 1 Else cCond = 0
            If cCond AndAlso (oWin.QV107_HardwareAccessories_HardwareColorAnswer <> "Guts Only" AndAlso IsVisible(oWin.Q107_HardwareAccessories_HardwareColor)) Then cCond = 1 Else cCond = 0
            If cCond Then
                'Pricing Information: Is Component Parts Hardware
                'Condition: Is Component Parts Hardware

                If oWin.CFNotSet_IsComponentPartsHardware Then
                    oWin.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsComponentPartsHardware = False
                End If
                cCond = (Not oWin.CF_IsComponentPartsHardware)
            End If
            'Pricing Information : Is Component Parts Sill Only
            'Condition: Is Component Parts Sill Only

            If cCond Then
                If oWin.CFNotSet_IsComponentPartsSillOnly Then
                    oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsComponentPartsSillOnly = False
                End If
                cCond = (Not oWin.CF_IsComponentPartsSillOnly)
            End If
            'Pricing Information : Is Four Wide
            'Condition: Is Four Wide

            If cCond Then
                ' The Is Four Wide condition is cached like the others and is computed only when
                ' the earlier terms held.
                If oWin.CFNotSet_IsFourWide Then
                    oWin.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsFourWide = False
                End If
                cCond = oWin.CF_IsFourWide
            End If
            'Pricing Information : Is Sliding Door
            'Condition: Is Sliding Door

            If cCond Then
                If oWin.CFNotSet_IsSlidingDoor Then
                    oWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsSlidingDoor = False
                End If
                cCond = oWin.CF_IsSlidingDoor
            End If
            'Pricing Information : NOT Is Vinyl
            'Condition: NOT Is Vinyl

            If cCond Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                cCond = (Not oWin.CF_IsVinyl)
            End If
            ' This applies to four-wide sliding doors only. The lookup passes "1726" instead of
            ' "1725".
            If cCond Then
                'window script
                'calculate unitprice
                strAnswer = oWin.QV112_HardwareAccessories_DoorHardwareAnswer
                strExtra = oWin.QV107_HardwareAccessories_HardwareColorAnswer
                strPatternName = String.Empty
                unitValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strPatternName, "1726", strAnswer, strExtra, m_iPriceBookID)
                'done:17th PricingAttrFormlua(PricingCodeWSP.DoorHardwareAndColor_EQ_1726_UN2) in Pricing PriceBook 7, PageTree $$1$$ - $$1$$, node UOMSetNode for UnitOfMeasure '' at WorkSheet. PageTreeKey $$102$$
                staticValue = unitValue
                ' Same accumulation as the 1725 rule. If both rules pass for one unit, Hardware
                ' holds the earlier total plus both lookups.
                unitValue += oPricing.GetPriceModValue("Hardware")
                ' end the calculation of unitprice with all units
                oPricing.SetPriceModValue("Hardware", unitValue)
                'write the current value into the history
                AddPricingHistory("Hardware", unitValue, iUnit, , , , "+", 86132, staticValue)
            End If
        Next
    End Sub


End Class
