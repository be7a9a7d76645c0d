' Adds door-sill amounts to each unit's price-modifier container by testing the unit against two
' independent rules, each made of eight alternative branches. Every branch is a chain of answer
' tests followed by custom conditions. For each index i the method reads three things: the unit's
' container from m_lUnitPriceMods, its WindowInfo_PB7, and the wrap-level answers in wrapProps.
' When any branch of the first rule matches, the method looks up "XD Oak Sill 1Wide 2017" and adds
' it to the "Sill" modifier under history id 85225; the second rule does the same with "XD Oak
' Sill 2Wide 2017" and id 85226. CustomCondition is called only while a condition's CFNotSet_ flag
' is True; the flag is then cleared, so later branches and the second rule reuse the cached CF_
' value. Both rules read and write the same "Sill" entry, so a unit matching both ends up with
' both amounts added.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' For each of the first iWindowCount units, runs the 85225 rule and then the 85226 rule. The
    ''' arrays are indexed directly, so m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at
    ''' least iWindowCount entries, and lWsInfos at least iWindowsetCount. When iWindowCount is zero
    ''' the loop body never runs and no price modifier changes.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S85(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' Holds only the amount returned by the current lookup; it is passed to AddPricingHistory
        ' as the increment.
        Dim fVarPriceMod As Single
        ' Starts as the looked-up amount and then becomes the new running "Sill" total once the
        ' existing value is added to it.
        Dim fVarPriceModById As Single
        Dim windowInfo As WindowInfo_PB7
        Dim grilleAppInfo As GrilleAppInfo_PB7
        Dim strWHC As String
        Dim strMfgType As String
        Dim strPricingLookup As String
        ' Goes by what the code does, not its name: True means the branch being tested has
        ' matched. Once True, every later alternative of the same rule is skipped and that rule's
        ' price is applied.
        Dim bSkipRemainingTests As Boolean
        ' The unit's container is read and written for "Sill", and it is also passed into every
        ' custom-condition evaluation.
        Dim varPriceMods As NonCS_Pricing.PriceModContainer
        Dim windowsetInfo As WindowSetInfo_PB7 = Nothing
        'Sill PriceModId: 85225, Description: XD Oak Sill 1Wide 2017
        For i = 0 To iWindowCount - 1
            ' The same index selects the unit's modifier container, window info and grille info,
            ' so these arrays must be aligned unit by unit.
            varPriceMods = m_lUnitPriceMods(i)
            windowInfo = lWinInfos(i)
            grilleAppInfo = lGaInfos(i)
            ' Scans the window sets in index order and keeps the first one whose Windows
            ' collection contains this unit's oWindow; Exit For ends the scan at that first match.
            For j = 0 To iWindowsetCount - 1
                If (lWsInfos(j).windowSet.Windows.Contains(windowInfo.oWindow)) Then
                    windowsetInfo = lWsInfos(j)
                    Exit For
                End If
            Next
            ' Branch 1 of the 85225 rule requires an Outswing unit with an Oak door sill and a
            ' jamb depth over 4.5625. Each answer counts only while its question is visible, and
            ' because AndAlso short-circuits, IsVisible is called only after the answer itself
            ' matched. Each following line ANDs onto the flag, so a single failed test keeps it
            ' False.
            bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Outswing" _
            AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
            ' The = comparison needs the whole answer to match, so a sill answer of "Oak - Edge
            ' Glue" does not satisfy this "Oak" test; that answer is matched only by the Inswing
            ' branches.
            bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" _
            AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            ' The depth test is strict: a value of exactly 4.5625 fails it, while 4.625 passes.
            bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
            AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            ' The cheap answer tests run first, and the custom conditions are reached only when
            ' they pass. The conditions then run in a fixed order: component parts sill only,
            ' exterior door, one wide, turned off.
            If bSkipRemainingTests Then
                ' CFNotSet_ marks a condition not yet computed for this unit, and the leading True
                ' has no effect, so the test depends on that flag alone. Once the flag is cleared,
                ' every later branch and the 85226 rule read the cached CF_ value instead of
                ' calling CustomCondition again.
                If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                    ' The condition is evaluated by name, using the unit's price-modifier
                    ' container and the current price book id m_iPriceBookID.
                    windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' Copying the cached result into the flag means a False condition ends this
                ' branch, and the remaining condition blocks below are skipped.
                bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
            End If
            ' Runs only if the unit passed the component-parts-sill-only check; when an earlier
            ' step fails, IsExteriorDoor stays uncomputed for now.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
            End If
            ' Width requirement for branch 1: the unit must satisfy IsOneWide.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_IsOneWide Then
                    windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_IsOneWide = False
                End If
                bSkipRemainingTests = windowInfo.CF_IsOneWide
            End If
            ' Only the Outswing branches of this rule also require TurnedOff; the Inswing
            ' alternatives below end at the width check.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_TurnedOff Then
                    windowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_TurnedOff = False
                End If
                bSkipRemainingTests = windowInfo.CF_TurnedOff
            End If
            ' Branch 2 is entered only when branch 1 did not match, so a unit that already matched
            ' keeps True and skips all remaining alternatives. It requires Inswing, an "Oak - Edge
            ' Glue" sill and the same depth limit, then component parts sill only, exterior door
            ' and one wide, with no TurnedOff test.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                ' Conditions that branch 1 already computed for this unit come from the cache
                ' here, so across all branches each custom condition is called at most once per
                ' unit.
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsOneWide Then
                        windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsOneWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsOneWide
                End If
            End If
            ' Branch 3 runs the same tests as branch 2, except that the sill answer must be
            ' "Mahogany - No Edge Glue".
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsOneWide Then
                        windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsOneWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsOneWide
                End If
            End If
            ' Branch 4 runs the same tests as branch 2, except that the sill answer must be
            ' "Mahogany - Edge Glue".
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsOneWide Then
                        windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsOneWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsOneWide
                End If
            End If
            ' Branch 5 repeats branch 1 with three wide in place of one wide, so a three-wide unit
            ' can also receive the amount from the "XD Oak Sill 1Wide 2017" lookup.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Outswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                ' IsThreeWide is a separate cached condition from IsOneWide; it is computed the
                ' first time a three-wide branch reaches this point for the unit.
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
                ' TurnedOff shares its cache with branch 1, so if branch 1 already reached that
                ' test, the stored result is reused here.
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_TurnedOff Then
                        windowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_TurnedOff = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_TurnedOff
                End If
            End If
            ' Branch 6 requires Inswing, an "Oak - Edge Glue" sill and the depth limit, then
            ' component parts sill only, exterior door and three wide.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
            End If
            ' Branch 7 is the same as branch 6 except that the sill answer must be "Mahogany - No
            ' Edge Glue".
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
            End If
            ' Branch 8 is the same as branch 6 with a "Mahogany - Edge Glue" sill. If it also
            ' fails, the flag stays False and no 85225 amount is added for this unit.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsComponentPartsSillOnly
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
            End If
            ' The 85225 amount is applied at most once per unit, and the same lookup is used no
            ' matter which of the eight branches matched.
            If bSkipRemainingTests Then
                ' The unit's pricing-lookup answer becomes the WHC key of the lookup; the
                ' manufacturing type is empty and "0" is passed as the second argument.
                strWHC = windowInfo.QV16_Unit_PricingLookupAnswer
                strMfgType = String.Empty
                strPricingLookup = "XD Oak Sill 1Wide 2017"
                ' The lookup goes through VSAPKLibrary.DataAccess, so at run time this instance
                ' must be a VSAPKLibrary, or DirectCast throws an InvalidCastException.
                fVarPriceModById = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strPricingLookup, "0", strWHC, strMfgType, m_iPriceBookID)
                fVarPriceMod = fVarPriceModById
                ' The amount is added onto whatever "Sill" already holds, so it accumulates with
                ' earlier values rather than replacing them. For example, an existing 12.5 plus a
                ' looked-up 30 gives 42.5.
                fVarPriceModById = fVarPriceModById + varPriceMods.GetPriceModValue("Sill")
                varPriceMods.SetPriceModValue("Sill", fVarPriceModById)
                ' History records the new "Sill" total (42.5 in that example) together with the
                ' raw increment (30), the "+" operator and id 85225, against unit index i.
                AddPricingHistory("Sill", fVarPriceModById, i, -1, SubUnitTypes.None, -1, "+", 85225, fVarPriceMod, False)
            End If
            ' The 85226 rule starts over with a plain assignment, so its outcome does not depend
            ' on whether 85225 matched. Branch A requires Outswing, an "Oak" sill and a depth over
            ' 4.5625, then exterior door, sub-unit included frame, two wide and turned off. Unlike
            ' the 85225 rule, it never tests component parts sill only.
            bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Outswing" _
            AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
            bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" _
            AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
            AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            ' IsExteriorDoor may already be cached from the 85225 rule for this unit, in which
            ' case no new CustomCondition call is made.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
            End If
            ' IsSubUnitIncludedFrame is tested only by this rule, and it is computed lazily in the
            ' same way as the other conditions.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
            End If
            ' Width requirement for this rule's first four branches: the unit must satisfy
            ' IsTwoWide.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_IsTwoWide Then
                    windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_IsTwoWide = False
                End If
                bSkipRemainingTests = windowInfo.CF_IsTwoWide
            End If
            ' TurnedOff is shared with the 85225 rule's Outswing branches and comes from the cache
            ' if either of them already evaluated it.
            If bSkipRemainingTests Then
                If True AndAlso windowInfo.CFNotSet_TurnedOff Then
                    windowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                    windowInfo.CFNotSet_TurnedOff = False
                End If
                bSkipRemainingTests = windowInfo.CF_TurnedOff
            End If
            ' Branch B requires Inswing, an "Oak - Edge Glue" sill and the depth limit, then
            ' exterior door, sub-unit included frame and two wide.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsTwoWide Then
                        windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsTwoWide
                End If
            End If
            ' Branch C requires a "Mahogany - Edge Glue" sill. The two Mahogany branches come in
            ' the opposite order from the 85225 rule, which does not change the result, because
            ' any match leads to the same price.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsTwoWide Then
                        windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsTwoWide
                End If
            End If
            ' Branch D is the same as branch B except that the sill answer must be "Mahogany - No
            ' Edge Glue".
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsTwoWide Then
                        windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsTwoWide
                End If
            End If
            ' Branch E repeats branch A with three wide in place of two wide. A three-wide Oak
            ' unit can therefore match both rules and receive both sill amounts.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Outswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                ' The IsThreeWide value here is the one cached during the 85225 rule, if that rule
                ' already reached its three-wide branches for this unit.
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_TurnedOff Then
                        windowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_TurnedOff = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_TurnedOff
                End If
            End If
            ' Branch F requires Inswing, an "Oak - Edge Glue" sill and the depth limit, then
            ' exterior door, sub-unit included frame and three wide.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
            End If
            ' Branch G is the same as branch F except that the sill answer must be "Mahogany -
            ' Edge Glue".
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
            End If
            ' Branch H is the same as branch F with a "Mahogany - No Edge Glue" sill. If it fails
            ' as well, the unit receives no 85226 amount.
            If Not bSkipRemainingTests Then
                bSkipRemainingTests = windowInfo.QV24_Unit_OperationAnswer = "Inswing" _
                AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" _
                AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bSkipRemainingTests = bSkipRemainingTests AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 _
                AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsExteriorDoor
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bSkipRemainingTests Then
                    If True AndAlso windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(varPriceMods, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bSkipRemainingTests = windowInfo.CF_IsThreeWide
                End If
            End If
            ' Uses the same steps as the 85225 block: add to the existing value, then record
            ' history. If both rules matched, "Sill" ends as its prior value plus both looked-up
            ' amounts; with 12.5 to start, 30 and then 20 give 62.5.
            If bSkipRemainingTests Then
                strWHC = windowInfo.QV16_Unit_PricingLookupAnswer
                strMfgType = String.Empty
                ' The only differences from the first application are this lookup key and history
                ' id 85226.
                strPricingLookup = "XD Oak Sill 2Wide 2017"
                fVarPriceModById = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strPricingLookup, "0", strWHC, strMfgType, m_iPriceBookID)
                fVarPriceMod = fVarPriceModById
                fVarPriceModById = fVarPriceModById + varPriceMods.GetPriceModValue("Sill")
                varPriceMods.SetPriceModValue("Sill", fVarPriceModById)
                ' The total recorded here already includes any amount the 85225 rule added, while
                ' the increment is only this rule's looked-up amount.
                AddPricingHistory("Sill", fVarPriceModById, i, -1, SubUnitTypes.None, -1, "+", 85226, fVarPriceMod, False)
            End If
        Next
    End Sub

End Class
