' Applies a fixed sequence of conditional adjustments to the "Base Price" modifier of each window
' in a pricing partial class. For each window index, the method pairs the window info with the
' price mod container at the same index. It then tests chains of named custom conditions and
' questionnaire answers. When a chain holds, it adds to, subtracts from or multiplies the base
' price by a custom value, a pricing table lookup or a dimensional lookup, and logs the change
' through AddPricingHistory. Condition results are cached on the window info through CF_/CFNotSet_
' pairs, so within one window's pass each named condition is computed at most once and later rules
' reuse it. Rules run in source order and each reads the base price left by the ones before it, so
' the one multiplier scales every earlier adjustment but none that follow.
Option Strict Off
Imports System
Imports System.Math
Imports ZALDETIA.Data
Imports ZALDETIA.DataObjects
Imports WeltaRia.Data
Imports WeltaRia.Utilities
Imports ZALDETIA.Language

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1 and edits only their Base Price entries.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed directly by the window index, so each
    ''' must hold at least iWindowCount entries in matching order, and lWsInfos must hold at least
    ''' iWindowsetCount. With iWindowCount of zero the loop body never runs and no price or history
    ''' changes.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S54(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, _
                ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' sglVal carries each step's arithmetic: first the fetched operand, then the new Base
        ' Price after combining, which is what gets stored and logged.
        Dim sglVal As Single
        ' sglBase keeps the operand alone (after any sign flip) so the history entry can show what
        ' was combined, separately from the resulting price in sglVal.
        Dim sglBase As Single
        ' These three strings are the keys passed to DataAccess.LookupPricingAttr; all three are
        ' reassigned right before every lookup, so no key carries over from one rule to another.
        Dim sCheck_Dimensionset As String
        Dim sCheck_EvaluatorInput As String
        Dim sCheck_ModelVersion As String

        ' Window Level
        Dim oGrilleApp As GrilleAppInfo_PB8
        Dim oWin As WindowInfo_PB8
        Dim oWindowSet As WindowSetInfo_PB8 = Nothing
        ' bTestedVal threads each rule's gate. Every test runs only while it is still True, so the
        ' first failing test skips the rest of that rule and leaves the skipped conditions
        ' uncached for later rules to compute.
        Dim bTestedVal As Boolean
        Dim w, gr As Integer
        ' Holds the price modifiers of the current window; every rule reads and writes its Base
        ' Price and also passes it into each CustomCondition and CustomValue call.
        Dim oRadiusMultiplierPricing As PriceModContainer
        ' One pass per window index. Each block below is a gate chain followed by a single Base
        ' Price change; a false gate leaves both Base Price and the pricing history untouched for
        ' that block.
        For w = 0 To iWindowCount - 1
            ' Set up the Window Array

            oRadiusMultiplierPricing = m_lUnitPriceMods.Item(w)
            oWin = lWinInfos(w)
            oGrilleApp = lGaInfos(w)

            ' Takes the first window set whose Windows collection contains this window; Exit For
            ' stops the search at the first match.
            For gr = 0 To iWindowsetCount - 1
                If lWsInfos(gr).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWindowSet = lWsInfos(gr)
                    Exit For
                End If
            Next gr

            ' First rule gate, tested in this order: casement product, complete unit, not
            ' oversized, not special geo stat, not standard round top, standard vinyl seg head,
            ' vinyl, not VistaLuxe. Because this check always runs, IsCasementProduct is cached
            ' for every window before any later rule needs it.
            If oWin.CFNotSet_IsCasementProduct Then
                ' Lazy cache used throughout: while CFNotSet_ is True the condition has not been
                ' computed for this window, so CustomCondition evaluates it once, stores the
                ' answer in the CF_ field and clears the flag; later blocks read the stored answer
                ' instead.
                oWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                oWin.CFNotSet_IsCasementProduct = False
            End If
            bTestedVal = oWin.CF_IsCasementProduct
            If bTestedVal Then
                If oWin.CFNotSet_IsCompleteUnit Then
                    oWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCompleteUnit = False
                End If
                ' Reached only for casement products; for other windows IsCompleteUnit stays
                ' uncached here and may be computed by a later rule instead.
                bTestedVal = oWin.CF_IsCompleteUnit
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsOversized Then
                    oWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsOversized = False
                End If
                ' A negated test passes only when the condition is False, so an oversized unit
                ' ends this rule.
                bTestedVal = Not (oWin.CF_IsOversized)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsSpecialGeoStat Then
                    oWin.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsSpecialGeoStat = False
                End If
                bTestedVal = Not (oWin.CF_IsSpecialGeoStat)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                ' This one is not negated: the rule needs the standard vinyl seg head condition to
                ' be True, even though the round-top test just before it needed False.
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then

                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            End If
            If bTestedVal Then

                If oWin.CFNotSet_IsVistaLuxe Then
                    oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVistaLuxe = False
                End If
                bTestedVal = Not (oWin.CF_IsVistaLuxe)
            End If
            ' All first-rule conditions held: two custom deductions follow, each applied to the
            ' Base Price the previous line wrote.
            If bTestedVal Then

                ' The custom value is negated so that a positive deduction lowers the price. A
                ' return of 12.5 on a Base Price of 300 gives an operand of -12.5 and a new Base
                ' Price of 287.5, logged with operator "+" and operand -12.5.
                sglVal = CustomValue("ReturnExtraStatScreenDeduct", New CustomPricingValueParam(oRadiusMultiplierPricing, m_iPriceBookID))
                sglVal = sglVal * -1.0F
                sglBase = sglVal
                sglVal = sglVal + oRadiusMultiplierPricing.GetPriceModValue("Base Price")
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                ' Logs the new Base Price, the window index w, the operator symbol and the signed
                ' operand; each rule passes its own distinct number, so history entries can be
                ' told apart.
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "+", 86855, sglBase, False)

                ' Same negate-then-add steps as above, applied to the already reduced price, so
                ' the two deductions accumulate.
                sglVal = CustomValue("ReturnExtraStatHrdwDeduct", New CustomPricingValueParam(oRadiusMultiplierPricing, m_iPriceBookID))
                sglVal = sglVal * -1.0F
                sglBase = sglVal
                sglVal = sglVal + oRadiusMultiplierPricing.GetPriceModValue("Base Price")
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "+", 86856, sglBase, False)
            End If

            ' Second rule gate: not casement awning picture, not casement awning transom, casement
            ' product, complete unit, not standard round top, standard vinyl seg head, vinyl.
            ' IsCasementAwningPicture is evaluated unconditionally here, so every later rule finds
            ' it cached.
            If oWin.CFNotSet_IsCasementAwningPicture Then
                oWin.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                oWin.CFNotSet_IsCasementAwningPicture = False
            End If
            bTestedVal = Not (oWin.CF_IsCasementAwningPicture)
            If bTestedVal Then
                If oWin.CFNotSet_IsCasementAwningTransom Then
                    oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningTransom = False
                End If
                bTestedVal = Not (oWin.CF_IsCasementAwningTransom)
            End If
            If bTestedVal Then
                ' The first rule always cleared this flag earlier in the same pass, so this check
                ' finds the cached answer and does not call CustomCondition again.
                If oWin.CFNotSet_IsCasementProduct Then
                    oWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementProduct = False
                End If
                bTestedVal = oWin.CF_IsCasementProduct
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCompleteUnit Then
                    oWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCompleteUnit = False
                End If
                bTestedVal = oWin.CF_IsCompleteUnit
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then

                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            End If
            ' Looks up a multiplier in the "Radius Multiplier - Vinyl CS" table. The row is chosen
            ' by the window's pricing lookup answer, with "0" as the second key and an empty
            ' evaluator input.
            If bTestedVal Then
                sCheck_Dimensionset = oWin.QV16_Unit_PricingLookupAnswer
                sCheck_EvaluatorInput = String.Empty
                sCheck_ModelVersion = "Radius Multiplier - Vinyl CS"
                sglVal = DataAccess.LookupPricingAttr(sCheck_ModelVersion, "0", sCheck_Dimensionset, sCheck_EvaluatorInput, m_iPriceBookID)


                sglBase = sglVal
                ' The only multiplicative step: it scales everything accumulated so far, including
                ' the first rule's deductions. A factor of 1.15 on 287.5 gives 330.625, logged
                ' with operator "x" and operand 1.15.
                sglVal = sglVal * oRadiusMultiplierPricing.GetPriceModValue("Base Price")
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "x", 86857, sglBase, False)
            End If

            ' Third rule: glass counts as insulated only when the answer is "Insulated" and the
            ' Glass question is visible. A hidden question fails the rule even if its stored
            ' answer matches, and IsVinyl is then not evaluated.
            If oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass) Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            Else
                bTestedVal = False
            End If
            ' Requires the window not to be a casement awning picture. The next rule requires the
            ' same condition to be True, so at most one of these two width deductions applies.
            If bTestedVal Then
                If oWin.CFNotSet_IsCasementAwningPicture Then
                    oWin.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningPicture = False
                End If
                bTestedVal = Not (oWin.CF_IsCasementAwningPicture)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCasementProduct Then
                    oWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementProduct = False
                End If
                bTestedVal = oWin.CF_IsCasementProduct
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then

                ' Width-first dimensional lookup on the unit's main dimension set, subtracted from
                ' Base Price. The positive lookup value is logged with operator "-"; with a lookup
                ' of 20 on 330.625, the price becomes 310.625.
                sglVal = DimensionalLookup(oRadiusMultiplierPricing.ContainingUnit, Nothing, DimensionSets.Main, False, RoundFirst.Width, "LatitudeCSInsDeduct", 0)
                sglBase = sglVal
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) - (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "-", 86858, sglBase, False)

            End If


            ' Fourth rule: same insulated-glass and vinyl opening as the third, but it needs a
            ' casement awning picture and does not test IsCasementProduct at all.
            If oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass) Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            Else
                bTestedVal = False
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCasementAwningPicture Then
                    oWin.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningPicture = False
                End If
                bTestedVal = oWin.CF_IsCasementAwningPicture
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then

                ' Width-first lookup from the picture-unit table, subtracted from Base Price the
                ' same way as the previous deduction.
                sglVal = DimensionalLookup(oRadiusMultiplierPricing.ContainingUnit, Nothing, DimensionSets.Main, False, RoundFirst.Width, "LatitudeCS-AWPictureInsDeduct", 0)
                sglBase = sglVal
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) - (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "-", 86859, sglBase, False)

            End If

            ' Fifth rule starts from plain answer tests: product type Retain with a visible "New
            ' Construction" model answer, then a nominal size other than "Oversized", then a
            ' visible "Beige" exterior colour, before the cached custom conditions.
            If oWin.iPType = ProductTypes.Retain AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model) Then
                bTestedVal = True
            Else
                bTestedVal = False
            End If
            If bTestedVal Then
                ' This nominal size test has no visibility check, so a stored "Oversized" answer
                ' blocks the rule whether or not that question is shown.
                If oWin.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    bTestedVal = True
                Else
                    bTestedVal = False
                End If
            End If
            If bTestedVal Then
                If oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor) Then
                    bTestedVal = True
                Else
                    bTestedVal = False
                End If
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCasementProduct Then
                    oWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementProduct = False
                End If
                bTestedVal = oWin.CF_IsCasementProduct
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCompleteUnit Then
                    oWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCompleteUnit = False
                End If
                bTestedVal = oWin.CF_IsCompleteUnit
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            End If
            If bTestedVal Then
                ' Keys the "Beige Vinyl Add - Latitude CS-AW" lookup by nominal size. With Option
                ' Strict Off, iPType is converted implicitly to the string evaluator key on the
                ' next line.
                sCheck_Dimensionset = oWin.QV17_Unit_NominalSizeAnswer
                sCheck_EvaluatorInput = oWin.iPType
                sCheck_ModelVersion = "Beige Vinyl Add - Latitude CS-AW"
                sglVal = DataAccess.LookupPricingAttr(sCheck_ModelVersion, "0", sCheck_Dimensionset, sCheck_EvaluatorInput, m_iPriceBookID)


                sglBase = sglVal
                ' The looked-up add is subtracted from Base Price and logged with operator "-" and
                ' the positive table value.
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) - (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "-", 86860, sglBase, False)
            End If

            ' Sixth rule: keyed on series ID 32 instead of product type. It needs a casement
            ' awning picture and a complete unit, and it tests neither casement product nor vinyl;
            ' otherwise its opening answer tests match the fifth rule's.
            If oWin.iSeriesID = 32 AndAlso oWin.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWin.Q35_Unit_Model) Then
                bTestedVal = True
            Else
                bTestedVal = False
            End If
            If bTestedVal Then
                If oWin.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    bTestedVal = True
                Else
                    bTestedVal = False
                End If
            End If
            If bTestedVal Then
                If oWin.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWin.Q74_SpeciesFinishColor_ExteriorColor) Then
                    bTestedVal = True
                Else
                    bTestedVal = False
                End If
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCasementAwningPicture Then
                    oWin.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningPicture = False
                End If
                bTestedVal = oWin.CF_IsCasementAwningPicture
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsCompleteUnit Then
                    oWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsCompleteUnit = False
                End If
                bTestedVal = oWin.CF_IsCompleteUnit
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            ' Lookup keyed by nominal size alone, with an empty evaluator input; the result is
            ' subtracted from Base Price like the fifth rule.
            If bTestedVal Then
                sCheck_Dimensionset = oWin.QV17_Unit_NominalSizeAnswer
                sCheck_EvaluatorInput = String.Empty
                sCheck_ModelVersion = "Beige Vinyl Add - Latitude CSP"
                sglVal = DataAccess.LookupPricingAttr(sCheck_ModelVersion, "0", sCheck_Dimensionset, sCheck_EvaluatorInput, m_iPriceBookID)


                sglBase = sglVal
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) - (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "-", 86861, sglBase, False)
            End If

            ' Seventh rule: visible insulated glass, vinyl, single hung, not standard round top,
            ' standard vinyl seg head, Latitude, not loose frame or sash.
            If oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass) Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            Else
                bTestedVal = False
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsSingleHung Then
                    oWin.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHung = False
                End If
                bTestedVal = oWin.CF_IsSingleHung
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsLatitude Then
                    oWin.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsLatitude = False
                End If
                bTestedVal = oWin.CF_IsLatitude
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsLooseFrameOrSash Then
                    oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Negated: a loose frame or sash ends this rule, and the next two rules repeat the
                ' same test.
                bTestedVal = Not (oWin.CF_IsLooseFrameOrSash)
            End If
            If bTestedVal Then

                ' Unlike the casement deductions above, this height-first lookup is added to Base
                ' Price, so the sign of the table value decides whether the price rises or falls;
                ' it is logged with operator "+".
                sglVal = DimensionalLookup(oRadiusMultiplierPricing.ContainingUnit, Nothing, DimensionSets.Main, False, RoundFirst.Height, "LatitudeSHInsDeduct", 0)
                sglBase = sglVal
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) + (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "+", 86862, sglBase, False)
            End If

            ' Eighth rule: shares its gate with the ninth except for IsImpact. This one needs
            ' impact and the ninth needs non-impact, so at most one of the two applies to a
            ' window.
            If oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass) Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            Else
                bTestedVal = False
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsSingleHung Then
                    oWin.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHung = False
                End If
                bTestedVal = oWin.CF_IsSingleHung
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsImpact Then
                    oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsImpact = False
                End If
                bTestedVal = oWin.CF_IsImpact
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsWindquest Then
                    oWin.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsWindquest = False
                End If
                bTestedVal = oWin.CF_IsWindquest
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsLooseFrameOrSash Then
                    oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrameOrSash = False
                End If
                bTestedVal = Not (oWin.CF_IsLooseFrameOrSash)
            End If
            If bTestedVal Then

                ' Width-first lookup added to Base Price and logged with operator "+".
                sglVal = DimensionalLookup(oRadiusMultiplierPricing.ContainingUnit, Nothing, DimensionSets.Main, False, RoundFirst.Width, "WindquestSHInsDeduct-Impact", 0)
                sglBase = sglVal
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) + (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "+", 86863, sglBase, False)
            End If

            ' Ninth rule: the same chain as the eighth with the impact test negated. Its cached
            ' conditions are normally already set by the seventh and eighth rules.
            If oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass) Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                bTestedVal = oWin.CF_IsVinyl
            Else
                bTestedVal = False
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsSingleHung Then
                    oWin.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHung = False
                End If
                bTestedVal = oWin.CF_IsSingleHung
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsImpact Then
                    oWin.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsImpact = False
                End If
                bTestedVal = Not (oWin.CF_IsImpact)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardRoundTop Then
                    oWin.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardRoundTop = False
                End If
                bTestedVal = Not (oWin.CF_IsStandardRoundTop)
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bTestedVal = oWin.CF_IsStandardVinylSegHead
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsWindquest Then
                    oWin.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsWindquest = False
                End If
                bTestedVal = oWin.CF_IsWindquest
            End If
            If bTestedVal Then
                If oWin.CFNotSet_IsLooseFrameOrSash Then
                    oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oRadiusMultiplierPricing, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrameOrSash = False
                End If
                bTestedVal = Not (oWin.CF_IsLooseFrameOrSash)
            End If
            If bTestedVal Then

                ' Height-first lookup added to Base Price. This is the last Base Price change for
                ' the window before the loop moves on to the next index.
                sglVal = DimensionalLookup(oRadiusMultiplierPricing.ContainingUnit, Nothing, DimensionSets.Main, False, RoundFirst.Height, "WindquestSHInsDeduct-NonImpact", 0)
                sglBase = sglVal
                sglVal = (oRadiusMultiplierPricing.GetPriceModValue("Base Price")) + (sglVal)
                oRadiusMultiplierPricing.SetPriceModValue("Base Price", sglVal)
                AddPricingHistory("Base Price", sglVal, w, -1, -1, -1.0F, "+", 86864, sglBase, False)
            End If

        Next

    End Sub


End Class
