' For each window in the pricing pass, this code runs a fixed sequence of rules for series 37
' units and for radius units of series 32. When every condition of a rule holds, the rule either
' adds a DimensionalLookup amount to the unit's "Base Price" or sets its "Insulated Glass Deduct"
' to that amount, and logs the change through AddPricingHistory. Conditions mix plain
' WindowInfo_PB8 fields (series, nominal size answer, glass answer plus question visibility) with
' named CustomCondition results. Those results are memoized in CFNotSet_/CF_ field pairs, so each
' named condition is evaluated at most once per window however many rules test it. Every Base
' Price rule has a primary condition chain and a fallback chain that is tried only when the
' primary fails. Rules run in a fixed order, so Base Price additions accumulate while a later
' deduct assignment replaces an earlier one.
Imports System.Data.OleDb
Imports WeltaRia.PKLibrary.DataAccess
Imports WeltaRia.Data
Imports WeltaRia.Interface
Imports DataRow = WeltaRia.Data.DataRow


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Windows are matched by index: m_lUnitPriceMods, lWinInfos and lGaInfos need at least
    ''' iWindowCount entries, and lWsInfos needs at least iWindowsetCount, or the indexing fails.
    ''' The method writes to the price mod containers and to the memo fields of each window info.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S129(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB8, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB8, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB8, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB8, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB8, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB8, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB8, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB8)
        Dim iGrIndex As Integer
        ' wsInfo is initialised to Nothing once, before the loop, and is never reset per window.
        Dim wsInfo As GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing
        Dim winInfo As GeneratedScript_Pricing.WindowInfo_PB8
        Dim gaInfo As GeneratedScript_Pricing.GrilleAppInfo_PB8
        Dim iSGIndex As Integer
        Dim oPriceMod As PriceModContainer
        ' Each rule opens by assigning this flag from scratch, so the outcome of one rule never
        ' carries into the next.
        Dim bAllConditionsMet As Boolean
        Dim fValue As Single
        ' This keeps the raw lookup amount apart from fValue, which becomes the running total in
        ' additive rules, so the history gets both the increment and the result.
        Dim fLastinflator As Single
        ' When iWindowCount is 0 the loop body never runs and no price mod or window info is
        ' touched.
        For iGrIndex = 0 To iWindowCount - 1
            ' This container is read and written by every rule for this window. It is also wrapped
            ' into each CustomPricingConditionParam, so custom conditions see the same unit that
            ' is being priced.
            oPriceMod = Me.m_lUnitPriceMods(iGrIndex)
            winInfo = lWinInfos(iGrIndex)
            gaInfo = lGaInfos(iGrIndex)
            ' The first window set whose Windows contains this window wins because of Exit For. If
            ' none contains it, wsInfo keeps the previous window's set, or Nothing for the first
            ' window.
            For iSGIndex = 0 To iWindowsetCount - 1
                If lWsInfos(iSGIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(iSGIndex)
                    Exit For
                End If
            Next


            ' Rule logged as 87572, primary chain: series 37, not "Oversized", not impact, loose
            ' frame, single hung, and not KVWPocketReplacement.
            bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bAllConditionsMet Then
                ' Memo pattern used throughout: a set CFNotSet flag means the condition has not
                ' been computed for this window. After one CustomCondition call the flag is
                ' cleared, so every later rule reuses CF_IsImpact instead of calling again.
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' The negation makes this chain require a non-impact unit; the series 37 rules
                ' further down test the same cached value without the Not.
                bAllConditionsMet = Not winInfo.CF_IsImpact
            End If
            If bAllConditionsMet Then
                ' Conditions are only computed once the earlier tests in the chain pass, so for
                ' some windows IsLooseFrame is never evaluated and its memo flag stays set.
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bAllConditionsMet = winInfo.CF_IsLooseFrame
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                bAllConditionsMet = winInfo.CF_IsSingleHung
            End If
            ' Every rule in this method ends its chain by excluding KVWPocketReplacement, so a
            ' unit for which that condition is true gets none of these adjustments.
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' The fallback runs only when the primary chain failed. Either chain succeeding
            ' applies the same Base Price addition, so together they act as an OR of two AND
            ' chains.
            If Not bAllConditionsMet Then
                ' The series and size tests are repeated because the flag now holds the primary
                ' chain's failure, not the base test alone.
                bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' Compared with the primary chain, the fallback also needs glass answer
                ' "Insulated" with its question visible, and it tests IsLooseSash instead of
                ' IsLooseFrame. AndAlso means IsVisible is called only when the earlier tests
                ' pass.
                bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
                If bAllConditionsMet Then
                    ' If the primary chain already reached IsImpact, the cached value is reused
                    ' here and no second CustomCondition call happens.
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_IsImpact
                End If
                If bAllConditionsMet Then
                    ' IsLooseSash has its own memo pair, independent of IsLooseFrame and
                    ' IsLooseFrameOrSash.
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsLooseSash
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsSingleHung Then
                        winInfo.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHung = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsSingleHung
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' This addition runs at most once per window for this rule, even when both chains
            ' would hold, because the fallback is skipped after a primary success.
            If bAllConditionsMet Then
                ' This is the only lookup in the method that passes RoundFirst.Round; every other
                ' rule passes RoundFirst.Truncate.
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Round, "WindquestSHInsDeduct-NonImpact", 0)
                fLastinflator = fValue
                ' The addition is cumulative: with a Base Price of 300 and a lookup of 25, fValue
                ' becomes 325. Any later additive rule that matches builds on 325.
                fValue += oPriceMod.GetPriceModValue("Base Price")
                oPriceMod.SetPriceModValue("Base Price", fValue)
                ' The history entry records the new total (325 in the example) with operator "+",
                ' and the lookup amount (25) as the inflator. The -1 arguments are the same in
                ' every rule here.
                Me.AddPricingHistory("Base Price", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 87572, fLastinflator, False)
            End If


            ' Rule 87573 has a single chain and no fallback: series 37, not "Oversized", visible
            ' "Insulated" glass, impact, neither loose frame-or-sash nor loose glass, single
            ' slider, not KVWPocketReplacement.
            bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' This rule needs the impact condition true. The rule at 221 is identical except
                ' that it needs it false, so at most one of the two can set the deduct for a given
                ' window.
                bAllConditionsMet = winInfo.CF_IsImpact
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' IsLooseFrameOrSash is evaluated and memoized as a named condition of its own; it
                ' is not derived from the IsLooseFrame or IsLooseSash memos.
                bAllConditionsMet = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsLooseGlass
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsSingleSlider Then
                    winInfo.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleSlider = False
                End If
                bAllConditionsMet = winInfo.CF_IsSingleSlider
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' Lookup table "WindquestSSLInsDeduct-Impact" is read with truncation and then
            ' assigned, not added.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "WindquestSSLInsDeduct-Impact", 0)
                fLastinflator = fValue
                ' The assignment replaces any earlier deduct value for this unit. The base price
                ' is not read here, so the value logged and the inflator are the same number.
                oPriceMod.SetPriceModValue("Insulated Glass Deduct", fValue)
                ' Operator "=" in the history marks a replacement, unlike the "+" entries of the
                ' Base Price rules.
                Me.AddPricingHistory("Insulated Glass Deduct", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87573, fLastinflator, False)
            End If


            ' Rule 87574 follows the shape of 87572 for single sliders with impact required. The
            ' primary chain needs a loose frame; the fallback needs visible "Insulated" glass and
            ' a loose sash.
            bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' This condition reuses the memo filled by any earlier rule, so a condition's
                ' first evaluation can happen in any rule, depending on which tests passed before
                ' it.
                bAllConditionsMet = winInfo.CF_IsImpact
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bAllConditionsMet = winInfo.CF_IsLooseFrame
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsSingleSlider Then
                    winInfo.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleSlider = False
                End If
                bAllConditionsMet = winInfo.CF_IsSingleSlider
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' Same fallback shape as at 65; it runs only when the primary chain failed, and the
            ' series/size checks are recomputed.
            If Not bAllConditionsMet Then
                bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsImpact
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsLooseSash
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsSingleSlider Then
                        winInfo.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleSlider = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsSingleSlider
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Same table and truncation as rule 87573, but the amount is added to Base Price. A
            ' window can match 87573 and 87574 together, in which case it gets both the deduct
            ' assignment and this addition.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "WindquestSSLInsDeduct-Impact", 0)
                fLastinflator = fValue
                fValue += oPriceMod.GetPriceModValue("Base Price")
                oPriceMod.SetPriceModValue("Base Price", fValue)
                ' As in the first additive rule, the logged value is the new Base Price total and
                ' the inflator is the looked-up increment.
                Me.AddPricingHistory("Base Price", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 87574, fLastinflator, False)
            End If


            ' Rule 87575 is rule 87573 with impact negated; the lookup switches to the
            ' "-NonImpact" table. Both rules test the same cached IsImpact, so they cannot
            ' disagree about it.
            bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' Because IsImpact may already be memoized from earlier rules, this check usually
                ' costs no CustomCondition call.
                bAllConditionsMet = Not winInfo.CF_IsImpact
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsLooseGlass
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsSingleSlider Then
                    winInfo.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleSlider = False
                End If
                bAllConditionsMet = winInfo.CF_IsSingleSlider
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' "=" again: this replaces the deduct rather than accumulating. Since 87573 needs
            ' impact and this rule needs non-impact, they never both write it for one window.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "WindquestSSLInsDeduct-NonImpact", 0)
                fLastinflator = fValue
                oPriceMod.SetPriceModValue("Insulated Glass Deduct", fValue)
                Me.AddPricingHistory("Insulated Glass Deduct", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87575, fLastinflator, False)
            End If


            ' Rule 87576 is rule 87574 with impact negated: primary chain with a loose frame,
            ' fallback with visible insulated glass and a loose sash, both requiring a single
            ' slider.
            bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsImpact
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bAllConditionsMet = winInfo.CF_IsLooseFrame
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsSingleSlider Then
                    winInfo.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleSlider = False
                End If
                bAllConditionsMet = winInfo.CF_IsSingleSlider
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' Fallback only after the primary fails; IsLooseSash and the other memos are shared
            ' with earlier rules for this window.
            If Not bAllConditionsMet Then
                bAllConditionsMet = (winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_IsImpact
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsLooseSash
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsSingleSlider Then
                        winInfo.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleSlider = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsSingleSlider
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the "-NonImpact" amount to Base Price. A window that reaches here has
            ' non-impact, so the 87574 addition (impact required) cannot also have applied.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "WindquestSSLInsDeduct-NonImpact", 0)
                fLastinflator = fValue
                fValue += oPriceMod.GetPriceModValue("Base Price")
                oPriceMod.SetPriceModValue("Base Price", fValue)
                Me.AddPricingHistory("Base Price", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 87576, fLastinflator, False)
            End If


            ' The series 32 rules begin here. Every one needs bIsRadius True and a size answer
            ' other than "Oversized". Rule 87577 also needs visible "Insulated" glass,
            ' IsCasementAwningTransom, no loose glass, not IsSpecialRadius, and not
            ' KVWPocketReplacement.
            bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
            If bAllConditionsMet Then
                ' A window of series 37 never reaches this point with bAllConditionsMet true, so
                ' the series 32 conditions are never computed for it.
                If winInfo.CFNotSet_IsCasementAwningTransom Then
                    winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bAllConditionsMet = winInfo.CF_IsCasementAwningTransom
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsLooseGlass
            End If
            If bAllConditionsMet Then
                ' IsSpecialRadius is an exclusion: a true result blocks the
                ' casement-awning-transom rules both here and at 374.
                If winInfo.CFNotSet_IsSpecialRadius Then
                    winInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSpecialRadius = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsSpecialRadius
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' Sets the deduct from "LatitudeCSTRadiusInsDeduct", truncated; later series 32 deduct
            ' rules that match overwrite this value.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "LatitudeCSTRadiusInsDeduct", 0)
                fLastinflator = fValue
                oPriceMod.SetPriceModValue("Insulated Glass Deduct", fValue)
                Me.AddPricingHistory("Insulated Glass Deduct", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87577, fLastinflator, False)
            End If


            ' Rule 87578, primary chain: radius series 32, not "Oversized",
            ' IsCasementAwningTransom, IsLooseFrame, not IsSpecialRadius, and not
            ' KVWPocketReplacement.
            bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsCasementAwningTransom Then
                    winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bAllConditionsMet = winInfo.CF_IsCasementAwningTransom
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bAllConditionsMet = winInfo.CF_IsLooseFrame
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsSpecialRadius Then
                    winInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSpecialRadius = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsSpecialRadius
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' The fallback here differs from the series 37 ones. It does not test a loose-frame or
            ' loose-sash condition.
            If Not bAllConditionsMet Then
                bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' The fallback needs glass answer "No Glass" with the question visible, so a unit
                ' with insulated glass can only pass through the loose-frame primary chain.
                bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsCasementAwningTransom Then
                        winInfo.CF_IsCasementAwningTransom = Me.CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsCasementAwningTransom
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsSpecialRadius Then
                        winInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_IsSpecialRadius
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the same CST radius lookup to Base Price. With a base of 400 and a lookup of 30
            ' the stored total is 430, logged with inflator 30.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "LatitudeCSTRadiusInsDeduct", 0)
                fLastinflator = fValue
                fValue += oPriceMod.GetPriceModValue("Base Price")
                oPriceMod.SetPriceModValue("Base Price", fValue)
                Me.AddPricingHistory("Base Price", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 87578, fLastinflator, False)
            End If


            ' Rule 87579 is like 87577 but tests IsDoubleHungTransom and has no IsSpecialRadius
            ' exclusion.
            bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
            If bAllConditionsMet Then
                ' IsDoubleHungTransom is memoized separately from IsCasementAwningTransom. If both
                ' custom conditions returned true for one window, rules 87577 and 87579 would both
                ' assign the deduct.
                If winInfo.CFNotSet_IsDoubleHungTransom Then
                    winInfo.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bAllConditionsMet = winInfo.CF_IsDoubleHungTransom
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsLooseGlass
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            ' Because deduct rules assign, a match here replaces any value that rule 87577 stored
            ' for the same window earlier in this loop pass.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "LatitudeDHTRadiusInsDeduct", 0)
                fLastinflator = fValue
                oPriceMod.SetPriceModValue("Insulated Glass Deduct", fValue)
                Me.AddPricingHistory("Insulated Glass Deduct", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87579, fLastinflator, False)
            End If


            ' Rule 87580, primary chain: radius series 32, not "Oversized", double-hung transom,
            ' loose frame, not KVWPocketReplacement. Its fallback at 490 needs visible "No Glass"
            ' instead of a loose frame.
            bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsDoubleHungTransom Then
                    winInfo.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bAllConditionsMet = winInfo.CF_IsDoubleHungTransom
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                bAllConditionsMet = winInfo.CF_IsLooseFrame
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            If Not bAllConditionsMet Then
                bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' As in the CST fallback, only "No Glass" qualifies here, and the fallback tests
                ' no loose-frame or loose-sash condition.
                bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = Me.CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bAllConditionsMet = winInfo.CF_IsDoubleHungTransom
                End If
                If bAllConditionsMet Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Cumulative like the other Base Price rules. If rule 87578 also matched this window,
            ' both increments end up in Base Price.
            If bAllConditionsMet Then
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "LatitudeDHTRadiusInsDeduct", 0)
                fLastinflator = fValue
                fValue += oPriceMod.GetPriceModValue("Base Price")
                oPriceMod.SetPriceModValue("Base Price", fValue)
                Me.AddPricingHistory("Base Price", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 87580, fLastinflator, False)
            End If


            ' Rule 87581: radius series 32, not "Oversized", visible "Insulated" glass, no loose
            ' glass, IsSingleHungTransom, not KVWPocketReplacement. This rule only sets the
            ' deduct.
            bAllConditionsMet = (winInfo.iSeriesID = 32 AndAlso winInfo.bIsRadius = True AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bAllConditionsMet = (bAllConditionsMet AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso Me.IsVisible(winInfo.Q23_Glass_Glass))
            If bAllConditionsMet Then
                ' Unlike the CST and DHT rules, loose glass is tested before the unit-type
                ' condition here, so IsLooseGlass can be evaluated even when IsSingleHungTransom
                ' would be false.
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bAllConditionsMet = Not winInfo.CF_IsLooseGlass
            End If
            If bAllConditionsMet Then
                ' IsSingleHungTransom gets its own memo pair. It is not shared with IsSingleHung
                ' from the series 37 rules.
                If winInfo.CFNotSet_IsSingleHungTransom Then
                    winInfo.CF_IsSingleHungTransom = Me.CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bAllConditionsMet = winInfo.CF_IsSingleHungTransom
            End If
            If bAllConditionsMet Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bAllConditionsMet = Not winInfo.CF_KVWPocketReplacement
            End If
            If bAllConditionsMet Then
                ' Reads "LatitudeSHTRadiusInsDeduct" with truncation. As the last rule in the
                ' loop, its assignment decides the final deduct whenever it matches.
                fValue = Me.DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit_Dealer1, False, RoundFirst.Truncate, "LatitudeSHTRadiusInsDeduct", 0)
                fLastinflator = fValue
                oPriceMod.SetPriceModValue("Insulated Glass Deduct", fValue)
                ' When this rule matches, its "=" entry follows any earlier "=" entries for the
                ' same window, so the last deduct entry logged for the window holds the stored
                ' value.
                Me.AddPricingHistory("Insulated Glass Deduct", fValue, iGrIndex, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87581, fLastinflator, False)
            End If
        Next
    End Sub
End Class
