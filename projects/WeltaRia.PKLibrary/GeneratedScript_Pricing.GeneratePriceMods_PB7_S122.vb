' Adjusts each window's price modifiers by running seven deduct rules in a fixed order. Each rule
' tests the window's series, shape, nominal size answer and glass answer together with named
' custom conditions, and when it holds it reads an amount from a width-by-height lookup table.
' Rules 1, 3, 5 and 7 add their amount to the current "Base Price", so their effects stack. Rules
' 2, 4 and 6 write "Insulated Glass Deduct" outright, so a later match replaces an earlier one.
' Within one window's pass, each custom condition is evaluated at most once, through a flag and
' field pair on the window info, and every change is logged with AddPricingHistory.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The window loop reads m_lUnitPriceMods, lWinInfos and lGaInfos at the same index k, so each
    ''' must hold at least iWindowCount entries in matching order. lWsInfos must hold at least
    ''' iWindowsetCount entries. With iWindowCount of zero the method changes nothing.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S122(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Holds the value about to be written to a modifier; because it is a Single, Base Price
        ' sums are computed in single precision.
        Dim dNewValue As Single
        Dim curWinInfo As WindowInfo_PB7
        Dim curWS As WindowSetInfo_PB7 = Nothing
        Dim curGAInfo As GrilleAppInfo_PB7
        ' The container for window k, whose named values ("Base Price", "Insulated Glass Deduct")
        ' each rule reads or writes.
        Dim curPriceMod As NonCS_Pricing.PriceModContainer
        ' Each rule rebuilds this flag from its base test, and each later test runs only while it
        ' is still True. The first failing test therefore skips the rest of that alternative.
        Dim blnConditionSatisfied As Boolean
        ' Keeps the raw table amount apart from dNewValue, so the history entry can record both
        ' the lookup and the resulting modifier value.
        Dim dLookupResult As Single
        Dim k As Integer
        Dim m As Integer
        ' The index k links the k-th price-mod container, window info and grille info, and it is
        ' also the window index passed to every history entry.
        For k = 0 To iWindowCount - 1
            ' Item(k) fetches by position, so the unit price mods must be listed in the same order
            ' as lWinInfos.
            curPriceMod = m_lUnitPriceMods.Item(k)
            curWinInfo = lWinInfos(k)
            curGAInfo = lGaInfos(k)
            ' Searches the window sets for the one holding this window; Exit For keeps the first
            ' set found.
            For m = 0 To iWindowsetCount - 1
                If lWsInfos(m).windowSet.Windows.Contains(curWinInfo.oWindow) Then 'The current window belongs to current window set
                    curWS = lWsInfos(m)
                    Exit For
                End If
            Next m

            ' Rule 1, first alternative: only a series 37 window whose size answer is not exactly
            ' "Oversized" can qualify. Every later rule requires series 32, so a series 37 window
            ' can be changed by this rule only.
            blnConditionSatisfied = (curWinInfo.iSeriesID = 37 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If blnConditionSatisfied Then
                ' This caching pattern recurs for every custom condition. While the CFNotSet flag
                ' is True, the CF field has not been filled yet. CustomCondition is then called
                ' with this window's price mod and the price book ID, its result is stored, and
                ' the flag is cleared. Any later test of the same condition for this window reads
                ' the stored value instead.
                If curWinInfo.CFNotSet_IsCasementAwningPicture Then
                    curWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                ' The IsCasementAwningPicture condition must be true for the chain to continue.
                blnConditionSatisfied = curWinInfo.CF_IsCasementAwningPicture
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsImpact Then
                    curWinInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsImpact = False
                End If
                ' Impact units are excluded: IsImpact must be false.
                blnConditionSatisfied = Not curWinInfo.CF_IsImpact
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseFrame Then
                    curWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Only this first alternative of rule 1 requires the IsLooseFrame condition to be
                ' true.
                blnConditionSatisfied = curWinInfo.CF_IsLooseFrame
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' Every alternative of every rule here ends by requiring KVWPocketReplacement to
                ' be false. A window for which that condition holds therefore gets none of these
                ' adjustments.
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' The second alternative is tried only when the first failed, so the rule applies if
            ' either alternative holds. The flag can only be False here because of the first
            ' alternative's tests, so the base test is rebuilt before going on.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 37 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' This alternative drops the loose-frame requirement. Instead, the glass answer
                ' must be exactly "No Glass" and the glass question must be visible. AndAlso means
                ' IsVisible is called only when series, size and glass answer already match.
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    ' If the first alternative already evaluated IsCasementAwningPicture, the
                    ' cleared flag skips the call here, so retrying costs no extra CustomCondition
                    ' calls.
                    If curWinInfo.CFNotSet_IsCasementAwningPicture Then
                        curWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsCasementAwningPicture
                End If
                If blnConditionSatisfied Then
                    ' The IsImpact and KVWPocketReplacement checks repeat the first alternative's
                    ' exclusions. Unlike IsLooseFrame, they apply to both paths.
                    If curWinInfo.CFNotSet_IsImpact Then
                        curWinInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsImpact = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_IsImpact
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 1 result: the amount comes from the "WindquestCS-AWPictureInsDeduct-NonImpact"
            ' table, keyed by width and height of the containing unit. This rule alone uses
            ' RoundWidthFirst; every later lookup rounds height first.
            If blnConditionSatisfied Then
                ' Across all the lookups, only the rounding order and the table name change. The
                ' remaining arguments (Nothing, WidthXHeight, False, 0) are passed identically.
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundWidthFirst, _
                                         "WindquestCS-AWPictureInsDeduct-NonImpact", 0)
                dLookupResult = dNewValue
                ' The amount is added to the current Base Price rather than replacing it. For
                ' example, with Base Price 300 and a lookup of 25, Base Price becomes 325. The
                ' history then records 325 as the new value and 25 as the lookup.
                dNewValue += curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dNewValue)
                ' Logs the change for window k with operator "+", the new total, a constant and
                ' the raw lookup. Each of the seven rules passes its own constant, 86273 through
                ' 86279.
                AddPricingHistory("Base Price", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "+", 86273, dLookupResult, False)
            End If

            ' Rule 2 has one alternative only: a series 32 window, not "Oversized", whose glass
            ' answer is "Insulated" with the glass question visible.
            blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    curWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The window must be neither loose frame-or-sash nor, in the next test, loose
                ' glass.
                blnConditionSatisfied = Not curWinInfo.CF_IsLooseFrameOrSash
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseGlass Then
                    curWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseGlass = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_IsLooseGlass
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsSlidingDoor Then
                    curWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' The IsSlidingDoor condition must be true for rule 2 to apply.
                blnConditionSatisfied = curWinInfo.CF_IsSlidingDoor
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' Rule 2 result: Insulated Glass Deduct is set to the LatitudeSPInsDeduct amount.
            ' Rules 4 and 6 also write this modifier later, so a match there overwrites this
            ' value.
            If blnConditionSatisfied Then
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundHeightFirst, _
                                         "LatitudeSPInsDeduct", 0)
                dLookupResult = dNewValue
                ' Replaces any previous Insulated Glass Deduct value. The history therefore uses
                ' operator "=" and records the same number as both the new value and the lookup.
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                AddPricingHistory("Insulated Glass Deduct", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "=", 86274, dLookupResult, False)
            End If

            ' Rule 3 adds the LatitudeSPInsDeduct amount to Base Price for series 32,
            ' non-oversized sliding doors without KVWPocketReplacement. It has three alternatives:
            ' a loose frame with any glass answer, a loose sash with visible insulated glass, or a
            ' loose sash with visible "No Glass".
            blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseFrame Then
                    curWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' The first alternative needs a loose frame and applies whatever the glass answer
                ' is.
                blnConditionSatisfied = curWinInfo.CF_IsLooseFrame
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsSlidingDoor Then
                    curWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                blnConditionSatisfied = curWinInfo.CF_IsSlidingDoor
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: visible "Insulated" glass, with the IsLooseSash condition in
            ' place of IsLooseFrame.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    ' If IsLooseSash was never reached for this window, it is evaluated here for
                    ' the first time.
                    If curWinInfo.CFNotSet_IsLooseSash Then
                        curWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsLooseSash
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSlidingDoor Then
                        curWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSlidingDoor
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: identical to the second except that the glass answer must be "No
            ' Glass".
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsLooseSash Then
                        curWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsLooseSash
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSlidingDoor Then
                        curWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSlidingDoor
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 3 result. Base Price additions from rules 3, 5 and 7 stack when more than one
            ' matches, because each reads the current value before adding.
            If blnConditionSatisfied Then
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundHeightFirst, _
                                         "LatitudeSPInsDeduct", 0)
                dLookupResult = dNewValue
                dNewValue += curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dNewValue)
                ' Logs rule 3 with operator "+" and its own constant.
                AddPricingHistory("Base Price", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "+", 86275, dLookupResult, False)
            End If

            ' Rule 4, first alternative: a rectangular, series 32, non-oversized window with
            ' visible insulated glass. It also needs IsDoubleHungTransom true, no loose glass and
            ' no KVWPocketReplacement.
            blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsDoubleHungTransom Then
                    curWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                blnConditionSatisfied = curWinInfo.CF_IsDoubleHungTransom
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseGlass Then
                    curWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseGlass = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_IsLooseGlass
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' The second alternative drops the rectangle check but adds the IsStandardRoundTop
            ' condition. A non-rectangular window qualifies for rule 4 only through this path.
            If Not (blnConditionSatisfied) Then
                ' The base test is rebuilt without iShape, so this path can also match a rectangle
                ' whose earlier test failed for another reason.
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsDoubleHungTransom Then
                        curWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsDoubleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsLooseGlass Then
                        curWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_IsLooseGlass
                End If
                ' IsStandardRoundTop is first needed here, and the same cache fields serve rules
                ' 5, 6 and 7 for this window.
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsStandardRoundTop Then
                        curWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsStandardRoundTop
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 4 result: Insulated Glass Deduct is overwritten with the LatitudeDHTInsDeduct
            ' amount. If rule 6 also matches, its later write is the value left in the container.
            If blnConditionSatisfied Then
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundHeightFirst, _
                                         "LatitudeDHTInsDeduct", 0)
                dLookupResult = dNewValue
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                ' Logs rule 4 with "=", since the modifier was replaced, not added to.
                AddPricingHistory("Insulated Glass Deduct", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "=", 86276, dLookupResult, False)
            End If

            ' Rule 5 adds LatitudeDHTInsDeduct to Base Price for series 32, non-oversized double
            ' hung transoms without KVWPocketReplacement. Its four alternatives pair either a
            ' loose frame or visible "No Glass" with either a rectangular shape or a standard
            ' round top.
            blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsDoubleHungTransom Then
                    curWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                blnConditionSatisfied = curWinInfo.CF_IsDoubleHungTransom
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseFrame Then
                    curWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' The first alternative needs a rectangle with a loose frame, whatever the glass
                ' answer is.
                blnConditionSatisfied = curWinInfo.CF_IsLooseFrame
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: no shape check, so IsStandardRoundTop is required alongside the
            ' loose frame.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsDoubleHungTransom Then
                        curWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsDoubleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsLooseFrame Then
                        curWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsLooseFrame
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsStandardRoundTop Then
                        curWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsStandardRoundTop
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a rectangle with visible "No Glass"; no loose frame is needed.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsDoubleHungTransom Then
                        curWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsDoubleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative: any shape with visible "No Glass", provided IsStandardRoundTop
            ' holds.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsDoubleHungTransom Then
                        curWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsDoubleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsStandardRoundTop Then
                        curWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsStandardRoundTop
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 5 result: the LatitudeDHTInsDeduct amount is added to Base Price.
            If blnConditionSatisfied Then
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundHeightFirst, _
                                         "LatitudeDHTInsDeduct", 0)
                dLookupResult = dNewValue
                ' Reads Base Price as it stands, after any earlier addition for this window, so
                ' the additions accumulate.
                dNewValue += curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dNewValue)
                ' Logs rule 5 with "+" and its own constant.
                AddPricingHistory("Base Price", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "+", 86277, dLookupResult, False)
            End If

            ' Rule 6, first alternative: a rectangular, series 32, non-oversized window with
            ' visible insulated glass. It also needs no loose glass, IsSingleHungTransom true and
            ' no KVWPocketReplacement.
            blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseGlass Then
                    curWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseGlass = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_IsLooseGlass
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsSingleHungTransom Then
                    curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: any shape with visible insulated glass, with IsStandardRoundTop
            ' added as a requirement.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsLooseGlass Then
                        curWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_IsLooseGlass
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSingleHungTransom Then
                        curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsStandardRoundTop Then
                        curWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsStandardRoundTop
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a rectangle whose visible glass answer is "Single Glazed",
            ' otherwise the same as the first. No other rule here tests this glass answer.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsLooseGlass Then
                        curWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_IsLooseGlass
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSingleHungTransom Then
                        curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 6 result: Insulated Glass Deduct is set to the LatitudeSHTInsDeduct amount,
            ' replacing any value rule 2 or rule 4 wrote for this window.
            If blnConditionSatisfied Then
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundHeightFirst, _
                                         "LatitudeSHTInsDeduct", 0)
                dLookupResult = dNewValue
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                ' Logs rule 6 with "=", since the modifier was replaced.
                AddPricingHistory("Insulated Glass Deduct", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "=", 86278, dLookupResult, False)
            End If

            ' Rule 7 mirrors rule 5 for single hung transoms. It has four alternatives pairing
            ' either a loose frame or visible "No Glass" with either a rectangular shape or the
            ' IsStandardRoundTop condition, and every alternative excludes KVWPocketReplacement.
            blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsLooseFrame Then
                    curWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsLooseFrame = False
                End If
                blnConditionSatisfied = curWinInfo.CF_IsLooseFrame
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_IsSingleHungTransom Then
                    curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
            End If
            If blnConditionSatisfied Then
                If curWinInfo.CFNotSet_KVWPocketReplacement Then
                    curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: any shape with a loose frame, with IsStandardRoundTop required
            ' instead of the rectangle.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsLooseFrame Then
                        curWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsLooseFrame
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSingleHungTransom Then
                        curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsStandardRoundTop Then
                        curWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsStandardRoundTop
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a rectangle with visible "No Glass" and IsSingleHungTransom; no
            ' loose frame is needed.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iShape = WindowTypes.Rectangle AndAlso curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSingleHungTransom Then
                        curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative: any shape with visible "No Glass", needing both
            ' IsSingleHungTransom and IsStandardRoundTop.
            If Not (blnConditionSatisfied) Then
                blnConditionSatisfied = (curWinInfo.iSeriesID = 32 AndAlso curWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                blnConditionSatisfied = blnConditionSatisfied AndAlso curWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWinInfo.Q23_Glass_Glass)
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsSingleHungTransom Then
                        curWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsSingleHungTransom
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_IsStandardRoundTop Then
                        curWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnConditionSatisfied = curWinInfo.CF_IsStandardRoundTop
                End If
                If blnConditionSatisfied Then
                    If curWinInfo.CFNotSet_KVWPocketReplacement Then
                        curWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    blnConditionSatisfied = Not curWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 7 result: the LatitudeSHTInsDeduct amount is added to Base Price. This is the
            ' last change made to this window before the loop moves on.
            If blnConditionSatisfied Then
                dNewValue = DimensionalLookup(curPriceMod.ContainingUnit, _
                                         Nothing, _
                                         DimensionSets.WidthXHeight, _
                                         False, _
                                         WeltaRia.Data.RoundFirst.RoundHeightFirst, _
                                         "LatitudeSHTInsDeduct", 0)
                dLookupResult = dNewValue
                ' Adds onto a Base Price that rules 3 and 5 may already have raised for this
                ' window.
                dNewValue += curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dNewValue)
                ' Logs rule 7 with "+", the new total and the raw lookup amount.
                AddPricingHistory("Base Price", dNewValue, k, -1, CType(-1, SubUnitTypes), -1, "+", 86279, dLookupResult, False)
            End If
        Next k
    End Sub

End Class
