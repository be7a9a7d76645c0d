' Computes the "Sill" price modifier for each window unit by running four sill rules in a fixed
' order against the unit's answers and the wrapping's door-sill and jamb-depth answers. Each rule
' is an OR of alternative branches, and each branch is an AND chain of answer tests, visibility
' tests and custom conditions. The custom-condition results are cached on the WindowInfo_PB8
' object through paired CF_ and CFNotSet_ fields. A matching rule reads or writes the unit's
' PriceModContainer from m_lUnitPriceMods through GetPriceModValue and SetPriceModValue, then logs
' the step with AddPricingHistory. The first and last rules add to Sill while the two Mahogany
' rules reset it, so the order of the rules decides which earlier values survive into the final
' Sill value.
Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing

  ''' <summary>
  ''' Runs one pass over all window units and leaves its results in the price-mod containers and the
  ''' pricing history, not in a return value. iWindowCount must not exceed the lengths of
  ''' m_lUnitPriceMods, lWinInfos and lGaInfos, since all three are indexed by the same window
  ''' index. lWsInfos must hold at least iWindowsetCount entries.
  ''' </summary>
  <JitInPKCaching>
  Private Sub GeneratePriceMods_PB8_S85(ByVal iWindowCount As Integer, _
                                ByVal iMullCount As Integer, _
                                ByVal iWindowsetCount As Integer, _
                                ByVal oWrap As AVSAWrapping, _
                                ByVal wrapProps As WrapInfo_PB8, _
                                ByVal lWsInfos() As WindowSetInfo_PB8, _
                                ByVal lMullInfos() As MullInfo_PB8, _
                                ByVal lWinInfos() As WindowInfo_PB8, _
                                ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                ByVal lGlassInfos()() As GlassInfo_PB8, _
                                ByVal lSlabInfos()() As SlabInfo_PB8, _
                                ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    ' Single precision holds every price step, so sums and products here carry Single rounding.
    Dim dUnitPrice As Single
    ' Keeps the raw lookup or custom value before it is combined with the existing Sill mod, so
    ' each history entry records both the operand and the result.
    Dim dOriginalNumericValue As Single
    Dim oGaInfo As GrilleAppInfo_PB8
    Dim sLookupValue1 As String
    Dim sLookupValue2 As String
    Dim sLookupClass As String
    ' Reused by every rule. The first branch of a rule sets it, and each alternative branch runs
    ' only while it is still False. True at a rule's apply block means at least one branch
    ' matched.
    Dim bPerformLogic As Boolean
    ' Points at the current unit's container for the whole loop body, and is also handed to every
    ' CustomCondition and CustomValue call for that unit.
    Dim oPMC As PriceModContainer
    Dim oWinInfo As WindowInfo_PB8
    ' Declared once outside the loop and never reset, so a window that belongs to no set keeps the
    ' previous window's match, or Nothing for the first window.
    Dim oWsInfo As WindowSetInfo_PB8 = Nothing

    ' *************************************
    ' Add Window Unit Pricing Logic
    ' *************************************
    For iWindowIndex As Integer = 0 To iWindowCount - 1
      ' These arrays are indexed in step, so entry i of each must describe the same unit.
      oPMC = m_lUnitPriceMods(iWindowIndex)
      oWinInfo = lWinInfos(iWindowIndex)
      oGaInfo = lGaInfos(iWindowIndex)
      ' Find the sub unit's parent window set object
      For j As Integer = 0 To iWindowsetCount - 1
        ' Scans the sets in order and stops at the first one containing this window object, so a
        ' window listed in two sets resolves to the earlier set.
        If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
          oWsInfo = lWsInfos(j)
          Exit For
        End If
      Next j
      ' Windows : Door Units : 1 Wide No Sill Deduct
      bPerformLogic = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass") AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial)
      ' First branch of the No Sill rule needs a Fiberglass sash and a "No Sill" door sill. Each
      ' answer is accepted only when its question is visible, so an answer left on a hidden
      ' question never qualifies. AndAlso stops at the first failed test.
      bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
      If bPerformLogic Then
        ' A CFNotSet_ flag marks a custom condition not yet evaluated for this unit. The first
        ' test that needs it calls CustomCondition once, stores the result and clears the flag, so
        ' later rules and branches reuse the stored value instead of calling again.
        If oWinInfo.CFNotSet_IsExteriorDoor Then
          oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        ' Reached only when the answer tests passed, so CustomCondition for the exterior-door
        ' check runs only for units that could still match.
        bPerformLogic = oWinInfo.CF_IsExteriorDoor
      End If
      If bPerformLogic Then
        ' Evaluated only after the exterior-door condition came back True, following the same
        ' once-per-unit caching.
        If oWinInfo.CFNotSet_IsTwoWide Then
          oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsTwoWide = False
        End If
        bPerformLogic = oWinInfo.CF_IsTwoWide
      End If
      If bPerformLogic Then
        ' The last test of the two-wide branch. Its result alone decides whether that branch
        ' matched.
        If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
          oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
        End If
        bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
      End If
      ' Tried only when the two-wide branch failed. It repeats the sash and sill tests with
      ' three-wide in place of two-wide. When the exterior-door and included-frame conditions were
      ' already computed in the first branch, the cached values are reused and CustomCondition is
      ' not called again.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass") AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          ' The three-wide condition is computed here at most once per unit. Its cached value is
          ' reused by the three-wide branches of the last rule.
          If oWinInfo.CFNotSet_IsThreeWide Then
            oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsThreeWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsThreeWide
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
      End If
      ' Adds to whatever Sill already holds rather than replacing it. With Sill at 12.5 and a
      ' lookup result of 4, Sill becomes 16.5, and the history logs 4 as the original value.
      If bPerformLogic Then
        ' Apply No Sill Deduct 1 Wide Formula Rule here.
        sLookupValue1 = oWinInfo.QV17_Unit_NominalSizeAnswer
        sLookupValue2 = String.Empty
        sLookupClass = "XD No Sill Deduct 1Wide 2017"
        ' Reads class "XD No Sill Deduct 1Wide 2017" keyed by the unit's nominal size answer, with
        ' an empty second key, in the current price book. The same class serves whether the
        ' two-wide or the three-wide branch matched.
        dUnitPrice = DataAccess.LookupPricingAttr(sLookupClass, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
        ' Each rule step passes its own fixed number and an operator symbol ("+", "=" or "x") to
        ' AddPricingHistory, and that symbol matches the arithmetic done just before it.
        dOriginalNumericValue = dUnitPrice
        ' Apply Unit Material(s) Pricing to Unit Price
        dUnitPrice = dUnitPrice + oPMC.GetPriceModValue("Sill")
        ' Set PriceMod of command result
        oPMC.SetPriceModValue("Sill", dUnitPrice)
        ' Add the Pricing History
        AddPricingHistory("Sill", dUnitPrice, iWindowIndex, -1, CType(-1, SubUnitTypes), -1, "+", 86948, dOriginalNumericValue, False)
      End If
      ' Windows : Door Units : Mahogany No Deduct (Flat Sill) (Formula)
      bPerformLogic = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
      ' Second rule, first branch: a "Mahogany - No Edge Glue" sill on an exterior door whose sub
      ' unit includes the frame. The two alternatives below differ only in the sill answer, so any
      ' of the three Mahogany answers can qualify.
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsExteriorDoor Then
          oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        bPerformLogic = oWinInfo.CF_IsExteriorDoor
      End If
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
          oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
        End If
        bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
      End If
      ' Tried only when the previous branch failed. It uses the same door and frame tests with the
      ' plain "Mahogany" answer.
      If Not bPerformLogic Then
        bPerformLogic = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
      End If
      ' Last alternative of this rule, using the "Mahogany - Edge Glue" answer.
      If Not bPerformLogic Then
        bPerformLogic = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
      End If
      ' Replaces Sill outright ("=") with the box-size value rounded up, then multiplies it by a
      ' per-answer factor ("x"). Any Sill value an earlier rule set for this unit is discarded.
      ' Example: a box-size value of 3.42 rounds up to 3.45, and a factor of 2 then leaves Sill at
      ' 6.9.
      If bPerformLogic Then
        ' Condition Value
        dUnitPrice = CustomValue("CalculateBoxSizeWidthPerFt", New CustomPricingValueParam(oPMC, m_iPriceBookID))
        ' The history logs the unrounded CustomValue result as the original value, while Sill
        ' receives the rounded one.
        dOriginalNumericValue = dUnitPrice
        ' Round up to nearest 0.05
        dUnitPrice = Round(dUnitPrice, 0.05F, RoundingDirections.RoundUp)
        ' Set PriceMod of command result
        oPMC.SetPriceModValue("Sill", dUnitPrice)
        ' Add the Pricing History
        AddPricingHistory("Sill", dUnitPrice, iWindowIndex, -1, CType(-1, SubUnitTypes), -1, "=", 86949, dOriginalNumericValue, False)
        ' Attribute Multiplier
        sLookupValue1 = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
        ' The multiplier is keyed by the door-sill answer itself, so each Mahogany variant can
        ' carry its own factor in "XD Mahogany Sill 2017".
        sLookupValue2 = String.Empty
        sLookupClass = "XD Mahogany Sill 2017"
        dUnitPrice = DataAccess.LookupPricingAttr(sLookupClass, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
        ' The Set call just above must come before this step, because the product reads Sill back
        ' and needs the rounded box-size value stored there.
        dOriginalNumericValue = dUnitPrice
        ' Apply Unit Material(s) Pricing to Unit Price
        dUnitPrice = dUnitPrice * oPMC.GetPriceModValue("Sill")
        ' Set PriceMod of command result
        oPMC.SetPriceModValue("Sill", dUnitPrice)
        ' Add the Pricing History
        AddPricingHistory("Sill", dUnitPrice, iWindowIndex, -1, CType(-1, SubUnitTypes), -1, "x", 86950, dOriginalNumericValue, False)
      End If
      ' Windows : Door Units : Mahogany Sill Only (Component Parts) (Formula)
      bPerformLogic = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
      ' Third rule uses the same three Mahogany answers, but it is gated on the
      ' component-parts-sill-only and exterior-door conditions, with no included-frame test. Each
      ' branch checks component parts first.
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
          oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
        End If
        ' Cached like the other custom conditions, so the two alternatives below reuse this value
        ' instead of calling again.
        bPerformLogic = oWinInfo.CF_IsComponentPartsSillOnly
      End If
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsExteriorDoor Then
          oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        bPerformLogic = oWinInfo.CF_IsExteriorDoor
      End If
      ' Tried only when the previous branch failed, using the plain "Mahogany" answer.
      If Not bPerformLogic Then
        bPerformLogic = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
            oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          bPerformLogic = oWinInfo.CF_IsComponentPartsSillOnly
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
      End If
      ' Last alternative of this rule, using the "Mahogany - Edge Glue" answer.
      If Not bPerformLogic Then
        bPerformLogic = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
            oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          bPerformLogic = oWinInfo.CF_IsComponentPartsSillOnly
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
      End If
      ' Same formula as the second rule. A unit that matched both Mahogany rules has its earlier
      ' product reset by the "=" step here, so the multiplier is applied once and not compounded.
      If bPerformLogic Then
        ' Condition Value
        dUnitPrice = CustomValue("CalculateBoxSizeWidthPerFt", New CustomPricingValueParam(oPMC, m_iPriceBookID))
        dOriginalNumericValue = dUnitPrice
        ' Round up to nearest 0.05
        dUnitPrice = Round(dUnitPrice, 0.05F, RoundingDirections.RoundUp)
        ' Set PriceMod of command result
        oPMC.SetPriceModValue("Sill", dUnitPrice)
        ' Add the Pricing History
        AddPricingHistory("Sill", dUnitPrice, iWindowIndex, -1, CType(-1, SubUnitTypes), -1, "=", 86951, dOriginalNumericValue, False)
        ' Attribute Multiplier
        sLookupValue1 = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
        sLookupValue2 = String.Empty
        sLookupClass = "XD Mahogany Sill 2017"
        ' Uses the same class and key as the previous rule, so for one sill answer both rules read
        ' the same factor.
        dUnitPrice = DataAccess.LookupPricingAttr(sLookupClass, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
        dOriginalNumericValue = dUnitPrice
        ' Apply Unit Material(s) Pricing to Unit Price
        dUnitPrice = dUnitPrice * oPMC.GetPriceModValue("Sill")
        ' Set PriceMod of command result
        oPMC.SetPriceModValue("Sill", dUnitPrice)
        ' Add the Pricing History
        AddPricingHistory("Sill", dUnitPrice, iWindowIndex, -1, CType(-1, SubUnitTypes), -1, "x", 86952, dOriginalNumericValue, False)
      End If
      ' Windows : Double Hinged Door : Inswing (Formula)
      bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Outswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
      ' Fourth rule, first branch: outswing operation, an "Oak" sill and a jamb depth strictly
      ' above 4.5625. A depth of exactly 4.5625 fails and 4.6 passes, and the depth counts only
      ' while its question is visible.
      bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
      bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsExteriorDoor Then
          oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        bPerformLogic = oWinInfo.CF_IsExteriorDoor
      End If
      ' One-wide is checked only after the exterior-door condition passed, and its value is cached
      ' for the one-wide branches that follow.
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsOneWide Then
          oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsOneWide = False
        End If
        bPerformLogic = oWinInfo.CF_IsOneWide
      End If
      If bPerformLogic Then
        If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
          oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
        End If
        bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
      End If
      ' Only this outswing branch and its three-wide counterpart also require the TurnedOff custom
      ' condition to be True.
      If bPerformLogic Then
        If oWinInfo.CFNotSet_TurnedOff Then
          oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oWinInfo.CFNotSet_TurnedOff = False
        End If
        bPerformLogic = oWinInfo.CF_TurnedOff
      End If
      ' This alternative and the two after it use inswing operation with "Oak - Edge Glue",
      ' "Mahogany - No Edge Glue" or "Mahogany - Edge Glue". Each keeps the same depth limit and
      ' the exterior-door, one-wide and included-frame tests, without TurnedOff.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsOneWide Then
            oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsOneWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsOneWide
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
      End If
      ' Inswing one-wide branch with the "Mahogany - No Edge Glue" sill answer.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsOneWide Then
            oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsOneWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsOneWide
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
      End If
      ' Inswing one-wide branch with the "Mahogany - Edge Glue" sill answer.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsOneWide Then
            oWinInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsOneWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsOneWide
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
      End If
      ' Three-wide counterpart of the first branch: outswing, "Oak" and the same depth limit. It
      ' tests exterior door, included frame, three wide and TurnedOff, in that order.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Outswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsThreeWide Then
            oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsThreeWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsThreeWide
        End If
        If bPerformLogic Then
          ' TurnedOff is cached on the first branch that reaches it, so this test calls
          ' CustomCondition only when the one-wide outswing branch never got that far.
          If oWinInfo.CFNotSet_TurnedOff Then
            oWinInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_TurnedOff = False
          End If
          bPerformLogic = oWinInfo.CF_TurnedOff
        End If
      End If
      ' The remaining alternatives are the three-wide counterparts of the inswing branches, in the
      ' same sill-answer order, without TurnedOff.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsThreeWide Then
            oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsThreeWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsThreeWide
        End If
      End If
      ' Inswing three-wide branch with the "Mahogany - No Edge Glue" sill answer.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsThreeWide Then
            oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsThreeWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsThreeWide
        End If
      End If
      ' Inswing three-wide branch with the "Mahogany - Edge Glue" sill answer.
      If Not bPerformLogic Then
        bPerformLogic = (oWinInfo.QV24_Unit_OperationAnswer = "Inswing") AndAlso IsVisible(oWinInfo.Q24_Unit_Operation)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue") AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
        bPerformLogic = bPerformLogic AndAlso (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625F) AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPerformLogic = oWinInfo.CF_IsExteriorDoor
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
            oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
          End If
          bPerformLogic = oWinInfo.CF_IsSubUnitIncludedFrame
        End If
        If bPerformLogic Then
          If oWinInfo.CFNotSet_IsThreeWide Then
            oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oWinInfo.CFNotSet_IsThreeWide = False
          End If
          bPerformLogic = oWinInfo.CF_IsThreeWide
        End If
      End If
      ' Adds the lookup result to the current Sill. Mahogany answers also qualify here, so a unit
      ' that already got a Mahogany Sill of 6.9 ends at 16.9 when this lookup returns 10.
      If bPerformLogic Then
        ' Apply Oak Preferences Door Sill Formula Rule here.
        ' Attribute Multiplier
        sLookupValue1 = oWinInfo.QV16_Unit_PricingLookupAnswer
        ' The key is the unit's pricing-lookup answer rather than its nominal size. The single
        ' class "XD Oak Sill 1Wide 2017" serves both the one-wide and the three-wide branches.
        sLookupValue2 = String.Empty
        sLookupClass = "XD Oak Sill 1Wide 2017"
        dUnitPrice = DataAccess.LookupPricingAttr(sLookupClass, "0", sLookupValue1, sLookupValue2, m_iPriceBookID)
        ' The history records this raw lookup result, while Sill receives the sum.
        dOriginalNumericValue = dUnitPrice
        ' Apply Unit Material(s) Pricing to Unit Price
        dUnitPrice = dUnitPrice + oPMC.GetPriceModValue("Sill")
        ' Set PriceMod of command result
        oPMC.SetPriceModValue("Sill", dUnitPrice)
        ' Add the Pricing History
        AddPricingHistory("Sill", dUnitPrice, iWindowIndex, -1, CType(-1, SubUnitTypes), -1, "+", 86953, dOriginalNumericValue, False)
      End If
    Next iWindowIndex
  End Sub

End Class
