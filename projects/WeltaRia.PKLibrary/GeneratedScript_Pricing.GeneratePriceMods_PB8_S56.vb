' For every window of the unit, checks six pricing rules for a non-standard screen. For each rule
' that holds, it looks up a price attribute, writes it under the "Non-Standard Screen Size" price
' mod of that window's PriceModContainer and logs a pricing-history entry carrying the rule's
' number. Each rule first tests plain answers on the WindowInfo_PB8 (custom-sizing code, nominal
' size, screen choice, question visibility) and then a chain of named custom conditions. Those
' conditions are computed on first need through CustomCondition and cached on the window in paired
' CF_ and CFNotSet_ fields, so a condition used by several rules is computed at most once per
' window and the result stays on the window object. Windows, price mods and grille infos are read
' by the same index, so m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least
' iWindowCount entries.
Partial Public Class GeneratedScript_Pricing
	Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' Works window by window and returns nothing. Its results are the values set on
    ''' m_lUnitPriceMods entries, the AddPricingHistory records and the CF_ and CFNotSet_ fields it
    ''' fills on each WindowInfo_PB8. Within one window the six rules run in a fixed order, and each
    ''' starts from a freshly assigned bHasMod, so one rule's outcome affects another only through
    ''' the shared condition cache. With iWindowCount of zero or less the loop body never runs and
    ''' nothing is written.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S56(ByVal iWindowCount AS Integer, ByVal iMullCount AS Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())

        ' Lookup key for the current rule: rule one keys on the Pricing Lookup answer (DV16), and
        ' the other five key on the UnitType answer (DV39).
        Dim sUnitTypeAnswer As String
        ' Passed as the fourth lookup argument, matching the empty "" slot in each DM formula
        ' comment.
        Dim sEmpty As String
        ' Item name for the lookup; rule one uses a different spelling from rules two to six.
        Dim sItem As String
        ' Holds the Single returned by LookupPricingAttr; the same value goes to the price mod
        ' and, through dReturnVal, to the history entry.
        Dim dAttrValue As Single
        Dim dReturnVal As Single
        Dim oGaInfo As GrilleAppInfo_PB8

        ' Set to Nothing once and not per window, so when no window set contains the current
        ' window it keeps the set found for an earlier window.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
        Dim oWinInfo As WindowInfo_PB8
        Dim i As Integer
        Dim j As Integer
        ' Shared result flag. Every rule reassigns it at its start rather than combining it with
        ' the previous rule's value, so one rule's result never carries into the next rule's base
        ' test.
        Dim bHasMod As Boolean
        ' Price mod container of the current window; every rule that holds writes into it.
        Dim oPmod As PriceModContainer
        ' Windows are visited by position i, which also selects the price mod container, the
        ' window info and the grille info, so those collections must line up index for index.
        For i = 0 To iWindowCount - 1
            ' Every condition check and price mod below for this window goes through oPmod, which
            ' is also handed to each CustomCondition call.
            oPmod = m_lUnitPriceMods.Item(i)
            oWinInfo = lWinInfos(i)
            'DV16 = the value of decision variable Pricing Lookup
            'DF62 = the value of formula variable Grille Application
            oGaInfo = lGaInfos(i)
            ' Linear search for the first window set whose Windows collection contains this
            ' window's oWindow. Exit For stops at the first match, so if a window appears in two
            ' sets the lower index wins.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next
            ' Rule one (87220), branch for custom-sizing code 2. The model must be none of Magnum,
            ' Old World Classic or Majesta. Because each model test is joined with IsVisible on
            ' the model question, a hidden model question makes the rule fail whatever the answer
            ' is.
            bHasMod = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            ' The repeated IsVisible call gives the same answer each time; the line only adds the
            ' second excluded model name to the conjunction.
            bHasMod = bHasMod AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bHasMod = bHasMod AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            ' An "Oversized" nominal size excludes every branch of all six rules.
            bHasMod = bHasMod AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' Rules one to five need the screen answer to be exactly "Screen" on a visible screen
            ' question. Rule six needs "Oak Wrap Screen" instead, so rule six never applies to the
            ' same window as any of the first five.
            bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Each custom condition follows one pattern. If its CFNotSet_ flag is still true, it
            ' is evaluated once through CustomCondition, the result is stored in the CF_ field and
            ' the flag is cleared. Later checks anywhere in this method read the stored value
            ' without calling CustomCondition again.
            If bHasMod Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    ' The condition receives this window's price mod container and the current
                    ' price book id, and its Boolean result is kept on the window info.
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Rule one needs every one of its six conditions to be false. The chain stops at
                ' the first true one, because each later step runs only while bHasMod is still
                ' true, so the remaining conditions stay unevaluated and uncached for now.
                bHasMod = Not oWinInfo.CF_IsExteriorDoor
            End If
            ' Example: a code-2 window that is an exterior door gets IsExteriorDoor computed as
            ' true and bHasMod set to false. The French casement, awning, sliding door, radius and
            ' vinyl checks below are then skipped, and later rules compute those conditions if
            ' they need them.
            If bHasMod Then
                If oWinInfo.CFNotSet_IsFrenchCasement Then
                    oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                ' Negated, as are all six conditions of rule one; a French casement is left to
                ' rules two and three.
                bHasMod = Not oWinInfo.CF_IsFrenchCasement
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                ' Awnings priced as pictures are excluded from rule one.
                bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' Sliding doors are excluded here, in addition to exterior doors above.
                bHasMod = Not oWinInfo.CF_IsSlidingDoor
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                ' Special radius units are excluded from rule one but not from rules two to five.
                bHasMod = Not oWinInfo.CF_IsSpecialRadius
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl is checked last in rule one's chain, so it is cached here only when the
                ' five conditions above were all false.
                bHasMod = Not oWinInfo.CF_IsVinyl
            End If
            ' Fallback for custom-sizing code 3, run only when the branch above left bHasMod
            ' false. Since iCustomSizing holds one value, only the branch whose code matches can
            ' succeed. The other branches fail at their first test without calling any condition,
            ' because AndAlso short-circuits.
            If Not bHasMod Then
                bHasMod = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bHasMod = bHasMod AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bHasMod = bHasMod AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                ' Same nominal-size and screen requirements as the code-2 branch; only the code
                ' differs.
                bHasMod = bHasMod AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    ' When the window's code is 3, the code-2 branch stopped at its first test, so
                    ' this is usually where the condition is first computed unless an earlier rule
                    ' or caller cleared the flag.
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsExteriorDoor
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsFrenchCasement
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsSlidingDoor
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsSpecialRadius
                End If
                ' Same six conditions in the same order as the code-2 branch, all required to be
                ' false.
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bHasMod Then
                ' Branch for code 4. The three model names are tested in a different order than
                ' above, which does not change the result because all tests are joined with
                ' AndAlso.
                bHasMod = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bHasMod = bHasMod AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bHasMod = bHasMod AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bHasMod = bHasMod AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                ' Condition chain identical to the two branches above; a change to rule one's
                ' conditions must be made in all three branches to keep them in step.
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsExteriorDoor
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsFrenchCasement
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsSlidingDoor
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsSpecialRadius
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Reached only when one branch passed all its tests. Example: code 4, a model other
            ' than the three named, a non-Oversized size, a visible "Screen" answer and all six
            ' conditions false. The code-2 and code-3 branches fail at their first test, the
            ' code-4 branch passes, and the lookup below runs.
            If bHasMod Then
                ' Keyed on the Pricing Lookup answer (DV16), unlike the other five rules.
                sUnitTypeAnswer = oWinInfo.QV16_Unit_PricingLookupAnswer
                ' Reset on each rule that holds, although the value never changes.
                sEmpty = String.Empty
                ' This item name has no trailing period. Rules two to six use the name with a
                ' trailing period, so their lookups use a different item string.
                sItem = "Non-Std Screen - Window 2017"
                'DM87220 = LOOKUP("Non-Std Screen - Window 2017"*"0"*DV16*""*"")
                dAttrValue = CType(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sItem, "0", sUnitTypeAnswer, sEmpty, m_iPriceBookID)
                ' Set to the same value as dAttrValue, so both numeric history fields carry the
                ' looked-up number.
                dReturnVal = dAttrValue
                ' Every rule writes under this same price mod name, so when several rules hold for
                ' one window the container receives several SetPriceModValue calls, in rule order.
                oPmod.SetPriceModValue("Non-Standard Screen Size", dAttrValue)
                ' The history entry carries the window index i, three -1 values, the "=" operator
                ' and 87220, the number from the DM label above, which ties the entry to this
                ' rule.
                AddPricingHistory("Non-Standard Screen Size", dAttrValue, i, -1, -1, -1, "=", 87220, dReturnVal, False)
            End If
            'DV39 = the value of decision variable UnitType
            bHasMod = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Rule two (87221), code-2 branch. The base test above keeps the screen and
            ' nominal-size requirements but has no model restriction, and here IsFrenchCasement
            ' must be true.
            If bHasMod Then
                If oWinInfo.CFNotSet_IsFrenchCasement Then
                    oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                ' No Not here: unlike rule one, the condition must hold.
                bHasMod = oWinInfo.CF_IsFrenchCasement
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                    oWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                End If
                ' Also needs IsFrenchCSpricedAsCS to be true. Rule three needs it false and reads
                ' the same cached value, so rules two and three never both apply to one window.
                ' Rule one needs IsFrenchCasement false, so it excludes both of them.
                bHasMod = oWinInfo.CF_IsFrenchCSpricedAsCS
            End If
            If Not bHasMod Then
                ' Only this code-3 branch of rule two tests frame height. DV27_FrameHeightValue
                ' must be neither 66 nor 72 and the frame-height question must be visible, so a
                ' hidden frame-height question makes the branch fail.
                bHasMod = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
                bHasMod = bHasMod AndAlso oWinInfo.DV27_FrameHeightValue <> 72 AndAlso IsVisible(oWinInfo.D27_FrameHeightFree)
                bHasMod = bHasMod AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    ' Same French casement requirement as the code-2 branch.
                    bHasMod = oWinInfo.CF_IsFrenchCasement
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        oWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bHasMod = oWinInfo.CF_IsFrenchCSpricedAsCS
                End If
            End If
            If Not bHasMod Then
                ' The code-4 branch has no frame-height test. Instead, after the two French
                ' checks, it needs IsOversizedAwnPricedAsPicture and IsOversizedCsPricedAsPicture
                ' to be false.
                bHasMod = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsFrenchCasement
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        oWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bHasMod = oWinInfo.CF_IsFrenchCSpricedAsCS
                End If
                ' The sense switches here: the two French conditions must be true, while the two
                ' oversized priced-as-picture conditions must be false.
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    ' May be the first computation of IsOversizedCsPricedAsPicture for this
                    ' window, since rule one never checks it.
                    bHasMod = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
            End If
            If bHasMod Then
                ' Rules two to six key the lookup on the UnitType answer (DV39).
                sUnitTypeAnswer = oWinInfo.QV39_Unit_UnitTypeAnswer
                sEmpty = String.Empty
                sItem = "Non-Std Screen - Window 2017."
                'DM87221 = LOOKUP("Non-Std Screen - Window 2017."*"0"*DV39*""*"")
                dAttrValue = CType(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sItem, "0", sUnitTypeAnswer, sEmpty, m_iPriceBookID)
                dReturnVal = dAttrValue
                ' Same price mod name as rule one. Because rule one and rule two exclude each
                ' other, at most one of these two writes for a window.
                oPmod.SetPriceModValue("Non-Standard Screen Size", dAttrValue)
                ' History number 87221 matches the DM label above.
                AddPricingHistory("Non-Standard Screen Size", dAttrValue, i, -1, -1, -1, "=", 87221, dReturnVal, False)
            End If
            ' Rule three (87222): same base tests as rule two's code-2 branch, but needs French
            ' casement true and priced-as-CS false. Example: a code-3 French casement not priced
            ' as CS, with frame height 60. Rule two's code-3 branch computes both conditions and
            ' ends false. Here the code-2 branch fails at its first test, and the code-3 branch
            ' reads both cached values without calling CustomCondition and passes.
            bHasMod = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bHasMod Then
                If oWinInfo.CFNotSet_IsFrenchCasement Then
                    oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                bHasMod = oWinInfo.CF_IsFrenchCasement
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                    oWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                End If
                ' Negated, in contrast to rule two.
                bHasMod = Not oWinInfo.CF_IsFrenchCSpricedAsCS
            End If
            If Not bHasMod Then
                ' Unlike rule two, the code-3 branch here has no frame-height test, so heights of
                ' 66 or 72 still qualify.
                bHasMod = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsFrenchCasement
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        oWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsFrenchCSpricedAsCS
                End If
            End If
            If Not bHasMod Then
                ' The code-4 branch has no oversized priced-as-picture checks, unlike rule two's
                ' code-4 branch.
                bHasMod = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsFrenchCasement
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        oWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsFrenchCSpricedAsCS
                End If
            End If
            ' Same lookup item and key as rules two, four, five and six; only the history number
            ' differs.
            If bHasMod Then
                sUnitTypeAnswer = oWinInfo.QV39_Unit_UnitTypeAnswer
                sEmpty = String.Empty
                sItem = "Non-Std Screen - Window 2017."
                'DM87222 = LOOKUP("Non-Std Screen - Window 2017."*"0"*DV39*""*"")
                dAttrValue = CType(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sItem, "0", sUnitTypeAnswer, sEmpty, m_iPriceBookID)
                dReturnVal = dAttrValue
                oPmod.SetPriceModValue("Non-Standard Screen Size", dAttrValue)
                ' History number 87222 matches the DM label above.
                AddPricingHistory("Non-Standard Screen Size", dAttrValue, i, -1, -1, -1, "=", 87222, dReturnVal, False)
            End If
            ' Rule four (87223): needs IsVinyl false and IsInswingCasement true. It has no model
            ' or French-casement test, so it can hold for the same window as rule one, which also
            ' requires IsVinyl false.
            bHasMod = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bHasMod Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl may already be cached from rule one if that rule's chain reached its
                ' last check.
                bHasMod = Not oWinInfo.CF_IsVinyl
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsInswingCasement Then
                    oWinInfo.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsInswingCasement = False
                End If
                ' Must be true; with the vinyl check this is the whole condition chain for rule
                ' four.
                bHasMod = oWinInfo.CF_IsInswingCasement
            End If
            If Not bHasMod Then
                ' The code-3 and code-4 branches repeat the code-2 chain exactly, with only the
                ' sizing code changed.
                bHasMod = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsVinyl
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsInswingCasement Then
                        oWinInfo.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsInswingCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsInswingCasement
                End If
            End If
            If Not bHasMod Then
                bHasMod = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsVinyl
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsInswingCasement Then
                        oWinInfo.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsInswingCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsInswingCasement
                End If
            End If
            ' Reached when any of the three branches passed; the lookup is the same for all of
            ' them.
            If bHasMod Then
                sUnitTypeAnswer = oWinInfo.QV39_Unit_UnitTypeAnswer
                sEmpty = String.Empty
                sItem = "Non-Std Screen - Window 2017."
                'DM87223 = LOOKUP("Non-Std Screen - Window 2017."*"0"*DV39*""*"")
                dAttrValue = CType(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sItem, "0", sUnitTypeAnswer, sEmpty, m_iPriceBookID)
                dReturnVal = dAttrValue
                oPmod.SetPriceModValue("Non-Standard Screen Size", dAttrValue)
                ' History number 87223 matches the DM label above.
                AddPricingHistory("Non-Standard Screen Size", dAttrValue, i, -1, -1, -1, "=", 87223, dReturnVal, False)
            End If
            ' Rule five (87224): same shape as rule four, with IsInswingFrenchCasement in place of
            ' IsInswingCasement.
            bHasMod = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bHasMod Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bHasMod = Not oWinInfo.CF_IsVinyl
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsInswingFrenchCasement Then
                    oWinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsInswingFrenchCasement = False
                End If
                ' The first use of IsInswingFrenchCasement in this method, so on this window's
                ' first pass CustomCondition is called here.
                bHasMod = oWinInfo.CF_IsInswingFrenchCasement
            End If
            If Not bHasMod Then
                ' Code-3 fallback, reading the cached IsVinyl and IsInswingFrenchCasement values
                ' when the code-2 branch computed them.
                bHasMod = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsVinyl
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsInswingFrenchCasement Then
                        oWinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsInswingFrenchCasement
                End If
            End If
            If Not bHasMod Then
                bHasMod = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsVinyl
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsInswingFrenchCasement Then
                        oWinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bHasMod = oWinInfo.CF_IsInswingFrenchCasement
                End If
            End If
            ' Can write a second value for the same window if rule four also held.
            If bHasMod Then
                sUnitTypeAnswer = oWinInfo.QV39_Unit_UnitTypeAnswer
                sEmpty = String.Empty
                sItem = "Non-Std Screen - Window 2017."
                'DM87224 = LOOKUP("Non-Std Screen - Window 2017."*"0"*DV39*""*"")
                dAttrValue = CType(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sItem, "0", sUnitTypeAnswer, sEmpty, m_iPriceBookID)
                dReturnVal = dAttrValue
                oPmod.SetPriceModValue("Non-Standard Screen Size", dAttrValue)
                ' History number 87224 matches the DM label above.
                AddPricingHistory("Non-Standard Screen Size", dAttrValue, i, -1, -1, -1, "=", 87224, dReturnVal, False)
            End If
            ' Rule six (87225) requires the screen answer "Oak Wrap Screen". Its three conditions
            ' must all be false: IsOversizedAwnPricedAsPicture, IsOversizedCsPricedAsPicture and
            ' IsSpecialRadius.
            bHasMod = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Oak Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bHasMod Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                ' Cached values from rules one or two are reused here if those rules reached this
                ' condition.
                bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bHasMod = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            If bHasMod Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                ' Special radius excludes rule six, as it does rule one.
                bHasMod = Not oWinInfo.CF_IsSpecialRadius
            End If
            If Not bHasMod Then
                ' Code-3 fallback with the same three negated conditions as the code-2 branch.
                bHasMod = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Oak Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            If Not bHasMod Then
                ' Code-4 fallback; unlike several earlier rules, all three branches of rule six
                ' test exactly the same conditions.
                bHasMod = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bHasMod = bHasMod AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Oak Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bHasMod Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPmod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bHasMod = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Uses the same lookup item and DV39 key as rules two to five, even though the screen
            ' answer differs.
            If bHasMod Then
                sUnitTypeAnswer = oWinInfo.QV39_Unit_UnitTypeAnswer
                sEmpty = String.Empty
                sItem = "Non-Std Screen - Window 2017."
                'DM87225 = LOOKUP("Non-Std Screen - Window 2017."*"0"*DV39*""*"")
                dAttrValue = CType(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sItem, "0", sUnitTypeAnswer, sEmpty, m_iPriceBookID)
                dReturnVal = dAttrValue
                oPmod.SetPriceModValue("Non-Standard Screen Size", dAttrValue)
                ' History number 87225 matches the DM label above. This is the last rule for the
                ' window; the next iteration moves to window i + 1 with its own container and
                ' window info.
                AddPricingHistory("Non-Standard Screen Size", dAttrValue, i, -1, -1, -1, "=", 87225, dReturnVal, False)
            End If
        Next
    End Sub

End Class
