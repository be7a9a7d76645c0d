' Applies a fixed set of insulated-glass price rules to every window of a priced unit. For each
' window it selects that window's price-mod container and info record. It then runs seven rules in
' order, each a chain of attribute tests and cached custom conditions, sometimes with fallback
' chains tried only when the first fails. A rule that passes either overwrites "Insulated Glass
' Deduct" or adds to "Base Price" with a dimensional table lookup, and logs the step through
' AddPricingHistory. Condition results are cached on the WindowInfo_PB8 record, so each one is
' evaluated at most once per window record.
Imports WeltaRia.PKLibrary.NonCS_Pricing


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Callers must pass iWindowCount no larger than the lengths of lWinInfos, lGaInfos and
    ''' m_lUnitPriceMods, because index i reads all three in parallel. With iWindowCount = 0 the
    ''' loop body never runs and no price mod changes. Of the arrays, only lWinInfos, lGaInfos and
    ''' lWsInfos are read here; the counts for mulls and window sets bound nothing else in this
    ''' routine.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S126(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() as SlabInfo_PB8, ByVal lWoodPanelInfos()() as WoodPanelInfo_PB8)

        ' Holds the raw table lookup for "=" rules. For "+" rules it holds the running total after
        ' the current Base Price is added. It is Single, so every stored price has single
        ' precision.
        Dim dPriceModValue As Single
        ' Keeps the raw lookup before any Base Price is added, so the history entry can show both
        ' the amount applied and the resulting value.
        Dim dUnmodifiedValue As Single
        Dim oGrille As GrilleAppInfo_PB8
        ' Each rule reuses this flag as a short-circuit chain: every test runs only while the flag
        ' is still True. A fallback block (If Not bProceed) runs only when the previous chain
        ' failed, which gives OR semantics between alternatives.
        Dim bProceed As Boolean
        Dim oPriceModContainer As NonCS_Pricing.PriceModContainer
        Dim oWind As WindowInfo_PB8
        Dim oWs As WindowSetInfo_PB8

        '//-- These vars are for the window level PMod loops
        Dim i As Int32 = 0
        Dim j As Int32 = 0

        '//-- Cycle through windows - Start with the windows
        For i = 0 To iWindowCount - 1

            ' Container, window record and grille record are all taken at the same index i. The
            ' container is both the target of SetPriceModValue/GetPriceModValue and the context
            ' passed to every CustomCondition call for this window.
            oPriceModContainer = m_lUnitPriceMods.Item(i)
            oWind = lWinInfos(i)
            oGrille = lGaInfos(i)

            '//-- Need to get old WinSet
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWind.oWindow) Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next j

            ' Rule 1 (history id 87549), first alternative: a series 37, single-stacked,
            ' non-oversized unit whose product and base types are both Window. Later alternatives
            ' swap only the type pair, to Window over TransomFrame and then Door over Window.
            bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Window AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The glass answer must be "Insulated" and the glass question must also be visible. A
            ' stale answer on a hidden question therefore does not qualify.
            If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
            If bProceed Then
                ' Lazy cache: CFNotSet_IsImpact is True until the custom condition has been
                ' evaluated once for this window. After that, CF_IsImpact is reused by every later
                ' rule. Because the chain short-circuits, a condition is evaluated only when a
                ' rule actually reaches it.
                If oWind.CFNotSet_IsImpact Then
                    oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsImpact = False
                End If
                ' Rule 1 needs IsImpact true. Rules 3, 4 and 7 need it false, which makes them
                ' mutually exclusive with rule 1 for the same window.
                bProceed = oWind.CF_IsImpact
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseFrameOrSash Then
                    oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The unit is rejected if frame or sash is loose. Note that this is a different
                ' cached condition from the separate IsLooseFrame and IsLooseSash flags used by
                ' later rules.
                bProceed = Not oWind.CF_IsLooseFrameOrSash
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseGlass Then
                    oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseGlass = False
                End If
                bProceed = Not oWind.CF_IsLooseGlass
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                ' Every rule in this routine ends by excluding KVWPocketReplacement units. The
                ' flag is cached after its first evaluation, so later rules get it for free.
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If

            ' Second alternative of rule 1: the same tests, with the base product type
            ' TransomFrame instead of Window. It runs only if the Window/Window chain failed at
            ' any step.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.TransomFrame AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseFrameOrSash Then
                        oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bProceed = Not oWind.CF_IsLooseFrameOrSash
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseGlass Then
                        oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseGlass = False
                    End If
                    bProceed = Not oWind.CF_IsLooseGlass
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If

            ' Third alternative of rule 1: product type Door on a Window base, with otherwise
            ' identical glass and condition requirements.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Door AndAlso oWind.iBasePType = ProductTypes.Window AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseFrameOrSash Then
                        oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bProceed = Not oWind.CF_IsLooseFrameOrSash
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseGlass Then
                        oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseGlass = False
                    End If
                    bProceed = Not oWind.CF_IsLooseGlass
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If

            ' When any of the three alternatives passed, rule 1 replaces the deduct outright
            ' rather than adding to it.
            If bProceed Then
                ' The lookup reads table "WindquestTransomInsDeduct-Impact" against the unit of
                ' this container, using dimension set WindowHeight and RoundFirst.Width. The same
                ' table name is reused by rule 2.
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Width, "WindquestTransomInsDeduct-Impact", 0)
                dUnmodifiedValue = dPriceModValue

                ' An "=" rule: the container's previous "Insulated Glass Deduct" value is
                ' discarded and replaced by the lookup result.
                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dPriceModValue)
                ' The history records the price mod name, the new value, the window index i, three
                ' -1 arguments, the operator "=", the rule's own numeric id, and the raw lookup.
                ' For "=" rules, the new value and the raw lookup are the same.
                AddPricingHistory("Insulated Glass Deduct", dPriceModValue, i, -1, -1, -1, "=", 87549, dUnmodifiedValue, False)
            End If

            ' Rule 2 (history id 87550), first group: the same three type pairs as rule 1, but
            ' with no glass-answer test, requiring impact and a loose frame. IsLooseFrame is a
            ' separate cached condition from IsLooseFrameOrSash.
            bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Window AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bProceed Then
                If oWind.CFNotSet_IsImpact Then
                    oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsImpact = False
                End If
                bProceed = oWind.CF_IsImpact
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseFrame Then
                    oWind.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseFrame = False
                End If
                ' Unlike rule 1, here a loose frame is required (true), not excluded.
                bProceed = oWind.CF_IsLooseFrame
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If

            ' Fallback for the TransomFrame base with the loose-frame requirement, tried only
            ' after the Window/Window loose-frame chain failed.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.TransomFrame AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseFrame Then
                        oWind.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseFrame = False
                    End If
                    bProceed = oWind.CF_IsLooseFrame
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If

            ' Fallback for a Door on a Window base with the loose-frame requirement.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Door AndAlso oWind.iBasePType = ProductTypes.Window AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseFrame Then
                        oWind.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseFrame = False
                    End If
                    bProceed = oWind.CF_IsLooseFrame
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If

            ' Second group of rule 2: the same three type pairs, but the visible glass answer must
            ' be "No Glass". There is no loose-frame test, only impact and not-KVW.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Window AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' Requires the exact string "No Glass" on a visible glass question; an "Insulated"
                ' answer falls through to the next alternative.
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If

            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.TransomFrame AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If

            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Door AndAlso oWind.iBasePType = ProductTypes.Window AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf = ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 2 passes if any of the six alternative chains passed. Each chain runs only when
            ' all the earlier ones failed.
            If bProceed Then
                ' Same lookup table and rounding as rule 1, but here the result is added to the
                ' base price instead of replacing the deduct.
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Width, "WindquestTransomInsDeduct-Impact", 0)
                dUnmodifiedValue = dPriceModValue

                ' Adds the raw lookup to the current Base Price. For example, a Base Price of 250
                ' and a lookup of -40 leave 210. History then logs 210 as the value and -40 as the
                ' unmodified amount.
                dPriceModValue += oPriceModContainer.GetPriceModValue("Base Price")
                oPriceModContainer.SetPriceModValue("Base Price", dPriceModValue)
                ' "+" marks an additive entry. The window index i and rule id 87550 tie the entry
                ' to this rule and window.
                AddPricingHistory("Base Price", dPriceModValue, i, -1, -1, -1, "+", 87550, dUnmodifiedValue, False)
            End If

            ' Rule 3 (history id 87551) has no product-type, base-type or configuration test: any
            ' series 37 non-oversized window qualifies if its visible glass is "Insulated" and it
            ' is double hung.
            bProceed = (oWind.iSeriesID = 37 AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
            If bProceed Then
                ' IsDoubleHung is cached the same way as the other custom conditions, so rules 3
                ' and 4 evaluate it at most once per window record.
                If oWind.CFNotSet_IsDoubleHung Then
                    oWind.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsDoubleHung = False
                End If
                bProceed = oWind.CF_IsDoubleHung
            End If
            If bProceed Then
                If oWind.CFNotSet_IsImpact Then
                    oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsImpact = False
                End If
                ' Requires a non-impact unit, the opposite of rules 1 and 2.
                bProceed = Not oWind.CF_IsImpact
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseFrameOrSash Then
                    oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseFrameOrSash = False
                End If
                bProceed = Not oWind.CF_IsLooseFrameOrSash
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseGlass Then
                    oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseGlass = False
                End If
                bProceed = Not oWind.CF_IsLooseGlass
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If
            If bProceed Then
                ' Uses table "WindquestDHInsDeduct-NonImpact" with the same dimension set and
                ' width-first rounding as the earlier Windquest lookups.
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Width, "WindquestDHInsDeduct-NonImpact", 0)
                dUnmodifiedValue = dPriceModValue

                ' Overwrites the deduct. Rule 7 can also match a double hung, non-single-stacked
                ' series 37 window, so the value left after the loop is the one from the last
                ' SetPriceModValue call that ran.
                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dPriceModValue)
                AddPricingHistory("Insulated Glass Deduct", dPriceModValue, i, -1, -1, -1, "=", 87551, dUnmodifiedValue, False)
            End If

            ' Rule 4 (history id 87552), first alternative: a double hung, non-impact series 37
            ' window with a loose frame. It has no glass-answer test.
            bProceed = (oWind.iSeriesID = 37 AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bProceed Then
                If oWind.CFNotSet_IsDoubleHung Then
                    oWind.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsDoubleHung = False
                End If
                bProceed = oWind.CF_IsDoubleHung
            End If
            If bProceed Then
                If oWind.CFNotSet_IsImpact Then
                    oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsImpact = False
                End If
                bProceed = Not oWind.CF_IsImpact
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseFrame Then
                    oWind.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseFrame = False
                End If
                ' A loose frame is required here; the fallback below accepts a loose sash instead,
                ' but only with visible insulated glass.
                bProceed = oWind.CF_IsLooseFrame
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If

            ' Fallback for rule 4: visible insulated glass, double hung, non-impact and a loose
            ' sash. IsLooseSash is its own cached condition.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iSeriesID = 37 AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsDoubleHung Then
                        oWind.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsDoubleHung = False
                    End If
                    bProceed = oWind.CF_IsDoubleHung
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = Not oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseSash Then
                        oWind.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseSash = False
                    End If
                    bProceed = oWind.CF_IsLooseSash
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If
            ' Either rule 4 alternative adds the DH non-impact lookup to Base Price. This is the
            ' same additive pattern as rule 2.
            If bProceed Then
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Width, "WindquestDHInsDeduct-NonImpact", 0)
                dUnmodifiedValue = dPriceModValue

                ' Reads Base Price after any earlier additive rule for this window has already
                ' updated it. Additive rules that match therefore accumulate in order.
                dPriceModValue += oPriceModContainer.GetPriceModValue("Base Price")
                oPriceModContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, i, -1, -1, -1, "+", 87552, dUnmodifiedValue, False)
            End If


            ' Rule 5 (history id 87553) applies to series 32 on a Sill base. It has no
            ' configuration or impact test, and only loose glass and KVW exclude it.
            bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Sill AndAlso oWind.iSeriesID = 32 AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
            If bProceed Then
                If oWind.CFNotSet_IsLooseGlass Then
                    oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseGlass = False
                End If
                bProceed = Not oWind.CF_IsLooseGlass
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If
            If bProceed Then
                ' This lookup passes RoundFirst.Height, unlike the width-first Windquest lookups.
                ' It reads table "LatitudeDHSInsDeduct".
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Height, "LatitudeDHSInsDeduct", 0)
                dUnmodifiedValue = dPriceModValue

                ' Overwrites the deduct. Rules 1, 3 and 7 require series 37, so they never share a
                ' window with this series 32 rule.
                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dPriceModValue)
                AddPricingHistory("Insulated Glass Deduct", dPriceModValue, i, -1, -1, -1, "=", 87553, dUnmodifiedValue, False)
            End If

            ' Rule 6 (history id 87554), first alternative: series 32 on a Sill base with a loose
            ' frame, and no glass-answer test.
            bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Sill AndAlso oWind.iSeriesID = 32 AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bProceed Then
                If oWind.CFNotSet_IsLooseFrame Then
                    oWind.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseFrame = False
                End If
                bProceed = oWind.CF_IsLooseFrame
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If

            ' Fallback for rule 6: the same series 32 Sill unit whose visible glass answer is "No
            ' Glass". Only KVW excludes it.
            If Not bProceed Then
                '//----------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Sill AndAlso oWind.iSeriesID = 32 AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the Latitude lookup, with height-first rounding, to Base Price when either rule
            ' 6 alternative passed.
            If bProceed Then
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Height, "LatitudeDHSInsDeduct", 0)
                dUnmodifiedValue = dPriceModValue

                ' Accumulates onto the current Base Price in the same way as rules 2 and 4. Those
                ' rules require series 37, so none of them adds on the same window as rule 6.
                dPriceModValue += oPriceModContainer.GetPriceModValue("Base Price")
                oPriceModContainer.SetPriceModValue("Base Price", dPriceModValue)
                AddPricingHistory("Base Price", dPriceModValue, i, -1, -1, -1, "+", 87554, dUnmodifiedValue, False)
            End If

            ' Rule 7 (history id 87555), first alternative: a series 37 Window that is not single
            ' stacked, on a TransomFrame base. Requiring not SingleStacked keeps it apart from
            ' rule 1.
            bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.TransomFrame AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf <> ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
            If bProceed Then
                If oWind.CFNotSet_IsImpact Then
                    oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsImpact = False
                End If
                ' The impact condition is excluded here, so rule 7 and rule 1 never both match.
                bProceed = Not oWind.CF_IsImpact
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseFrameOrSash Then
                    oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseFrameOrSash = False
                End If
                bProceed = Not oWind.CF_IsLooseFrameOrSash
            End If
            If bProceed Then
                If oWind.CFNotSet_IsLooseGlass Then
                    oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_IsLooseGlass = False
                End If
                bProceed = Not oWind.CF_IsLooseGlass
            End If
            If bProceed Then
                If oWind.CFNotSet_KVWPocketReplacement Then
                    oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWind.CFNotSet_KVWPocketReplacement = False
                End If
                bProceed = Not oWind.CF_KVWPocketReplacement
            End If
            ' Second alternative of rule 7: the same non-stacked, non-impact tests, with a Sill
            ' base.
            If Not bProceed Then
                '//-------------------------------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Sill AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf <> ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = Not oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseFrameOrSash Then
                        oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bProceed = Not oWind.CF_IsLooseFrameOrSash
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseGlass Then
                        oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseGlass = False
                    End If
                    bProceed = Not oWind.CF_IsLooseGlass
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative of rule 7: a Picture base. It is tried only after the TransomFrame
            ' and Sill chains both failed.
            If Not bProceed Then
                '//-------------------------------------------------------
                bProceed = (oWind.iPType = ProductTypes.Window AndAlso oWind.iBasePType = ProductTypes.Picture AndAlso oWind.iSeriesID = 37 AndAlso oWind.iPConf <> ProductConfigurations.SingleStacked AndAlso oWind.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bProceed Then bProceed = (oWind.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWind.Q23_Glass_Glass))
                If bProceed Then
                    If oWind.CFNotSet_IsImpact Then
                        oWind.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsImpact = False
                    End If
                    bProceed = Not oWind.CF_IsImpact
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseFrameOrSash Then
                        oWind.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bProceed = Not oWind.CF_IsLooseFrameOrSash
                End If
                If bProceed Then
                    If oWind.CFNotSet_IsLooseGlass Then
                        oWind.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_IsLooseGlass = False
                    End If
                    bProceed = Not oWind.CF_IsLooseGlass
                End If
                If bProceed Then
                    If oWind.CFNotSet_KVWPocketReplacement Then
                        oWind.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWind.CFNotSet_KVWPocketReplacement = False
                    End If
                    bProceed = Not oWind.CF_KVWPocketReplacement
                End If
            End If
            ' Applied when any of the three base types matched. This is the last rule run for the
            ' current window before the loop moves to the next index.
            If bProceed Then
                ' Reads table "WindquestStudioInsDeduct-NonImpact" with WindowHeight and
                ' width-first rounding.
                dPriceModValue = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.WindowHeight, False, WeltaRia.Data.RoundFirst.Width, "WindquestStudioInsDeduct-NonImpact", 0)
                dUnmodifiedValue = dPriceModValue

                ' Overwrites "Insulated Glass Deduct" with a plain "=" assignment. This can
                ' replace a value that rule 3 set earlier for the same window.
                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dPriceModValue)
                AddPricingHistory("Insulated Glass Deduct", dPriceModValue, i, -1, -1, -1, "=", 87555, dUnmodifiedValue, False)
            End If
        Next i

    End Sub

End Class
