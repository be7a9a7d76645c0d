' Adjusts each window's "Base Price" price mod with four rules applied in source order: a vinyl
' sash-only add-on, a vinyl casement/awning frame-only multiplier, and a vinyl DH/SH/DS/TPL
' frame-only multiplier that is reached under two separate sets of conditions. For every window
' index the method pairs the PriceModContainer at that index in m_lUnitPriceMods with the
' WindowInfo_PB7 at the same index, so an amount added by the first rule is later scaled by any
' multiplier rule that also holds. Each rule is an OR of AND chains over named custom conditions.
' Each condition is resolved through CustomCondition at most once per window and is cached on the
' window info in a CF_ value, guarded by a CFNotSet_ flag. When a rule holds, its amount comes
' from DataAccess.LookupPricingAttr, keyed by the unit's pricing lookup answer and the price book;
' the result is written back with SetPriceModValue and logged with AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Code"
#Region "Price Pass - Mods - 7"
    ''' <summary>
    ''' Element i of m_lUnitPriceMods, lWinInfos and lGaInfos is read for each window i, so each
    ''' must hold at least iWindowCount entries, and lWsInfos must hold at least iWindowsetCount.
    ''' With iWindowCount = 0 the loop body never runs and no price mod changes. Because the lookups
    ''' cast Me to VSAPKLibrary, this object must be one at run time.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S146(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
                                                 ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
                                                 ByVal lWsInfos() As WindowSetInfo_PB7, _
                                                 ByVal lMullInfos() As MullInfo_PB7, _
                                                 ByVal lWinInfos() As WindowInfo_PB7, _
                                                 ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                                 ByVal lGlassInfos()() As GlassInfo_PB7, _
                                                 ByVal lSlabInfos()() As SlabInfo_PB7, _
                                                 ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' fBase carries the new Base Price after a rule fires, while fTmp keeps the raw looked-up
        ' amount so the history entry can show the operand separately from the result.
        Dim fTmp, fBase As Single
        Dim oGrid_GA As GrilleAppInfo_PB7
        ' The _GA strings are reassigned right before every lookup, so no rule sees values left
        ' behind by a previous rule or window.
        Dim sAnswerValue_GA As String
        Dim sAttribute_GA As String
        Dim sPricingAttribute_GA As String
        Dim b As Boolean
        Dim pmcPriceMods As PriceModContainer
        Dim wiCurWI As WindowInfo_PB7
        Dim wsiTmp As WindowSetInfo_PB7 = Nothing
        Dim i, j As Integer

        ' Windows are handled one at a time in index order, and each rule reads and writes only
        ' window i's price mods.
        For i = 0 To iWindowCount - 1
            ' Price mods are matched to windows purely by position, so m_lUnitPriceMods must be in
            ' the same order as lWinInfos.
            pmcPriceMods = m_lUnitPriceMods.Item(i)
            wiCurWI = lWinInfos(i)
            oGrid_GA = lGaInfos(i)

            ' Picks the first window set whose Windows collection contains this window's oWindow.
            ' If no set contains it, wsiTmp keeps the value left by the previous window, or
            ' Nothing for the first window.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(wiCurWI.oWindow) Then
                    wsiTmp = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Lazy-cache pattern used for every condition below. While CFNotSet_X is True,
            ' CustomCondition is called with this window's price mods and the price book ID. The
            ' answer is stored in CF_X and the flag is cleared, so every later check of X on this
            ' window reads CF_X instead of calling again.
            If wiCurWI.CFNotSet_IsDoubleHung Then
                wiCurWI.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                wiCurWI.CFNotSet_IsDoubleHung = False
            End If
            ' Rule 1 (sash add-on) is eight AND chains joined by OR. The first chain is double
            ' hung, not Forgent, loose sash, SUTop and vinyl. b carries the running result, and
            ' each If b step ends the chain once b is False, so conditions after a failure are
            ' never evaluated.
            b = wiCurWI.CF_IsDoubleHung

            If b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                ' Negated, so a window whose IsForgent is True fails the chain here; the same
                ' negation appears in every chain of rules 1 to 3.
                b = Not wiCurWI.CF_IsForgent
            End If

            If b Then
                If wiCurWI.CFNotSet_IsLooseSash Then
                    wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsLooseSash = False
                End If
                b = wiCurWI.CF_IsLooseSash
            End If

            If b Then
                If wiCurWI.CFNotSet_IsSUTop Then
                    wiCurWI.CF_IsSUTop = CustomCondition("IsSUTop", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsSUTop = False
                End If
                b = wiCurWI.CF_IsSUTop
            End If

            If b Then
                If wiCurWI.CFNotSet_IsVinyl Then
                    wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsVinyl = False
                End If
                b = wiCurWI.CF_IsVinyl
            End If

            ' Tried only when the first chain left b False. It is the same chain with SUBottom in
            ' place of SUTop. IsDoubleHung, IsForgent and IsLooseSash are read from cache here
            ' whenever the first chain already evaluated them.
            If Not b Then
                If wiCurWI.CFNotSet_IsDoubleHung Then
                    wiCurWI.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsDoubleHung = False
                End If
                b = wiCurWI.CF_IsDoubleHung

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSUBottom Then
                        wiCurWI.CF_IsSUBottom = CustomCondition("IsSUBottom", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSUBottom = False
                    End If
                    b = wiCurWI.CF_IsSUBottom
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' Chains three and four use IsDoubleSlider instead of IsDoubleHung and pair it with
            ' SULeft here and SURight next; the shape is otherwise the same.
            If Not b Then
                If wiCurWI.CFNotSet_IsDoubleSlider Then
                    wiCurWI.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsDoubleSlider = False
                End If
                b = wiCurWI.CF_IsDoubleSlider

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSULeft Then
                        wiCurWI.CF_IsSULeft = CustomCondition("IsSULeft", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSULeft = False
                    End If
                    b = wiCurWI.CF_IsSULeft
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' Once any earlier chain has set b True, this and every later If Not b guard is
            ' skipped, so at most one chain succeeds per window.
            If Not b Then
                If wiCurWI.CFNotSet_IsDoubleSlider Then
                    wiCurWI.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsDoubleSlider = False
                End If
                b = wiCurWI.CF_IsDoubleSlider

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSURight Then
                        wiCurWI.CF_IsSURight = CustomCondition("IsSURight", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSURight = False
                    End If
                    b = wiCurWI.CF_IsSURight
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' Chains five and six start with the Forgent test and place IsTripleSlider after the
            ' side test (SULeft here, SURight next). The order of ANDed tests does not change the
            ' result, only how many conditions are evaluated before a failure stops the chain.
            If Not b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                b = Not wiCurWI.CF_IsForgent

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSULeft Then
                        wiCurWI.CF_IsSULeft = CustomCondition("IsSULeft", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSULeft = False
                    End If
                    b = wiCurWI.CF_IsSULeft
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsTripleSlider Then
                        wiCurWI.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsTripleSlider = False
                    End If
                    b = wiCurWI.CF_IsTripleSlider
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            If Not b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                b = Not wiCurWI.CF_IsForgent

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSURight Then
                        wiCurWI.CF_IsSURight = CustomCondition("IsSURight", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSURight = False
                    End If
                    b = wiCurWI.CF_IsSURight
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsTripleSlider Then
                        wiCurWI.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsTripleSlider = False
                    End If
                    b = wiCurWI.CF_IsTripleSlider
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' Chains seven and eight test IsPictureSlider before the side test, with SULeft here
            ' and SURight in the last chain.
            If Not b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                b = Not wiCurWI.CF_IsForgent

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsPictureSlider Then
                        wiCurWI.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsPictureSlider = False
                    End If
                    b = wiCurWI.CF_IsPictureSlider
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSULeft Then
                        wiCurWI.CF_IsSULeft = CustomCondition("IsSULeft", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSULeft = False
                    End If
                    b = wiCurWI.CF_IsSULeft
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            If Not b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                b = Not wiCurWI.CF_IsForgent

                If b Then
                    If wiCurWI.CFNotSet_IsLooseSash Then
                        wiCurWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsLooseSash = False
                    End If
                    b = wiCurWI.CF_IsLooseSash
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsPictureSlider Then
                        wiCurWI.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsPictureSlider = False
                    End If
                    b = wiCurWI.CF_IsPictureSlider
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsSURight Then
                        wiCurWI.CF_IsSURight = CustomCondition("IsSURight", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsSURight = False
                    End If
                    b = wiCurWI.CF_IsSURight
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' b is True here exactly when the window is vinyl, loose sash and not Forgent, and has
            ' one of these product/side pairs: DH with SUTop or SUBottom, DS with SULeft or
            ' SURight, TripleSlider with SULeft or SURight, or PictureSlider with SULeft or
            ' SURight.
            If b Then

                ' The lookup is keyed by the unit's pricing lookup answer. sAttribute_GA is empty,
                ' the second argument is the literal "0", and the price book ID is converted to
                ' Integer for this call, whereas it is converted to Long for CustomCondition.
                sAnswerValue_GA = wiCurWI.QV16_Unit_PricingLookupAnswer
                sAttribute_GA = String.Empty
                sPricingAttribute_GA = "Sash Only - Vinyl Single DH-SL-TSL Sash Add-On"
                ' DirectCast throws InvalidCastException if this instance is not a VSAPKLibrary,
                ' and it does so before Base Price is touched.
                fBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttribute_GA, "0" _
                    , sAnswerValue_GA, sAttribute_GA, CType(m_iPriceBookID, Integer))
                ' The looked-up add-on is kept in fTmp before fBase is overwritten, because the
                ' history call needs it as the operand.
                fTmp = fBase
                ' Additive rule: the add-on is summed with whatever Base Price earlier passes
                ' left. For example, a Base Price of 250 and a looked-up 40 give 290, which is
                ' stored back into the container.
                fBase = fBase + pmcPriceMods.GetPriceModValue("Base Price")
                pmcPriceMods.SetPriceModValue("Base Price", fBase)

                ' Using the example above, this logs the new Base Price 290 for window i with
                ' operator "+" and operand 40. The three positions after the index receive -1, and
                ' 85327 is the number this rule passes.
                AddPricingHistory("Base Price", fBase, i, -1, CType(-1, SubUnitTypes), -1, "+", 85327, fTmp, False)

            End If

            ' Rule 2 (casement/awning frame-only multiplier) reassigns b from IsCasementProduct,
            ' so rule 1's result does not carry over. Its first chain is casement product, not
            ' Forgent, loose frame and vinyl.
            If wiCurWI.CFNotSet_IsCasementProduct Then
                wiCurWI.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                wiCurWI.CFNotSet_IsCasementProduct = False
            End If
            b = wiCurWI.CF_IsCasementProduct

            If b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                b = Not wiCurWI.CF_IsForgent
            End If

            If b Then
                If wiCurWI.CFNotSet_IsLooseFrame Then
                    wiCurWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsLooseFrame = False
                End If
                b = wiCurWI.CF_IsLooseFrame
            End If

            If b Then
                If wiCurWI.CFNotSet_IsVinyl Then
                    wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsVinyl = False
                End If
                b = wiCurWI.CF_IsVinyl
            End If

            If Not b Then
                ' The second chain of rule 2 starts with an uncached test: the glass answer must
                ' equal "No Glass" exactly and the glass question must be visible. Because of
                ' AndAlso, IsVisible is called only when the answer matches, and the whole test is
                ' recomputed every time it appears.
                If ((wiCurWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(wiCurWI.Q23_Glass_Glass) = True)) Then
                    b = True
                Else
                    b = False
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsCasementAwningTransom Then
                        wiCurWI.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsCasementAwningTransom = False
                    End If
                    b = wiCurWI.CF_IsCasementAwningTransom
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' The third chain repeats the No Glass test and then requires casement/awning picture,
            ' not Forgent and vinyl.
            If Not b Then
                If ((wiCurWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(wiCurWI.Q23_Glass_Glass) = True)) Then
                    b = True
                Else
                    b = False
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsCasementAwningPicture Then
                        wiCurWI.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsCasementAwningPicture = False
                    End If
                    b = wiCurWI.CF_IsCasementAwningPicture
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' Rule 2 fires when the window is vinyl and not Forgent, and is either a loose-frame
            ' casement product or a No Glass casement/awning transom or picture.
            If b Then

                sAnswerValue_GA = wiCurWI.QV16_Unit_PricingLookupAnswer
                sAttribute_GA = String.Empty
                sPricingAttribute_GA = "Frame Only Multiplier - Vinyl CS\AW"
                fBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttribute_GA, "0" _
                    , sAnswerValue_GA, sAttribute_GA, CType(m_iPriceBookID, Integer))
                fTmp = fBase
                ' Multiplicative rule: the looked-up factor scales the current Base Price, which
                ' already includes rule 1's add-on whenever that rule fired for this window. For
                ' example, a factor of 0.6 on 290 gives 174.
                fBase = fBase * pmcPriceMods.GetPriceModValue("Base Price")
                pmcPriceMods.SetPriceModValue("Base Price", fBase)

                ' The history entry uses operator "x" with the factor as operand, giving 174 and
                ' 0.6 in the example; 85328 is this rule's number.
                AddPricingHistory("Base Price", fBase, i, -1, CType(-1, SubUnitTypes), -1, "x", 85328, fTmp, False)

            End If

            ' Rule 3 has the same three-chain shape as rule 2, applied to the DH family: a
            ' loose-frame DH product, or No Glass with double/single hung studio, or No Glass with
            ' double/single hung transom. Each chain also requires not Forgent and vinyl.
            If wiCurWI.CFNotSet_IsDHProduct Then
                wiCurWI.CF_IsDHProduct = CustomCondition("IsDHProduct", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                wiCurWI.CFNotSet_IsDHProduct = False
            End If
            b = wiCurWI.CF_IsDHProduct

            If b Then
                If wiCurWI.CFNotSet_IsForgent Then
                    wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsForgent = False
                End If
                b = Not wiCurWI.CF_IsForgent
            End If

            If b Then
                If wiCurWI.CFNotSet_IsLooseFrame Then
                    wiCurWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsLooseFrame = False
                End If
                b = wiCurWI.CF_IsLooseFrame
            End If

            If b Then
                If wiCurWI.CFNotSet_IsVinyl Then
                    wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsVinyl = False
                End If
                b = wiCurWI.CF_IsVinyl
            End If

            ' As in rule 2, the No Glass test replaces b outright, which is safe because b is
            ' False whenever this block is entered.
            If Not b Then
                If ((wiCurWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(wiCurWI.Q23_Glass_Glass) = True)) Then
                    b = True
                Else
                    b = False
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsDoubleSingleHungStudio Then
                        wiCurWI.CF_IsDoubleSingleHungStudio = CustomCondition("IsDoubleSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsDoubleSingleHungStudio = False
                    End If
                    b = wiCurWI.CF_IsDoubleSingleHungStudio
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            If Not b Then
                If ((wiCurWI.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(wiCurWI.Q23_Glass_Glass) = True)) Then
                    b = True
                Else
                    b = False
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsDoubleSingleHungTransom Then
                        wiCurWI.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsDoubleSingleHungTransom = False
                    End If
                    b = wiCurWI.CF_IsDoubleSingleHungTransom
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsForgent Then
                        wiCurWI.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsForgent = False
                    End If
                    b = Not wiCurWI.CF_IsForgent
                End If

                If b Then
                    If wiCurWI.CFNotSet_IsVinyl Then
                        wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                        wiCurWI.CFNotSet_IsVinyl = False
                    End If
                    b = wiCurWI.CF_IsVinyl
                End If
            End If

            ' Rule 3 uses the same attribute name as rule 4 below, so both rules read the same
            ' factor for a given lookup answer and price book.
            If b Then

                sAnswerValue_GA = wiCurWI.QV16_Unit_PricingLookupAnswer
                sAttribute_GA = String.Empty
                sPricingAttribute_GA = "Frame Only Multiplier - Vinyl DH\SH\DS\TPL"
                fBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttribute_GA, "0" _
                    , sAnswerValue_GA, sAttribute_GA, CType(m_iPriceBookID, Integer))
                fTmp = fBase
                ' For example, a factor of 0.8 on a Base Price of 174 gives 139.2, kept in Single
                ' precision.
                fBase = fBase * pmcPriceMods.GetPriceModValue("Base Price")
                pmcPriceMods.SetPriceModValue("Base Price", fBase)

                ' Operator "x" and the number 85329 separate this entry from rule 4's entry, which
                ' logs the same factor.
                AddPricingHistory("Base Price", fBase, i, -1, CType(-1, SubUnitTypes), -1, "x", 85329, fTmp, False)

            End If

            ' Rule 4 is a single chain with no Forgent test: basement, loose frame and vinyl. The
            ' LooseFrame and Vinyl answers come from cache when rule 2 or rule 3 already evaluated
            ' them for this window.
            If wiCurWI.CFNotSet_IsBasement Then
                wiCurWI.CF_IsBasement = CustomCondition("IsBasement", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                wiCurWI.CFNotSet_IsBasement = False
            End If
            b = wiCurWI.CF_IsBasement

            If b Then
                If wiCurWI.CFNotSet_IsLooseFrame Then
                    wiCurWI.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsLooseFrame = False
                End If
                b = wiCurWI.CF_IsLooseFrame
            End If

            If b Then
                If wiCurWI.CFNotSet_IsVinyl Then
                    wiCurWI.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmcPriceMods, CType(m_iPriceBookID, Long)))
                    wiCurWI.CFNotSet_IsVinyl = False
                End If
                b = wiCurWI.CF_IsVinyl
            End If

            ' Nothing in these tests keeps rule 3 and rule 4 from both holding. When both hold,
            ' the same factor multiplies Base Price a second time; for example, 0.8 takes 174 to
            ' 139.2 and then to 111.36.
            If b Then

                sAnswerValue_GA = wiCurWI.QV16_Unit_PricingLookupAnswer
                sAttribute_GA = String.Empty
                sPricingAttribute_GA = "Frame Only Multiplier - Vinyl DH\SH\DS\TPL"
                fBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttribute_GA, "0" _
                    , sAnswerValue_GA, sAttribute_GA, CType(m_iPriceBookID, Integer))
                fTmp = fBase
                fBase = fBase * pmcPriceMods.GetPriceModValue("Base Price")
                pmcPriceMods.SetPriceModValue("Base Price", fBase)

                ' This rule passes the number 85330. Together with the entries from the other
                ' three rules, the history lets Base Price for window i be retraced one step at a
                ' time.
                AddPricingHistory("Base Price", fBase, i, -1, CType(-1, SubUnitTypes), -1, "x", 85330, fTmp, False)

            End If
        Next

    End Sub
#End Region

#End Region
End Class
