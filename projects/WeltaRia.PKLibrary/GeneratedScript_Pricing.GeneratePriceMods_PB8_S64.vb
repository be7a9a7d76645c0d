' Adds per-window price modifiers in one build step. For each window it takes the price-mod
' container with the same index, tests rules built from question answers, question visibility and
' named custom conditions, and writes each result into a named modifier with a pricing-history
' entry. One rule adds a non-standard size charge to the "Non-Standard Size" modifier. The
' remaining rules apply only to series 32 sliding doors with custom sizing 2 to 4. They build the
' "Temp Base Price w\ Beige add for Vinyl SP" modifier in a fixed order: copy the base price, add
' a beige amount and a dimensional deduct, multiply and round, then subtract the deduct again.
' Custom-condition results are cached on each window's info object, so this method evaluates each
' condition at most once per window.
Imports WeltaRia.Data
Imports WeltaRia.DataAccess
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.VSAPKLibrary


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Later Build Methods - jitted/cached by NonCS_Pricing"

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1. For each index it reads pmc from m_lUnitPriceMods and
    ''' oWinInfo and oGaInfo from lWinInfos and lGaInfos at that same index, so those collections
    ''' must hold at least iWindowCount entries in matching window order. It changes only the window
    ''' info objects (their cached condition flags), the price-mod containers and the pricing
    ''' history. An iWindowCount of 0 or less skips the loop entirely and changes nothing.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S64(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' baseval carries each price step's result, which is the value written back to the
        ' modifier. fval keeps that step's single operand so the history entry can show both; e.g.
        ' a charge of 25 added to 40 logs 65 with operand 25.
        Dim baseval As Single
        Dim fval As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        ' bCond holds the test for the rule being evaluated. Every priced rule below starts by
        ' assigning it fresh rather than with AndAlso, so no rule's outcome leaks into the next
        ' one.
        Dim bCond As Boolean
        Dim oWinInfo As WindowInfo_PB8
        Dim iWinCntrl As Integer
        Dim jw As Integer
        Dim pmc As PriceModContainer
        ' oWsInfo is assigned only when a matching window set is found and is not cleared between
        ' windows.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
        Dim Search4 As Integer = 0
        ' Search4 is 0, so pricing always starts at the first window.
        For iWinCntrl = Search4 To iWindowCount - 1
            ' pmc holds this window's named price modifiers. Every GetPriceModValue and
            ' SetPriceModValue below, every CustomCondition and CustomValue call, and the
            ' dimensional lookup are scoped to it.
            pmc = m_lUnitPriceMods(iWinCntrl)
            oWinInfo = lWinInfos(iWinCntrl)
            oGaInfo = lGaInfos(iWinCntrl)
            ' Linear scan of the window sets; iWindowsetCount bounds how many entries of lWsInfos
            ' are examined.
            For jw = 0 To iWindowsetCount - 1
                ' Membership is tested on the window object itself in the set's Windows
                ' collection. The first set that contains it wins, and Exit For stops the scan
                ' there.
                If lWsInfos(jw).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(jw)
                    Exit For
                End If
            Next

            ' First of three alternatives for the non-standard size charge. The If yields 0
            ' (false) when the model answer is the named profile or the model question is hidden.
            ' A passing window must therefore have a visible model question whose answer is
            ' neither profile. For example, "Match Magnum Profile" makes all three alternatives
            ' fail, because each one repeats these two checks.
            bCond = CBool(If(oWinInfo.QV35_Unit_ModelAnswer = "Match Magnum Profile" OrElse Not IsVisible(oWinInfo.Q35_Unit_Model), 0, 1))
            ' AndAlso skips this test once bCond is already false. A hidden model question fails
            ' both this line and the one above.
            bCond = bCond AndAlso CBool(If(oWinInfo.QV35_Unit_ModelAnswer = "Match Majesta Profile" OrElse Not IsVisible(oWinInfo.Q35_Unit_Model), 0, 1))
            ' An Oversized nominal size excludes the window in every alternative of this rule.
            bCond = bCond AndAlso CBool(If(oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized", 0, 1))
            If bCond Then
                ' Lazy evaluation: CFNotSet_IsVinyl stays true until the first call. The result is
                ' then stored in CF_IsVinyl and the flag is cleared, so later alternatives read
                ' the stored value instead of calling CustomCondition again.
                If oWinInfo.CFNotSet_IsVinyl Then
                    ' A new CustomPricingConditionParam bundles this window's container and the
                    ' current price book ID, so the named condition is judged against this window
                    ' only.
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Vinyl windows fail this rule. The negation is applied to the cached value and is
                ' never stored back.
                bCond = Not oWinInfo.CF_IsVinyl
            End If
            If bCond Then
                ' Each condition sits inside If bCond, so it is evaluated only when every earlier
                ' clause passed. A window that fails early never triggers the later custom
                ' conditions.
                If oWinInfo.CFNotSet_IsDoubleSingleHungTransom Then
                    oWinInfo.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleSingleHungTransom = False
                End If
                ' The double single-hung transom condition must hold.
                bCond = oWinInfo.CF_IsDoubleSingleHungTransom
            End If
            If bCond Then
                ' The custom-size-unit condition must also hold.
                If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                    oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bCond = oWinInfo.CF_IsCustomSizeUnit
            End If
            If bCond Then
                ' A special radius shape excludes the window from the charge.
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bCond = Not oWinInfo.CF_IsSpecialRadius
            End If
            If bCond Then
                ' A special geometry shape excludes the window as well.
                If oWinInfo.CFNotSet_IsSpecialGeo Then
                    oWinInfo.CF_IsSpecialGeo = CustomCondition("IsSpecialGeo", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialGeo = False
                End If
                bCond = Not oWinInfo.CF_IsSpecialGeo
            End If
            If bCond Then
                ' This first alternative ends with the sub-unit-included-unit condition. The
                ' second and third alternatives differ only in this final test.
                If oWinInfo.CFNotSet_IsSubUnitIncludedUnit Then
                    oWinInfo.CF_IsSubUnitIncludedUnit = CustomCondition("IsSubUnitIncludedUnit", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedUnit = False
                End If
                bCond = oWinInfo.CF_IsSubUnitIncludedUnit
            End If
            ' Runs only when the first alternative failed, so the three alternatives act as an OR.
            ' The charge is therefore added once even if more than one sub-unit condition is true.
            ' The Magnum and Majesta checks appear in the opposite order here but test the same
            ' thing.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.QV35_Unit_ModelAnswer = "Match Majesta Profile" OrElse Not IsVisible(oWinInfo.Q35_Unit_Model), 0, 1))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV35_Unit_ModelAnswer = "Match Magnum Profile" OrElse Not IsVisible(oWinInfo.Q35_Unit_Model), 0, 1))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized", 0, 1))
                If bCond Then
                    ' IsVinyl and the other shared conditions are usually settled by the first
                    ' alternative, so these blocks normally only read CF_ values. CustomCondition
                    ' runs here only if the first alternative stopped before reaching that check.
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsDoubleSingleHungTransom Then
                        oWinInfo.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleSingleHungTransom = False
                    End If
                    bCond = oWinInfo.CF_IsDoubleSingleHungTransom
                End If
                If bCond Then
                    ' The custom-size-unit result is reused from the first alternative whenever
                    ' that alternative got this far.
                    If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                        oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCond = oWinInfo.CF_IsCustomSizeUnit
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCond = Not oWinInfo.CF_IsSpecialRadius
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsSpecialGeo Then
                        oWinInfo.CF_IsSpecialGeo = CustomCondition("IsSpecialGeo", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialGeo = False
                    End If
                    bCond = Not oWinInfo.CF_IsSpecialGeo
                End If
                If bCond Then
                    ' The second alternative ends with the sub-unit-included-frame condition. It
                    ' is cached like the others, although no other rule in this method reads it.
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCond = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Third alternative, reached only when both earlier ones failed. It ends with the sash
            ' condition.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.QV35_Unit_ModelAnswer = "Match Magnum Profile" OrElse Not IsVisible(oWinInfo.Q35_Unit_Model), 0, 1))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV35_Unit_ModelAnswer = "Match Majesta Profile" OrElse Not IsVisible(oWinInfo.Q35_Unit_Model), 0, 1))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized", 0, 1))
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsDoubleSingleHungTransom Then
                        oWinInfo.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleSingleHungTransom = False
                    End If
                    bCond = oWinInfo.CF_IsDoubleSingleHungTransom
                End If
                If bCond Then
                    ' As in the earlier alternatives, the condition is fetched only when its flag
                    ' still says it has not been set.
                    If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                        oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCond = oWinInfo.CF_IsCustomSizeUnit
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCond = Not oWinInfo.CF_IsSpecialRadius
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsSpecialGeo Then
                        oWinInfo.CF_IsSpecialGeo = CustomCondition("IsSpecialGeo", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialGeo = False
                    End If
                    bCond = Not oWinInfo.CF_IsSpecialGeo
                End If
                If bCond Then
                    ' The sub-unit-included-sash condition is the only test unique to this
                    ' alternative.
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCond = oWinInfo.CF_IsSubUnitIncludedSash
                End If
            End If
            ' Adds the charge returned by the ReturnNonStandardSizeCharge custom value to whatever
            ' the modifier already holds, so earlier contributions are kept. For example, an
            ' existing 40 plus a charge of 25 stores 65.
            If bCond Then
                baseval = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(pmc, Me.m_iPriceBookID))
                ' fval keeps the raw charge from before the existing modifier value is added in.
                fval = baseval
                baseval += pmc.GetPriceModValue("Non-Standard Size")
                pmc.SetPriceModValue("Non-Standard Size", baseval)
                ' The history entry logs the new total, this window's index, the "+" operator and
                ' identifier 87252, with the charge as operand.
                AddPricingHistory("Non-Standard Size", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "+", 87252, fval, False)
            End If

            ' Nine alternatives follow, tried in turn until one passes. Each requires series 32,
            ' custom sizing 2, 3 or 4, a non-Oversized size and the sliding-door condition. Each
            ' also requires one of: visible Beige exterior color, visible Insulated glass, or
            ' visible No Glass. Together they mean series 32 AND sizing 2..4 AND not Oversized AND
            ' (Beige OR Insulated OR No Glass) AND sliding door.
            bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
            ' Beige must be both the answer and visible. A hidden color question fails even when
            ' its stored answer is Beige.
            bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
            If bCond Then
                ' Every alternative ends with this same sliding-door condition, so it is fetched
                ' at most once per window. When it is false, the next alternatives still re-test
                ' their answer clauses but then read the cached false value.
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCond = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCond Then
                ' Custom sizing 3 variant of the Beige clause. Sizing 4 follows in the next block.
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                ' Insulated glass replaces Beige from here. The glass question must be visible, so
                ' a hidden question with an Insulated answer still fails.
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                ' No Glass variants, again across custom sizing 2, 3 and 4.
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                ' Last alternative; if it fails, bCond stays false and the copy below is skipped.
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Starts the temporary price by copying Base Price into it with the "=" operator.
            ' Every later step adds to, multiplies or subtracts from this value. Each later step's
            ' condition is a narrower case of this one, so none of them runs for a window unless
            ' this copy was made first.
            If bCond Then
                baseval = pmc.GetPriceModValue("Base Price")
                ' baseval and fval are both the base price here, so the history shows the copied
                ' value as both result and operand.
                fval = baseval
                ' The backslash in the modifier name is a literal character because VB strings
                ' have no escapes. Every Get and Set of this modifier must use exactly the same
                ' text, or it will address a different modifier.
                pmc.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", baseval)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "=", 88108, fval, True)
            End If

            ' Beige-only test: the same series, sizing, size and sliding-door clauses as above,
            ' but only a visible Beige exterior color qualifies. Insulated or No Glass doors that
            ' are not Beige get no beige add.
            bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
            bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
            If bCond Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCond = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCond Then
                ' Sizing 3 Beige alternative; IsSlidingDoor is normally already cached by now.
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' The Lkup variables only assemble the lookup arguments for this step.
            If bCond Then
                Dim LkupQV17_Unit_NominalSizeAnswer_1589 As String
                Dim LkupQV74_SpeciesFinishColor_ExteriorColorAnswer_1589 As String
                Dim LkupDoorStyle_1589 As String
                LkupQV17_Unit_NominalSizeAnswer_1589 = oWinInfo.QV17_Unit_NominalSizeAnswer
                ' The color key is set to String.Empty, so among this window's answers only the
                ' nominal size affects the lookup result.
                LkupQV74_SpeciesFinishColor_ExteriorColorAnswer_1589 = String.Empty
                LkupDoorStyle_1589 = "Beige Vinyl Add - Latitude SP"
                ' Looks up the beige add under the attribute name "Beige Vinyl Add - Latitude SP",
                ' keyed on the nominal size answer, with "0" and the empty string as the remaining
                ' keys, for the current price book.
                baseval = DataAccess.LookupPricingAttr(LkupDoorStyle_1589, "0", LkupQV17_Unit_NominalSizeAnswer_1589, LkupQV74_SpeciesFinishColor_ExteriorColorAnswer_1589, Me.m_iPriceBookID)
                fval = baseval
                ' Adds the looked-up amount to the temporary price. For example, a base of 700 and
                ' an add of 50 gives 750, logged with operand 50.
                baseval += pmc.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP")
                pmc.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", baseval)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "+", 88109, fval, True)
            End If

            ' Glass test for the pre-multiplier deduct: visible Insulated or visible No Glass,
            ' with sizing 2, 3 or 4 and the sliding-door condition. A Beige door with some other
            ' glass answer skips this step.
            bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
            bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
            If bCond Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCond = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' No Glass alternatives of the same glass test.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Last glass alternative; if it fails, the dimensional add is skipped.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Adds the LatitudeSPInsDeduct amount before the multiplier is applied. One of the two
            ' blocks at the end subtracts the same lookup after multiplication. Continuing the
            ' example, 750 + 30 = 780.
            If bCond Then
                ' The amount comes from a dimensional lookup on the unit that contains this
                ' container, using its overall dimensions and RoundFirst.Height, under the
                ' LatitudeSPInsDeduct name.
                baseval = DimensionalLookup(pmc.ContainingUnit, Nothing, DimensionSets.OverallDimensions, False, RoundFirst.Height, "LatitudeSPInsDeduct", 0)
                fval = baseval
                baseval += pmc.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP")
                pmc.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", baseval)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "+", 88110, fval, True)
            End If

            ' Same nine-way test as the copy step, so every window whose temporary price was
            ' started also gets the multiplier, whether or not a beige add or deduct was applied.
            bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
            bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
            If bCond Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCond = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Insulated alternatives of the multiplier test.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' No Glass alternatives of the multiplier test.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Multiplier step; it is reached only for windows that passed the nine-way test.
            If bCond Then
                Dim LkupKey_1652 As String
                Dim LkupQV21_Glass_GlassStyleAnswer_1652 As String
                Dim LkupAnswerAttribute_1652 As String
                ' Assigning the Integer series ID to a String converts it to its text form. This
                ' rule requires series 32, so the key here is always "32".
                LkupKey_1652 = oWinInfo.iSeriesID
                LkupQV21_Glass_GlassStyleAnswer_1652 = String.Empty
                LkupAnswerAttribute_1652 = "Vinyl Non-std door multiplier"
                ' The multiplier is read from the "Vinyl Non-std door multiplier" attribute for
                ' the current price book, with "0" and an empty string as the other keys.
                baseval = DataAccess.LookupPricingAttr(LkupAnswerAttribute_1652, "0", LkupKey_1652, LkupQV21_Glass_GlassStyleAnswer_1652, Me.m_iPriceBookID)
                fval = baseval
                ' Multiplies the running temporary price; e.g. 780 × 1.5 = 1170.
                baseval *= pmc.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP")
                ' The product is passed to Round with a 1.0 step and direction Up before it is
                ' stored.
                baseval = Round(baseval, 1.0F, RoundingDirections.Up)
                pmc.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", baseval)
                ' Logged with the "x" operator and the multiplier as operand, so the history shows
                ' the factor rather than the amount added.
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "x", 88111, fval, True)
            End If

            ' Insulated-only test for the post-multiplier subtraction.
            bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
            bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
            If bCond Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCond = oWinInfo.CF_IsSlidingDoor
            End If
            ' Sizing 3 and then sizing 4 variants of the Insulated test.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Subtracts the same LatitudeSPInsDeduct lookup that was added before the multiplier.
            ' Only the multiplied surplus of the deduct remains. For example, 1170 - 30 = 1140, so
            ' with a 1.5 multiplier the deduct's net share is 30 × 0.5 = 15.
            If bCond Then
                baseval = DimensionalLookup(pmc.ContainingUnit, Nothing, DimensionSets.OverallDimensions, False, RoundFirst.Height, "LatitudeSPInsDeduct", 0)
                fval = baseval
                ' The order is temporary price minus deduct, logged with the "-" operator and the
                ' deduct as operand.
                baseval = pmc.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP") - baseval
                pmc.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", baseval)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "-", 88113, fval, True)
            End If

            ' No Glass-only test. A glass answer cannot be both Insulated and No Glass, so at most
            ' one of the two subtractions runs per window.
            bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
            bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
            If bCond Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCond = oWinInfo.CF_IsSlidingDoor
            End If
            ' Sizing 3 and then sizing 4 variants of the No Glass test.
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCond Then
                bCond = CBool(If(oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized", 1, 0))
                bCond = bCond AndAlso CBool(If(oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass), 1, 0))
                If bCond Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, Me.m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCond = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' The same subtraction for the No Glass case, logged under its own identifier 88114.
            If bCond Then
                baseval = DimensionalLookup(pmc.ContainingUnit, Nothing, DimensionSets.OverallDimensions, False, RoundFirst.Height, "LatitudeSPInsDeduct", 0)
                fval = baseval
                baseval = pmc.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP") - baseval
                pmc.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", baseval)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", baseval, iWinCntrl, -1I, CType(-1, SubUnitTypes), -1I, "-", 88114, fval, True)
            End If
        Next
    End Sub

#End Region

End Class
