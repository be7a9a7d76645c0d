' Decides, window by window, whether the window's non-standard size charge is worked out by
' formula, and when it is, adds that charge to the window's "Non-Standard Size" price modification
' and records the addition in the pricing history. The decision runs through a fixed sequence of
' condition groups. Each group mixes direct tests on the window's fields (nominal size answer,
' product type, custom sizing level, frame width or height) with named custom conditions. Each
' custom condition's result is cached on the window through a pair of CF_ and CFNotSet_ fields, so
' a name shared by several groups is evaluated at most once. The groups are tried in order, and
' the first one that ends true stops the rest. The window's price modification container is taken
' from m_lUnitPriceMods at the same index as the window, so the window arrays and that list must
' line up.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    'Formulas for Calculation Group: Standard Size Charge
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S71(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' sPM holds only the formula's own charge for the current window, while sPT ends as the
        ' new running total of the "Non-Standard Size" modifier. Both are assigned only when a
        ' window qualifies and are read only after that assignment, so a value left over from an
        ' earlier window is never used.
        Dim sPM As Single
        Dim sPT As Single
        Dim GAInfo As GrilleAppInfo_PB8
        ' One flag is threaded through every condition group. A group starts only while the flag
        ' is False. Inside a group, each test runs only while the flag is True, so the first
        ' failing test ends that group. The first group that finishes True leaves the flag True,
        ' which skips all later groups and leads to the charge at the end of the loop.
        Dim bUseFormulaBasedPricing As Boolean
        ' The current window's price modification container serves two roles: it is passed into
        ' every custom condition and custom value call, and its "Non-Standard Size" entry is the
        ' one updated when the window qualifies.
        Dim PMContainer As PriceModContainer
        Dim WindowInfo As WindowInfo_PB8
        ' Starts as Nothing and is assigned only when a window set containing the current window
        ' is found, so it is not reset between windows.
        Dim WindowSetInfo As WindowSetInfo_PB8 = Nothing

        ' No window is processed, and no price modification changes, when iWindowCount is zero or
        ' negative. Every index below iWindowCount must be valid in m_lUnitPriceMods, lWinInfos
        ' and lGaInfos. The same index i is passed to AddPricingHistory, which ties each history
        ' entry to its window.
        For i As Integer = 0 To iWindowCount - 1

            ' The container is matched to the window by position alone. If m_lUnitPriceMods and
            ' lWinInfos were ordered differently, this window's charge would land on another
            ' unit's modifiers.
            PMContainer = m_lUnitPriceMods(i)

            ' Every cached condition result below is read and written through this variable. A
            ' condition name tested in many groups (IsVinyl, IsSpecialRadius,
            ' UseFormulaBasedPricing) is therefore asked at most once for this window within this
            ' method, and later groups reuse the stored answer.
            WindowInfo = lWinInfos(i)
            ' lGaInfos is indexed by the same window index, so it needs at least iWindowCount
            ' entries even though only this assignment touches it here.
            GAInfo = lGaInfos(i)

            ' Linear search over the first iWindowsetCount window sets. The first set whose
            ' Windows collection contains this window's oWindow is taken, and Exit For stops
            ' there, so a window listed in two sets gets the earlier one. If no set matches,
            ' WindowSetInfo keeps whatever it held before (Nothing for the first window).
            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(WindowInfo.oWindow) Then
                    WindowSetInfo = lWsInfos(j)
                    ' Leaving at the first match also avoids testing the remaining sets once the
                    ' window has been placed.
                    Exit For
                End If
            Next

            '    01    IF
            '            QV17 Unit Nominal Size Answer <> "Oversized" AndAlso IsCasement AndAlso IsCustomSizeUnit
            '            AndAlso Not IsSpecialGeoStat AndAlso Not IsSpecialRadius AndAlso Not IsVinyl AndAlso UseFormulaBasedPricing
            bUseFormulaBasedPricing = (WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Only the exact answer "Oversized" fails group 01 here. Every other nominal size
            ' answer lets the casement test run.
            If bUseFormulaBasedPricing Then
                ' Caching pattern used throughout: CFNotSet_X True means condition X has not been
                ' evaluated for this window yet. On first use the named condition is evaluated
                ' against this window's container and price book, the result is stored in CF_X,
                ' and only then is the flag cleared.
                If WindowInfo.CFNotSet_IsCasement Then
                    ' A new parameter object is built only when the condition is actually
                    ' evaluated. If CustomCondition throws, the flag below is never cleared, so a
                    ' later call would evaluate it again instead of reading a stale CF_X.
                    WindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsCasement = False
                End If
                ' Positive test: the cached result becomes the flag as is, so a non-casement
                ' window fails group 01 here and skips every remaining test in it.
                bUseFormulaBasedPricing = WindowInfo.CF_IsCasement
            End If
            If bUseFormulaBasedPricing Then
                If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                    WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
            End If
            If bUseFormulaBasedPricing Then
                If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                    WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsSpecialGeoStat = False
                End If
                ' Negated test: a true IsSpecialGeoStat disqualifies the window from group 01, so
                ' excluding conditions are stored as they come back and inverted only when copied
                ' into the flag.
                bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
            End If
            If bUseFormulaBasedPricing Then
                If WindowInfo.CFNotSet_IsSpecialRadius Then
                    WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsSpecialRadius = False
                End If
                ' The IsSpecialRadius result cached here is reused by groups 02–04 and 08–15
                ' without asking again, so a special-radius window fails each of those groups at
                ' this step.
                bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
            End If
            'check if the product at win level is vinyl
            If bUseFormulaBasedPricing Then
                ' IsVinyl is tested only after the product-kind tests have passed. A window that
                ' fails earlier never triggers the vinyl evaluation in this group, though a later
                ' group may still trigger it.
                If WindowInfo.CFNotSet_IsVinyl Then
                    WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsVinyl = False
                End If
                ' A vinyl window is excluded here and in every other group that repeats this test;
                ' groups 07 and 14 do not test vinyl at all.
                bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
            End If
            If bUseFormulaBasedPricing Then
                ' UseFormulaBasedPricing is the last test in every group, so it is evaluated only
                ' for a window that has passed all the other tests of at least one group.
                If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                    WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                End If
                ' Because this answer is cached, a window for which it comes back False fails the
                ' final step of every later group it reaches, without another evaluation. Trace: a
                ' custom-size casement that is not oversized, not special geo stat, not special
                ' radius and not vinyl, with this condition True, ends group 01 True, skips groups
                ' 02–15 and is charged.
                bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
            End If

            '    02    IF
            '            custom sizing 2
            If Not bUseFormulaBasedPricing Then
                ' Groups 02, 03 and 04 are identical except for the required iCustomSizing value
                ' (2, 3 or 4). Each requires the inswing French casement product type and a
                ' nominal size other than "Oversized". Since iCustomSizing holds one value, at
                ' most one of these three can get past its first line, so the other two add no
                ' condition evaluations.
                bUseFormulaBasedPricing = WindowInfo.iPType = ProductTypes.pdtwindowinswingingfrenchcasement AndAlso WindowInfo.iCustomSizing = 2 AndAlso WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bUseFormulaBasedPricing Then
                    ' The same caching pattern applies inside groups 02–04, so
                    ' IsFrenchCSpricedAsCS is asked at most once for the window even if groups 07
                    ' or 14 test it later.
                    If WindowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        WindowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' Here a French casement that prices as a casement is excluded. Groups 07 and
                    ' 14 instead require this same condition to be True, so the window can still
                    ' qualify there through a non-standard frame size.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsInswingFrenchCasement Then
                        WindowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    ' The named condition IsInswingFrenchCasement must be False for this group to
                    ' continue. This is separate from the product type test on the group's first
                    ' line, which must be True.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsInswingFrenchCasement
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    ' From here on group 02 has the same tail as group 01: not special radius, not
                    ' vinyl, then the formula pricing condition.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' If group 02 ends False, the flag is False again and group 03 starts over
                    ' from its own first test.
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    03    IF
            '            custom sizing 3
            If Not bUseFormulaBasedPricing Then
                ' Custom sizing level 3. Example: a window with iCustomSizing 3 fails the first
                ' lines of groups 02 and 04 but can pass here if its product type is the inswing
                ' French casement and it is not "Oversized". Levels 0, 1 and anything above 4
                ' never pass groups 02–04.
                bUseFormulaBasedPricing = WindowInfo.iPType = ProductTypes.pdtwindowinswingingfrenchcasement AndAlso WindowInfo.iCustomSizing = 3 AndAlso WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        WindowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' Usually read from the cache, because a level-3 window reaches this test only
                    ' once.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsInswingFrenchCasement Then
                        WindowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsInswingFrenchCasement
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    04    IF
            '            custom sizing 4
            If Not bUseFormulaBasedPricing Then
                ' Custom sizing level 4 follows the same sequence as levels 2 and 3.
                bUseFormulaBasedPricing = WindowInfo.iPType = ProductTypes.pdtwindowinswingingfrenchcasement AndAlso WindowInfo.iCustomSizing = 4 AndAlso WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        WindowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' Same exclusion as in groups 02 and 03: a French casement priced as a
                    ' casement fails here.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsInswingFrenchCasement Then
                        WindowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsInswingFrenchCasement
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' A window that ends this group False goes on to the frame width test, which
                    ' does not depend on the custom sizing level.
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    07    IF
            '            frame width not a standard size
            If Not bUseFormulaBasedPricing Then
                ' Group 07 continues only for a width that differs from 72, 48, 40 and 60 while
                ' the free width field is visible. Because of AndAlso, a width of exactly 72 fails
                ' before IsVisible is called. Example: width 50 with the field visible passes all
                ' four checks; width 60 passes the first three and fails at the fourth.
                bUseFormulaBasedPricing = WindowInfo.DV19_FrameWidthValue <> 72 AndAlso IsVisible(WindowInfo.D19_FrameWidthFree)
                If bUseFormulaBasedPricing Then
                    ' The visibility test is repeated with each size, but the result cannot change
                    ' between steps; only the width comparison decides which step fails.
                    bUseFormulaBasedPricing = WindowInfo.DV19_FrameWidthValue <> 48 AndAlso IsVisible(WindowInfo.D19_FrameWidthFree)
                End If
                If bUseFormulaBasedPricing Then
                    bUseFormulaBasedPricing = WindowInfo.DV19_FrameWidthValue <> 40 AndAlso IsVisible(WindowInfo.D19_FrameWidthFree)
                End If
                If bUseFormulaBasedPricing Then
                    ' Width checks are done; the flag is now True only for a visible, non-listed
                    ' width.
                    bUseFormulaBasedPricing = WindowInfo.DV19_FrameWidthValue <> 60 AndAlso IsVisible(WindowInfo.D19_FrameWidthFree)
                End If
                If bUseFormulaBasedPricing Then
                    ' IsCustomSizeUnit may already be cached from group 01; if so, no new
                    ' evaluation happens.
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' Unlike group 01, group 07 has no nominal size test, so an "Oversized" window
                    ' can still qualify here through its width.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsFrenchCasement Then
                        WindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    ' This group requires the window to be a French casement.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsFrenchCasement
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        WindowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' Here IsFrenchCSpricedAsCS must be True, the reverse of groups 02–04. Group
                    ' 07 also has no geo stat, radius or vinyl test, so those conditions do not
                    ' block it.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsFrenchCSpricedAsCS
                End If

                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' If the cached formula pricing answer is already False from an earlier group,
                    ' this group fails here too.
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If

            End If

            '    08    IF
            '            awning
            If Not bUseFormulaBasedPricing Then

                ' Group 08 (awning) has the same shape as group 01, with IsAwning in place of
                ' IsCasement. Group 15 later gives awnings a second route that skips this nominal
                ' size test.
                bUseFormulaBasedPricing = WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsAwning Then
                        WindowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsAwning = False
                    End If
                    ' IsAwning is cached here; if group 08 is never reached, group 15 evaluates it
                    ' instead.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsAwning
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' Most non-French groups require a custom-size unit, so one False
                    ' IsCustomSizeUnit result blocks all of them after a single evaluation.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    09    IF
            '            casement awning transom
            If Not bUseFormulaBasedPricing Then
                ' Group 09 has the same sequence as group 08, but its qualifying condition is
                ' IsCasementAwningTransom.
                bUseFormulaBasedPricing = WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCasementAwningTransom Then
                        WindowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' A window that is not a casement awning transom leaves the flag False and
                    ' moves on to group 10.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCasementAwningTransom
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                'check if the product at win level is vinyl
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            '    10    IF
            '            casement awning picture
            If Not bUseFormulaBasedPricing Then
                ' Group 10 has the same sequence again, with IsCasementAwningPicture as the
                ' qualifying condition.
                bUseFormulaBasedPricing = WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCasementAwningPicture Then
                        WindowInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    ' As in the other product-kind groups, the tests that follow are shared and
                    ' served from the cache.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCasementAwningPicture
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    11    IF
            '            casement bay
            If Not bUseFormulaBasedPricing Then
                ' Group 11 (casement bay) follows the group 08 pattern plus one more exclusion:
                ' the bay must not be standard size.
                bUseFormulaBasedPricing = WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCasementBay Then
                        WindowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCasementBay = False
                    End If
                    ' The bay test comes before the shared tests, so a non-bay window triggers no
                    ' further evaluations in this group.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCasementBay
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                ' This is the extra step that only the bay group has, placed after the radius test
                ' and before the vinyl test.
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsStandardSizeBay Then
                        WindowInfo.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsStandardSizeBay = False
                    End If
                    ' A bay for which IsStandardSizeBay is True fails here, even if every other
                    ' test in the group passed.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsStandardSizeBay
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    12    IF
            '            casement bow
            If Not bUseFormulaBasedPricing Then

                ' Group 12 (casement bow) mirrors the bay group, with IsCasementBow and
                ' IsStandardSizeBow.
                bUseFormulaBasedPricing = WindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCasementBow Then
                        WindowInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCasementBow = False
                    End If
                    ' Only windows that pass the bow condition go on to the standard size check.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCasementBow
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsStandardSizeBow Then
                        WindowInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsStandardSizeBow = False
                    End If
                    ' A standard-size bow is excluded, the same way as a standard-size bay in
                    ' group 11.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsStandardSizeBow
                End If
                'check if the product at win level is vinyl
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If

            End If

            '    13    IF
            '            casement
            If Not bUseFormulaBasedPricing Then

                ' Group 13 has no nominal size test, so an "Oversized" casement can reach it. If
                ' group 01 already evaluated IsCasement (the answer was not "Oversized"), the
                ' cached result is reused here.
                If WindowInfo.CFNotSet_IsCasement Then
                    WindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsCasement = False
                End If
                ' Example: an "Oversized" casement fails groups 01–04 and 08–12 on their first
                ' lines. It can still pass here if it is custom size, IsOversizedCsPricedAsPicture
                ' is True, it is not special geo stat, special radius, vinyl or VistaLuxe, and
                ' formula pricing is on.
                bUseFormulaBasedPricing = WindowInfo.CF_IsCasement

                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                ' This condition stands in for the nominal size test of the other groups, and it
                ' must be True.
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        WindowInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    ' Positive test: a False result ends group 13 here.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVistaLuxe Then
                        WindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    ' IsVistaLuxe is tested only in this group; a True result excludes the
                    ' casement.
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVistaLuxe
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    14    IF
            '            frame height not a standard size
            If Not bUseFormulaBasedPricing Then
                ' Group 14 repeats group 07 for height. It continues only for a height other than
                ' 66 and 72 while the free height field is visible. Example: a visible height of
                ' 70 continues; a height of 66 fails at once, and IsVisible is not called.
                bUseFormulaBasedPricing = WindowInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(WindowInfo.D27_FrameHeightFree)
                If bUseFormulaBasedPricing Then
                    ' Only two heights are checked, compared with four widths in group 07.
                    bUseFormulaBasedPricing = WindowInfo.DV27_FrameHeightValue <> 72 AndAlso IsVisible(WindowInfo.D27_FrameHeightFree)
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' From here the group requires the same conditions as group 07: custom size,
                    ' French casement, priced as casement, and formula pricing.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsFrenchCasement Then
                        WindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    ' This is usually read from the cache, since group 07 evaluates it for any
                    ' window with a visible non-listed width.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsFrenchCasement
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        WindowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            '    15    IF
            '            awning

            If Not bUseFormulaBasedPricing Then
                ' Group 15 is the awning counterpart of group 13. It has no nominal size test and
                ' reuses the IsAwning result cached by group 08 when that group ran.
                If WindowInfo.CFNotSet_IsAwning Then
                    WindowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                    WindowInfo.CFNotSet_IsAwning = False
                End If
                bUseFormulaBasedPricing = WindowInfo.CF_IsAwning
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsCustomSizeUnit Then
                        WindowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_IsCustomSizeUnit
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        WindowInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    ' As in group 13, this condition must be True here, which lets an awning
                    ' priced as a picture qualify when it did not qualify in group 08.
                    bUseFormulaBasedPricing = WindowInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialGeoStat Then
                        WindowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialGeoStat
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsSpecialRadius Then
                        WindowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsSpecialRadius
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_IsVinyl Then
                        WindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bUseFormulaBasedPricing = Not WindowInfo.CF_IsVinyl
                End If
                If bUseFormulaBasedPricing Then
                    If WindowInfo.CFNotSet_UseFormulaBasedPricing Then
                        WindowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMContainer, m_iPriceBookID))
                        WindowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bUseFormulaBasedPricing = WindowInfo.CF_UseFormulaBasedPricing
                End If
            End If

            ' A window that leaves every group False keeps its "Non-Standard Size" modifier
            ' unchanged and gets no history entry.
            If bUseFormulaBasedPricing Then
                ' The formula charge is evaluated against this window's container, so it can
                ' depend on the same modifiers that the conditions saw.
                sPT = CustomValue("ReturnNonStandardSizeChargeByFormula", New CustomPricingValueParam(PMContainer, m_iPriceBookID))
                ' Keeps the increment on its own for the history record before sPT is turned into
                ' the total.
                sPM = sPT
                ' The charge is added on top of any amount already stored under "Non-Standard
                ' Size" rather than replacing it. Example: an existing 25 plus a formula result of
                ' 10 gives 35.
                sPT += PMContainer.GetPriceModValue("Non-Standard Size")
                ' The container holds the new total (35 in the example), which later readers of
                ' this modifier see.
                PMContainer.SetPriceModValue("Non-Standard Size", sPT)
                ' The history entry gets the new total (35) as the value and the increment alone
                ' (10) through sPM, tagged with the window index i and the "+" operator. The -1
                ' arguments and the numeric id are passed exactly as given.
                AddPricingHistory("Non-Standard Size", sPT, i, -1, -1, -1, "+", 87263, sPM, False)
            End If
        Next
    End Sub
End Class
