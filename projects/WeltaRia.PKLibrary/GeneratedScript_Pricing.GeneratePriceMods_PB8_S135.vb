Imports WeltaRia.Data
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' For each of the first iWindowCount units, this runs nine pricing rules in a fixed order.
    ''' Rules that record "=" replace the unit's Insulated Glass Deduct, and rules that record "+"
    ''' add to its Base Price. Each rule chains its checks through bMatch, so once one check fails
    ''' no later check of that rule runs. A custom condition skipped that way stays uncomputed until
    ''' some later rule reaches it. m_lUnitPriceMods, lWinInfos and lGaInfos are indexed in parallel
    ''' and must each hold at least iWindowCount entries. With a count of zero, nothing is changed.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S135(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        Dim fltVal, fltHistVal As Single
        Dim iIndex As Integer
        Dim bMatch As Boolean
        Dim curWSInfo As WindowSetInfo_PB8 = Nothing
        Dim wsCriteriaId As Integer = 0

        For iIndex = 0 To iWindowCount - 1
            ' m_lUnitPriceMods(iIndex) and lWinInfos(iIndex) must describe the same unit. Every
            ' lookup, price change and history entry below is tied to that position through
            ' iIndex.
            Dim oWindowPriceMods As PriceModContainer = m_lUnitPriceMods(iIndex)
            Dim wInfo As WindowInfo_PB8 = lWinInfos(iIndex)
            Dim gaInfo As GrilleAppInfo_PB8 = lGaInfos(iIndex)
            Dim pbCriteriaId As Integer = 0

            For windowSetIndex As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(windowSetIndex).windowSet.Windows.Contains(wInfo.oWindow) Then
                    curWSInfo = lWsInfos(windowSetIndex)
                    Exit For
                End If
            Next

            ' The hinging test needs both the answer and the question's visibility. If Q20 is
            ' hidden, every "SDLT" rule and every non-"SDLT" rule fails for the unit. The size
            ' answer is compared without a visibility check, here and in every other rule.
            bMatch = wInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
            bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
            If bMatch Then
                ' CF_BEGIN IsExteriorDoor
                If wInfo.CFNotSet_IsExteriorDoor Then
                    ' The result cached on wInfo is reused by every later rule for this unit.
                    ' Rules that share a condition therefore always see the same answer within the
                    ' pass. That is what keeps the direct-set and single-set rules below from both
                    ' firing for one unit.
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bMatch = wInfo.CF_IsExteriorDoor
                ' CF_END IsExteriorDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsFrenchHinged
                If wInfo.CFNotSet_IsFrenchHinged Then
                    wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsFrenchHinged = False
                End If
                bMatch = wInfo.CF_IsFrenchHinged
                ' CF_END IsFrenchHinged
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseFrameOrSash
                If wInfo.CFNotSet_IsLooseFrameOrSash Then
                    wInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bMatch = Not wInfo.CF_IsLooseFrameOrSash
                ' CF_END IsLooseFrameOrSash
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseGlass
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not wInfo.CF_IsLooseGlass
                ' CF_END IsLooseGlass
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            If bMatch Then
                ' Insulated Glass Deduct is replaced, not added to. This rule needs a non-"SDLT"
                ' hinging answer, and the next two deduct rules need "SDLT" with and without
                ' IsDirectSet. So at most one of those three sets the value for a unit.
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeXDInsDeduct - French", 0)
                ' For the "=" rules, the history amount is the same as the value set.
                fltHistVal = fltVal
                oWindowPriceMods.SetPriceModValue("Insulated Glass Deduct", fltVal)
                AddPricingHistory("Insulated Glass Deduct", fltVal, iIndex, -1, -1, -1, "=", 87605, fltHistVal, False)
            End If

            bMatch = wInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
            bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' Is4500 is negated, so 4500 units never pass this first chain. The chain requires
            ' IsLooseFrame rather than excluding it, unlike the deduct rule above.
            If bMatch Then
                ' CF_BEGIN Is4500
                If wInfo.CFNotSet_Is4500 Then
                    wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_Is4500 = False
                End If
                bMatch = Not wInfo.CF_Is4500
                ' CF_END Is4500
            End If
            If bMatch Then
                ' CF_BEGIN IsExteriorDoor
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bMatch = wInfo.CF_IsExteriorDoor
                ' CF_END IsExteriorDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsFrenchHinged
                If wInfo.CFNotSet_IsFrenchHinged Then
                    wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsFrenchHinged = False
                End If
                bMatch = wInfo.CF_IsFrenchHinged
                ' CF_END IsFrenchHinged
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseFrame
                If wInfo.CFNotSet_IsLooseFrame Then
                    wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = wInfo.CF_IsLooseFrame
                ' CF_END IsLooseFrame
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            ' This rule is an OR of two check chains, and this is the second. It runs only when
            ' the first chain failed, so a unit matched by the first chain never has IsLooseSash
            ' evaluated here. The first chain has no glass check and matches any glass answer,
            ' while this one requires "Insulated". Is4500 blocks only the first chain; a 4500 unit
            ' can still match here.
            If Not bMatch Then
                bMatch = wInfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
                bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
                If bMatch Then
                    ' CF_BEGIN IsExteriorDoor
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bMatch = wInfo.CF_IsExteriorDoor
                    ' CF_END IsExteriorDoor
                End If
                If bMatch Then
                    ' CF_BEGIN IsFrenchHinged
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bMatch = wInfo.CF_IsFrenchHinged
                    ' CF_END IsFrenchHinged
                End If
                If bMatch Then
                    ' CF_BEGIN IsLooseSash
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    bMatch = wInfo.CF_IsLooseSash
                    ' CF_END IsLooseSash
                End If
                If bMatch Then
                    ' CF_BEGIN IsVinyl
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bMatch = wInfo.CF_IsVinyl
                    ' CF_END IsVinyl
                End If
                If bMatch Then
                    ' CF_BEGIN KVWPocketReplacement
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatch = Not wInfo.CF_KVWPocketReplacement
                    ' CF_END KVWPocketReplacement
                End If
            End If
            If bMatch Then
                ' This uses the same lookup key as the French deduct rule above. Here the amount
                ' is added to Base Price instead, for French-hinged exterior doors matched by
                ' either chain.
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeXDInsDeduct - French", 0)
                fltHistVal = fltVal
                ' The amount stacks on the Base Price as it stands at this point, including
                ' whatever ran before in this pass. For example, a Base Price of 500 and a lookup
                ' of 40 give 540. The history then receives 540 as the new value and 40 as the
                ' amount added. At most one of the three Base Price rules can fire for a unit.
                ' This one needs a hinging answer other than "SDLT", while the other two need
                ' "SDLT" and split on IsDirectSet versus Not IsDirectSet.
                fltVal = fltVal + oWindowPriceMods.GetPriceModValue("Base Price")
                oWindowPriceMods.SetPriceModValue("Base Price", fltVal)
                AddPricingHistory("Base Price", fltVal, iIndex, -1, -1, -1, "+", 87606, fltHistVal, False)
            End If

            ' This is the deduct rule for "SDLT" units that are direct set. It does not check
            ' IsLooseFrameOrSash, unlike the single-set deduct rule further down.
            bMatch = wInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
            bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
            If bMatch Then
                ' CF_BEGIN IsDirectSet
                If wInfo.CFNotSet_IsDirectSet Then
                    wInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsDirectSet = False
                End If
                bMatch = wInfo.CF_IsDirectSet
                ' CF_END IsDirectSet
            End If
            If bMatch Then
                ' CF_BEGIN IsExteriorDoor
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bMatch = wInfo.CF_IsExteriorDoor
                ' CF_END IsExteriorDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseGlass
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not wInfo.CF_IsLooseGlass
                ' CF_END IsLooseGlass
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            If bMatch Then
                ' The same key is used below as an addition to Base Price. Here it replaces the
                ' deduct.
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeXDSDLTInsDeduct - DS", 0)
                fltHistVal = fltVal
                oWindowPriceMods.SetPriceModValue("Insulated Glass Deduct", fltVal)
                AddPricingHistory("Insulated Glass Deduct", fltVal, iIndex, -1, -1, -1, "=", 87607, fltHistVal, False)
            End If

            ' This is the Base Price rule for "SDLT" direct-set units. Both of its chains require
            ' IsDirectSet, which keeps it exclusive with the single-set Base Price rule that
            ' follows.
            bMatch = wInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
            bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bMatch Then
                ' CF_BEGIN Is4500
                If wInfo.CFNotSet_Is4500 Then
                    wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_Is4500 = False
                End If
                bMatch = Not wInfo.CF_Is4500
                ' CF_END Is4500
            End If
            If bMatch Then
                ' CF_BEGIN IsDirectSet
                If wInfo.CFNotSet_IsDirectSet Then
                    wInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsDirectSet = False
                End If
                bMatch = wInfo.CF_IsDirectSet
                ' CF_END IsDirectSet
            End If
            If bMatch Then
                ' CF_BEGIN IsExteriorDoor
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bMatch = wInfo.CF_IsExteriorDoor
                ' CF_END IsExteriorDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseFrame
                If wInfo.CFNotSet_IsLooseFrame Then
                    wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = wInfo.CF_IsLooseFrame
                ' CF_END IsLooseFrame
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            ' This is the second chain of the direct-set Base Price rule. It takes units whose
            ' glass answer is "No Glass" and does not need IsLooseFrame. Like the first chain, it
            ' requires IsDirectSet and an exterior door.
            If Not bMatch Then
                bMatch = wInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
                bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
                If bMatch Then
                    ' CF_BEGIN IsDirectSet
                    If wInfo.CFNotSet_IsDirectSet Then
                        wInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsDirectSet = False
                    End If
                    bMatch = wInfo.CF_IsDirectSet
                    ' CF_END IsDirectSet
                End If
                If bMatch Then
                    ' CF_BEGIN IsExteriorDoor
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bMatch = wInfo.CF_IsExteriorDoor
                    ' CF_END IsExteriorDoor
                End If
                If bMatch Then
                    ' CF_BEGIN IsVinyl
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bMatch = wInfo.CF_IsVinyl
                    ' CF_END IsVinyl
                End If
                If bMatch Then
                    ' CF_BEGIN KVWPocketReplacement
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatch = Not wInfo.CF_KVWPocketReplacement
                    ' CF_END KVWPocketReplacement
                End If
            End If
            If bMatch Then
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeXDSDLTInsDeduct - DS", 0)
                fltHistVal = fltVal
                fltVal = fltVal + oWindowPriceMods.GetPriceModValue("Base Price")
                oWindowPriceMods.SetPriceModValue("Base Price", fltVal)
                AddPricingHistory("Base Price", fltVal, iIndex, -1, -1, -1, "+", 87608, fltHistVal, False)
            End If

            ' This is the single-set counterpart of the direct-set deduct rule. It has the same
            ' answers, but needs Not IsDirectSet and also excludes IsLooseFrameOrSash.
            bMatch = wInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
            bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
            If bMatch Then
                ' CF_BEGIN IsDirectSet
                If wInfo.CFNotSet_IsDirectSet Then
                    wInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsDirectSet = False
                End If
                bMatch = Not wInfo.CF_IsDirectSet
                ' CF_END IsDirectSet
            End If
            If bMatch Then
                ' CF_BEGIN IsExteriorDoor
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bMatch = wInfo.CF_IsExteriorDoor
                ' CF_END IsExteriorDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseFrameOrSash
                If wInfo.CFNotSet_IsLooseFrameOrSash Then
                    wInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bMatch = Not wInfo.CF_IsLooseFrameOrSash
                ' CF_END IsLooseFrameOrSash
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseGlass
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not wInfo.CF_IsLooseGlass
                ' CF_END IsLooseGlass
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            If bMatch Then
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeXDSDLTInsDeduct - SS", 0)
                fltHistVal = fltVal
                oWindowPriceMods.SetPriceModValue("Insulated Glass Deduct", fltVal)
                AddPricingHistory("Insulated Glass Deduct", fltVal, iIndex, -1, -1, -1, "=", 87609, fltHistVal, False)
            End If

            ' This is the Base Price rule for "SDLT" single-set units. Both of its chains require
            ' Not IsDirectSet.
            bMatch = wInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
            bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bMatch Then
                ' CF_BEGIN Is4500
                If wInfo.CFNotSet_Is4500 Then
                    wInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_Is4500 = False
                End If
                bMatch = Not wInfo.CF_Is4500
                ' CF_END Is4500
            End If
            If bMatch Then
                ' CF_BEGIN IsDirectSet
                If wInfo.CFNotSet_IsDirectSet Then
                    wInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsDirectSet = False
                End If
                bMatch = Not wInfo.CF_IsDirectSet
                ' CF_END IsDirectSet
            End If
            If bMatch Then
                ' CF_BEGIN IsExteriorDoor
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bMatch = wInfo.CF_IsExteriorDoor
                ' CF_END IsExteriorDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseFrame
                If wInfo.CFNotSet_IsLooseFrame Then
                    wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = wInfo.CF_IsLooseFrame
                ' CF_END IsLooseFrame
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            ' This is the second chain of the single-set Base Price rule, and it runs only when
            ' the first chain failed. It needs insulated glass, Not IsDirectSet and IsLooseSash.
            ' Is4500 does not exclude units here.
            If Not bMatch Then
                bMatch = wInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(wInfo.Q20_Unit_Hinging)
                bMatch = bMatch AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
                If bMatch Then
                    ' CF_BEGIN IsDirectSet
                    If wInfo.CFNotSet_IsDirectSet Then
                        wInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsDirectSet = False
                    End If
                    bMatch = Not wInfo.CF_IsDirectSet
                    ' CF_END IsDirectSet
                End If
                If bMatch Then
                    ' CF_BEGIN IsExteriorDoor
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bMatch = wInfo.CF_IsExteriorDoor
                    ' CF_END IsExteriorDoor
                End If
                If bMatch Then
                    ' CF_BEGIN IsLooseSash
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    bMatch = wInfo.CF_IsLooseSash
                    ' CF_END IsLooseSash
                End If
                If bMatch Then
                    ' CF_BEGIN IsVinyl
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bMatch = wInfo.CF_IsVinyl
                    ' CF_END IsVinyl
                End If
                If bMatch Then
                    ' CF_BEGIN KVWPocketReplacement
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        '	Cache the result so the custom function is only run once per calculateprices
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatch = Not wInfo.CF_KVWPocketReplacement
                    ' CF_END KVWPocketReplacement
                End If
            End If
            If bMatch Then
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeXDSDLTInsDeduct - SS", 0)
                fltHistVal = fltVal
                fltVal = fltVal + oWindowPriceMods.GetPriceModValue("Base Price")
                oWindowPriceMods.SetPriceModValue("Base Price", fltVal)
                AddPricingHistory("Base Price", fltVal, iIndex, -1, -1, -1, "+", 87610, fltHistVal, False)
            End If

            ' Only oversized units reach this rule, so it never fires together with the deduct
            ' rules that require a non-"Oversized" answer. It also skips the hinging test, so
            ' "SDLT" and other hinging answers both qualify.
            bMatch = wInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
            If bMatch Then
                ' CF_BEGIN IsLooseGlass
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not wInfo.CF_IsLooseGlass
                ' CF_END IsLooseGlass
            End If
            If bMatch Then
                ' CF_BEGIN IsSlidingDoor
                If wInfo.CFNotSet_IsSlidingDoor Then
                    wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsSlidingDoor = False
                End If
                bMatch = wInfo.CF_IsSlidingDoor
                ' CF_END IsSlidingDoor
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            If bMatch Then
                ' Only the unit's height drives this lookup; width is not passed. The value comes
                ' straight from DataAccess with m_iPriceBookID rather than through
                ' DimensionalLookup.
                fltVal = oWindowPriceMods.ContainingUnit.Height
                fltVal = DataAccess.LookupPricingDim("LatitudeSPOversizedInsDefault", "0", fltVal, 0, 0, m_iPriceBookID)
                fltHistVal = fltVal
                oWindowPriceMods.SetPriceModValue("Insulated Glass Deduct", fltVal)
                AddPricingHistory("Insulated Glass Deduct", fltVal, iIndex, -1, -1, -1, "=", 87611, fltHistVal, False)
            End If

            ' Not (... = "Oversized") here means the same as <> "Oversized". Nothing in the shown
            ' checks stops this rule from matching a unit already given a deduct by the
            ' hinging-based rules. When both match, this value stays because it runs later.
            bMatch = Not (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
            If bMatch Then
                ' CF_BEGIN IsBasement
                If wInfo.CFNotSet_IsBasement Then
                    wInfo.CF_IsBasement = CustomCondition("IsBasement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsBasement = False
                End If
                bMatch = wInfo.CF_IsBasement
                ' CF_END IsBasement
            End If
            If bMatch Then
                ' CF_BEGIN IsLooseGlass
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not wInfo.CF_IsLooseGlass
                ' CF_END IsLooseGlass
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' CF_BEGIN KVWPocketReplacement
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bMatch = Not wInfo.CF_KVWPocketReplacement
                ' CF_END KVWPocketReplacement
            End If
            If bMatch Then
                fltVal = DimensionalLookup(oWindowPriceMods.ContainingUnit, Nothing, DimensionSets.Primary, False, 1, "LatitudeBasementInsDeduct", 0)
                fltHistVal = fltVal
                oWindowPriceMods.SetPriceModValue("Insulated Glass Deduct", fltVal)
                AddPricingHistory("Insulated Glass Deduct", fltVal, iIndex, -1, -1, -1, "=", 87612, fltHistVal, False)
            End If

            ' Unlike the other rules, this one ignores hinging and size. It needs the component
            ' part type "Glazing Bead" with Q45 visible, plus insulated glass.
            bMatch = wInfo.QV45_Unit_ComponentPartTypeAnswer = "Glazing Bead" AndAlso IsVisible(wInfo.Q45_Unit_ComponentPartType)
            bMatch = bMatch AndAlso wInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wInfo.Q23_Glass_Glass)
            If bMatch Then
                ' CF_BEGIN IsComponentPartKit
                If wInfo.CFNotSet_IsComponentPartKit Then
                    wInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsComponentPartKit = False
                End If
                bMatch = wInfo.CF_IsComponentPartKit
                ' CF_END IsComponentPartKit
            End If
            If bMatch Then
                ' CF_BEGIN IsVinyl
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    '	Cache the result so the custom function is only run once per calculateprices
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bMatch = wInfo.CF_IsVinyl
                ' CF_END IsVinyl
            End If
            If bMatch Then
                ' The deduct is fixed at zero with no lookup. This rule tests neither hinging nor
                ' size and runs last. For a glazing-bead part kit, it therefore replaces any
                ' deduct an earlier rule set for the same unit in this pass.
                fltVal = 0
                fltHistVal = fltVal
                oWindowPriceMods.SetPriceModValue("Insulated Glass Deduct", fltVal)
                AddPricingHistory("Insulated Glass Deduct", fltVal, iIndex, -1, -1, -1, "=", 87613, fltHistVal, False)
            End If

        Next iIndex
    End Sub

End Class
