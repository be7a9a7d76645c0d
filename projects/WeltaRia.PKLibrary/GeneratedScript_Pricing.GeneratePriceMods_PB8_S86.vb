' Adds sill price amounts to each window's price modifier container in m_lUnitPriceMods when the
' window matches one of two rule families. For every window index the code tests the door
' operation, the wrap's door sill answer and the jamb depth, each gated on IsVisible, then a
' sequence of named CustomCondition checks whose results are cached on the WindowInfo_PB8 object
' through paired CF_ and CFNotSet_ fields. A match in the first family adds the "XD Oak Sill 1Wide
' 2017" lookup amount to the window's "Sill" value, and a match in the second adds the "XD Oak
' Sill 2Wide 2017" amount. Each addition is logged through AddPricingHistory, and because the
' families are evaluated separately, one window can receive both additions.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Code -- Do Not Modify"

    ''' <summary>
    ''' Walks windows 0 through iWindowCount - 1 and uses the same index i into m_lUnitPriceMods,
    ''' lWinInfos and lGaInfos, so those three must line up by window and each hold at least
    ''' iWindowCount entries. With iWindowCount of 0 the loop body never runs and nothing is
    ''' changed. Results are written back into the shared price mod containers rather than returned,
    ''' and the cached custom condition flags on each WindowInfo_PB8 are updated as a side effect. A
    ''' later reader of the same window info therefore sees the conditions this method evaluated.
    ''' </summary>
    <JitInPKCachingAttribute()> Private Sub GeneratePriceMods_PB8_S86(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' f2 is the running value written back to "Sill", and f keeps the bare lookup amount so
        ' that the history entry can record both the new total and the increment.
        Dim f2, f As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        Dim sPricingLookupAnswer As String
        Dim sDirection As String
        Dim sDescription As String
        Dim bReturn As Boolean
        Dim oMod As PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        ' Declared outside the For loop, so it is not reset between windows. The loop below
        ' assigns it only when a matching window set is found.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing

        ' Each window is handled independently. The only state carried between iterations is the
        ' shared containers and whatever the CustomCondition calls read or change.
        For i As Integer = 0 To iWindowCount - 1 Step 1
            ' oMod is the container that receives the added "Sill" amount. It is also passed into
            ' every CustomCondition call for this window, so the custom conditions see this
            ' window's modifiers as they stand at that moment.
            oMod = m_lUnitPriceMods(i)
            oWinInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            ' Linear scan for the first window set whose Windows collection contains this window.
            ' Exit While stops at the first hit, so if a window appeared in two sets, the lower
            ' index wins.
            Dim j As Integer = 0
            While j < iWindowsetCount
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit While
                End If
                j = j + 1
            End While

            ' First alternative of the 1Wide rule. Each clause uses AndAlso, so IsVisible is only
            ' called when the answer string already matches, and a mismatch on operation skips the
            ' sill and depth tests entirely. The string comparisons are exact, so case or spacing
            ' differences do not match.
            bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
            bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            ' Strictly greater than 4.5625, so a jamb depth of exactly 4.5625 fails this test.
            ' 4.5625 is representable exactly as a Single, so the boundary is not blurred by
            ' rounding.
            bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
            If bReturn Then
                ' Caching pattern used for every custom condition. While the CFNotSet_ flag is
                ' True, the condition is computed by CustomCondition and stored in the CF_ field,
                ' and the flag is then cleared. Every later check of the same condition on this
                ' window, in this rule or the next, reuses the stored value instead of calling
                ' again.
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    ' Only reached when every earlier test in this alternative passed. A window
                    ' that fails the cheap string and depth tests never triggers the custom
                    ' condition call here.
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' The cached value decides the alternative. Once bReturn is False, the remaining
                ' If bReturn blocks are skipped, so later conditions in this chain are not
                ' evaluated or cached.
                bReturn = oWinInfo.CF_IsComponentPartsSillOnly
            End If
            If bReturn Then
                ' If IsExteriorDoor was already computed by an earlier alternative for this
                ' window, this block is skipped and only the stored result is read.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bReturn = oWinInfo.CF_IsExteriorDoor
            End If
            If bReturn Then
                If oWinInfo.CFNotSet_IsOneWide Then
                    oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOneWide = False
                End If
                bReturn = oWinInfo.CF_IsOneWide
            End If
            ' TurnedOff is required only in the Outswing alternatives. The Inswing alternatives
            ' that follow end after their width check.
            If bReturn Then
                If oWinInfo.CFNotSet_TurnedOff Then
                    oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_TurnedOff = False
                End If
                bReturn = oWinInfo.CF_TurnedOff
            End If
            ' Each If Not bReturn block is tried only when every earlier alternative failed, so
            ' the alternatives act as an OR. Evaluation stops at the first one that passes, which
            ' also means later alternatives never trigger their custom condition calls for that
            ' window.
            If Not bReturn Then
                ' Inswing with an "Oak - Edge Glue" sill, the same depth threshold, and the
                ' sill-only, exterior-door and one-wide conditions.
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsOneWide Then
                        oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOneWide = False
                    End If
                    bReturn = oWinInfo.CF_IsOneWide
                End If
            End If
            ' Inswing with a "Mahogany - No Edge Glue" sill. Otherwise identical to the previous
            ' alternative, and it still leads to the same Oak sill lookup description.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsOneWide Then
                        oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOneWide = False
                    End If
                    bReturn = oWinInfo.CF_IsOneWide
                End If
            End If
            ' Inswing with a "Mahogany - Edge Glue" sill, completing the one-wide Inswing
            ' alternatives.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsOneWide Then
                        oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOneWide = False
                    End If
                    bReturn = oWinInfo.CF_IsOneWide
                End If
            End If
            ' Repeats the first alternative's Outswing, Oak and depth tests but swaps IsOneWide
            ' for IsThreeWide. A three-wide window that meets the other conditions therefore also
            ' reaches the 1Wide lookup below.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                ' IsThreeWide has its own CF_ and CFNotSet_ pair, independent of IsOneWide, so
                ' both may end up cached on the same window.
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_TurnedOff Then
                        oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_TurnedOff = False
                    End If
                    bReturn = oWinInfo.CF_TurnedOff
                End If
            End If
            ' Three-wide counterparts of the Inswing alternatives follow, each with the sill-only,
            ' exterior-door and three-wide conditions and no TurnedOff check.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
            End If
            ' Three-wide Inswing with a "Mahogany - No Edge Glue" sill.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
            End If
            ' Three-wide Inswing with a "Mahogany - Edge Glue" sill. This is the last alternative
            ' of the 1Wide rule.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bReturn = oWinInfo.CF_IsComponentPartsSillOnly
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
            End If
            ' bReturn is True here only if one of the seven preceding alternatives passed.
            If bReturn Then
                ' The window's pricing lookup answer is used as the lookup key, and the direction
                ' is left empty for this lookup.
                sPricingLookupAnswer = oWinInfo.QV16_Unit_PricingLookupAnswer
                sDirection = String.Empty
                sDescription = "XD Oak Sill 1Wide 2017"
                ' Fetches the amount for this sill description in the current price book,
                ' identified by m_iPriceBookID.
                f2 = DataAccess.LookupPricingAttr(sDescription, "0", sPricingLookupAnswer, sDirection, m_iPriceBookID)
                ' Keeps the bare lookup amount before it is added to the existing value.
                f = f2
                ' Adds to, rather than replaces, whatever "Sill" already holds. For example, an
                ' existing Sill of 10 and a lookup of 25 give f = 25 and f2 = 35.
                f2 = f2 + oMod.GetPriceModValue("Sill")
                ' Writes the new total back, so a later addition to "Sill" for this window builds
                ' on it.
                oMod.SetPriceModValue("Sill", f2)
                ' Logs the new total f2 and the increment f against window index i, with the
                ' operator "+" and the literal 86954. This separates this entry from the 2Wide
                ' entry, which passes 86955. In the example above, 35 and 25 are recorded.
                AddPricingHistory("Sill", f2, i, -1, -1, -1, "+", 86954, f, False)
            End If

            ' Start of the 2Wide rule. bReturn is recomputed from scratch here, so the outcome of
            ' the 1Wide rule does not carry over. Any custom condition cached above is reused
            ' instead of being called again.
            bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
            bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
            ' This rule drops the sill-only condition and checks IsExteriorDoor first.
            If bReturn Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bReturn = oWinInfo.CF_IsExteriorDoor
            End If
            If bReturn Then
                ' IsSubUnitIncludedFrame is required in every alternative of this rule and in none
                ' of the 1Wide alternatives.
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bReturn Then
                ' The first group of alternatives requires IsTwoWide. The later group switches to
                ' IsThreeWide, as the 1Wide rule did with IsOneWide.
                If oWinInfo.CFNotSet_IsTwoWide Then
                    oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsTwoWide = False
                End If
                bReturn = oWinInfo.CF_IsTwoWide
            End If
            ' As in the 1Wide rule, TurnedOff is checked only for the Outswing alternatives.
            If bReturn Then
                If oWinInfo.CFNotSet_TurnedOff Then
                    oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_TurnedOff = False
                End If
                bReturn = oWinInfo.CF_TurnedOff
            End If
            ' Inswing with an "Oak - Edge Glue" sill and the two-wide conditions. The order of
            ' alternatives differs from the 1Wide rule, with "Mahogany - Edge Glue" tried before
            ' "Mahogany - No Edge Glue", but the outcome does not depend on that order.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bReturn = oWinInfo.CF_IsTwoWide
                End If
            End If
            ' Inswing with a "Mahogany - Edge Glue" sill in the two-wide group.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bReturn = oWinInfo.CF_IsTwoWide
                End If
            End If
            ' Inswing with a "Mahogany - No Edge Glue" sill, closing the two-wide group.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bReturn = oWinInfo.CF_IsTwoWide
                End If
            End If
            ' Outswing and Oak again, now with IsThreeWide in place of IsTwoWide, followed by
            ' TurnedOff. A three-wide window passing this alternative, with the sill-only
            ' condition as well, can also have matched the 1Wide rule and so receive both
            ' additions.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                ' Reads the same IsThreeWide cache used by the 1Wide rule. If that rule already
                ' evaluated it for this window, no new CustomCondition call is made.
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_TurnedOff Then
                        oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_TurnedOff = False
                    End If
                    bReturn = oWinInfo.CF_TurnedOff
                End If
            End If
            ' Three-wide Inswing with an "Oak - Edge Glue" sill.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
            End If
            ' Three-wide Inswing with a "Mahogany - Edge Glue" sill.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
            End If
            ' Three-wide Inswing with a "Mahogany - No Edge Glue" sill. This is the last
            ' alternative of the 2Wide rule.
            If Not bReturn Then
                bReturn = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
                bReturn = bReturn AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                bReturn = bReturn AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                If bReturn Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bReturn = oWinInfo.CF_IsExteriorDoor
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bReturn = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bReturn Then
                    If oWinInfo.CFNotSet_IsThreeWide Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bReturn = oWinInfo.CF_IsThreeWide
                End If
            End If
            ' Reached with True only if one of the eight 2Wide alternatives passed.
            If bReturn Then
                sPricingLookupAnswer = oWinInfo.QV16_Unit_PricingLookupAnswer
                sDirection = String.Empty
                ' Same lookup pattern as the 1Wide addition but with a different description. Both
                ' additions accumulate into the one "Sill" entry of the same container.
                sDescription = "XD Oak Sill 2Wide 2017"
                ' If the 1Wide addition already ran for this window, the value read below already
                ' includes that amount. For example, 35 plus a lookup of 12 gives 47.
                f2 = DataAccess.LookupPricingAttr(sDescription, "0", sPricingLookupAnswer, sDirection, m_iPriceBookID)
                f = f2
                f2 = f2 + oMod.GetPriceModValue("Sill")
                oMod.SetPriceModValue("Sill", f2)
                ' Logs the 2Wide addition with the literal 86955 and the bare lookup amount f, so
                ' the two contributions stay distinguishable in the history even though they share
                ' the "Sill" total.
                AddPricingHistory("Sill", f2, i, -1, -1, -1, "+", 86955, f, False)
            End If
        Next
    End Sub

#End Region

End Class
