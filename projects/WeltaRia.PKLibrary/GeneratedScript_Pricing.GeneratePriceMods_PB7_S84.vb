' Adds door-sill price adjustments to each window's price-mod container, using the sill answers on
' the shared wrap properties and each window's own answers. For each window it runs four rule
' groups in a fixed order, each selected by a chain of alternatives: a No Sill deduction that is
' added, two Mahogany sill rules that overwrite the Sill value and then multiply it, and an Oak
' sill amount that is added last. Custom conditions such as IsExteriorDoor are evaluated at most
' once per window and cached on its WindowInfo_PB7 through CFNotSet_ flags that every group
' shares. Each change to Sill is passed to AddPricingHistory with its operator, rule id and raw
' looked-up amount.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "  Helper Functions  "

    ' start spec 6115
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S84(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
                                          ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Declared outside the loop, so if no window set contains the current window, wsInfo keeps
        ' whatever an earlier window matched, or Nothing on the first window.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        Dim iWindowCount_Index As Integer = 0
        ' The loop runs from 0 to iWindowCount - 1, so a count of zero prices nothing.
        ' m_lUnitPriceMods, lWinInfos and lGaInfos are read with the same index, so each must hold
        ' at least iWindowCount entries or the indexing throws.
        For iWinIndex As Integer = iWindowCount_Index To iWindowCount - 1 Step 1
            ' All price changes for this window go into this container, and the same container is
            ' passed to every CustomCondition and CustomValue call below.
            Dim winPMC As NonCS_Pricing.PriceModContainer = m_lUnitPriceMods(iWinIndex)
            Dim winInfo As WindowInfo_PB7 = lWinInfos(iWinIndex)
            Dim gaInfo As GrilleAppInfo_PB7 = lGaInfos(iWinIndex)
            For wsIndex As Integer = 0 To iWindowsetCount - 1 Step 1
                ' Takes the first window set, in array order, whose Windows collection contains
                ' this window's oWindow, and stops searching there.
                If lWsInfos(wsIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(wsIndex)
                    Exit For
                End If
            Next
            'property:Sill | priceBook:PB7 | id:85219 | windowing:Windows | product:Frame | subUnitType:Sill | ruleType:Directive |  started...
            ' start spec 6146
            Dim bC As Boolean = (winInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso Me.IsVisible(winInfo.Q28_Unit_SashMaterial))
            ' Each answer test is paired with IsVisible on its question, so a matching answer on a
            ' hidden question does not satisfy the rule. The first alternative here needs
            ' Fiberglass sash material and a No Sill door sill.
            bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bC Then
                ' The CFNotSet_ flag starts true and is cleared after the first evaluation. Every
                ' later block then reuses the cached CF_ value for this window, even if the Sill
                ' value in winPMC has changed in between.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' The custom conditions are checked one at a time, each only when the tests before
                ' it passed. For example, when IsExteriorDoor is false, IsTwoWide and
                ' IsSubUnitIncludedFrame stay unevaluated and uncached.
                bC = bC AndAlso winInfo.CF_IsExteriorDoor
            End If
            If bC Then
                ' The first alternative requires IsTwoWide, and the fallback below requires
                ' IsThreeWide. Together the two cover two-wide and three-wide exterior doors with
                ' these answers.
                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                bC = bC AndAlso winInfo.CF_IsTwoWide
            End If
            If bC Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
            End If
            ' end spec 6146
            If Not bC Then
                ' The second alternative repeats the sash-material and sill tests unchanged.
                ' Because of the cache, IsExteriorDoor is not recomputed here when the first
                ' alternative already evaluated it.
                bC = (winInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso Me.IsVisible(winInfo.Q28_Unit_SashMaterial))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bC Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bC = bC AndAlso winInfo.CF_IsExteriorDoor
                End If
                If bC Then
                    ' This is the only test that differs from the first alternative: IsThreeWide
                    ' replaces IsTwoWide, while IsExteriorDoor and IsSubUnitIncludedFrame are
                    ' still required.
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bC = bC AndAlso winInfo.CF_IsThreeWide
                End If
                If bC Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If

            ' bC is true here when either alternative matched completely. Both lead to the same No
            ' Sill deduction, applied once.
            If bC Then
                ' start spec 6200
                Dim svNominalSize As String = winInfo.QV17_Unit_NominalSizeAnswer
                ' With an empty sub-attribute, the lookup is keyed by the attribute name, the
                ' window's nominal size answer and the price book only.
                Dim svSubAttr As String = String.Empty
                Dim svAttrName As String = "XD No Sill Deduct 1Wide 2017"
                ' The lookup for this attribute is keyed by the window's nominal size answer
                ' rather than by the sill answer.
                Dim dValue1 As Single = Me.DataAccess.LookupPricingAttr(svAttrName, "0", svNominalSize, svSubAttr, m_iPriceBookID)
                Dim dLookup As Single = dValue1
                ' The looked-up amount is added to whatever Sill already holds in the container,
                ' so earlier price mods are kept. For example, an existing Sill of 10 and a lookup
                ' of -4 give 6.
                dValue1 += winPMC.GetPriceModValue("Sill")
                winPMC.SetPriceModValue("Sill", dValue1)
                ' The running total and the operator "+" are passed together with the raw lookup
                ' in dLookup, so the history separates the amount added from the resulting value.
                AddPricingHistory("Sill", dValue1, iWinIndex, , , , "+", 85219, dLookup)
                ' end spec 6200
            End If
            ' bC is reassigned here, so the Mahogany group does not depend on whether the No Sill
            ' group matched. Its first alternative requires the "Mahogany - No Edge Glue" answer,
            ' an exterior door and IsSubUnitIncludedFrame.
            bC = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bC Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Plain assignment instead of AndAlso gives the same result here, because this
                ' line runs only when bC is already true.
                bC = winInfo.CF_IsExteriorDoor
                If bC Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                End If

            End If
            ' The three Mahogany answers are distinct values of one question, so at most one
            ' alternative's answer test can pass. The chain works as an OR over those answers with
            ' identical condition checks.
            If Not bC Then
                bC = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bC Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bC = winInfo.CF_IsExteriorDoor
                End If
                If bC Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                End If

            End If
            ' This is the last Mahogany alternative. If it also fails, bC stays false and the
            ' block below is skipped.
            If Not bC Then
                bC = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bC Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bC = winInfo.CF_IsExteriorDoor
                End If
                If bC Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Any one of the three Mahogany answers, combined with an exterior door and
            ' IsSubUnitIncludedFrame, leads here.
            If bC Then
                ' start spec 6201
                Dim dValue2 As Single = CustomValue("CalculateBoxSizeWidthPerFt", New NonCS_Pricing.CustomPricingValueParam(winPMC, m_iPriceBookID))
                ' dLookup keeps the unrounded box-size value, so the history entry shows it next
                ' to the rounded value that is actually stored.
                Dim dLookup As Single = dValue2
                ' The computed value goes through Round with a 0.05 step in the Up direction
                ' before it becomes the Sill base.
                dValue2 = Round(dValue2, 0.05F, RoundingDirections.Up)
                ' This overwrites Sill instead of adding to it, so any No Sill deduction applied
                ' above is discarded for this window.
                winPMC.SetPriceModValue("Sill", dValue2)
                AddPricingHistory("Sill", dValue2, iWinIndex, , , , "=", 85220, dLookup)
                Dim svAnswerID As String = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
                Dim svSubAnswerID As String = String.Empty
                Dim svAttrName As String = "XD Mahogany Sill 2017"
                ' The multiplier is looked up by the chosen sill answer itself, so each Mahogany
                ' variant can carry its own factor.
                Dim dValue3 As Single = Me.DataAccess.LookupPricingAttr(svAttrName, "0", svAnswerID, svSubAnswerID, m_iPriceBookID)
                dLookup = dValue3
                ' The multiplier is applied to the Sill value just stored. For example, a stored
                ' 3.45 and a lookup of 2 give 6.9.
                dValue3 *= winPMC.GetPriceModValue("Sill")
                winPMC.SetPriceModValue("Sill", dValue3)
                ' The "x" operator marks a multiplication in the history. Rule ids 85220 and 85221
                ' tell the two steps of this rule apart.
                AddPricingHistory("Sill", dValue3, iWinIndex, , , , "x", 85221, dLookup)
                ' end spec 6201
            End If
            ' The second Mahogany group uses the same three answers but requires
            ' IsComponentPartsSillOnly and an exterior door, and it does not check
            ' IsSubUnitIncludedFrame.
            bC = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bC Then
                ' IsComponentPartsSillOnly is checked before IsExteriorDoor, so for a non-matching
                ' window the exterior-door condition may never be evaluated or cached by this
                ' group.
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bC = winInfo.CF_IsComponentPartsSillOnly

                If bC Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bC = winInfo.CF_IsExteriorDoor
                End If

            End If
            ' This fallback has the same structure as the one above, with only the sill answer
            ' changed to "Mahogany".
            If Not bC Then
                bC = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bC Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bC = winInfo.CF_IsComponentPartsSillOnly
                End If

                If bC Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bC = winInfo.CF_IsExteriorDoor
                End If

            End If
            ' This is the last alternative of the component-parts group. Its checks are identical
            ' apart from the "Mahogany - Edge Glue" answer.
            If Not bC Then
                bC = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bC Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bC = winInfo.CF_IsComponentPartsSillOnly
                End If

                If bC Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bC = winInfo.CF_IsExteriorDoor
                End If
            End If
            ' When both Mahogany groups match the same window, this block resets Sill again with
            ' "=". The result is then box size times factor once, not squared.
            If bC Then
                ' start spec 6201
                Dim dValue2 As Single = CustomValue("CalculateBoxSizeWidthPerFt", New NonCS_Pricing.CustomPricingValueParam(winPMC, m_iPriceBookID))
                Dim dLookup As Single = dValue2
                ' The rounding step and direction match the first Mahogany group, so both groups
                ' produce the same base for the same window.
                dValue2 = Round(dValue2, 0.05F, RoundingDirections.Up)
                winPMC.SetPriceModValue("Sill", dValue2)
                ' Rule ids 85222 and 85223 separate this group's history entries from the earlier
                ' Mahogany group's 85220 and 85221.
                AddPricingHistory("Sill", dValue2, iWinIndex, , , , "=", 85222, dLookup)
                Dim svAnswerID As String = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
                Dim svSubAnswerID As String = String.Empty
                Dim svAttrName As String = "XD Mahogany Sill 2017"
                Dim dValue3 As Single = Me.DataAccess.LookupPricingAttr(svAttrName, "0", svAnswerID, svSubAnswerID, m_iPriceBookID)
                dLookup = dValue3
                ' The multiplier from the same "XD Mahogany Sill 2017" attribute and sill answer
                ' is applied to the freshly reset Sill value.
                dValue3 *= winPMC.GetPriceModValue("Sill")
                winPMC.SetPriceModValue("Sill", dValue3)
                AddPricingHistory("Sill", dValue3, iWinIndex, , , , "x", 85223, dLookup)
            End If
            ' The Oak group runs last, and its result is added on top of whatever the earlier
            ' groups left in Sill. Its first alternative needs Outswing operation and the "Oak"
            ' sill answer.
            bC = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
            bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            ' The jamb-depth test is strict: a depth of exactly 4.5625 fails, while 4.75 passes.
            ' The depth question must also be visible.
            bC = bC AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
            If bC Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bC = winInfo.CF_IsExteriorDoor
            End If
            If bC Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                ' This alternative and the three inswing ones after it require IsOneWide. The
                ' later alternatives require IsThreeWide instead.
                bC = winInfo.CF_IsOneWide
            End If
            If bC Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
            End If
            ' Only the outswing "Oak" alternatives also require the TurnedOff condition to be
            ' true. None of the inswing alternatives checks it.
            If bC Then
                If winInfo.CFNotSet_TurnedOff Then
                    winInfo.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                    winInfo.CFNotSet_TurnedOff = False
                End If
                bC = bC AndAlso winInfo.CF_TurnedOff
            End If
            ' The inswing alternatives pair Inswing with "Oak - Edge Glue" or with the two
            ' edge-glue Mahogany answers. They apply the Oak amount below even though the sill
            ' answer may name Mahogany.
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))

                If bC Then
                    ' The depth test is nested after the operation and sill-answer tests, so it is
                    ' only read when both of those pass.
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsOneWide Then
                            winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsOneWide = False
                        End If
                        bC = winInfo.CF_IsOneWide
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                    End If

                End If
            End If
            ' An inswing "Mahogany - No Edge Glue" door deeper than 4.5625 can also have matched a
            ' Mahogany group above. In that case it gets the multiplied Mahogany value plus this
            ' addition.
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))

                If bC Then
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsOneWide Then
                            winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsOneWide = False
                        End If
                        bC = winInfo.CF_IsOneWide
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                    End If

                End If
            End If
            ' This alternative has the same structure with the "Mahogany - Edge Glue" answer and
            ' still requires IsOneWide.
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))

                If bC Then
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsOneWide Then
                            winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsOneWide = False
                        End If
                        bC = winInfo.CF_IsOneWide
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsSubUnitIncludedFrame
                    End If

                End If
            End If
            ' The second outswing "Oak" alternative checks IsSubUnitIncludedFrame before
            ' IsThreeWide, then requires TurnedOff like the first one.
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bC Then
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        ' Plain assignment is equivalent to AndAlso here, because this line runs
                        ' only after the exterior-door test left bC true.
                        bC = winInfo.CF_IsSubUnitIncludedFrame
                    End If
                    ' IsThreeWide is required in place of IsOneWide, so the same Oak answers cover
                    ' three-wide doors too. The attribute name still reads 1Wide.
                    If bC Then
                        If winInfo.CFNotSet_IsThreeWide Then
                            winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsThreeWide = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsThreeWide
                    End If
                    If bC Then
                        If winInfo.CFNotSet_TurnedOff Then
                            winInfo.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_TurnedOff = False
                        End If
                        bC = bC AndAlso winInfo.CF_TurnedOff
                    End If
                End If
            End If
            ' The three-wide inswing alternatives mirror the one-wide ones above, with IsThreeWide
            ' checked last instead of IsOneWide first.
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))

                If bC Then
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bC = winInfo.CF_IsSubUnitIncludedFrame
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsThreeWide Then
                            winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsThreeWide = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsThreeWide
                    End If
                End If
            End If
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))

                If bC Then
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bC = winInfo.CF_IsSubUnitIncludedFrame
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsThreeWide Then
                            winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsThreeWide = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsThreeWide
                    End If
                End If
            End If
            ' This is the final alternative of the chain. If it fails, no Oak amount is added for
            ' this window.
            If Not bC Then
                bC = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso Me.IsVisible(winInfo.Q24_Unit_Operation))
                bC = bC AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))

                If bC Then
                    bC = wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso Me.IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                    If bC Then
                        If winInfo.CFNotSet_IsExteriorDoor Then
                            winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bC = winInfo.CF_IsExteriorDoor
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bC = winInfo.CF_IsSubUnitIncludedFrame
                    End If
                    If bC Then
                        If winInfo.CFNotSet_IsThreeWide Then
                            winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(winPMC, m_iPriceBookID))
                            winInfo.CFNotSet_IsThreeWide = False
                        End If
                        bC = bC AndAlso winInfo.CF_IsThreeWide
                    End If
                End If
            End If

            ' All eight Oak alternatives lead to the same single addition, so a window is charged
            ' at most once by this group.
            If bC Then
                ' start spec 6199
                Dim svAnswerID As String = winInfo.QV16_Unit_PricingLookupAnswer
                ' With an empty sub-answer, the lookup is keyed by the attribute name, the
                ' window's pricing-lookup answer and the price book only.
                Dim svSubAnswerID As String = String.Empty
                Dim svAttrName As String = "XD Oak Sill 1Wide 2017"
                ' This lookup is keyed by the window's pricing-lookup answer, not by the sill
                ' answer or the nominal size used by the other groups.
                Dim dValue2 As Single = Me.DataAccess.LookupPricingAttr(svAttrName, "0", svAnswerID, svSubAnswerID, m_iPriceBookID)
                Dim dLookup As Single = dValue2
                ' The amount is added to the current Sill, which may already hold a Mahogany
                ' product or a No Sill deduction from this same pass.
                dValue2 += winPMC.GetPriceModValue("Sill")
                winPMC.SetPriceModValue("Sill", dValue2)
                ' The "+" entry is logged under rule id 85224 with the raw lookup, after any "="
                ' and "x" entries written earlier for this window.
                AddPricingHistory("Sill", dValue2, iWinIndex, , , , "+", 85224, dLookup)
                ' end spec 6199
            End If
        Next
        ' end spec 6115
    End Sub
#End Region

End Class
