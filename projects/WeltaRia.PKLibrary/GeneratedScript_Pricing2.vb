' For each window unit, runs a fixed sequence of pricing rules against that unit's price-modifier
' container and its configuration answers. Each rule builds up the flag bIsCustomSpecial from
' question answers, visibility checks, series, product-type and shape numbers, and named custom
' conditions. Where a rule passes, it adds to, overwrites or multiplies a named modifier, mostly
' "Interior Laminate", and logs the change through AddPricingHistory. Custom conditions are
' evaluated lazily: each pair of CF_ value and CFNotSet_ marker on the unit info is filled at most
' once and then reused by later rules. Rules run strictly in order, so an "=" rule discards what
' earlier rules for the same unit added and a later "x" rule scales whatever has built up by then.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections
Imports System.Data.OleDb

Imports WeltaRia.Interface
Imports WeltaRia.DataAccess
Imports WeltaRia.PKCache
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Only iWindowCount, iWindowsetCount, lWsInfos, lWinInfos and lGaInfos are read here.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed together by the unit index, so each
    ''' must hold at least iWindowCount entries, and lWsInfos at least iWindowsetCount.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S143(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' fBase is the value written back to a modifier.
        Dim fBase As System.Single
        ' fUpdated holds the modifier's current value, read just before it is combined with fBase.
        Dim fUpdated As System.Single
        ' fOriginal is the operand a rule brings in (another modifier, a table lookup or a custom
        ' value), passed to AddPricingHistory next to the result.
        Dim fOriginal As System.Single
        Dim i As Int32
        Dim lSLIdx As Int32 '' loop index for Slabs
        Dim lGLIdx As Int32 '' loop index for Glass
        Dim j As Int32
        Dim k As Int32
        Dim l As Int32
        Dim sAttribute As System.String
        Dim sRange As System.String
        Dim sTable As System.String
        Dim m As Int32 'used in For..Next
        Dim n As Int32 'used in For..Next
        Dim unitInfo As WindowInfo_PB8
        Dim grilleAppInfo As GrilleAppInfo_PB8
        Dim SubUnitCount As Integer
        ' One flag serves every rule in turn. Each rule's first test sets it outright, and the
        ' chained tests after it only narrow or widen that result, so one rule's outcome never
        ' carries into the next.
        Dim bIsCustomSpecial As Boolean
        ' Container for the current unit. Every GetPriceModValue and SetPriceModValue in the loop
        ' goes through it, and it is also passed to each custom condition and custom value.
        Dim pmc As PriceModContainer
        Dim oUnitVisited As System.Collections.Hashtable = Nothing
        Dim windowSetInfo As WindowSetInfo_PB8 = Nothing
        Dim ws As WeltaRia.WindowSet
        ' When iWindowCount is zero the loop body never runs and no modifier is touched.
        For i = 0 To iWindowCount - 1
            pmc = m_lUnitPriceMods(i)
            unitInfo = lWinInfos(i)
            grilleAppInfo = lGaInfos(i)
            ''Window Sets
            For j = 0 To iWindowsetCount - 1
                ' The first window set whose Windows contains this unit's window is taken. If none
                ' matches, windowSetInfo keeps whatever it held after the previous unit, because
                ' it is declared outside the loop.
                If lWsInfos(j).windowSet.Windows.Contains(unitInfo.oWindow) Then
                    windowSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Cleared for each unit so nothing from the previous unit's last rule leaks into this
            ' one.
            bIsCustomSpecial = False

            ' First Interior Laminate rule: series 32 with a visible "Beige" exterior-colour
            ' answer.
            If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(unitInfo.Q74_SpeciesFinishColor_ExteriorColor)) Then

                bIsCustomSpecial = True

            End If
            If (bIsCustomSpecial = True) AndAlso (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso (IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                ' Lazy evaluation: the CFNotSet_ marker shows the condition has not run for this
                ' unit yet. It is computed once and the marker cleared, so every later rule below
                ' reuses CF_IsDoubleHungBay without calling CustomCondition again.
                If (unitInfo.CFNotSet_IsDoubleHungBay) Then

                    unitInfo.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsDoubleHungBay = False

                End If

                ' The unit stays in the first path only if it is not a double-hung bay. The next
                ' two steps exclude pocket replacements and oversized vinyl double-hungs the same
                ' way.
                bIsCustomSpecial = Not unitInfo.CF_IsDoubleHungBay

            End If

            If bIsCustomSpecial = True Then

                If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                    unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_KVWPocketReplacement = False

                End If

                bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

            End If

            If bIsCustomSpecial = True Then

                If (unitInfo.CFNotSet_IsOversizedVinylDH) Then

                    unitInfo.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsOversizedVinylDH = False

                End If

                bIsCustomSpecial = Not unitInfo.CF_IsOversizedVinylDH

            End If

            If bIsCustomSpecial = False Then

                If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(unitInfo.Q74_SpeciesFinishColor_ExteriorColor)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If bIsCustomSpecial = True Then

                    If (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso (IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                        bIsCustomSpecial = True

                    Else

                        bIsCustomSpecial = False

                    End If

                End If

                If bIsCustomSpecial = True Then

                    If (unitInfo.CFNotSet_IsSlidingDoor) Then

                        unitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsSlidingDoor = False

                    End If

                    ' The result is assigned directly rather than negated, unlike the first path,
                    ' so here the condition must be true.
                    bIsCustomSpecial = unitInfo.CF_IsSlidingDoor

                End If

                If bIsCustomSpecial = True Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    ' KVWPocketReplacement is usually cached by now, since the first path
                    ' evaluated it for every beige/laminate unit that got past the two earlier
                    ' exclusions.
                    bIsCustomSpecial = unitInfo.CF_KVWPocketReplacement

                End If

            End If

            ' Adds the "Beige Vinyl" modifier onto "Interior Laminate". For example, Beige Vinyl
            ' 40 and Interior Laminate 10 give 50, logged with operator "+" and original 40.
            If bIsCustomSpecial = True Then

                fOriginal = pmc.GetPriceModValue("Beige Vinyl")
                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase += fUpdated

                ' Written back before the history call and before the next rule, which reads
                ' "Interior Laminate" again and must see this sum.
                pmc.SetPriceModValue("Interior Laminate", fBase)

                ' The history entry carries the unit index, -1 in the next three positions (as in
                ' every call in this method), the operator, a rule number and the original
                ' operand.
                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "+", 88212, fOriginal, False)
            End If

            If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(unitInfo.Q74_SpeciesFinishColor_ExteriorColor)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If bIsCustomSpecial = True Then

                If (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso (IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsSlidingDoor) Then

                    unitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsSlidingDoor = False

                End If

                ' The IsSlidingDoor value from the previous rule is reused here when it has
                ' already been cached for this unit.
                bIsCustomSpecial = unitInfo.CF_IsSlidingDoor

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsCustomWidthUnit) Then

                    unitInfo.CF_IsCustomWidthUnit = CustomCondition("IsCustomWidthUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsCustomWidthUnit = False

                End If

                bIsCustomSpecial = unitInfo.CF_IsCustomWidthUnit

            End If

            ' Second path: if the custom-width path failed, the same beige, laminate and
            ' sliding-door tests run again, but custom height is required instead.
            If bIsCustomSpecial = False Then

                If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(unitInfo.Q74_SpeciesFinishColor_ExteriorColor)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If bIsCustomSpecial = True Then

                    If (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso (IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                        bIsCustomSpecial = True

                    Else

                        bIsCustomSpecial = False

                    End If

                End If

                If bIsCustomSpecial = True Then

                    If (unitInfo.CFNotSet_IsSlidingDoor) Then

                        unitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsSlidingDoor = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsSlidingDoor

                End If

                If bIsCustomSpecial = True Then

                    If (unitInfo.CFNotSet_IsCustomHeightUnit) Then

                        unitInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsCustomHeightUnit = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsCustomHeightUnit

                End If

            End If

            ' Here "=" replaces the current "Interior Laminate" value with "Temp Base Price w\o
            ' Special Charges", dropping anything the first rule added. A beige/laminate sliding
            ' door that is a pocket replacement with custom width passes both rules, so its Beige
            ' Vinyl addition is lost at this step.
            If bIsCustomSpecial = True Then

                fOriginal = pmc.GetPriceModValue("Temp Base Price w\o Special Charges")
                fBase = fOriginal
                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "=", 88213, fOriginal, False)

                ' The table row is picked by the unit's nominal-size answer, with an empty range
                ' string and the current price book.
                sAttribute = unitInfo.QV17_Unit_NominalSizeAnswer
                sRange = [String].Empty
                sTable = "Beige Vinyl Add - Latitude SP"

                ' The lookup result is added, not assigned. Example: temp base 300 plus a table
                ' value of 25 leaves Interior Laminate at 325, with two history entries ("=" 300,
                ' then "+" 25).
                fOriginal = Me.DataAccess.LookupPricingAttr(sTable, "0", sAttribute, sRange, m_iPriceBookID)

                fBase = fOriginal
                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase += fUpdated

                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "+", 88214, fOriginal, False)

            End If

            ' Third rule: series 32 with visible "Insulated" glass and visible laminate interior
            ' finish.
            If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso ( _
            IsVisible(unitInfo.Q23_Glass_Glass)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso ( _
                IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

            End If

            ' Same lazy evaluation as above, written as one combined test: the custom condition
            ' runs only while the flag is still True.
            If ((bIsCustomSpecial = True) AndAlso (unitInfo.CFNotSet_IsDoubleHungBay)) Then
                unitInfo.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                unitInfo.CFNotSet_IsDoubleHungBay = False
            End If
            If (bIsCustomSpecial = True) Then

                ' The flag stays True only if the unit is not a double-hung bay. The repeated
                ' bIsCustomSpecial = True test inside the expression is always True at this point.
                bIsCustomSpecial = ((bIsCustomSpecial = True) AndAlso (unitInfo.CF_IsDoubleHungBay = False))

            End If

            If ((bIsCustomSpecial = True) AndAlso (unitInfo.CFNotSet_KVWPocketReplacement)) Then
                unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                unitInfo.CFNotSet_KVWPocketReplacement = False
            End If
            If (bIsCustomSpecial = True) Then

                bIsCustomSpecial = ((bIsCustomSpecial = True) AndAlso (unitInfo.CF_KVWPocketReplacement = False))

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsOversizedVinylDH) Then

                    unitInfo.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsOversizedVinylDH = False

                End If

                bIsCustomSpecial = Not unitInfo.CF_IsOversizedVinylDH

            End If

            ' The "Insulated Glass Deduct" modifier is added onto whatever "Interior Laminate"
            ' holds after the earlier rules.
            If (bIsCustomSpecial = True) Then

                fOriginal = pmc.GetPriceModValue("Insulated Glass Deduct")
                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase += fUpdated

                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "+", 88215, fOriginal, False)

            End If

            ' Fourth rule: series 32 with a visible hinging answer of "S" and visible laminate
            ' interior finish, followed by the same three exclusions used in the insulated-glass
            ' rule.
            If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV20_Unit_HingingAnswer = "S") AndAlso ( _
            IsVisible(unitInfo.Q20_Unit_Hinging)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso ( _
                IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

            End If

            If ((bIsCustomSpecial = True) AndAlso (unitInfo.CFNotSet_IsDoubleHungBay)) Then
                unitInfo.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                unitInfo.CFNotSet_IsDoubleHungBay = False
            End If
            If (bIsCustomSpecial = True) Then

                bIsCustomSpecial = ((bIsCustomSpecial = True) AndAlso (unitInfo.CF_IsDoubleHungBay = False))

            End If

            If ((bIsCustomSpecial = True) AndAlso (unitInfo.CFNotSet_KVWPocketReplacement)) Then
                unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                unitInfo.CFNotSet_KVWPocketReplacement = False
            End If
            If (bIsCustomSpecial = True) Then

                bIsCustomSpecial = ((bIsCustomSpecial = True) AndAlso (unitInfo.CF_KVWPocketReplacement = False))

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsOversizedVinylDH) Then

                    unitInfo.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsOversizedVinylDH = False

                End If

                bIsCustomSpecial = Not unitInfo.CF_IsOversizedVinylDH

            End If

            ' Two additions in sequence, the second reading the result of the first. Example:
            ' Interior Laminate 325, Stationary Hardware 15 gives 340, then Stationary Screen 5
            ' gives 345, logged as two "+" entries.
            If (bIsCustomSpecial = True) Then

                fOriginal = pmc.GetPriceModValue("Stationary Hardware")
                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase += fUpdated

                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "+", 88216, fOriginal, False)

                fOriginal = pmc.GetPriceModValue("Stationary Screen")
                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase += fUpdated

                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "+", 88217, fOriginal, False)

            End If

            ' Start of the first multiplier rule: a series of alternatives on product type, base
            ' product type and shape, all for series 32. Each alternative runs only while the flag
            ' is still False, so the first that passes ends the search. Most alternatives exclude
            ' pocket replacements.
            If (unitInfo.iPType = 11) AndAlso (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized") Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                    unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_KVWPocketReplacement = False

                End If

                ' A pocket replacement leaves the flag False, which lets the following
                ' alternatives test the same unit again. They all exclude pocket replacements too,
                ' so the unit cannot pass through them.
                bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 17) AndAlso (unitInfo.iShape = 1) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 19) AndAlso (unitInfo.iShape = 1) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            ' Multiplies the accumulated "Interior Laminate" by a factor looked up by the
            ' pricing-lookup answer. Example: factor 1.2 on 345 gives 414. If Interior Laminate is
            ' still 0 the product stays 0, whatever the factor.
            If (bIsCustomSpecial = True) Then

                sAttribute = unitInfo.QV16_Unit_PricingLookupAnswer
                sRange = [String].Empty
                sTable = "Wood Laminate - DH-DSL-TSL"

                fOriginal = Me.DataAccess.LookupPricingAttr(sTable, "0", sAttribute, sRange, m_iPriceBookID)

                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase *= fUpdated
                ' Round is applied to the product, not to the factor, so the rounding acts on the
                ' final modifier value logged with operator "x".
                fBase = Round(fBase, 1, RoundingDirections.Up)
                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "x", 88218, fOriginal, False)


            End If

            ' Second multiplier rule, with its own product-type alternatives and a different
            ' lookup table. It scales the value already multiplied by the first rule when both
            ' rules match.
            If (unitInfo.iPType = 5) AndAlso (unitInfo.iSeriesID = 32) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                    unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_KVWPocketReplacement = False

                End If

                bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 3) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iBasePType = 4) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 1) AndAlso (unitInfo.iBasePType = 11) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            ' Only series 32 reaches the transom condition. For other series the flag stays False,
            ' as it was on entry, and the next alternative is tried.
            If (bIsCustomSpecial = False) Then

                If (unitInfo.iSeriesID = 32) Then

                    If (unitInfo.CFNotSet_IsDoubleHungTransom) Then

                        unitInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsDoubleHungTransom = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsDoubleHungTransom

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            ' The three shape-1 product-type alternatives that follow set the flag without
            ' checking KVWPocketReplacement, unlike the alternatives before them.
            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 24) AndAlso (unitInfo.iShape = 1) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 64) AndAlso (unitInfo.iShape = 1) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iPType = 26) AndAlso (unitInfo.iShape = 1) AndAlso (unitInfo.iSeriesID = 32) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

            End If

            ' Last alternative: a double-hung studio that is a loose sash and not a pocket
            ' replacement. Each step runs only while the previous one left the flag True.
            If (bIsCustomSpecial = False) Then

                If (unitInfo.iSeriesID = 32) Then

                    If (unitInfo.CFNotSet_IsDoubleHungStudio) Then

                        unitInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsDoubleHungStudio = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsDoubleHungStudio

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsLooseSash) Then

                        unitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsLooseSash = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsLooseSash

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_KVWPocketReplacement) Then

                        unitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_KVWPocketReplacement = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_KVWPocketReplacement

                End If

            End If

            ' Same multiply-and-round as the first multiplier rule, using the table "Wood Laminate
            ' - AW-CS-PW-DHS-DHT-SP-SPT" instead.
            If (bIsCustomSpecial = True) Then

                sAttribute = unitInfo.QV16_Unit_PricingLookupAnswer
                sRange = [String].Empty
                sTable = "Wood Laminate - AW-CS-PW-DHS-DHT-SP-SPT"

                fOriginal = Me.DataAccess.LookupPricingAttr(sTable, "0", sAttribute, sRange, m_iPriceBookID)

                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase *= fUpdated
                fBase = Round(fBase, 1, RoundingDirections.Up)
                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "x", 88219, fOriginal, False)


            End If

            ' Screen rule: series 32 with one of three laminate screen colours, each visible and
            ' each requiring a loose screen. The colours are tried in turn while the flag stays
            ' False.
            If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "Dark Oak Laminate") AndAlso ( _
            IsVisible(unitInfo.Q73_SpeciesFinishColor_ScreenColor)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsLooseScreen) Then

                    unitInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsLooseScreen = False

                End If

                bIsCustomSpecial = unitInfo.CF_IsLooseScreen

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "Natural Cherry Laminate") AndAlso ( _
                IsVisible(unitInfo.Q73_SpeciesFinishColor_ScreenColor)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsLooseScreen) Then

                        unitInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsLooseScreen = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsLooseScreen

                End If

            End If

            If (bIsCustomSpecial = False) Then

                If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "Natural Oak Laminate") AndAlso ( _
                IsVisible(unitInfo.Q73_SpeciesFinishColor_ScreenColor)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsLooseScreen) Then

                        unitInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsLooseScreen = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_IsLooseScreen

                End If

            End If

            If (bIsCustomSpecial = True) Then

                fOriginal = pmc.GetPriceModValue("Screen Only")
                fBase = fOriginal

                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "=", 88220, fOriginal, False)

                sAttribute = unitInfo.QV16_Unit_PricingLookupAnswer
                sRange = [String].Empty
                sTable = "Wood Laminate - AW-CS-PW-DHS-DHT-SP-SPT"

                fOriginal = Me.DataAccess.LookupPricingAttr(sTable, "0", sAttribute, sRange, m_iPriceBookID)

                fBase = fOriginal

                fUpdated = pmc.GetPriceModValue("Interior Laminate")
                fBase *= fUpdated
                fBase = Round(fBase, 1, RoundingDirections.Up)
                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "x", 88221, fOriginal, False)


            End If

            ' Component-part-kit rule: series 32 with visible laminate interior finish and a unit
            ' that is a component part kit.
            If (unitInfo.iSeriesID = 32) AndAlso (unitInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate") AndAlso ( _
            IsVisible(unitInfo.Q245_SpeciesFinishColor_InteriorFinish)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsComponentPartKit) Then

                    unitInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsComponentPartKit = False

                End If

                bIsCustomSpecial = unitInfo.CF_IsComponentPartKit

            End If

            ' The custom value replaces "Interior Laminate" outright. Because it runs after every
            ' other Interior Laminate rule, it decides the final value for matching units.
            If (bIsCustomSpecial = True) Then

                fOriginal = CustomValue("ReturnVinylInteriorLaminatePrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                fBase = fOriginal

                pmc.SetPriceModValue("Interior Laminate", fBase)

                AddPricingHistory("Interior Laminate", fBase, i, -1, -1, -1, "=", 88222, fOriginal, False)

            End If

            ' Exterior Film rule: any visible exterior-feature answer other than "None" on a 4500
            ' unit that is not a component-parts PDL kit. This first alternative does not check
            ' IsFSCSlidingDoor.
            If (unitInfo.QV246_SpeciesFinishColor_ExteriorFeatureAnswer <> "None") AndAlso ( _
            IsVisible(unitInfo.Q246_SpeciesFinishColor_ExteriorFeature)) Then

                bIsCustomSpecial = True

            Else

                bIsCustomSpecial = False

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_Is4500) Then

                    unitInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_Is4500 = False

                End If

                bIsCustomSpecial = unitInfo.CF_Is4500

            End If

            If (bIsCustomSpecial = True) Then

                If (unitInfo.CFNotSet_IsComponentPartsPDLKit) Then

                    unitInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    unitInfo.CFNotSet_IsComponentPartsPDLKit = False

                End If

                bIsCustomSpecial = Not unitInfo.CF_IsComponentPartsPDLKit

            End If

            ' Second alternative, tried only if the first failed: a visible exterior film frame
            ' colour other than "None". It also excludes FSC sliding doors.
            If (bIsCustomSpecial = False) Then

                If (unitInfo.QV238_SpeciesFinishColor_ExteriorFilmFrameColorAnswer <> "None") AndAlso ( _
                IsVisible(unitInfo.Q238_SpeciesFinishColor_ExteriorFilmFrameColor)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_Is4500) Then

                        unitInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_Is4500 = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_Is4500

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsComponentPartsPDLKit) Then

                        unitInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsComponentPartsPDLKit = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_IsComponentPartsPDLKit

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsFSCSlidingDoor) Then

                        unitInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsFSCSlidingDoor = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_IsFSCSlidingDoor

                End If

            End If

            ' Third alternative: the same checks as the second, but on the exterior film sash
            ' colour answer.
            If (bIsCustomSpecial = False) Then

                If (unitInfo.QV239_SpeciesFinishColor_ExteriorFilmSashColorAnswer <> "None") AndAlso ( _
                IsVisible(unitInfo.Q239_SpeciesFinishColor_ExteriorFilmSashColor)) Then

                    bIsCustomSpecial = True

                Else

                    bIsCustomSpecial = False

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_Is4500) Then

                        unitInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_Is4500 = False

                    End If

                    bIsCustomSpecial = unitInfo.CF_Is4500

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsComponentPartsPDLKit) Then

                        unitInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsComponentPartsPDLKit = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_IsComponentPartsPDLKit

                End If

                If (bIsCustomSpecial = True) Then

                    If (unitInfo.CFNotSet_IsFSCSlidingDoor) Then

                        unitInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        unitInfo.CFNotSet_IsFSCSlidingDoor = False

                    End If

                    bIsCustomSpecial = Not unitInfo.CF_IsFSCSlidingDoor

                End If

            End If

            ' This is the only rule that writes a modifier other than "Interior Laminate". It
            ' assigns the custom value with "=", so any earlier "Exterior Film" value in the
            ' container is replaced.
            If (bIsCustomSpecial = True) Then

                fOriginal = CustomValue("ReturnExteriorFeaturePrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                fBase = fOriginal

                pmc.SetPriceModValue("Exterior Film", fBase)

                AddPricingHistory("Exterior Film", fBase, i, -1, -1, -1, "=", 87727, fOriginal, False)

            End If

            ''Subunits
SubUnitLoop:

        Next
Finish:
    End Sub
End Class
