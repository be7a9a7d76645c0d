' Computes the price book 8 wrap price modifiers for bow and bay units: head/seat board finish,
' insulated platform, support brackets, cable support, bow base price and bow/bay base charge.
' Each section builds a rule as an OR of AND-chains. Each chain tests question answers together
' with their visibility, then custom conditions that are computed once and cached on wrapProps
' through paired CF_ value and CFNotSet_ flag fields. When a rule passes, a price from CustomValue
' or DataAccess.LookupPricingAttr is written to m_CommonPriceMods under a modifier name and logged
' with AddPricingHistory. Because the cache lives on wrapProps, the order of sections decides
' which CustomCondition calls actually run.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    'IMPORTANT:  Do not change the following line or methods in this file, except for adding additional methods, fields, etc.
    'EVERYTHING BELOW THIS LINE IS REGENERATED EACH TIME THE SCRIPT IS COMPILED
    '-----------------------------------------------------------------------------------------------------------------------
#Region "PriceBook 8"

    ''' <summary>
    ''' The method returns nothing. Its effects are writes to m_CommonPriceMods, entries added
    ''' through AddPricingHistory, and the CF_/CFNotSet_ cache fields it fills on wrapProps, which
    ''' stay set for any later code holding the same wrapProps.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S8(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, _
                                   ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, _
                                    ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, _
                                    ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                    ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, _
                                    ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' dHPBasePrice is the working price for each section. dHPFinalPrice is the value handed to
        ' AddPricingHistory as its final figure; in the multiplier step below it holds the factor
        ' rather than the product.
        Dim dHPBasePrice, _
            dHPFinalPrice As Single
        Dim oCurWindow As WindowInfo_PB8
        Dim oCurGrilleApp As GrilleAppInfo_PB8
        ' These strings are only filled just before a DataAccess.LookupPricingAttr call, so each
        ' lookup sets them fresh instead of relying on earlier sections.
        Dim sEntityClass, _
            sRuleField, _
            sRuleFieldValue As String
        Dim sExtFinish As String
        ' bokay holds the running result of the current rule. Every section assigns it again at
        ' its start, so a result never carries from one section into the next.
        Dim bokay As Boolean
        Dim oCurWindowSet As WindowSetInfo_PB8 = Nothing
        ' lWinInfos must hold at least one element or this indexing throws. Element 0 is the only
        ' window whose answers and series ID are read below.
        oCurWindow = lWinInfos(0)
        ' lGaInfos and lWsInfos must likewise be non-empty, because element 0 is taken without a
        ' length check.
        oCurGrilleApp = lGaInfos(0)
        oCurWindowSet = lWsInfos(0)

        '------------------------------------------------------------------------------------------------------
        ' SPECIES/FINISH/COLOR - Head\Seat Board Finish
        '------------------------------------------------------------------------------------------------------
        bokay = (oCurWindow.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished") AndAlso _
                 IsVisible(oCurWindow.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish)
        ' The head/seat board answer must be neither "No Head Board, No Seat Board" nor "Walk
        ' Out". Each exclusion is joined to the same visibility test, so a hidden question fails
        ' the chain whatever its answer.
        bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board") AndAlso _
               IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
        bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out") AndAlso _
               IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
        If bokay Then
            ' Lazy cache: while CFNotSet_IsVinyl is True the condition has not been evaluated yet.
            ' After one CustomCondition call the flag is cleared, so every later check in this
            ' method reads CF_IsVinyl directly.
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            ' This alternative requires vinyl and a casement bay.
            bokay = wrapProps.CF_IsVinyl
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bokay = wrapProps.CF_IsCasementBay
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            ' A component-parts order rejects the alternative even when every earlier test passed.
            bokay = Not (wrapProps.CF_IsComponentParts)
        End If
        ' Reached only when the casement-bay chain failed. The same answer tests are repeated with
        ' casement bow as the shape condition, and vinyl and component parts come from the cache
        ' when already set.
        If Not bokay Then
            bokay = (oCurWindow.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished") AndAlso _
                     IsVisible(oCurWindow.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish)
            bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board") AndAlso _
                   IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out") AndAlso _
                   IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bokay Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bokay = wrapProps.CF_IsVinyl
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                ' IsCasementBow may be evaluated here for the first time. If so, the insulated
                ' platform, brackets, cable and bow sections reuse it.
                bokay = wrapProps.CF_IsCasementBow
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        ' Third alternative: the same chain with a double-hung bay as the shape. It runs only if
        ' the bay and bow chains both failed.
        If Not bokay Then
            bokay = (oCurWindow.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished") AndAlso _
                     IsVisible(oCurWindow.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish)
            bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board") AndAlso _
                   IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out") AndAlso _
                   IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bokay Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bokay = wrapProps.CF_IsVinyl
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bokay = wrapProps.CF_IsDoubleHungBay
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        ' Last alternative: a single-hung bay. If it also fails, bokay stays False and no
        ' head/seat modifier is written.
        If Not bokay Then
            bokay = (oCurWindow.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished") AndAlso _
                     IsVisible(oCurWindow.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish)
            bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board") AndAlso _
                   IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            bokay = bokay AndAlso (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out") AndAlso _
                   IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bokay Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bokay = wrapProps.CF_IsVinyl
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bokay = wrapProps.CF_IsSingleHungBay
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        ' Two steps follow. First the base head/seat price is stored under the modifier and logged
        ' with "=". It is then scaled by a factor and stored again, so the final modifier value is
        ' the scaled one.
        If bokay Then
            dHPBasePrice = CustomValue("ReturnHeadSeatPrice", New NonCS_Pricing.CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHPFinalPrice = dHPBasePrice
            ' This value must be stored before the multiply step, because that step reads it back
            ' from m_CommonPriceMods rather than from dHPBasePrice.
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Finish", dHPBasePrice)
            Me.AddPricingHistory("Head\Seat Board Finish", dHPBasePrice, -1, -1, -1, -1, "=", 88083, dHPFinalPrice, False)

            ' dHPBasePrice is reset to zero and then given 0.4, so it holds the factor. Copying it
            ' into dHPFinalPrice makes the second history entry report 0.4.
            dHPBasePrice = 0.0F
            dHPBasePrice += 0.4F

            dHPFinalPrice = dHPBasePrice

            ' Worked example: if ReturnHeadSeatPrice gave 50, the stored modifier is 50 and
            ' dHPBasePrice becomes 0.4 × 50 = 20 before Round is applied.
            dHPBasePrice *= m_CommonPriceMods.GetPriceModValue("Head\Seat Board Finish")

            ' Round is called with step 0.1 and direction Up. Its result replaces the stored
            ' modifier, overwriting the unscaled value written above.
            dHPBasePrice = Round(dHPBasePrice, 0.1F, RoundingDirections.Up)
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Finish", dHPBasePrice)
            Me.AddPricingHistory("Head\Seat Board Finish", dHPBasePrice, -1, -1, -1, -1, _
                "x", 88084, dHPFinalPrice, False)
        End If

        '------------------------------------------------------------------------------------------------------
        ' CASING JAMBS/TRIM - Insulated Platform Option
        '------------------------------------------------------------------------------------------------------
        bokay = (wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes") AndAlso _
                 IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform)
        If bokay Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bokay = wrapProps.CF_IsCasementBay
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bokay = Not (wrapProps.CF_IsComponentParts)
        End If
        ' Second alternative, casement bow. Component parts is already cached if the first chain
        ' reached it.
        If Not bokay Then
            bokay = (wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform)
            If bokay Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bokay = wrapProps.CF_IsCasementBow
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        ' Third alternative, double-hung bay.
        If Not bokay Then
            bokay = (wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform)
            If bokay Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bokay = wrapProps.CF_IsDoubleHungBay
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        ' Fourth alternative, single-hung bay.
        If Not bokay Then
            bokay = (wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform)
            If bokay Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bokay = wrapProps.CF_IsSingleHungBay
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        If bokay Then
            ' A single "=" entry is written. No multiplier or rounding is applied to this
            ' modifier.
            dHPBasePrice = CustomValue("ReturnInsulatedPlatformPrice", New NonCS_Pricing.CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHPFinalPrice = dHPBasePrice
            m_CommonPriceMods.SetPriceModValue("Insulated Platform", dHPBasePrice)
            Me.AddPricingHistory("Insulated Platform", dHPBasePrice, -1, -1, -1, -1, "=", 88085, dHPFinalPrice, False)
        End If

        '------------------------------------------------------------------------------------------------------
        ' CASING JAMBS/TRIM - Support Brackets Option
        '------------------------------------------------------------------------------------------------------
        bokay = (wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes") AndAlso _
                 IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets)
        If bokay Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bokay = wrapProps.CF_IsCasementBay
        End If
        ' A failed bay check falls through to bow, then double-hung bay, then single-hung bay.
        ' Each shape condition is computed at most once across the whole method.
        If Not bokay Then
            bokay = (wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets)
            If bokay Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bokay = wrapProps.CF_IsCasementBow
            End If
        End If
        If Not bokay Then
            bokay = (wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets)
            If bokay Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bokay = wrapProps.CF_IsDoubleHungBay
            End If
        End If
        If Not bokay Then
            bokay = (wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets)
            If bokay Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bokay = wrapProps.CF_IsSingleHungBay
            End If
        End If
        If bokay Then
            ' The price is stored under "Bow\Bay Brackets", a name that differs from the section
            ' title. Code reading this modifier must use that key.
            dHPBasePrice = CustomValue("ReturnBowBayBracketPrice", New NonCS_Pricing.CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHPFinalPrice = dHPBasePrice
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Brackets", dHPBasePrice)
            Me.AddPricingHistory("Bow\Bay Brackets", dHPBasePrice, -1, -1, -1, -1, "=", 88086, dHPFinalPrice, False)
        End If

        '------------------------------------------------------------------------------------------------------
        ' CASING JAMBS/TRIM - Cable Support
        '------------------------------------------------------------------------------------------------------
        bokay = (wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes") AndAlso _
                 IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport)
        If bokay Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bokay = wrapProps.CF_IsVinyl
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bokay = wrapProps.CF_IsCasementBay
        End If
        ' Second alternative, vinyl with casement bow.
        If Not bokay Then
            bokay = (wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport)
            If bokay Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bokay = wrapProps.CF_IsVinyl
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bokay = wrapProps.CF_IsCasementBow
            End If
        End If
        ' Third alternative, vinyl with double-hung bay.
        If Not bokay Then
            bokay = (wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport)
            If bokay Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bokay = wrapProps.CF_IsVinyl
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bokay = wrapProps.CF_IsDoubleHungBay
            End If
        End If
        ' Fourth alternative, vinyl with single-hung bay.
        If Not bokay Then
            bokay = (wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes") AndAlso _
                     IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport)
            If bokay Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bokay = wrapProps.CF_IsVinyl
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bokay = wrapProps.CF_IsSingleHungBay
            End If
        End If
        If bokay Then
            ' The lookup key combines a fixed rule field, the second argument "0", an empty entity
            ' class and the window's pricing lookup answer. A different lookup answer can
            ' therefore return a different cable support price.
            sExtFinish = oCurWindow.QV16_Unit_PricingLookupAnswer
            sEntityClass = String.Empty
            sRuleField = "Bow\Bay Cable Support - vinyl"
            dHPBasePrice = DataAccess.LookupPricingAttr(sRuleField, "0", sExtFinish, sEntityClass, m_iPriceBookID)
            dHPFinalPrice = dHPBasePrice
            m_CommonPriceMods.SetPriceModValue("Cable Support", dHPBasePrice)
            Me.AddPricingHistory("Cable Support", dHPBasePrice, -1, -1, -1, -1, "=", 88087, dHPFinalPrice, False)
        End If

        '------------------------------------------------------------------------------------------------------
        ' B O W    P R O F I L E
        '------------------------------------------------------------------------------------------------------
        If wrapProps.CFNotSet_IsVinyl Then
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        ' First bow base rule: not vinyl, standard-size bow, not component parts, and formula
        ' pricing off. IsVinyl is computed unconditionally just above, because earlier sections
        ' may have skipped it.
        bokay = Not (wrapProps.CF_IsVinyl)
        If bokay Then
            If wrapProps.CFNotSet_IsStandardSizeBow Then
                wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBow = False
            End If
            bokay = wrapProps.CF_IsStandardSizeBow
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bokay = Not (wrapProps.CF_IsComponentParts)
        End If
        If bokay Then
            If wrapProps.CFNotSet_UseFormulaBasedPricing Then
                wrapProps.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_UseFormulaBasedPricing = False
            End If
            bokay = Not (wrapProps.CF_UseFormulaBasedPricing)
        End If
        ' The flat standard bow price is stored as "Bow Base Price".
        If bokay Then
            dHPBasePrice = CustomValue("ReturnStandardBowPrice", New NonCS_Pricing.CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHPFinalPrice = dHPBasePrice
            m_CommonPriceMods.SetPriceModValue("Bow Base Price", dHPBasePrice)
            Me.AddPricingHistory("Bow Base Price", dHPBasePrice, -1, -1, -1, -1, "=", 87872, dHPFinalPrice, False)
        End If

        If wrapProps.CFNotSet_IsVinyl Then
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        ' Second bow base rule: the same tests, but it requires formula pricing on. Both rules
        ' read the same cached CF_UseFormulaBasedPricing, so at most one of them writes "Bow Base
        ' Price".
        bokay = Not (wrapProps.CF_IsVinyl)
        If bokay Then
            If wrapProps.CFNotSet_IsStandardSizeBow Then
                wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBow = False
            End If
            bokay = wrapProps.CF_IsStandardSizeBow
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bokay = Not (wrapProps.CF_IsComponentParts)
        End If
        If bokay Then
            If wrapProps.CFNotSet_UseFormulaBasedPricing Then
                wrapProps.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_UseFormulaBasedPricing = False
            End If
            bokay = wrapProps.CF_UseFormulaBasedPricing
        End If
        ' The formula-based price goes under the same modifier name as the flat price. Only one of
        ' the two rules can reach its write, so neither overwrites the other.
        If bokay Then
            dHPBasePrice = CustomValue("ReturnStandardBowBayBasePriceByFormula", New NonCS_Pricing.CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHPFinalPrice = dHPBasePrice
            m_CommonPriceMods.SetPriceModValue("Bow Base Price", dHPBasePrice)
            Me.AddPricingHistory("Bow Base Price", dHPBasePrice, -1, -1, -1, -1, "=", 87873, dHPFinalPrice, False)
        End If

        If wrapProps.CFNotSet_IsCasementBow Then
            wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCasementBow = False
        End If
        ' Base charge rule, first alternative: a casement bow that is not standard size and not
        ' component parts.
        bokay = wrapProps.CF_IsCasementBow
        If bokay Then
            If wrapProps.CFNotSet_IsStandardSizeBow Then
                wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBow = False
            End If
            ' Standard-size bows fail this alternative.
            bokay = Not (wrapProps.CF_IsStandardSizeBow)
        End If
        If bokay Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bokay = Not (wrapProps.CF_IsComponentParts)
        End If
        ' Second alternative: vinyl with casement bow and not component parts, with no
        ' standard-size test. Example: a non-vinyl standard-size casement bow fails both
        ' alternatives and gets no base charge, though it may still have received "Bow Base Price"
        ' from the rules above.
        If Not bokay Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bokay = wrapProps.CF_IsVinyl
            If bokay Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bokay = wrapProps.CF_IsCasementBow
            End If
            If bokay Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bokay = Not (wrapProps.CF_IsComponentParts)
            End If
        End If
        If bokay Then
            ' The window's numeric series ID is converted to a string for the lookup, so series 12
            ' is passed as "12".
            sExtFinish = CStr(oCurWindow.iSeriesID)
            sEntityClass = String.Empty
            sRuleField = String.Empty
            ' The rule field and entity class are both empty, and the fixed code "1789" is passed
            ' as the second argument.
            dHPBasePrice = DataAccess.LookupPricingAttr(sRuleField, "1789", sExtFinish, sEntityClass, m_iPriceBookID)
            dHPFinalPrice = dHPBasePrice
            ' The looked-up value is stored as "Bow\Bay Base Charge", separate from "Bow Base
            ' Price", so a non-standard casement bow can carry this charge.
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Base Charge", dHPBasePrice)
            Me.AddPricingHistory("Bow\Bay Base Charge", dHPBasePrice, -1, -1, -1, -1, "=", 87874, dHPFinalPrice, False)
        End If

    End Sub
#End Region
End Class
