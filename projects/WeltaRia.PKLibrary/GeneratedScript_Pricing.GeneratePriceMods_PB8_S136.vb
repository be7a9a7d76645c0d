' Writes the glass-level price mods for every glass sub-unit of every window. Which mods apply
' depends on cached custom conditions, question answers and series numbers. For each window the
' code takes its price-mod container and walks the glass sub-units in index order, pairing each
' with the glass info record at the same position. It then runs eleven mod blocks in a fixed
' order: some add a custom value onto the running "Glass" total, and the rest overwrite a named
' mod with a custom value. Each write is logged through AddPricingHistory with its operator and
' before amount. Condition results are cached on the glass info objects, so each condition is
' evaluated at most once per glass and every later block reuses it.
Option Strict Off
Option Explicit On

Imports WeltaRia

' *******************************************************************************
' ***  ADD CUSTOM Return statements to PriceMods that you work with in here   ***
' *******************************************************************************
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The pricing reads the window count, the window, grille-app, glass and window-set arrays, and
    ''' the inherited m_lUnitPriceMods and m_iPriceBookID. m_lUnitPriceMods, lWinInfos and lGaInfos
    ''' must each hold at least iWindowCount entries; a count of zero writes nothing.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S136(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' *** Price Mod Variable Declarations ****************************************
        Dim oWindow As WindowInfo_PB8
        ' Glass sub-unit container of the current window. Every Get/SetPriceModValue call and
        ' every condition or value parameter below targets it.
        Dim oParentSubUnit As PriceModContainer
        ' Amount being written. Because it is Single, the sum of a custom value and a stored total
        ' is computed and stored at single precision.
        Dim dHold As Single
        ' Amount of the step alone. For "+" mods it is the custom value before the stored total is
        ' added; for "=" mods it equals the written value. It is passed to AddPricingHistory next
        ' to the result.
        Dim dBefore As Single

        ' *** Window Level ***********************************************************
        Dim oWindowSubUnit As PriceModContainer

        ' *** Sub Unit Types *********************************************************
        Dim oGlass As GlassInfo_PB8
        Dim oGrilleApp As GrilleAppInfo_PB8
        ' Result of each mod's condition chain. It is reassigned at the start of every block, so
        ' one block's outcome never carries into the next.
        Dim bHold As Boolean

        Dim WSInfo As WindowSetInfo_PB8 = Nothing

        ' *** Start Info ************************************************************

        For iWin As Integer = 0 To iWindowCount - 1

          ' Per-window container of sub-unit price-mod lists, taken at the same index as lWinInfos
          ' and lGaInfos.
          oWindowSubUnit = m_lUnitPriceMods(iWin)
          oWindow = lWinInfos(iWin)


            ' Grille-app record for this window. Only the custom spacer mod below reads it.
            oGrilleApp = lGaInfos(iWin)
            For iWinSet As Integer = 0 To iWindowsetCount - 1
                If (lWsInfos(iWinSet).windowSet.Windows.Contains(oWindow.oWindow)) Then
                    WSInfo = lWsInfos(iWinSet)
                    Exit For
                End If
            Next

            ' The count comes from the container's glass list, not from lGlassInfos, so
            ' lGlassInfos(iWin) must have at least that many entries. A window with no glass
            ' sub-units skips every mod below.
            For iGlass As Integer = 0 To oWindowSubUnit.lSubUnits(SubUnitTypes.Glass).Count - 1
                ' The same container entry is used for every condition, value and write of this
                ' glass.
                oParentSubUnit = oWindowSubUnit.lSubUnits(SubUnitTypes.Glass)(iGlass)

                ' Glass info paired with the container entry by position. Its CF_ fields hold
                ' cached condition results, and its CFNotSet_ flags mark which are still
                ' unevaluated.
                oGlass = lGlassInfos(iWin)(iGlass)

                ' *** Glass Mod (212780 ) *****************************************************************

                If oGlass.CFNotSet_IsCGIMyQ Then
                    ' Lazy cache: CustomCondition runs only while the not-set flag is true.
                    ' Clearing the flag afterwards makes every later check on this glass read
                    ' CF_IsCGIMyQ instead of calling again. Every condition in this method is
                    ' guarded the same way.
                    oGlass.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsCGIMyQ = False
                End If
                ' The new-glass add-on applies when any of five chains holds. Each chain needs
                ' IsCGIMyQ false and RunNewGlass true, plus one of: complete unit, loose sash,
                ' loose combination, loose glass without new K door panels, or stand-alone
                ' component parts glass. The chains run in that order and the first true one skips
                ' the rest, so conditions needed only by later chains may stay unevaluated.
                bHold = Not oGlass.CF_IsCGIMyQ
                If bHold Then
                    If oGlass.CFNotSet_IsCompleteUnit Then
                        oGlass.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsCompleteUnit = False
                    End If
                    bHold = oGlass.CF_IsCompleteUnit
                End If
                If bHold Then
                    If oGlass.CFNotSet_RunNewGlass Then
                        oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_RunNewGlass = False
                    End If
                    ' Example: IsCGIMyQ false, complete unit true and RunNewGlass false leave
                    ' bHold false, so the loose-sash chain runs next. It reuses the cached
                    ' IsCGIMyQ and RunNewGlass values without new calls.
                    bHold = oGlass.CF_RunNewGlass
                End If
                If Not bHold Then
                    ' The guard here is always false, because IsCGIMyQ was evaluated
                    ' unconditionally at the start of the first chain. The value comes from the
                    ' cache.
                    If oGlass.CFNotSet_IsCGIMyQ Then
                        oGlass.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsCGIMyQ = False
                    End If
                    bHold = Not oGlass.CF_IsCGIMyQ
                    If bHold Then
                        If oGlass.CFNotSet_IsLooseSash Then
                            oGlass.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_IsLooseSash = False
                        End If
                        ' Loose sash only counts while IsCGIMyQ is false; a true IsCGIMyQ fails
                        ' this chain before IsLooseSash is evaluated.
                        bHold = oGlass.CF_IsLooseSash
                    End If
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = oGlass.CF_RunNewGlass
                    End If
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsCGIMyQ Then
                        oGlass.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsCGIMyQ = False
                    End If
                    bHold = Not oGlass.CF_IsCGIMyQ
                    If bHold Then
                        If oGlass.CFNotSet_IsLooseCombination Then
                            oGlass.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_IsLooseCombination = False
                        End If
                        bHold = oGlass.CF_IsLooseCombination
                    End If
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = oGlass.CF_RunNewGlass
                    End If
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsCGIMyQ Then
                        oGlass.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsCGIMyQ = False
                    End If
                    bHold = Not oGlass.CF_IsCGIMyQ
                    If bHold Then
                        If oGlass.CFNotSet_IsLooseGlass Then
                            oGlass.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_IsLooseGlass = False
                        End If
                        bHold = oGlass.CF_IsLooseGlass
                    End If
                    If bHold Then
                        If oGlass.CFNotSet_IsNewKDoorPanels Then
                            oGlass.CF_IsNewKDoorPanels = CustomCondition("IsNewKDoorPanels", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_IsNewKDoorPanels = False
                        End If
                        ' Negated, so this chain needs IsNewKDoorPanels to be false before
                        ' RunNewGlass is consulted.
                        bHold = Not oGlass.CF_IsNewKDoorPanels
                    End If
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = oGlass.CF_RunNewGlass
                    End If
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsCGIMyQ Then
                        oGlass.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsCGIMyQ = False
                    End If
                    bHold = Not oGlass.CF_IsCGIMyQ
                    If bHold Then
                        If oGlass.CFNotSet_IsStandAloneComponentPartsGlass Then
                            oGlass.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_IsStandAloneComponentPartsGlass = False
                        End If
                        ' Last chain: if it fails too, bHold stays false and the new-glass price
                        ' is not added for this glass.
                        bHold = oGlass.CF_IsStandAloneComponentPartsGlass
                    End If
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = oGlass.CF_RunNewGlass
                    End If
                End If

                ' Additive mod: the new-glass price is added to whatever Glass already holds, so
                ' another run over the same container would add it again. With Glass at 120 and a
                ' custom value of 35, dBefore is 35 and Glass becomes 155. History then logs 155
                ' with operator "+" and before amount 35.
                If bHold Then
                    dHold = CustomValue("ReturnNewGlassPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    dHold += oParentSubUnit.GetPriceModValue("Glass")
                    oParentSubUnit.SetPriceModValue("Glass", dHold)
                    ' Arguments are the mod name, the new value, the window and glass indices with
                    ' SubUnitTypes.Glass, the operator, a number distinct for each of the twelve
                    ' writes in this method (87614 to 87625 in block order), and the before
                    ' amount.
                    AddPricingHistory("Glass", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "+", 87614, dBefore, False)
                End If
                ' *** ValueMod (212781 & 212779 ) *****************************************************************

                If oGlass.CFNotSet_IsCompleteUnit Then
                    oGlass.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsCompleteUnit = False
                End If
                ' The standard glass price applies to complete unit, loose sash or loose
                ' combination glass when RunNewGlass is false. Every chain of the new-glass mod
                ' needed RunNewGlass true, and the cache fixes that value per glass. So at most
                ' one of these two Glass additions happens for any glass.
                bHold = oGlass.CF_IsCompleteUnit
                If bHold Then
                    If oGlass.CFNotSet_RunNewGlass Then
                        oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_RunNewGlass = False
                    End If
                    ' Negated: a glass marked to run new glass fails this chain even when it is a
                    ' complete unit.
                    bHold = Not oGlass.CF_RunNewGlass
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseSash Then
                        oGlass.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseSash = False
                    End If
                    ' Second chain, tried only when the complete-unit chain failed: loose sash
                    ' with RunNewGlass false.
                    bHold = oGlass.CF_IsLooseSash
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = Not oGlass.CF_RunNewGlass
                    End If
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseCombination Then
                        oGlass.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseCombination = False
                    End If
                    ' Third chain: loose combination with RunNewGlass false. When it fails, no
                    ' standard glass price is added.
                    bHold = oGlass.CF_IsLooseCombination
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = Not oGlass.CF_RunNewGlass
                    End If
                End If

                ' Two additions in sequence. The deduct is read after the glass price has been
                ' stored, so it lands on the updated total. Starting from Glass 0, a price of 100
                ' and a deduct of -15 give 100 then 85, with two history rows whose before amounts
                ' are 100 and -15.
                If bHold Then
                    dHold = CustomValue("ReturnGlassPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    dHold += oParentSubUnit.GetPriceModValue("Glass")
                    oParentSubUnit.SetPriceModValue("Glass", dHold)
                    AddPricingHistory("Glass", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "+", 87615, dBefore, False)

                    ' Same read-add-store pattern as above; its history row gets its own number,
                    ' 87616.
                    dHold = CustomValue("ReturnGlassPriceDeduct", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    dHold += oParentSubUnit.GetPriceModValue("Glass")
                    oParentSubUnit.SetPriceModValue("Glass", dHold)
                    AddPricingHistory("Glass", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "+", 87616, dBefore, False)
                End If
                ' *** ValueMod (212783 & 212782 ) *****************************************************************

                If oGlass.CFNotSet_IsCompleteUnit Then
                    oGlass.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsCompleteUnit = False
                End If
                ' Plain OR with no RunNewGlass test: complete unit, loose sash, loose combination,
                ' loose glass or stand-alone component parts glass. Evaluation stops at the first
                ' true one.
                bHold = oGlass.CF_IsCompleteUnit
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseSash Then
                        oGlass.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseSash = False
                    End If
                    bHold = oGlass.CF_IsLooseSash
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseCombination Then
                        oGlass.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseCombination = False
                    End If
                    bHold = oGlass.CF_IsLooseCombination
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseGlass Then
                        oGlass.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseGlass = False
                    End If
                    bHold = oGlass.CF_IsLooseGlass
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsStandAloneComponentPartsGlass Then
                        oGlass.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsStandAloneComponentPartsGlass = False
                    End If
                    ' Last alternative of the OR; if it is false, Custom Glass Type is left
                    ' untouched.
                    bHold = oGlass.CF_IsStandAloneComponentPartsGlass
                End If

                If bHold Then
                    dHold = CustomValue("ReturnCustomGlassTypeAddonPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    ' Overwrite mod: SetPriceModValue replaces any earlier Custom Glass Type
                    ' value, so dBefore equals dHold and history records operator "=".
                    oParentSubUnit.SetPriceModValue("Custom Glass Type", dHold)
                    AddPricingHistory("Custom Glass Type", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87617, dBefore, False)
                End If
                ' *** ValueMod (212786 & 212787 ) *****************************************************************

                If oGlass.CFNotSet_IsCompleteUnit Then
                    oGlass.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsCompleteUnit = False
                End If
                ' Ship Glass Loose uses only the first two conditions of that OR: complete unit or
                ' loose sash. Both are already cached, so no new CustomCondition call happens
                ' here.
                bHold = oGlass.CF_IsCompleteUnit
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseSash Then
                        oGlass.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseSash = False
                    End If
                    bHold = oGlass.CF_IsLooseSash
                End If

                If bHold Then
                    dHold = CustomValue("ReturnShipGlassLooseAddonPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    ' Overwritten, not added. A glass that fails the condition keeps whatever Ship
                    ' Glass Loose value it already had.
                    oParentSubUnit.SetPriceModValue("Ship Glass Loose", dHold)
                    AddPricingHistory("Ship Glass Loose", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87618, dBefore, False)
                End If
                ' *** ValueMod (212784 & 212785 ) *****************************************************************

                If oGlass.CFNotSet_IsCompleteUnit Then
                    oGlass.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsCompleteUnit = False
                End If
                ' Same five-way OR in the same order as the Custom Glass Type mod. It stops at the
                ' same place and reads only cached values, so this chain makes no new
                ' CustomCondition calls.
                bHold = oGlass.CF_IsCompleteUnit
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseSash Then
                        oGlass.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseSash = False
                    End If
                    bHold = oGlass.CF_IsLooseSash
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseCombination Then
                        oGlass.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseCombination = False
                    End If
                    bHold = oGlass.CF_IsLooseCombination
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsLooseGlass Then
                        oGlass.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseGlass = False
                    End If
                    bHold = oGlass.CF_IsLooseGlass
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsStandAloneComponentPartsGlass Then
                        oGlass.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsStandAloneComponentPartsGlass = False
                    End If
                    bHold = oGlass.CF_IsStandAloneComponentPartsGlass
                End If

                If bHold Then
                    dHold = CustomValue("ReturnMilenixQuotedCostPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    ' Custom Glass is overwritten under exactly the same applicability as Custom
                    ' Glass Type, using the value from ReturnMilenixQuotedCostPrice.
                    oParentSubUnit.SetPriceModValue("Custom Glass", dHold)
                    AddPricingHistory("Custom Glass", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87619, dBefore, False)
                End If
                ' *** ValueMod (212676 & 212677 ) *****************************************************************

                If oGlass.CFNotSet_IsLooseGlass Then
                    oGlass.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsLooseGlass = False
                End If
                ' The base price applies to loose glass without new K door panels, or to
                ' stand-alone component parts glass. Both cases also need RunNewGlass false.
                bHold = oGlass.CF_IsLooseGlass
                If bHold Then
                    If oGlass.CFNotSet_IsNewKDoorPanels Then
                        oGlass.CF_IsNewKDoorPanels = CustomCondition("IsNewKDoorPanels", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsNewKDoorPanels = False
                    End If
                    bHold = Not oGlass.CF_IsNewKDoorPanels
                End If
                If bHold Then
                    If oGlass.CFNotSet_RunNewGlass Then
                        oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_RunNewGlass = False
                    End If
                    ' When RunNewGlass is true this fails, and the stand-alone chain below fails
                    ' on the same cached value. So Glass Base Price is not written here for such a
                    ' glass.
                    bHold = Not oGlass.CF_RunNewGlass
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsStandAloneComponentPartsGlass Then
                        oGlass.CF_IsStandAloneComponentPartsGlass = CustomCondition("IsStandAloneComponentPartsGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsStandAloneComponentPartsGlass = False
                    End If
                    ' Reached when the loose-glass chain failed, whether because the glass is not
                    ' loose, has new K door panels, or runs new glass.
                    bHold = oGlass.CF_IsStandAloneComponentPartsGlass
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = Not oGlass.CF_RunNewGlass
                    End If
                End If

                If bHold Then
                    dHold = CustomValue("ReturnGlassBasePrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    ' Overwrite mod; the before amount equals the written base price.
                    oParentSubUnit.SetPriceModValue("Glass Base Price", dHold)
                    AddPricingHistory("Glass Base Price", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87620, dBefore, False)
                End If
                ' *** ValueMod (212693 & 212692 ) *****************************************************************

                bHold = oGlass.iSeriesID = 37 AndAlso (oGlass.QV195_Glass_LaminateColorGlassTintAnswer <> "Clear" AndAlso IsVisible(oGlass.Q195_Glass_LaminateColorGlassTint)) OrElse oGlass.iSeriesID = 32 AndAlso (oGlass.QV195_Glass_LaminateColorGlassTintAnswer <> "Clear" AndAlso IsVisible(oGlass.Q195_Glass_LaminateColorGlassTint))

                ' The expression above groups as (series 37 with a visible laminate tint answer
                ' other than "Clear") or (series 32 with the same), because AndAlso binds tighter
                ' than OrElse. The answer comparison is case-sensitive under the default binary
                ' Option Compare, and a hidden tint question blocks the mod whatever its answer.
                If bHold Then
                    dHold = CustomValue("ReturnGlassLaminateColorPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    ' This adds onto Glass after any new-glass or standard-glass additions above,
                    ' so its history row shows the running total including them.
                    dHold += oParentSubUnit.GetPriceModValue("Glass")
                    oParentSubUnit.SetPriceModValue("Glass", dHold)
                    AddPricingHistory("Glass", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "+", 87621, dBefore, False)
                End If
                ' *** ValueMod (212701 & 212702 ) *****************************************************************

                bHold = True

                ' bHold is set True just above, so the logo value is written for every glass
                ' sub-unit and replaces any earlier value.
                If bHold Then
                    dHold = CustomValue("ReturnGlassLogoBugPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    ' VB strings have no escapes, so the key is exactly "Glass Logo \ Bug" with a
                    ' literal backslash.
                    oParentSubUnit.SetPriceModValue("Glass Logo \ Bug", dHold)
                    AddPricingHistory("Glass Logo \ Bug", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87622, dBefore, False)
                End If
                ' *** ValueMod (212698 & 212699 ) *****************************************************************

                If oGlass.CFNotSet_IsLooseSash Then
                    oGlass.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_IsLooseSash = False
                End If
                ' The spacer price applies to loose sash or complete unit glass whose RunNewGlass
                ' is false. The loose-sash chain is tried first here, the reverse of the order the
                ' earlier mods use.
                bHold = oGlass.CF_IsLooseSash
                If bHold Then
                    If oGlass.CFNotSet_RunNewGlass Then
                        oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_RunNewGlass = False
                    End If
                    bHold = Not oGlass.CF_RunNewGlass
                End If
                If Not bHold Then
                    If oGlass.CFNotSet_IsCompleteUnit Then
                        oGlass.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsCompleteUnit = False
                    End If
                    ' Reached when the loose-sash chain failed; complete unit glass still needs
                    ' RunNewGlass false.
                    bHold = oGlass.CF_IsCompleteUnit
                    If bHold Then
                        If oGlass.CFNotSet_RunNewGlass Then
                            oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                            oGlass.CFNotSet_RunNewGlass = False
                        End If
                        bHold = Not oGlass.CF_RunNewGlass
                    End If
                End If

                If bHold Then
                    ' Overwrite mod: Glass Spacer is replaced, not accumulated.
                    dHold = CustomValue("ReturnGlassSpacerPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    oParentSubUnit.SetPriceModValue("Glass Spacer", dHold)
                    AddPricingHistory("Glass Spacer", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87623, dBefore, False)
                End If
                ' *** ValueMod (212703 & 212704 ) *****************************************************************

                bHold = oGlass.QV196_Glass_GlassSpacerAnswer = "Custom" AndAlso IsVisible(oGlass.Q196_Glass_GlassSpacer)
                ' Custom spacer also needs the grille-app iGAI not to equal 20. Not binds looser
                ' than =, so this reads Not (iGAI = 20).
                bHold = bHold AndAlso Not oGrilleApp.iGAI = 20
                If bHold Then
                    If oGlass.CFNotSet_UnitNotAvailableWithGlass Then
                        oGlass.CF_UnitNotAvailableWithGlass = CustomCondition("UnitNotAvailableWithGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_UnitNotAvailableWithGlass = False
                    End If
                    ' The remaining steps need the unit to be available with this glass, the glass
                    ' to be an insulated glass unit, and the glass not to be triple glazed. Any
                    ' false step ends the chain.
                    bHold = Not oGlass.CF_UnitNotAvailableWithGlass
                End If
                If bHold Then
                    If oGlass.CFNotSet_InsulatedGlassUnit Then
                        oGlass.CF_InsulatedGlassUnit = CustomCondition("InsulatedGlassUnit", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_InsulatedGlassUnit = False
                    End If
                    ' Insulated glass is required; a false result skips the triple-glazed check
                    ' and the write.
                    bHold = oGlass.CF_InsulatedGlassUnit
                End If
                If bHold Then
                    If oGlass.CFNotSet_IsTripleGlazed Then
                        oGlass.CF_IsTripleGlazed = CustomCondition("IsTripleGlazed", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                        oGlass.CFNotSet_IsTripleGlazed = False
                    End If
                    bHold = Not oGlass.CF_IsTripleGlazed
                End If

                If bHold Then
                    ' Only reached when the spacer answer is "Custom" and visible and every
                    ' condition above passed. Otherwise Custom Glass Spacer keeps its earlier
                    ' value.
                    dHold = CustomValue("ReturnCustomGlassSpacerAddonPrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    oParentSubUnit.SetPriceModValue("Custom Glass Spacer", dHold)
                    AddPricingHistory("Custom Glass Spacer", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87624, dBefore, False)
                End If
                ' *** ValueMod (212523 & 212524 ) *****************************************************************

                If oGlass.CFNotSet_RunNewGlass Then
                    oGlass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oParentSubUnit, m_iPriceBookID))
                    oGlass.CFNotSet_RunNewGlass = False
                End If
                ' Preserve is written for every glass whose cached RunNewGlass is false. For most
                ' glasses this reads the cache, since earlier blocks usually evaluated RunNewGlass
                ' already.
                bHold = Not oGlass.CF_RunNewGlass

                If bHold Then
                    ' Last mod for this glass. The loop then moves on to the next glass sub-unit
                    ' of the same window, and afterwards to the next window.
                    dHold = CustomValue("ReturnPreservePrice", New CustomPricingValueParam(oParentSubUnit, m_iPriceBookID))
                    dBefore = dHold
                    oParentSubUnit.SetPriceModValue("Preserve", dHold)
                    AddPricingHistory("Preserve", dHold, iWin, iGlass, SubUnitTypes.Glass, -1, "=", 87625, dBefore, False)
                End If

            Next
        Next

    End Sub
End Class
