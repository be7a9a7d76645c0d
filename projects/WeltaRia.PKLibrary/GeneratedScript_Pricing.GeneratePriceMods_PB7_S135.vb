' Computes the glass price modifiers for each of the first iWindowCount windows against the
' current price book (m_iPriceBookID), as one part of the partial pricing class. For each window
' it walks that window's glass price-mod containers in step with the matching GlassInfo_PB7
' objects and runs a fixed sequence of rules, each built from named CustomCondition checks or from
' question answers. When a rule holds, it fetches a named CustomValue and either adds it into the
' shared Glass modifier or overwrites a modifier of its own. It then logs the change through
' AddPricingHistory with the window and sub-unit indices. Condition answers are cached on the
' GlassInfo_PB7 object through paired CFNotSet_ and CF_ fields, so later rules reuse the first
' answer, and the rule order fixes both what makes up the Glass total and the order of history
' entries.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ZALDETIA.Debug
Imports WeltaRia.Base.Functions
Imports WeltaRia.Lists

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Prices the glass sub-units of the first iWindowCount windows. m_lUnitPriceMods, lWinInfos
    ''' and lGaInfos are all read with the same index i, and lGlassInfos(i) with the same index j as
    ''' the window's glass sub-unit list, so these collections must be parallel and long enough. A
    ''' shorter one raises an index error partway through, after earlier sub-units have already been
    ''' written. With iWindowCount zero or negative, nothing is changed.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S135(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())

        ' lValOrig carries the value being written; for additive steps lValPrev keeps the custom
        ' value from before the existing modifier is added, so history gets both the new total and
        ' the increment. Both are Single, and with Option Strict Off the result of CustomValue is
        ' converted into them implicitly.
        Dim lValPrev, lValOrig As Single
        Dim oGAInfo As GrilleAppInfo_PB7
        Dim oMod As PriceModContainer
        ' bResult is shared by every rule below; each rule rebuilds it starting with a plain
        ' assignment, so no rule inherits the previous rule's outcome.
        Dim bResult As Boolean
        Dim oUnitMod As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB7
        Dim oWindowSetInfo As WindowSetInfo_PB7 = Nothing

        ' Index i selects the window's unit price-mod container, its WindowInfo_PB7 and its
        ' lGaInfos entry, and it is passed to AddPricingHistory so each entry records which window
        ' it belongs to.
        For i As Integer = 0 To iWindowCount - 1
            oUnitMod = m_lUnitPriceMods(i)
            oWindowInfo = lWinInfos(i)
            oGAInfo = lGaInfos(i)

            'Find Window Set if applicable
            For j As Integer = 0 To iWindowsetCount - 1
                ' Scans the sets in order and stops at the first whose Windows collection contains
                ' this window's oWindow, so a window listed in two sets is matched to the earlier
                ' one.
                If lWsInfos(j).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Each glass price-mod container j is paired with lGlassInfos(i)(j); the loop bound
            ' comes from the container list, so the window's glass info array needs at least that
            ' many entries. j is also the sub-unit index logged with SubUnitTypes.Glass.
            For j As Integer = 0 To oUnitMod.lSubUnits(SubUnitTypes.Glass).Count() - 1
                oMod = oUnitMod.lSubUnits(SubUnitTypes.Glass)(j)
                Dim oGlassInfo As GlassInfo_PB7 = lGlassInfos(i)(j)

                ' Lazy condition cache: while the CFNotSet_ flag is True, the named condition is
                ' asked of CustomCondition with this container and price book, the answer is
                ' stored in the matching CF_ field and the flag is cleared. Every later check of
                ' the same condition in this method reads the stored answer, so it reflects the
                ' container as it was when first asked, before any later step changed it.
                If oGlassInfo.CFNotSet_IsCGIMyQ Then
                    oGlassInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsCGIMyQ = False
                End If
                ' First rule: five alternatives are tried in turn, each needing CGIMyQ false, its
                ' own condition true and RunNewGlass true. The If Not bResult blocks make this an
                ' OrElse, so later alternatives are skipped once one succeeds. If CGIMyQ is true,
                ' every alternative fails at its first test and none of the other conditions is
                ' evaluated by this rule.
                bResult = Not oGlassInfo.CF_IsCGIMyQ
                If bResult Then
                    If oGlassInfo.CFNotSet_IsCompleteUnit Then
                        oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bResult = oGlassInfo.CF_IsCompleteUnit
                End If
                If bResult Then
                    If oGlassInfo.CFNotSet_RunNewGlass Then
                        oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_RunNewGlass = False
                    End If
                    bResult = oGlassInfo.CF_RunNewGlass
                End If
                ' Second alternative, loose sash. The CGIMyQ flag was always cleared by the first
                ' alternative, so this block only rereads the cached answer.
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsCGIMyQ Then
                        oGlassInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsCGIMyQ = False
                    End If
                    bResult = Not oGlassInfo.CF_IsCGIMyQ
                    If bResult Then
                        If oGlassInfo.CFNotSet_IsLooseSash Then
                            oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_IsLooseSash = False
                        End If
                        bResult = oGlassInfo.CF_IsLooseSash
                    End If
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = oGlassInfo.CF_RunNewGlass
                    End If
                End If
                ' Third alternative, loose combination, with the same CGIMyQ and RunNewGlass
                ' requirements.
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsCGIMyQ Then
                        oGlassInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsCGIMyQ = False
                    End If
                    bResult = Not oGlassInfo.CF_IsCGIMyQ
                    If bResult Then
                        If oGlassInfo.CFNotSet_IsLooseCombination Then
                            oGlassInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_IsLooseCombination = False
                        End If
                        bResult = oGlassInfo.CF_IsLooseCombination
                    End If
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = oGlassInfo.CF_RunNewGlass
                    End If
                End If
                ' Fourth alternative adds a negated condition: loose glass counts only when
                ' IsNewKDoorPanels is false. Example: CGIMyQ false, IsLooseGlass true and
                ' IsNewKDoorPanels true give False here and fall through to the stand-alone
                ' component parts test.
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsCGIMyQ Then
                        oGlassInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsCGIMyQ = False
                    End If
                    bResult = Not oGlassInfo.CF_IsCGIMyQ
                    If bResult Then
                        If oGlassInfo.CFNotSet_IsLooseGlass Then
                            oGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_IsLooseGlass = False
                        End If
                        bResult = oGlassInfo.CF_IsLooseGlass
                    End If
                    If bResult Then
                        If oGlassInfo.CFNotSet_IsNewKDoorPanels Then
                            oGlassInfo.CF_IsNewKDoorPanels = CustomCondition("IsNewKDoorPanels", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_IsNewKDoorPanels = False
                        End If
                        bResult = Not oGlassInfo.CF_IsNewKDoorPanels
                    End If
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = oGlassInfo.CF_RunNewGlass
                    End If
                End If
                ' Fifth alternative, stand-alone component parts glass; if it also fails, bResult
                ' stays False and no new-glass price is added.
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsCGIMyQ Then
                        oGlassInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsCGIMyQ = False
                    End If
                    bResult = Not oGlassInfo.CF_IsCGIMyQ
                    If bResult Then
                        If oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass Then
                            oGlassInfo.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass = False
                        End If
                        bResult = oGlassInfo.CF_IsStandAloneComponentPartsGlass
                    End If
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = oGlassInfo.CF_RunNewGlass
                    End If
                End If
                ' Additive step: the new-glass custom value is added on top of whatever Glass
                ' already holds. Example: Glass at 120 and a returned value of 35 store 155, and
                ' history records 155 as the value, 35 as lValPrev and "+" as the operation. The
                ' trailing number passed differs for each step in this method.
                If bResult Then
                    lValOrig = CustomValue("ReturnNewGlassPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    lValOrig = lValOrig + oMod.GetPriceModValue("Glass")
                    oMod.SetPriceModValue("Glass", lValOrig)
                    AddPricingHistory("Glass", lValOrig, i, j, SubUnitTypes.Glass, -1, "+", 86359, lValPrev, False)
                End If

                ' Second rule: complete unit, loose sash or loose combination, each only when
                ' RunNewGlass is false. Because RunNewGlass is cached and the first rule needed it
                ' true, the two rules never both fire for one sub-unit: Glass gets either the
                ' new-glass value or the glass price plus deduct.
                If oGlassInfo.CFNotSet_IsCompleteUnit Then
                    oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsCompleteUnit = False
                End If
                bResult = oGlassInfo.CF_IsCompleteUnit
                If bResult Then
                    If oGlassInfo.CFNotSet_RunNewGlass Then
                        oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_RunNewGlass = False
                    End If
                    bResult = Not oGlassInfo.CF_RunNewGlass
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseSash Then
                        oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseSash = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseSash
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = Not oGlassInfo.CF_RunNewGlass
                    End If
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseCombination Then
                        oGlassInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseCombination
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = Not oGlassInfo.CF_RunNewGlass
                    End If
                End If
                ' Both custom values are added into Glass in sequence, each with its own history
                ' entry; the second CustomPricingValueParam is built after the first sum has been
                ' stored in oMod.
                If bResult Then
                    lValOrig = CustomValue("ReturnGlassPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    lValOrig = lValOrig + oMod.GetPriceModValue("Glass")
                    oMod.SetPriceModValue("Glass", lValOrig)
                    AddPricingHistory("Glass", lValOrig, i, j, SubUnitTypes.Glass, -1, "+", 86360, lValPrev, False)
                    ' Example: Glass at 0 and a glass price of 80 give 80; a deduct value of -15
                    ' then gives 65, logged with -15 as lValPrev.
                    lValOrig = CustomValue("ReturnGlassPriceDeduct", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    lValOrig = lValOrig + oMod.GetPriceModValue("Glass")
                    oMod.SetPriceModValue("Glass", lValOrig)
                    AddPricingHistory("Glass", lValOrig, i, j, SubUnitTypes.Glass, -1, "+", 86361, lValPrev, False)
                End If

                ' Third rule: any one of complete unit, loose sash, loose combination, loose glass
                ' or stand-alone component parts glass, with CGIMyQ and RunNewGlass playing no
                ' part. The chain stops at the first true answer, so later conditions are not
                ' evaluated by this rule.
                If oGlassInfo.CFNotSet_IsCompleteUnit Then
                    oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsCompleteUnit = False
                End If
                bResult = oGlassInfo.CF_IsCompleteUnit
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseSash Then
                        oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseSash = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseSash
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseCombination Then
                        oGlassInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseCombination
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseGlass Then
                        oGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseGlass
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass Then
                        oGlassInfo.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass = False
                    End If
                    bResult = oGlassInfo.CF_IsStandAloneComponentPartsGlass
                End If
                If bResult Then
                    lValOrig = CustomValue("ReturnCustomGlassTypeAddonPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    ' Assignment step: the custom value replaces the Custom Glass Type modifier
                    ' rather than adding to it, and history logs "=" with the same value as both
                    ' value and lValPrev.
                    oMod.SetPriceModValue("Custom Glass Type", lValOrig)
                    AddPricingHistory("Custom Glass Type", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86362, lValPrev, False)
                End If

                ' Fourth rule: only complete unit or loose sash qualify for the ship-loose
                ' modifier; loose combination, loose glass and stand-alone parts do not.
                If oGlassInfo.CFNotSet_IsCompleteUnit Then
                    oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsCompleteUnit = False
                End If
                bResult = oGlassInfo.CF_IsCompleteUnit
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseSash Then
                        oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseSash = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseSash
                End If
                If bResult Then
                    lValOrig = CustomValue("ReturnShipGlassLooseAddonPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    oMod.SetPriceModValue("Ship Glass Loose", lValOrig)
                    AddPricingHistory("Ship Glass Loose", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86363, lValPrev, False)
                End If

                ' Fifth rule repeats the five-way test of the third rule against the same cached
                ' answers, so Custom Glass is set exactly when Custom Glass Type was.
                If oGlassInfo.CFNotSet_IsCompleteUnit Then
                    oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsCompleteUnit = False
                End If
                bResult = oGlassInfo.CF_IsCompleteUnit
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseSash Then
                        oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseSash = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseSash
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseCombination Then
                        oGlassInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseCombination
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsLooseGlass Then
                        oGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bResult = oGlassInfo.CF_IsLooseGlass
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass Then
                        oGlassInfo.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass = False
                    End If
                    bResult = oGlassInfo.CF_IsStandAloneComponentPartsGlass
                End If
                If bResult Then
                    lValOrig = CustomValue("ReturnMilenixQuotedCostPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    ' The quoted-cost value is assigned to Custom Glass, not added, so a rerun of
                    ' this step yields the same modifier.
                    oMod.SetPriceModValue("Custom Glass", lValOrig)
                    AddPricingHistory("Custom Glass", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86364, lValPrev, False)
                End If

                ' Sixth rule: loose glass that is not IsNewKDoorPanels, or stand-alone component
                ' parts glass, in either case only when RunNewGlass is false. Example:
                ' IsLooseGlass true, IsNewKDoorPanels false and RunNewGlass false set Glass Base
                ' Price; the same glass with RunNewGlass true falls to the stand-alone test, which
                ' also needs RunNewGlass false and so fails.
                If oGlassInfo.CFNotSet_IsLooseGlass Then
                    oGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsLooseGlass = False
                End If
                bResult = oGlassInfo.CF_IsLooseGlass
                If bResult Then
                    If oGlassInfo.CFNotSet_IsNewKDoorPanels Then
                        oGlassInfo.CF_IsNewKDoorPanels = CustomCondition("IsNewKDoorPanels", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsNewKDoorPanels = False
                    End If
                    bResult = Not oGlassInfo.CF_IsNewKDoorPanels
                End If
                If bResult Then
                    If oGlassInfo.CFNotSet_RunNewGlass Then
                        oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_RunNewGlass = False
                    End If
                    bResult = Not oGlassInfo.CF_RunNewGlass
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass Then
                        oGlassInfo.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsStandAloneComponentPartsGlass = False
                    End If
                    bResult = oGlassInfo.CF_IsStandAloneComponentPartsGlass
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = Not oGlassInfo.CF_RunNewGlass
                    End If
                End If
                If bResult Then
                    lValOrig = CustomValue("ReturnGlassBasePrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    oMod.SetPriceModValue("Glass Base Price", lValOrig)
                    AddPricingHistory("Glass Base Price", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86365, lValPrev, False)
                End If

                ' Laminate colour rule reads question answers directly rather than cached
                ' conditions: series 37 or 32, a tint answer other than the literal "Clear", and
                ' the tint question visible. The two bracketed halves differ only in the series
                ' number.
                bResult = ((oGlassInfo.iSeriesID = 37 AndAlso oGlassInfo.QV195_Glass_LaminateColorGlassTintAnswer <> "Clear" AndAlso IsVisible(oGlassInfo.Q195_Glass_LaminateColorGlassTint)) OrElse (oGlassInfo.iSeriesID = 32 AndAlso oGlassInfo.QV195_Glass_LaminateColorGlassTintAnswer <> "Clear" AndAlso IsVisible(oGlassInfo.Q195_Glass_LaminateColorGlassTint)))
                If bResult Then
                    ' This value is added into Glass after the first two rules have made their
                    ' contributions, so it stacks on either the new-glass total or the
                    ' price-plus-deduct total.
                    lValOrig = CustomValue("ReturnGlassLaminateColorPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    lValOrig = lValOrig + oMod.GetPriceModValue("Glass")
                    oMod.SetPriceModValue("Glass", lValOrig)
                    AddPricingHistory("Glass", lValOrig, i, j, SubUnitTypes.Glass, -1, "+", 86366, lValPrev, False)
                End If

                ' Unconditional rule: every glass sub-unit has Glass Logo \ Bug overwritten with
                ' the custom value, whatever that value is.
                bResult = (True)
                If bResult Then
                    lValOrig = CustomValue("ReturnGlassLogoBugPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    ' VB strings have no escape sequences, so the backslash and the spaces around
                    ' it are literal characters of the modifier name.
                    oMod.SetPriceModValue("Glass Logo \ Bug", lValOrig)
                    AddPricingHistory("Glass Logo \ Bug", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86367, lValPrev, False)
                End If

                ' Spacer rule: loose sash or complete unit, each only when RunNewGlass is false;
                ' the sash test comes first, so the complete-unit alternative is reached only when
                ' the sash alternative fails.
                If oGlassInfo.CFNotSet_IsLooseSash Then
                    oGlassInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_IsLooseSash = False
                End If
                bResult = oGlassInfo.CF_IsLooseSash
                If bResult Then
                    If oGlassInfo.CFNotSet_RunNewGlass Then
                        oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_RunNewGlass = False
                    End If
                    bResult = Not oGlassInfo.CF_RunNewGlass
                End If
                If Not bResult Then
                    If oGlassInfo.CFNotSet_IsCompleteUnit Then
                        oGlassInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bResult = oGlassInfo.CF_IsCompleteUnit
                    If bResult Then
                        If oGlassInfo.CFNotSet_RunNewGlass Then
                            oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                            oGlassInfo.CFNotSet_RunNewGlass = False
                        End If
                        bResult = Not oGlassInfo.CF_RunNewGlass
                    End If
                End If
                If bResult Then
                    lValOrig = CustomValue("ReturnGlassSpacerPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    oMod.SetPriceModValue("Glass Spacer", lValOrig)
                    AddPricingHistory("Glass Spacer", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86368, lValPrev, False)
                End If

                ' Custom spacer rule: the spacer answer must be the literal "Custom" with the
                ' spacer question visible, and the window's lGaInfos entry must not have iGAI
                ' equal to 20. Only then are three cached conditions consulted in order, requiring
                ' UnitNotAvailableWithGlass false, InsulatedGlassUnit true and IsTripleGlazed
                ' false.
                bResult = (oGlassInfo.QV196_Glass_GlassSpacerAnswer = "Custom" AndAlso IsVisible(oGlassInfo.Q196_Glass_GlassSpacer))
                ' oGAInfo belongs to the window, not the sub-unit, so this test gives the same
                ' answer for every glass sub-unit of window i.
                bResult = (bResult AndAlso oGAInfo.iGAI <> 20)
                If bResult Then
                    If oGlassInfo.CFNotSet_UnitNotAvailableWithGlass Then
                        oGlassInfo.CF_UnitNotAvailableWithGlass = CustomCondition("UnitNotAvailableWithGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_UnitNotAvailableWithGlass = False
                    End If
                    bResult = Not oGlassInfo.CF_UnitNotAvailableWithGlass
                End If
                If bResult Then
                    If oGlassInfo.CFNotSet_InsulatedGlassUnit Then
                        oGlassInfo.CF_InsulatedGlassUnit = CustomCondition("InsulatedGlassUnit", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_InsulatedGlassUnit = False
                    End If
                    bResult = oGlassInfo.CF_InsulatedGlassUnit
                End If
                If bResult Then
                    If oGlassInfo.CFNotSet_IsTripleGlazed Then
                        oGlassInfo.CF_IsTripleGlazed = CustomCondition("IsTripleGlazed", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oGlassInfo.CFNotSet_IsTripleGlazed = False
                    End If
                    bResult = Not oGlassInfo.CF_IsTripleGlazed
                End If
                If bResult Then
                    lValOrig = CustomValue("ReturnCustomGlassSpacerAddonPrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    oMod.SetPriceModValue("Custom Glass Spacer", lValOrig)
                    AddPricingHistory("Custom Glass Spacer", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86369, lValPrev, False)
                End If

                ' Last rule: Preserve is set whenever RunNewGlass is false, independent of every
                ' other condition in this method.
                If oGlassInfo.CFNotSet_RunNewGlass Then
                    oGlassInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oGlassInfo.CFNotSet_RunNewGlass = False
                End If
                bResult = Not oGlassInfo.CF_RunNewGlass
                If bResult Then
                    lValOrig = CustomValue("ReturnPreservePrice", New CustomPricingValueParam(oMod, m_iPriceBookID))
                    lValPrev = lValOrig
                    oMod.SetPriceModValue("Preserve", lValOrig)
                    AddPricingHistory("Preserve", lValOrig, i, j, SubUnitTypes.Glass, -1, "=", 86370, lValPrev, False)
                End If
            Next j
        Next i
    End Sub


End Class
