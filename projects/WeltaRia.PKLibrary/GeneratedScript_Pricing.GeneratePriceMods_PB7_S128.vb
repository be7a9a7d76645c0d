' Walks the first iWindowCount windows and runs a fixed sequence of ten pricing rules against each
' one. Each rule adjusts the price-mod container held at the same index in m_lUnitPriceMods. A
' rule is a chain of tests on the window's info record: the series ID, the nominal size answer,
' the glass answer and whether it is visible, then named custom conditions. Each custom condition
' is computed once through CustomCondition and cached on the record behind a CFNotSet_ flag, so
' later rules reuse earlier answers. A rule that passes reads a DimensionalLookup value, then
' either overwrites Insulated Glass Deduct or adds the value to Base Price, and logs the change
' through AddPricingHistory.
Option Explicit On

Imports System
Imports WeltaRia.Pricing
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.Joins
Imports WeltaRia.Constructs
Imports ZALDETIA.Language
Imports WeltaRia.XmlExport
Imports WeltaRia.Container3D
Imports WeltaRia.PK
Imports WeltaRia.Entities
Imports WeltaRia.Constructs.Catalog
Imports ZALDETIA.Business.Objects
Imports ZALDETIA.BusinessLayer
Imports ZALDETIA.GridLayout

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Windows are handled by index. lWinInfos, lGaInfos and m_lUnitPriceMods are all read at
    ''' xiWin, so each must hold at least iWindowCount entries, and lWsInfos must hold at least
    ''' iWindowsetCount. With an iWindowCount of zero the loop body never runs and no price mod
    ''' changes.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S128(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' dBase first carries the lookup value and then, for additive rules, the new Base Price
        ' total. dBaseVal keeps the raw lookup value so the history entry records both the result
        ' and the amount that produced it. Both are Single, so sums keep about seven significant
        ' digits.
        Dim dBaseVal, dBase As Single
        ' Declared outside the loop, so if no window set contains the current window it still
        ' holds the set found for an earlier window, or Nothing for the first window.
        Dim oWinSet As WindowSetInfo_PB7 = Nothing
        Dim xiWin As Integer = 0
        Dim xiWinSet As Integer
        ' xiWin is advanced only at the bottom of the body. Any new early exit from a rule must
        ' still reach that increment, or the loop will not end.
        Do While xiWin < iWindowCount
            ' The container at index xiWin is taken to belong to the window at the same index in
            ' lWinInfos. Every rule below reads and writes through it, and it is also what each
            ' CustomCondition call receives.
            Dim priceMod As PriceModContainer = m_lUnitPriceMods(xiWin)
            Dim WIP As WindowInfo_PB7 = lWinInfos(xiWin)
            Dim oGa As GrilleAppInfo_PB7 = lGaInfos(xiWin)
            ' bExecuted is the running result of whichever test chain is active. Each rule
            ' reassigns it from the series and size test first, so one rule's outcome never
            ' carries into the next rule.
            Dim bExecuted As Boolean

            'Figure out which window set we are currently working in
            For xiWinSet = 0 To iWindowsetCount - 1
                ' Linear search: the first set whose Windows collection contains this window is
                ' taken. A window listed in two sets is therefore attributed to the lower-indexed
                ' one.
                If lWsInfos(xiWinSet).windowSet.Windows.Contains(WIP.oWindow) Then
                    oWinSet = lWsInfos(xiWinSet)
                    Exit For
                End If
            Next

            ' Rule 1, first chain: series 37, not "Oversized", not impact, loose frame, single
            ' hung, and not KVW pocket replacement. This chain does not test the glass answer at
            ' all.
            bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bExecuted Then
                ' Cached condition pattern used throughout. CustomCondition is called only while
                ' the CFNotSet flag is still True, and the flag is then cleared so later rules for
                ' this window read CF_IsImpact instead of recalculating. Because each test sits
                ' inside If bExecuted, a condition is not evaluated by a chain that has already
                ' failed.
                If WIP.CFNotSet_IsImpact Then
                    WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsImpact = False
                End If
                ' Impact disqualifies this rule. Rules 2 and 3 repeat the series 37 tests with
                ' CF_IsImpact required True.
                bExecuted = Not (WIP.CF_IsImpact)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrame Then
                    WIP.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrame = False
                End If
                bExecuted = WIP.CF_IsLooseFrame
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSingleHung Then
                    WIP.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSingleHung = False
                End If
                bExecuted = WIP.CF_IsSingleHung
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If

            ' Alternative chain for rule 1, tried only when the first chain failed. It rebuilds
            ' bExecuted from the series test and swaps loose frame for loose sash. It also
            ' requires an "Insulated" glass answer whose question IsVisible reports as shown.
            ' Either chain passing applies the same single adjustment below.
            If Not bExecuted Then
                bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
                If bExecuted Then
                    If WIP.CFNotSet_IsImpact Then
                        WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsImpact = False
                    End If
                    bExecuted = Not (WIP.CF_IsImpact)
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsLooseSash Then
                        ' IsLooseSash is a separate cached condition from IsLooseFrame and
                        ' IsLooseFrameOrSash, and each is computed on first use only.
                        WIP.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsLooseSash = False
                    End If
                    bExecuted = WIP.CF_IsLooseSash
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsSingleHung Then
                        WIP.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsSingleHung = False
                    End If
                    bExecuted = WIP.CF_IsSingleHung
                End If
                If bExecuted Then
                    If WIP.CFNotSet_KVWPocketReplacement Then
                        WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_KVWPocketReplacement = False
                    End If
                    bExecuted = Not (WIP.CF_KVWPocketReplacement)
                End If
            End If
            ' This is the only rule that passes RoundFirst.InsideIn to the lookup; every other
            ' rule in this method passes InsideOut.
            If bExecuted Then
                'Set to Windquest SH Base ($Ins Deduct non impact) Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideIn, "WindquestSHInsDeduct-NonImpact", 0)

                dBaseVal = dBase
                ' Worked example: the lookup returns 40 and Base Price already holds 250. dBase
                ' becomes 290 and is written back, while dBaseVal stays 40.
                dBase += priceMod.GetPriceModValue("Base Price")
                priceMod.SetPriceModValue("Base Price", dBase)

                ' Logged with operator "+", the new total and the added amount, keyed to window
                ' xiWin. Each rule passes a different integer constant in this position.
                Me.AddPricingHistory("Base Price", dBase, xiWin, -1, SubUnitTypes.None, -1, "+", 86317, dBaseVal, False)
            End If


            ' Rule 2: series 37, not "Oversized", "Insulated" glass shown, impact, neither loose
            ' frame nor sash, not loose glass, single slider, and not KVW pocket replacement. It
            ' has no alternative chain.
            bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
            If bExecuted Then
                If WIP.CFNotSet_IsImpact Then
                    WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsImpact = False
                End If
                ' Unlike rule 1, impact is required here.
                bExecuted = WIP.CF_IsImpact
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrameOrSash Then
                    WIP.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Any loose frame or sash excludes this rule. Those loose cases are taken by rule
                ' 3, which adds the same lookup key to Base Price instead.
                bExecuted = Not (WIP.CF_IsLooseFrameOrSash)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseGlass Then
                    WIP.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseGlass = False
                End If
                bExecuted = Not (WIP.CF_IsLooseGlass)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSingleSlider Then
                    WIP.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSingleSlider = False
                End If
                bExecuted = WIP.CF_IsSingleSlider
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If
            ' Applies only to complete single-slider impact units that reach this point. The
            ' lookup result is stored as the glass deduct rather than added to the base.
            If bExecuted Then
                'Set to Windquest SS Loose Insulated Deduct (impact) Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "WindquestSSLInsDeduct-Impact", 0)

                dBaseVal = dBase
                ' Overwrites rather than adds, so whatever Insulated Glass Deduct held is
                ' replaced. Rules 2 and 4 cannot both pass for one window, because one requires
                ' impact and the other forbids it.
                priceMod.SetPriceModValue("Insulated Glass Deduct", dBase)

                ' Logged with "=" because no sum is taken, so the value and the operand passed are
                ' the same number.
                Me.AddPricingHistory("Insulated Glass Deduct", dBase, xiWin, -1, SubUnitTypes.None, -1, "=", 86318, dBaseVal, False)
            End If


            ' Rule 3, first chain: series 37 impact single slider with a loose frame, and no glass
            ' test. Its alternative below requires "Insulated" glass with a loose sash instead.
            bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bExecuted Then
                If WIP.CFNotSet_IsImpact Then
                    WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsImpact = False
                End If
                bExecuted = WIP.CF_IsImpact
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrame Then
                    WIP.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrame = False
                End If
                bExecuted = WIP.CF_IsLooseFrame
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSingleSlider Then
                    WIP.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSingleSlider = False
                End If
                bExecuted = WIP.CF_IsSingleSlider
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If

            ' Alternative chain for rule 3, reached only if the first chain failed. It restarts
            ' from the series and size tests rather than reusing the failed result.
            If Not bExecuted Then
                bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
                If bExecuted Then
                    If WIP.CFNotSet_IsImpact Then
                        WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsImpact = False
                    End If
                    bExecuted = WIP.CF_IsImpact
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsLooseSash Then
                        WIP.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsLooseSash = False
                    End If
                    bExecuted = WIP.CF_IsLooseSash
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsSingleSlider Then
                        WIP.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsSingleSlider = False
                    End If
                    bExecuted = WIP.CF_IsSingleSlider
                End If
                If bExecuted Then
                    If WIP.CFNotSet_KVWPocketReplacement Then
                        WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_KVWPocketReplacement = False
                    End If
                    bExecuted = Not (WIP.CF_KVWPocketReplacement)
                End If
            End If
            ' Uses the same impact lookup key as rule 2, but adds the result to Base Price rather
            ' than storing it as the glass deduct.
            If bExecuted Then
                'Set to Windquest SS Loose Insulated Deduct (impact) Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "WindquestSSLInsDeduct-Impact", 0)

                dBaseVal = dBase
                ' Base Price accumulates, so any amount already added by an earlier rule for this
                ' window stays in the total.
                dBase += priceMod.GetPriceModValue("Base Price")
                priceMod.SetPriceModValue("Base Price", dBase)

                Me.AddPricingHistory("Base Price", dBase, xiWin, -1, SubUnitTypes.None, -1, "+", 86319, dBaseVal, False)
            End If


            ' Rule 4 mirrors rule 2 with impact forbidden, and it uses the non-impact lookup key.
            bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
            If bExecuted Then
                If WIP.CFNotSet_IsImpact Then
                    WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsImpact = False
                End If
                ' Impact must be False here; this is the only test that separates rule 4 from rule
                ' 2.
                bExecuted = Not (WIP.CF_IsImpact)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrameOrSash Then
                    WIP.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrameOrSash = False
                End If
                bExecuted = Not (WIP.CF_IsLooseFrameOrSash)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseGlass Then
                    WIP.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseGlass = False
                End If
                bExecuted = Not (WIP.CF_IsLooseGlass)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSingleSlider Then
                    WIP.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSingleSlider = False
                End If
                bExecuted = WIP.CF_IsSingleSlider
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If
            If bExecuted Then
                'Set to Windquest SS Loose Insulated Deduct (non impact) Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "WindquestSSLInsDeduct-NonImpact", 0)

                dBaseVal = dBase
                ' Shares the Insulated Glass Deduct slot with rule 2. Since the impact test splits
                ' them, at most one of the two writes this value for a given window.
                priceMod.SetPriceModValue("Insulated Glass Deduct", dBase)

                Me.AddPricingHistory("Insulated Glass Deduct", dBase, xiWin, -1, SubUnitTypes.None, -1, "=", 86320, dBaseVal, False)
            End If


            ' Rule 5 mirrors rule 3 with impact forbidden. The first chain requires a loose frame;
            ' the alternative requires a loose sash with "Insulated" glass shown.
            bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bExecuted Then
                If WIP.CFNotSet_IsImpact Then
                    WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsImpact = False
                End If
                bExecuted = Not (WIP.CF_IsImpact)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrame Then
                    WIP.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrame = False
                End If
                bExecuted = WIP.CF_IsLooseFrame
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSingleSlider Then
                    WIP.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSingleSlider = False
                End If
                bExecuted = WIP.CF_IsSingleSlider
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If

            ' Alternative chain for rule 5, evaluated only after the loose-frame chain failed.
            If Not bExecuted Then
                bExecuted = (WIP.iSeriesID = 37) AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
                If bExecuted Then
                    If WIP.CFNotSet_IsImpact Then
                        WIP.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsImpact = False
                    End If
                    bExecuted = Not (WIP.CF_IsImpact)
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsLooseSash Then
                        WIP.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsLooseSash = False
                    End If
                    bExecuted = WIP.CF_IsLooseSash
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsSingleSlider Then
                        WIP.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsSingleSlider = False
                    End If
                    bExecuted = WIP.CF_IsSingleSlider
                End If
                If bExecuted Then
                    If WIP.CFNotSet_KVWPocketReplacement Then
                        WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_KVWPocketReplacement = False
                    End If
                    bExecuted = Not (WIP.CF_KVWPocketReplacement)
                End If
            End If
            ' Adds the non-impact lookup to Base Price, on top of whatever earlier rules have
            ' added for this window.
            If bExecuted Then
                'Set to Windquest SS Loose Insulated Deduct (non impact) Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "WindquestSSLInsDeduct-NonImpact", 0)

                dBaseVal = dBase
                dBase += priceMod.GetPriceModValue("Base Price")
                priceMod.SetPriceModValue("Base Price", dBase)

                Me.AddPricingHistory("Base Price", dBase, xiWin, -1, SubUnitTypes.None, -1, "+", 86321, dBaseVal, False)
            End If


            ' Rule 6, and every rule after it, switches to series 32 and also requires bIsRadius.
            ' Here the window also needs "Insulated" glass shown, IsCasementAwningTransom, not
            ' loose glass, not IsSpecialRadius, and not KVW pocket replacement.
            bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
            If bExecuted Then
                ' For a window outside series 32, or one that is not radius, none of this rule's
                ' custom conditions is evaluated, because the first assignment already failed.
                If WIP.CFNotSet_IsCasementAwningTransom Then
                    WIP.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsCasementAwningTransom = False
                End If
                bExecuted = WIP.CF_IsCasementAwningTransom
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseGlass Then
                    WIP.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseGlass = False
                End If
                bExecuted = Not (WIP.CF_IsLooseGlass)
            End If
            If bExecuted Then
                ' A special radius excludes rules 6 and 7. Rules 8 to 10 do not test
                ' IsSpecialRadius.
                If WIP.CFNotSet_IsSpecialRadius Then
                    WIP.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSpecialRadius = False
                End If
                bExecuted = Not (WIP.CF_IsSpecialRadius)
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If
            If bExecuted Then
                'Set to Latitude CST (Radius)  Deduct Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "LatitudeCSTRadiusInsDeduct", 0)

                dBaseVal = dBase
                ' Same overwrite behaviour as rules 2 and 4. If rule 8 or rule 10 also passes
                ' later, its value replaces this one.
                priceMod.SetPriceModValue("Insulated Glass Deduct", dBase)

                Me.AddPricingHistory("Insulated Glass Deduct", dBase, xiWin, -1, SubUnitTypes.None, -1, "=", 86322, dBaseVal, False)
            End If


            ' Rule 7, first chain: series 32 radius, IsCasementAwningTransom with a loose frame,
            ' and no glass test.
            bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bExecuted Then
                If WIP.CFNotSet_IsCasementAwningTransom Then
                    WIP.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsCasementAwningTransom = False
                End If
                bExecuted = WIP.CF_IsCasementAwningTransom
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrame Then
                    WIP.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrame = False
                End If
                bExecuted = WIP.CF_IsLooseFrame
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSpecialRadius Then
                    WIP.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSpecialRadius = False
                End If
                bExecuted = Not (WIP.CF_IsSpecialRadius)
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If

            If Not bExecuted Then
                bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
                ' The alternative accepts a "No Glass" answer shown instead of a loose sash. That
                ' answer cannot satisfy rule 6, which needs "Insulated", so in this path the
                ' lookup lands only in Base Price.
                bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
                If bExecuted Then
                    If WIP.CFNotSet_IsCasementAwningTransom Then
                        WIP.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bExecuted = WIP.CF_IsCasementAwningTransom
                End If
                If bExecuted Then
                    If WIP.CFNotSet_IsSpecialRadius Then
                        WIP.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsSpecialRadius = False
                    End If
                    bExecuted = Not (WIP.CF_IsSpecialRadius)
                End If
                If bExecuted Then
                    If WIP.CFNotSet_KVWPocketReplacement Then
                        WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_KVWPocketReplacement = False
                    End If
                    bExecuted = Not (WIP.CF_KVWPocketReplacement)
                End If
            End If
            ' Uses the same lookup key as rule 6 but adds the result to Base Price. The first
            ' chain here does not test glass, so a loose-frame window with insulated glass can
            ' pass both rule 6 and rule 7.
            If bExecuted Then
                'Set to Latitude CST (Radius)  Deduct Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "LatitudeCSTRadiusInsDeduct", 0)

                dBaseVal = dBase
                dBase += priceMod.GetPriceModValue("Base Price")
                priceMod.SetPriceModValue("Base Price", dBase)

                Me.AddPricingHistory("Base Price", dBase, xiWin, -1, SubUnitTypes.None, -1, "+", 86323, dBaseVal, False)
            End If


            ' Rule 8: series 32 radius, "Insulated" glass shown, IsDoubleHungTransom, not loose
            ' glass, and not KVW pocket replacement. Unlike rule 6, it has no special-radius test.
            bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
            If bExecuted Then
                If WIP.CFNotSet_IsDoubleHungTransom Then
                    WIP.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsDoubleHungTransom = False
                End If
                bExecuted = WIP.CF_IsDoubleHungTransom
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseGlass Then
                    WIP.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseGlass = False
                End If
                bExecuted = Not (WIP.CF_IsLooseGlass)
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If
            If bExecuted Then
                'Set to Latitude DHT (Radius) Insulated Glass Deduct Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "LatitudeDHTRadiusInsDeduct", 0)

                dBaseVal = dBase
                ' Overwrites Insulated Glass Deduct, replacing any value rule 6 wrote earlier for
                ' this window.
                priceMod.SetPriceModValue("Insulated Glass Deduct", dBase)

                Me.AddPricingHistory("Insulated Glass Deduct", dBase, xiWin, -1, SubUnitTypes.None, -1, "=", 86324, dBaseVal, False)
            End If


            ' Rule 9 pairs with rule 8 the same way rule 7 pairs with rule 6. A loose frame, or
            ' else a "No Glass" answer shown, adds the lookup to Base Price.
            bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bExecuted Then
                If WIP.CFNotSet_IsDoubleHungTransom Then
                    WIP.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsDoubleHungTransom = False
                End If
                bExecuted = WIP.CF_IsDoubleHungTransom
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsLooseFrame Then
                    WIP.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseFrame = False
                End If
                bExecuted = WIP.CF_IsLooseFrame
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If

            ' Alternative chain for rule 9. It needs only IsDoubleHungTransom and not KVW pocket
            ' replacement once "No Glass" is shown.
            If Not bExecuted Then
                bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
                If bExecuted Then
                    If WIP.CFNotSet_IsDoubleHungTransom Then
                        WIP.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bExecuted = WIP.CF_IsDoubleHungTransom
                End If
                If bExecuted Then
                    If WIP.CFNotSet_KVWPocketReplacement Then
                        WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        WIP.CFNotSet_KVWPocketReplacement = False
                    End If
                    bExecuted = Not (WIP.CF_KVWPocketReplacement)
                End If
            End If
            If bExecuted Then
                'Set to Latitude DHT (Radius) Insulated Glass Deduct Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "LatitudeDHTRadiusInsDeduct", 0)

                dBaseVal = dBase
                dBase += priceMod.GetPriceModValue("Base Price")
                priceMod.SetPriceModValue("Base Price", dBase)

                Me.AddPricingHistory("Base Price", dBase, xiWin, -1, SubUnitTypes.None, -1, "+", 86325, dBaseVal, False)
            End If


            ' Rule 10: series 32 radius, "Insulated" glass shown, not loose glass,
            ' IsSingleHungTransom, and not KVW pocket replacement. Loose glass is tested before
            ' the transom condition here, the reverse of rules 6 and 8. This rule has no Base
            ' Price counterpart in this method.
            bExecuted = (WIP.iSeriesID = 32) AndAlso WIP.bIsRadius AndAlso WIP.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bExecuted = bExecuted AndAlso WIP.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(WIP.Q23_Glass_Glass)
            If bExecuted Then
                If WIP.CFNotSet_IsLooseGlass Then
                    WIP.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsLooseGlass = False
                End If
                bExecuted = Not (WIP.CF_IsLooseGlass)
            End If
            If bExecuted Then
                If WIP.CFNotSet_IsSingleHungTransom Then
                    WIP.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_IsSingleHungTransom = False
                End If
                bExecuted = WIP.CF_IsSingleHungTransom
            End If
            If bExecuted Then
                If WIP.CFNotSet_KVWPocketReplacement Then
                    WIP.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    WIP.CFNotSet_KVWPocketReplacement = False
                End If
                bExecuted = Not (WIP.CF_KVWPocketReplacement)
            End If
            If bExecuted Then
                'Set to Latitude SHT (Radius) Insulated Glass Deduct Loaded from SharedData
                dBase = Me.DimensionalLookup(priceMod.ContainingUnit, Nothing, DimensionSets.Interior, False, WeltaRia.Data.RoundFirst.InsideOut, "LatitudeSHTRadiusInsDeduct", 0)

                dBaseVal = dBase
                ' As the last overwrite in the sequence, this value wins over rules 6 and 8
                ' whenever more than one of them passes for the same window.
                priceMod.SetPriceModValue("Insulated Glass Deduct", dBase)

                Me.AddPricingHistory("Insulated Glass Deduct", dBase, xiWin, -1, SubUnitTypes.None, -1, "=", 86326, dBaseVal, False)
            End If

            ' Moves to the next window. The cached CF_ values and cleared CFNotSet flags are left
            ' on this window's record and are not reset here.
            xiWin += 1
        Loop
    End Sub
End Class
