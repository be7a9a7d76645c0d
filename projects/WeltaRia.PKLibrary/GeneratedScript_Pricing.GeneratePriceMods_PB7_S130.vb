' Applies four price rules to each window of a unit, writing the results into that window's
' price-mod container and recording each change in the pricing history. For window i it reads
' m_lUnitPriceMods(i), lWinInfos(i) and lGaInfos(i), so these lists must be aligned by index. Each
' rule is a chain of tests on the window info plus custom conditions. Each custom condition is
' computed at most once per window info object and cached on it, so later rules reuse answers
' found by earlier ones. Two rules overwrite "Insulated Glass Deduct" with a table lookup and two
' add a table lookup onto "Base Price", so the final base depends on what it held when this
' routine ran.
Imports WeltaRia.Data
Imports WeltaRia.Interface
Imports WeltaRia.PKLibrary.PriceContextEntries
Imports System.Math

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs the windows from 0 to iWindowCount - 1; with a count of zero nothing is read or
    ''' written. Each of the four rule blocks starts by assigning bVisited afresh from the window's
    ''' own fields, so the outcome of one rule never carries into the next rule's test.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S130(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Amount written to the price mod. For a "=" rule it is the lookup result; for a "+" rule
        ' it is the lookup result plus the current Base Price.
        Dim dCheckValue As Single
        ' Raw lookup result, kept separate from dCheckValue so the history entry can record the
        ' increment alongside the resulting total.
        Dim dTempLeft As Single
        Dim oCurrentGrille As GrilleAppInfo_PB7
        ' Result of the rule test in progress. Each step narrows it in the manner of AndAlso, and
        ' each If Not bVisited block tries another alternative, so a rule ends True as soon as any
        ' one alternative passes.
        Dim bVisited As Boolean
        Dim oPMC As PriceModContainer
        Dim oWdwInfo As WindowInfo_PB7
        ' Initialised once, outside the window loop, and not reset per window. A window that no
        ' set contains therefore keeps the set found for an earlier window.
        Dim oWdwSetInfo As WindowSetInfo_PB7 = Nothing

        For i As Integer = 0 To iWindowCount - 1
            ' Index i must be valid for m_lUnitPriceMods, lWinInfos and lGaInfos alike. The
            ' container fetched here for window i receives every value set below and is passed to
            ' each custom condition.
            oPMC = m_lUnitPriceMods(i)
            oWdwInfo = lWinInfos(i)
            oCurrentGrille = lGaInfos(i)
            ' Linear search for the first window set whose Windows collection holds this window.
            ' Exit For keeps the first match when several sets contain it.
            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWdwInfo.oWindow) Then
                    oWdwSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Insulated Glass Deduct rule, first alternative. It needs series 37, a radius unit, a
            ' size answer other than "Oversized", insulated glass and a casement/awning transom.
            ' The base tests are plain field reads and run before any custom condition is
            ' evaluated.
            bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' IsVisible is reached only when the earlier tests pass, because AndAlso
            ' short-circuits. A hidden glass question fails the rule even when its stored answer
            ' is "Insulated".
            bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
            If bVisited Then
                ' Each custom condition is computed on first need and cached in its CF_ field,
                ' with the CFNotSet_ flag cleared on the same line. Later checks of the same
                ' condition, in this rule or a later one, read the cache instead of calling
                ' CustomCondition again. The call receives this window's container and
                ' m_iPriceBookID.
                If oWdwInfo.CFNotSet_IsCasementAwningTransom Then oWdwInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsCasementAwningTransom = False
                bVisited = oWdwInfo.CF_IsCasementAwningTransom
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                ' Exclusions are written with Not: an impact unit, a loose frame or sash, loose
                ' glass or a KVW pocket replacement each disqualify the window from this
                ' alternative.
                bVisited = Not oWdwInfo.CF_IsImpact
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_IsLooseFrameOrSash Then oWdwInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrameOrSash = False
                bVisited = Not oWdwInfo.CF_IsLooseFrameOrSash
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_IsLooseGlass Then oWdwInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseGlass = False
                bVisited = Not oWdwInfo.CF_IsLooseGlass
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                bVisited = Not oWdwInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative, tried only if the first failed. It repeats the base tests and
            ' exclusions but needs a double hung transom, so the alternatives together act as an
            ' OR over the four transom kinds.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsDoubleHungTransom Then oWdwInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsDoubleHungTransom = False
                    bVisited = oWdwInfo.CF_IsDoubleHungTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseFrameOrSash Then oWdwInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrameOrSash = False
                    bVisited = Not oWdwInfo.CF_IsLooseFrameOrSash
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseGlass Then oWdwInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseGlass = False
                    bVisited = Not oWdwInfo.CF_IsLooseGlass
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative, for a single hung transom. Here the transom test comes after the
            ' loose-glass test. When an early test fails, the order of a chain decides which
            ' conditions get evaluated and cached.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseFrameOrSash Then oWdwInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrameOrSash = False
                    bVisited = Not oWdwInfo.CF_IsLooseFrameOrSash
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseGlass Then oWdwInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseGlass = False
                    bVisited = Not oWdwInfo.CF_IsLooseGlass
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsSingleHungTransom Then oWdwInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsSingleHungTransom = False
                    bVisited = oWdwInfo.CF_IsSingleHungTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative, for a sliding door transom, with the same exclusions as the
            ' other three.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseFrameOrSash Then oWdwInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrameOrSash = False
                    bVisited = Not oWdwInfo.CF_IsLooseFrameOrSash
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseGlass Then oWdwInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseGlass = False
                    bVisited = Not oWdwInfo.CF_IsLooseGlass
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsSlidingDoorTransom Then oWdwInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsSlidingDoorTransom = False
                    bVisited = oWdwInfo.CF_IsSlidingDoorTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' The lookup on table "WindquestRadiusTransom-NonImpact" replaces Insulated Glass
            ' Deduct outright. It reads the unit that holds this container, using the
            ' ManufacturingLeftLegSpread dimension set and the RoundFirst.Width option. The "="
            ' history entry carries the same number as both value and operand, because nothing is
            ' added.
            If bVisited Then
                dCheckValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.ManufacturingLeftLegSpread, False, RoundFirst.Width, "WindquestRadiusTransom-NonImpact", 0)
                dTempLeft = dCheckValue
                oPMC.SetPriceModValue("Insulated Glass Deduct", dCheckValue)
                ' History gets the deduct name, the total, the window index i, the operator and
                ' the raw lookup. Each of the four rule blocks passes its own distinct constant.
                AddPricingHistory("Insulated Glass Deduct", dCheckValue, i, -1, SubUnitTypes.NonSpecific, -1, "=", 86338, dTempLeft, False)
            End If

            ' Base Price rule, first group of alternatives. It needs series 37, a radius unit that
            ' is not oversized, a non-impact unit that is not a KVW pocket replacement, a loose
            ' frame, and one of the four transom kinds. Unlike the deduct rule, this group has no
            ' glass test.
            bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bVisited Then
                If oWdwInfo.CFNotSet_IsCasementAwningTransom Then oWdwInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsCasementAwningTransom = False
                bVisited = oWdwInfo.CF_IsCasementAwningTransom
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                bVisited = Not oWdwInfo.CF_IsImpact
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_IsLooseFrame Then oWdwInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrame = False
                ' The loose-frame condition must hold here, the opposite of the exclusions above.
                ' It uses its own cached IsLooseFrame result, separate from IsLooseFrameOrSash.
                bVisited = oWdwInfo.CF_IsLooseFrame
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                bVisited = Not oWdwInfo.CF_KVWPocketReplacement
            End If
            ' Same test with a double hung transom in place of casement/awning.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsDoubleHungTransom Then oWdwInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsDoubleHungTransom = False
                    bVisited = oWdwInfo.CF_IsDoubleHungTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseFrame Then oWdwInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrame = False
                    bVisited = oWdwInfo.CF_IsLooseFrame
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Same test with a single hung transom. The transom check follows the loose-frame
            ' check in this chain.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseFrame Then oWdwInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrame = False
                    bVisited = oWdwInfo.CF_IsLooseFrame
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsSingleHungTransom Then oWdwInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsSingleHungTransom = False
                    bVisited = oWdwInfo.CF_IsSingleHungTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Same test with a sliding door transom, the last of the loose-frame alternatives.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseFrame Then oWdwInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrame = False
                    bVisited = oWdwInfo.CF_IsLooseFrame
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsSlidingDoorTransom Then oWdwInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsSlidingDoorTransom = False
                    bVisited = oWdwInfo.CF_IsSlidingDoorTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Second group: a visible "No Glass" answer, a transom kind, not impact and not a KVW
            ' pocket replacement. No loose-frame test applies, so a No Glass window qualifies
            ' whether or not that condition holds.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsCasementAwningTransom Then oWdwInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsCasementAwningTransom = False
                    bVisited = oWdwInfo.CF_IsCasementAwningTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' No Glass alternative for a double hung transom.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsDoubleHungTransom Then oWdwInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsDoubleHungTransom = False
                    bVisited = oWdwInfo.CF_IsDoubleHungTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' No Glass alternative for a single hung transom; unlike the loose-frame group, it
            ' tests impact before the transom kind.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsSingleHungTransom Then oWdwInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsSingleHungTransom = False
                    bVisited = oWdwInfo.CF_IsSingleHungTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' No Glass alternative for a sliding door transom, the last alternative of this rule.
            If Not bVisited Then
                bVisited = oWdwInfo.iSeriesID = 37 AndAlso oWdwInfo.bIsRadius AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsImpact Then oWdwInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsImpact = False
                    bVisited = Not oWdwInfo.CF_IsImpact
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsSlidingDoorTransom Then oWdwInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsSlidingDoorTransom = False
                    bVisited = oWdwInfo.CF_IsSlidingDoorTransom
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the same WindquestRadiusTransom-NonImpact lookup onto the current Base Price.
            ' Example: a lookup of 45 with a Base Price of 300 stores 345. History then gets 345
            ' as the value and 45 as the operand, with "+".
            If bVisited Then
                dCheckValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.ManufacturingLeftLegSpread, False, RoundFirst.Width, "WindquestRadiusTransom-NonImpact", 0)
                dTempLeft = dCheckValue
                ' The sum builds on Base Price as it stands when this line runs, so moving this
                ' routine relative to other pricing steps changes the result.
                dCheckValue += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", dCheckValue)
                AddPricingHistory("Base Price", dCheckValue, i, -1, SubUnitTypes.NonSpecific, -1, "+", 86339, dTempLeft, False)
            End If

            ' Insulated Glass Deduct rule for storm doors. It needs series 32, a size other than
            ' oversized, a visible "Insulated" answer, and none of loose frame or sash, loose
            ' glass or KVW pocket replacement. No transom or impact test applies.
            bVisited = oWdwInfo.iPType = ProductTypes.StormDoor AndAlso oWdwInfo.iSeriesID = 32 AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
            If bVisited Then
                If oWdwInfo.CFNotSet_IsLooseFrameOrSash Then oWdwInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrameOrSash = False
                bVisited = Not oWdwInfo.CF_IsLooseFrameOrSash
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_IsLooseGlass Then oWdwInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseGlass = False
                bVisited = Not oWdwInfo.CF_IsLooseGlass
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                bVisited = Not oWdwInfo.CF_KVWPocketReplacement
            End If
            If bVisited Then
                ' Sets Insulated Glass Deduct from table "LatitudeCSInsDeduct". This rule needs
                ' series 32 and the earlier deduct rule needs series 37, so at most one of the two
                ' writes the deduct for any window.
                dCheckValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.ManufacturingLeftLegSpread, False, RoundFirst.Width, "LatitudeCSInsDeduct", 0)
                dTempLeft = dCheckValue
                oPMC.SetPriceModValue("Insulated Glass Deduct", dCheckValue)
                AddPricingHistory("Insulated Glass Deduct", dCheckValue, i, -1, SubUnitTypes.NonSpecific, -1, "=", 86340, dTempLeft, False)
            End If

            ' Base Price rule for storm doors, first alternative: series 32, not oversized, a
            ' loose frame and not a KVW pocket replacement. There is no glass test in this
            ' alternative.
            bVisited = oWdwInfo.iPType = ProductTypes.StormDoor AndAlso oWdwInfo.iSeriesID = 32 AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bVisited Then
                If oWdwInfo.CFNotSet_IsLooseFrame Then oWdwInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseFrame = False
                bVisited = oWdwInfo.CF_IsLooseFrame
            End If
            If bVisited Then
                If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                bVisited = Not oWdwInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative, tried only if the first failed: a visible "Insulated" answer and
            ' a loose sash, again excluding KVW pocket replacement.
            If Not bVisited Then
                bVisited = oWdwInfo.iPType = ProductTypes.StormDoor AndAlso oWdwInfo.iSeriesID = 32 AndAlso oWdwInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bVisited = bVisited AndAlso oWdwInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWdwInfo.Q23_Glass_Glass)
                If bVisited Then
                    If oWdwInfo.CFNotSet_IsLooseSash Then oWdwInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_IsLooseSash = False
                    bVisited = oWdwInfo.CF_IsLooseSash
                End If
                If bVisited Then
                    If oWdwInfo.CFNotSet_KVWPocketReplacement Then oWdwInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID)) : oWdwInfo.CFNotSet_KVWPocketReplacement = False
                    bVisited = Not oWdwInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the LatitudeCSInsDeduct lookup onto Base Price. Since the earlier Base Price
            ' rule needs series 37, at most one of the two additions applies to a window. The
            ' history entry records the total and the raw lookup, as in the series-37 rule.
            If bVisited Then
                dCheckValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.ManufacturingLeftLegSpread, False, RoundFirst.Width, "LatitudeCSInsDeduct", 0)
                dTempLeft = dCheckValue
                dCheckValue += oPMC.GetPriceModValue("Base Price")
                oPMC.SetPriceModValue("Base Price", dCheckValue)
                AddPricingHistory("Base Price", dCheckValue, i, -1, SubUnitTypes.NonSpecific, -1, "+", 86341, dTempLeft, False)
            End If
        Next
    End Sub

End Class
