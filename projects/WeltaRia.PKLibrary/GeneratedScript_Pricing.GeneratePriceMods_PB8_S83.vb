' Adds to or replaces the "Sill" price modifier for each unit from index 0 to iWindowCount minus
' one by running six independent rules in a fixed order. Each rule tests frame width, the unit's
' operation answer, and the door sill and jamb depth answers from wrapProps, plus named custom
' conditions, then looks up an amount and either adds it to Sill or overwrites Sill with it. Each
' custom condition is evaluated at most once per unit and cached on winInfo through paired
' CFNotSet_ and CF_ fields, so later rules reuse earlier answers. Every change to Sill is also
' logged through AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S83(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' fValue carries the Sill figure that is written back to the container. fOriginalValue
        ' keeps the raw lookup amount before it is combined, so the history entry can record both
        ' the new total and the amount that produced it.
        Dim fValue As Single, fOriginalValue As Single
        ' Holds the first window set whose Windows collection contains the current unit's window.
        ' It is declared once, outside the unit loop, and is assigned only when a matching set is
        ' found.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim i As Integer = 0
        Dim j As Integer
        Dim gaInfo As GrilleAppInfo_PB8
        Dim sValue As String
        Dim sValue2 As String
        ' Shared by every rule below. Each rule sets it fresh on its first line, narrows it with
        ' AndAlso, and then carries it through alternative clauses joined by If Not bCondition,
        ' until the rule's price step reads it.
        Dim bCondition As Boolean
        ' The price modifier container for the current unit. Every read and write of the "Sill"
        ' value goes through it, and it is passed to CustomCondition so custom conditions are
        ' evaluated against this unit.
        Dim lPmc As PriceModContainer
        Dim winInfo As WindowInfo_PB8
        ' Names the pricing table row that LookupPricingAttr reads. Each rule sets its own id just
        ' before its lookup.
        Dim lookupid As String
        ' Index i selects the unit in m_lUnitPriceMods, lWinInfos and lGaInfos together, so all
        ' three must hold the units in the same order and have at least iWindowCount entries. With
        ' iWindowCount zero, the body never runs and no Sill value changes.
        For i = 0 To iWindowCount - 1
            'Get PriceModContainer for unit
            lPmc = m_lUnitPriceMods.Item(i)
            'Get window info for unit
            winInfo = lWinInfos(i)
            'Gets the grille info for the subunit/window.
            gaInfo = lGaInfos(i)
            ' A linear search over the first iWindowsetCount entries of lWsInfos.
            For j = 0 To iWindowsetCount - 1 Step 1
                ' Contains tests the set's Windows collection for the unit's own window object, so
                ' this depends on winInfo.oWindow being the same instance that the window set
                ' holds.
                If lWsInfos(j).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(j)
                    ' Exit For stops at the first match, so if a window were listed in more than
                    ' one set, the earliest set in lWsInfos is the one kept.
                    Exit For
                End If
            Next j

            ' Rule one is the first of six alternatives, and each alternative repeats this opening
            ' test. The frame width must be visible and strictly above 75.375, so a width of
            ' exactly 75.375 fails. The string answers below must match exactly.
            bCondition = winInfo.DV19_FrameWidthValue > 75.375000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
            bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
            ' The door sill answer comes from wrapProps, which is the same for every unit in the
            ' loop. Only the width, the operation answer and the custom conditions differ from one
            ' unit to the next.
            bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            ' Lazy cache. While the CFNotSet_ flag is true, CustomCondition is called once, its
            ' result is stored in the CF_ field, and the flag is cleared. Every later check of the
            ' same condition for this unit then reads the stored value instead.
            If bCondition Then
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    ' CustomCondition receives the unit's container and the price book id. The
                    ' condition is selected by the exact name string, which must match the name
                    ' used in the other rules.
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCondition = winInfo.CF_IsComponentPartsSillOnly
            End If
            ' Each following block runs only while bCondition is still true. The AND chain
            ' therefore stops calling CustomCondition at its first false result, and later
            ' conditions stay unevaluated and uncached for now.
            If bCondition Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsFrenchHinged Then
                    winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = winInfo.CF_IsFrenchHinged
            End If
            ' This step completes the first alternative: sill-only component parts, an exterior
            ' door, French hinged and two wide, on top of the width, Outswing and thermal-break
            ' sill tests.
            If bCondition Then
                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                bCondition = winInfo.CF_IsTwoWide
            End If
            ' If Not bCondition opens the next alternative, which turns the chain of blocks into
            ' an OR of AND chains. Once any alternative ends true, every later If Not block of
            ' this rule is skipped, and bCondition stays true until the price step.
            If Not bCondition Then
                bCondition = winInfo.DV19_FrameWidthValue > 75.375000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                ' The second alternative differs from the first only in requiring the sill answer
                ' "ADA-compliant w/o Thermal Break". The two sill answers cannot both hold, so at
                ' most one of the two can get past this opening test.
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bCondition Then
                    ' The condition may already be cached from the first alternative, in which
                    ' case the stored value is reused here without calling CustomCondition.
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = winInfo.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winInfo.CF_IsTwoWide
                End If
            End If
            ' The third alternative goes back to the thermal-break sill, but replaces the
            ' French-hinged and two-wide checks with IsThreeWide and TurnedOff.
            If Not bCondition Then
                bCondition = winInfo.DV19_FrameWidthValue > 75.375000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bCondition Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
                If bCondition Then
                    ' TurnedOff is cached in the same CFNotSet_ and CF_ pair as the other
                    ' conditions, so later rules for this unit would read this stored value.
                    If winInfo.CFNotSet_TurnedOff Then
                        winInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_TurnedOff = False
                    End If
                    bCondition = winInfo.CF_TurnedOff
                End If
            End If
            ' The fourth alternative mirrors the third, using the sill answer without thermal
            ' break.
            If Not bCondition Then
                bCondition = winInfo.DV19_FrameWidthValue > 75.375000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bCondition Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
                If bCondition Then
                    If winInfo.CFNotSet_TurnedOff Then
                        winInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_TurnedOff = False
                    End If
                    bCondition = winInfo.CF_TurnedOff
                End If
            End If
            ' The fifth alternative requires IsFrenchHinged to be false. Taken together with the
            ' first alternative, a two-wide unit with the thermal-break sill passes whether or not
            ' it is French hinged, as long as it is also sill-only component parts and an exterior
            ' door.
            If Not bCondition Then
                bCondition = winInfo.DV19_FrameWidthValue > 75.375000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bCondition Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    ' Only the local bCondition is negated. CF_IsFrenchHinged still holds the raw
                    ' result of the condition, so other rules that read it are unaffected.
                    bCondition = Not winInfo.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winInfo.CF_IsTwoWide
                End If
            End If
            ' The sixth alternative is the not-French-hinged two-wide case for the sill without
            ' thermal break, and it completes rule one.
            If Not bCondition Then
                bCondition = winInfo.DV19_FrameWidthValue > 75.375000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bCondition Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not winInfo.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winInfo.CF_IsTwoWide
                End If
            End If
            ' Reached when any one of the six alternatives held. Worked example: if Sill held 120
            ' and the lookup returns 45, fValue becomes 165, the container stores 165, and the
            ' history records 165 with an original value of 45 and the operator "+".
            If bCondition Then
                sValue2 = winInfo.QV24_Unit_OperationAnswer
                sValue = String.Empty
                lookupid = "XD Handicap Sill Outswing 2Wide Over60 2017"
                ' The lookup is keyed by the lookup id, the literal "0", the unit's operation
                ' answer, an empty string and the price book id. Its result is added as an amount,
                ' so a result of zero leaves Sill unchanged.
                fValue = DataAccess.LookupPricingAttr(lookupid, "0", sValue2, sValue, Me.m_iPriceBookID)
                fOriginalValue = fValue
                ' Reading the current Sill value first means this rule adds onto whatever the
                ' container already held, including values set before this method ran.
                fValue = lPmc.GetPriceModValue("Sill") + fValue
                lPmc.SetPriceModValue("Sill", fValue)
                ' The unit index i ties the history entry to this unit. Each rule passes its own
                ' distinct integer, and the operator string matches what was done to Sill: "+" for
                ' an addition, "=" for a replacement.
                Me.AddPricingHistory("Sill", fValue, i, -1.000000, -1, -1.000000, "+", 86933, fOriginalValue, False)
            End If

            ' Rule two needs Inswing, the thermal-break sill, and a visible jamb depth of at most
            ' 5.1875. Rule one needs Outswing, so a unit can match at most one of these two rules.
            bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
            bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.187500 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            If bCondition Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bCondition = winInfo.CF_IsOneWide
            End If
            ' The first alternative needs IsExteriorDoor, IsOneWide and IsSubUnitIncludedFrame, so
            ' a one-wide unit qualifies only if its frame is included.
            If bCondition Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = winInfo.CF_IsSubUnitIncludedFrame
            End If
            ' The second alternative swaps IsOneWide for IsThreeWide and keeps the exterior-door
            ' and included-frame requirements.
            If Not bCondition Then
                bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.187500 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Adds the "1WideA" amount onto Sill. Example: a Sill of 200 plus a lookup of 30 gives
            ' 230, recorded with the operator "+".
            If bCondition Then
                sValue2 = winInfo.QV24_Unit_OperationAnswer
                sValue = String.Empty
                lookupid = "XD Handicap Sill Inswing 1WideA 2017"
                fValue = DataAccess.LookupPricingAttr(lookupid, "0", sValue2, sValue, Me.m_iPriceBookID)
                fOriginalValue = fValue
                fValue = lPmc.GetPriceModValue("Sill") + fValue
                lPmc.SetPriceModValue("Sill", fValue)
                Me.AddPricingHistory("Sill", fValue, i, -1.000000, -1, -1.000000, "+", 86934, fOriginalValue, False)
            End If

            ' Rule three has the same opening tests as rule two, but requires
            ' IsComponentPartsSillOnly in place of IsSubUnitIncludedFrame. Rules are evaluated
            ' independently, so a unit that meets both receives both additions, and each is logged
            ' with its own integer.
            bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
            bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.187500 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            If bCondition Then
                ' For a unit that matched rule one's opening tests, this value may already be
                ' cached from there.
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCondition = winInfo.CF_IsComponentPartsSillOnly
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bCondition = winInfo.CF_IsOneWide
            End If
            ' The second alternative of rule three replaces IsOneWide with IsThreeWide and keeps
            ' the sill-only and exterior-door requirements.
            If Not bCondition Then
                bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.187500 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bCondition Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
            End If
            ' Adds the same "1WideA" lookup as rule two, onto the running Sill value.
            If bCondition Then
                sValue2 = winInfo.QV24_Unit_OperationAnswer
                sValue = String.Empty
                lookupid = "XD Handicap Sill Inswing 1WideA 2017"
                fValue = DataAccess.LookupPricingAttr(lookupid, "0", sValue2, sValue, Me.m_iPriceBookID)
                fOriginalValue = fValue
                fValue = lPmc.GetPriceModValue("Sill") + fValue
                lPmc.SetPriceModValue("Sill", fValue)
                Me.AddPricingHistory("Sill", fValue, i, -1.000000, -1, -1.000000, "+", 86935, fOriginalValue, False)
            End If

            ' Rule four requires a jamb depth strictly greater than 5.1875. This separates rules
            ' four and five from rules two, three and six, which all require a depth of at most
            ' 5.1875. The depth is compared here without the IsVisible check used in rules two and
            ' three.
            bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
            bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.187500
            If bCondition Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bCondition = winInfo.CF_IsOneWide
            End If
            ' Both alternatives of this rule end by requiring IsSubUnitIncludedFrame, after either
            ' IsOneWide or IsThreeWide.
            If bCondition Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = winInfo.CF_IsSubUnitIncludedFrame
            End If
            ' The second alternative swaps IsOneWide for IsThreeWide; the other tests are
            ' unchanged.
            If Not bCondition Then
                bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.187500
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Unlike the additive rules, this rule replaces Sill with the lookup value and records
            ' "=". A unit that reaches this step cannot have matched rules one to three, so the
            ' value that gets discarded is the one the container held for Sill when this unit's
            ' iteration began.
            If bCondition Then
                sValue2 = winInfo.QV24_Unit_OperationAnswer
                sValue = String.Empty
                lookupid = "XD Handicap Sill Inswing 1WideB 2017"
                fValue = DataAccess.LookupPricingAttr(lookupid, "0", sValue2, sValue, Me.m_iPriceBookID)
                fOriginalValue = fValue
                ' There is no GetPriceModValue read here. Example: a Sill of 150 and a lookup of
                ' 60 leave Sill at 60, not 210.
                lPmc.SetPriceModValue("Sill", fValue)
                Me.AddPricingHistory("Sill", fValue, i, -1.000000, -1, -1.000000, "=", 86936, fOriginalValue, False)
            End If

            ' Rule five shares rule four's opening tests, but requires IsComponentPartsSillOnly in
            ' place of IsSubUnitIncludedFrame.
            bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
            bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.187500
            If bCondition Then
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCondition = winInfo.CF_IsComponentPartsSillOnly
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bCondition = winInfo.CF_IsOneWide
            End If
            ' The second alternative requires IsThreeWide instead of IsOneWide, after the
            ' sill-only and exterior-door checks.
            If Not bCondition Then
                bCondition = winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.187500
                If bCondition Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
            End If
            ' If rules four and five both match, each overwrites Sill with a "1WideB" lookup, and
            ' the later write is the one that remains. Two "=" history entries are recorded.
            If bCondition Then
                sValue2 = winInfo.QV24_Unit_OperationAnswer
                sValue = String.Empty
                lookupid = "XD Handicap Sill Inswing 1WideB 2017"
                fValue = DataAccess.LookupPricingAttr(lookupid, "0", sValue2, sValue, Me.m_iPriceBookID)
                fOriginalValue = fValue
                lPmc.SetPriceModValue("Sill", fValue)
                Me.AddPricingHistory("Sill", fValue, i, -1.000000, -1, -1.000000, "=", 86937, fOriginalValue, False)
            End If

            ' Rule six combines a width ceiling with Inswing, the thermal-break sill and a jamb
            ' depth of at most 5.1875. Its first alternative allows visible frame widths up to and
            ' including 74.1875, and requires IsExteriorDoor, IsTwoWide and
            ' IsSubUnitIncludedFrame.
            bCondition = winInfo.DV19_FrameWidthValue <= 74.187500 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
            bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
            bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.187500
            If bCondition Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                bCondition = winInfo.CF_IsTwoWide
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = winInfo.CF_IsSubUnitIncludedFrame
            End If
            ' The second alternative raises the ceiling to 110.75, but requires IsThreeWide.
            ' Example: a width of 80 fails the 74.1875 limit and can pass only here, as a
            ' three-wide unit; a width of 120 fails both alternatives.
            If Not bCondition Then
                bCondition = winInfo.DV19_FrameWidthValue <= 110.750000 AndAlso IsVisible(winInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)
                bCondition = bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bCondition = bCondition AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.187500
                If bCondition Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winInfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winInfo.CF_IsThreeWide
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(lPmc, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Rule two (three-wide with an included frame) and rule three (three-wide sill-only)
            ' can each match the same unit as this rule. In that case their "1WideA" additions and
            ' this "2WideA" addition all stack on Sill.
            If bCondition Then
                sValue2 = winInfo.QV24_Unit_OperationAnswer
                sValue = String.Empty
                lookupid = "XD Handicap Sill Inswing 2WideA 2017"
                fValue = DataAccess.LookupPricingAttr(lookupid, "0", sValue2, sValue, Me.m_iPriceBookID)
                fOriginalValue = fValue
                ' This rule runs last and adds rather than replaces, so its amount sits on top of
                ' every earlier addition made to Sill in this iteration.
                fValue = lPmc.GetPriceModValue("Sill") + fValue
                lPmc.SetPriceModValue("Sill", fValue)
                Me.AddPricingHistory("Sill", fValue, i, -1.000000, -1, -1.000000, "+", 86938, fOriginalValue, False)
            End If
        Next i
    End Sub
End Class
