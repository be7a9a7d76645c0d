' For each window, decides whether two price adjustments apply and, if so, writes them into that
' window's price-mod container and records each one in the pricing history. Both adjustments use
' the same dimensional table value. The first adjustment replaces the "Insulated Glass Deduct"
' mod. It applies only when a window matches one of four rule sets that need the shape, series,
' size and visible insulated-glass tests. The second adjustment adds to the "Base Price" mod,
' using eight more rule sets that either test a loose frame or need visible "No Glass". Custom
' conditions are evaluated lazily through per-window not-set flags, so each one is computed at
' most once per window and then reused by every later rule set.
Imports WeltaRia.Data
Imports WeltaRia.DB
Imports WeltaRia
Imports WeltaRia.Config

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing
    ''' <summary>
    ''' The loop indexes m_lUnitPriceMods, lWinInfos and lGaInfos by the window index, so each must
    ''' hold at least iWindowCount entries, and lWsInfos must hold at least iWindowsetCount entries.
    ''' With iWindowCount of zero nothing is read or written.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S131(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())

        ' Holds the raw table value for the history entry, kept apart from dBase so that the
        ' second adjustment can record both the cell value and the new running total.
        Dim dCell As Single
        ' The amount actually written to the price mod: the table value for the deduct, or the
        ' table value plus the existing Base Price for the second adjustment.
        Dim dBase As Single

        ' Declared outside the window loop, so it is not cleared at the start of each window and
        ' keeps whatever the last successful search assigned.
        Dim wsInfos As WindowSetInfo_PB7 = Nothing

        Dim ga As GrilleAppInfo_PB7

        Dim doesSatRules As Boolean
        Dim window As WindowInfo_PB7

        ' The current window's price-mod container. Every SetPriceModValue and GetPriceModValue
        ' call and every CustomConditionParam in the loop uses it, so custom conditions are
        ' evaluated against this window's unit.
        Dim mod5 As NonCS_Pricing.PriceModContainer

        ' Windows are processed independently and in index order. A window's outcome depends only
        ' on its own answers and cached conditions, never on an earlier window.
        For winIdx As Integer = 0 To iWindowCount - 1
            ' The price-mod list is assumed to be aligned with lWinInfos, so entry winIdx of each
            ' refers to the same window.
            mod5 = m_lUnitPriceMods(winIdx)

            window = lWinInfos(winIdx)
            ga = lGaInfos(winIdx)

            'Now, find the windowsetinfo
            For wsIdx As Integer = 0 To iWindowsetCount - 1 Step 1
                ' Takes the first window set whose Windows collection contains this window's
                ' oWindow. Exit For stops the search there, so a later set that also contains the
                ' window is never chosen.
                If lWsInfos(wsIdx).windowSet.Windows.Contains(window.oWindow) Then
                    wsInfos = lWsInfos(wsIdx)
                    Exit For
                End If
            Next

            ' In VB, Not binds more loosely than =, so this reads as Not (answer = "Oversized"):
            ' any size answer other than exactly "Oversized" passes, including an empty one.
            doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' AndAlso short-circuits, so IsVisible on the glass question is called only when the
            ' shape, series, size and "Insulated" tests have already passed. The answer must be
            ' "Insulated" and the question must also be visible.
            doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(window.Q23_Glass_Glass))
            ' Each condition follows the same caching pattern. If its not-set flag is still True,
            ' CustomCondition is called once, the result is stored on the window and the flag is
            ' cleared. Later rule sets then read the stored value without calling CustomCondition
            ' again.
            If doesSatRules Then
                If window.CFNotSet_IsCasementAwningTransom Then
                    window.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsCasementAwningTransom = False
                End If
                ' First deduct rule set: casement/awning transom, impact, neither loose
                ' frame-or-sash nor loose glass, and no KVW pocket replacement. The first failing
                ' step skips every later step, so the remaining conditions are not evaluated for
                ' this set.
                doesSatRules = window.CF_IsCasementAwningTransom
            End If
            If doesSatRules Then
                If window.CFNotSet_IsImpact Then
                    window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsImpact = False
                End If
                doesSatRules = window.CF_IsImpact
            End If
            If doesSatRules Then
                If window.CFNotSet_IsLooseFrameOrSash Then
                    window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Negated tests such as this one require the custom condition to be False. A True
                ' result here fails the rule set.
                doesSatRules = Not window.CF_IsLooseFrameOrSash
            End If
            If doesSatRules Then
                If window.CFNotSet_IsLooseGlass Then
                    window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsLooseGlass = False
                End If
                doesSatRules = Not window.CF_IsLooseGlass
            End If
            If doesSatRules Then
                If window.CFNotSet_KVWPocketReplacement Then
                    window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_KVWPocketReplacement = False
                End If
                doesSatRules = Not window.CF_KVWPocketReplacement
            End If

            ' Fallback rule set, tried only when the previous one failed. It is the same as the
            ' first except that a double-hung transom replaces the casement/awning transom.
            If Not doesSatRules Then
                ' The base tests are recomputed from scratch because doesSatRules is False at this
                ' point. Starting fresh means a partial failure in the previous set does not carry
                ' over.
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsDoubleHungTransom Then
                        window.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsDoubleHungTransom = False
                    End If
                    doesSatRules = window.CF_IsDoubleHungTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseFrameOrSash Then
                        window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    doesSatRules = Not window.CF_IsLooseFrameOrSash
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseGlass Then
                        window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseGlass = False
                    End If
                    doesSatRules = Not window.CF_IsLooseGlass
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Third deduct rule set, with a single-hung transom. The transom test comes after the
            ' loose-glass test here rather than first. This changes only which custom conditions
            ' get evaluated before a failure, not the combined result.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseFrameOrSash Then
                        window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    doesSatRules = Not window.CF_IsLooseFrameOrSash
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseGlass Then
                        window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseGlass = False
                    End If
                    doesSatRules = Not window.CF_IsLooseGlass
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsSingleHungTransom Then
                        window.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsSingleHungTransom = False
                    End If
                    doesSatRules = window.CF_IsSingleHungTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Fourth deduct rule set, with a sliding-door transom. It mirrors the third set and
            ' keeps the transom test in the same late position.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseFrameOrSash Then
                        window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    doesSatRules = Not window.CF_IsLooseFrameOrSash
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseGlass Then
                        window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseGlass = False
                    End If
                    doesSatRules = Not window.CF_IsLooseGlass
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsSlidingDoorTransom Then
                        window.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    doesSatRules = window.CF_IsSlidingDoorTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Reached with True when any one of the four insulated-glass rule sets passed. For
            ' example, take visible "Insulated" glass where the double-hung transom and impact
            ' conditions are True and the loose-frame-or-sash, loose-glass and KVW pocket
            ' replacement conditions are False. The first set fails at the casement/awning test
            ' and the second set passes.
            If doesSatRules Then
                ' The same table and arguments are used later for the Base Price adjustment, so
                ' both adjustments receive the same value for a given unit.
                dBase = DimensionalLookup(mod5.ContainingUnit, Nothing, DimensionSets.PriceLow, False, WeltaRia.Data.RoundFirst.Columns, "WindquestGEOInsDeduct-Impact", 0)
                dCell = dBase
                ' Set replaces any earlier value of this mod rather than adding to it, so the
                ' deduct equals the table value alone.
                mod5.SetPriceModValue("Insulated Glass Deduct", dBase)
                ' Logged with the "=" operator because the mod was assigned, with the cell and
                ' result both equal to the table value.
                AddPricingHistory("Insulated Glass Deduct", dBase, winIdx, -1, WeltaRia.SubUnitTypes.None, -1, "=", 86342, dCell, False)
            End If

            ' The second adjustment is decided independently of the first: doesSatRules is
            ' reassigned unconditionally, so one window can receive both adjustments. These first
            ' four sets skip the glass test entirely and instead require the loose-frame
            ' condition.
            doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
            If doesSatRules Then
                If window.CFNotSet_IsCasementAwningTransom Then
                    window.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsCasementAwningTransom = False
                End If
                doesSatRules = window.CF_IsCasementAwningTransom
            End If
            If doesSatRules Then
                If window.CFNotSet_IsImpact Then
                    window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsImpact = False
                End If
                doesSatRules = window.CF_IsImpact
            End If
            If doesSatRules Then
                ' IsLooseFrame is a separate cached condition from IsLooseFrameOrSash above. Here
                ' it must be True, whereas the deduct rule sets required IsLooseFrameOrSash to be
                ' False.
                If window.CFNotSet_IsLooseFrame Then
                    window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_IsLooseFrame = False
                End If
                doesSatRules = window.CF_IsLooseFrame
            End If
            If doesSatRules Then
                If window.CFNotSet_KVWPocketReplacement Then
                    window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                    window.CFNotSet_KVWPocketReplacement = False
                End If
                doesSatRules = Not window.CF_KVWPocketReplacement
            End If

            ' Second loose-frame rule set, with a double-hung transom in place of the
            ' casement/awning transom. Impact, transom and KVW pocket replacement results cached
            ' earlier in this window are reused rather than recomputed.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                If doesSatRules Then
                    If window.CFNotSet_IsDoubleHungTransom Then
                        window.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsDoubleHungTransom = False
                    End If
                    doesSatRules = window.CF_IsDoubleHungTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseFrame Then
                        window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseFrame = False
                    End If
                    doesSatRules = window.CF_IsLooseFrame
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Third loose-frame rule set, with a single-hung transom tested after the loose-frame
            ' condition.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseFrame Then
                        window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseFrame = False
                    End If
                    doesSatRules = window.CF_IsLooseFrame
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsSingleHungTransom Then
                        window.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsSingleHungTransom = False
                    End If
                    doesSatRules = window.CF_IsSingleHungTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Fourth loose-frame rule set, with a sliding-door transom in the same position as the
            ' single-hung test of the previous set.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsLooseFrame Then
                        window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsLooseFrame = False
                    End If
                    doesSatRules = window.CF_IsLooseFrame
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsSlidingDoorTransom Then
                        window.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    doesSatRules = window.CF_IsSlidingDoorTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' The remaining four rule sets instead require visible "No Glass". They drop both the
            ' loose-frame and the loose-glass tests, keeping only transom type, impact and no KVW
            ' pocket replacement.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                ' An "Insulated" window can never pass this or the next three sets. Because
                ' AndAlso stops early, no custom condition is evaluated for them when the glass
                ' answer differs.
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsCasementAwningTransom Then
                        window.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsCasementAwningTransom = False
                    End If
                    doesSatRules = window.CF_IsCasementAwningTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' "No Glass" rule set with a double-hung transom.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsDoubleHungTransom Then
                        window.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsDoubleHungTransom = False
                    End If
                    doesSatRules = window.CF_IsDoubleHungTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' "No Glass" rule set with a single-hung transom tested after impact.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsSingleHungTransom Then
                        window.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsSingleHungTransom = False
                    End If
                    doesSatRules = window.CF_IsSingleHungTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Last "No Glass" rule set, with a sliding-door transom. If it fails too, the window's
            ' Base Price is left untouched.
            If Not doesSatRules Then
                doesSatRules = (window.iShape = WeltaRia.WindowTypes.BottomsOnly AndAlso window.iSeriesID = 37 AndAlso Not window.QV17_Unit_NominalSizeAnswer = "Oversized")
                doesSatRules = (doesSatRules AndAlso window.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(window.Q23_Glass_Glass))
                If doesSatRules Then
                    If window.CFNotSet_IsImpact Then
                        window.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsImpact = False
                    End If
                    doesSatRules = window.CF_IsImpact
                End If
                If doesSatRules Then
                    If window.CFNotSet_IsSlidingDoorTransom Then
                        window.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    doesSatRules = window.CF_IsSlidingDoorTransom
                End If
                If doesSatRules Then
                    If window.CFNotSet_KVWPocketReplacement Then
                        window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(mod5, m_iPriceBookID))
                        window.CFNotSet_KVWPocketReplacement = False
                    End If
                    doesSatRules = Not window.CF_KVWPocketReplacement
                End If
            End If

            ' Reached when any of the eight later rule sets passed. Example: visible "No Glass",
            ' impact True, single-hung True and KVW False, with casement, double-hung and loose
            ' frame False. The first seven sets fail and the single-hung "No Glass" set passes.
            If doesSatRules Then
                dBase = DimensionalLookup(mod5.ContainingUnit, Nothing, DimensionSets.PriceLow, False, WeltaRia.Data.RoundFirst.Columns, "WindquestGEOInsDeduct-Impact", 0)
                dCell = dBase
                ' Read-modify-write on the existing Base Price. If the table returned 30 and Base
                ' Price held 500, the new Base Price is 530, so running this twice for the same
                ' window would add the value twice.
                dBase += mod5.GetPriceModValue("Base Price")
                mod5.SetPriceModValue("Base Price", dBase)
                ' Logged with the "+" operator. The new total (530 in the example) is the value
                ' and the table amount (30) is the cell, which is why dCell was captured before
                ' the addition.
                AddPricingHistory("Base Price", dBase, winIdx, -1, WeltaRia.SubUnitTypes.None, -1, "+", 86343, dCell, False)
            End If

        Next
    End Sub
End Class
