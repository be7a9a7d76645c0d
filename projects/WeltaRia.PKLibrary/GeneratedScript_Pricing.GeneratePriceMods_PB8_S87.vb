' Adds per-unit sill price modifiers during a pricing run. For each window index it takes that
' window's PriceModContainer from m_lUnitPriceMods and runs a fixed sequence of rule groups. The
' groups test the window's answers (unit operation, sash material, pricing lookup) and the wrap
' properties (door sill, jamb depth, reinforced sill). A matching group either adds to or replaces
' the container's "Sill" value, or sets "Sill PF", and records the change with AddPricingHistory
' under its own numeric id. Named checks go through CustomCondition at most once per window and
' are cached in the CF_/CFNotSet_ pairs on winInfo, so later groups reuse the first answer. The
' groups run top to bottom, and later "=" groups overwrite what earlier groups wrote, so the order
' of the blocks decides the final price.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "GeneratedScriptFunctions_S87"

    ''' <summary>
    ''' Each index from 0 to iWindowCount - 1 is read from m_lUnitPriceMods, lWinInfos and lGaInfos,
    ''' so each must hold at least iWindowCount entries or the access throws. The same holds for
    ''' lWsInfos up to iWindowsetCount. With iWindowCount of zero the loop body never runs and no
    ''' price mod changes. Results go only into the per-window containers and the pricing history;
    ''' nothing is returned.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S87(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Working cost for the current rule. For "+" rules it ends up holding the rule's amount
        ' plus the Sill value already in the container. For "=" rules it holds just the new
        ' amount.
        Dim cost_PB8 As Single
        ' Holds the amount a rule produced before it is summed with the existing Sill value or
        ' rounded. It is passed as the last value argument of AddPricingHistory, next to the final
        ' cost.
        Dim priceExponent_PB8 As Single
        Dim wsInfo_PB8 As WindowSetInfo_PB8 = Nothing
        Dim winInfo As WindowInfo_PB8
        Dim ga As GrilleAppInfo_PB8
        ' Row key for the pricing table lookups, taken from the window's pricing lookup answer in
        ' each lookup rule.
        Dim chart As String
        Dim table As String
        ' Passed to every table lookup as an empty string; each lookup rule resets it first.
        Dim exceptionRow As String
        ' Reused by every rule group. Each group resets it from its first test and narrows it
        ' through an AND chain. Each If Not conditionMet block starts the next OR alternative only
        ' when every earlier alternative in the group failed.
        Dim conditionMet As Boolean
        ' Per-window set of named price mods; the keys used here are "Sill" and "Sill PF", read
        ' with GetPriceModValue and written with SetPriceModValue.
        Dim container As NonCS_Pricing.PriceModContainer
        For wIndx As Integer = 0 To iWindowCount - 1
            ' The container at the same index as the window receives all of this window's price
            ' mods. It is also passed to every CustomCondition and CustomValue call, so each named
            ' check and value is computed for this window's container and price book.
            container = CType(m_lUnitPriceMods.Item(wIndx), PriceModContainer)
            winInfo = lWinInfos(wIndx)
            ga = lGaInfos(wIndx)
            '   Find out what windowset the current window is in
            For wsIndex As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(wsIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo_PB8 = lWsInfos(wsIndex)
                    Exit For
                End If
            Next
            ' First of eight OR alternatives for the oak/mahogany sill charge. Each alternative is
            ' an AND chain in which the plain answer-and-visibility tests come first, and the
            ' CustomCondition checks run only after those pass. This one needs an Outswing
            ' operation, an "Oak" sill, jamb depth over 4.5625, and the component-parts,
            ' exterior-door, two-wide and TurnedOff checks.
            conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
            If conditionMet Then
                ' The stored answer is compared first and visibility is checked only on a match. A
                ' hidden question fails the test even when its stored answer matches.
                conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            End If
            If conditionMet Then
                ' The comparison is strictly greater, so a jamb depth of exactly 4.5625 fails and
                ' 4.75 passes; the same threshold appears in all eight alternatives.
                conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
            End If
            If conditionMet Then
                ' Lazy cache: while CFNotSet_ is True, the named CustomCondition is evaluated,
                ' stored in CF_, and the flag is cleared. From then on, this group and every later
                ' one read the stored result on winInfo instead of evaluating again. The same
                ' pattern is used for every named check below.
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' conditionMet takes the cached result whether it was just computed or stored
                ' earlier, so an earlier False for this check also ends this chain without a new
                ' evaluation.
                conditionMet = winInfo.CF_IsComponentPartsSillOnly
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionMet = winInfo.CF_IsExteriorDoor
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                conditionMet = winInfo.CF_IsTwoWide
            End If
            If conditionMet Then
                ' TurnedOff is the last link of this chain. When it is False, the Outswing oak
                ' case does not price even if every other test passed, and control moves on to the
                ' Inswing alternatives.
                If winInfo.CFNotSet_TurnedOff Then
                    winInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_TurnedOff = False
                End If
                conditionMet = winInfo.CF_TurnedOff
            End If
            ' Second alternative, tried only if the first failed: Inswing with an "Oak - Edge
            ' Glue" sill, deep jamb, component parts, exterior door and two wide. Unlike the
            ' Outswing alternatives, it does not require TurnedOff.
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    conditionMet = winInfo.CF_IsTwoWide
                End If
            End If
            ' The third and fourth alternatives repeat the Inswing two-wide chain, first for
            ' "Mahogany - Edge Glue" and then for "Mahogany - No Edge Glue".
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    conditionMet = winInfo.CF_IsTwoWide
                End If
            End If
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    conditionMet = winInfo.CF_IsTwoWide
                End If
            End If
            ' Alternatives five to eight repeat the first four with IsThreeWide in place of
            ' IsTwoWide, and the Outswing oak case again also requires TurnedOff. Any named check
            ' already reached in an earlier alternative is read from the cache here rather than
            ' evaluated again.
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_TurnedOff Then
                        winInfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_TurnedOff = False
                    End If
                    conditionMet = winInfo.CF_TurnedOff
                End If
            End If
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    conditionMet = (wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            ' Any of the eight alternatives leads to this single lookup. The same oak table serves
            ' both the two-wide and the three-wide alternatives.
            If conditionMet Then
                chart = winInfo.QV16_Unit_PricingLookupAnswer
                exceptionRow = String.Empty
                ' The table name is a fixed literal shared by all eight oak and mahogany
                ' alternatives, so changing it changes the table each of them reads.
                table = "XD Oak Sill 2Wide 2017"
                cost_PB8 = DataAccess.LookupPricingAttr(table, "0", chart, exceptionRow, m_iPriceBookID)  'lookup the cost in the pricing tables
                ' The raw table amount is kept for the history record before it is combined with
                ' the existing Sill value.
                priceExponent_PB8 = cost_PB8
                ' This rule is additive: it adds to whatever Sill the container already holds,
                ' including values written before this method ran. Example: an existing Sill of 25
                ' and a table amount of 60 give a Sill of 85, and the history records 85 with the
                ' raw 60.
                cost_PB8 += container.GetPriceModValue("Sill")
                container.SetPriceModValue("Sill", cost_PB8)
                ' The "+" marker and id 86956 identify this rule in the history; the omitted
                ' optional arguments keep their defaults.
                AddPricingHistory("Sill", cost_PB8, wIndx, , , , "+", 86956, priceExponent_PB8)
            End If
            ' Independent of the oak group: a visible reinforced-sill answer of "Yes" adds a
            ' custom amount to Sill, on top of any oak charge from above.
            conditionMet = (wrapProps.QV101_CasingJambsTrim_ReinforcedSillAnswer = "Yes" AndAlso IsVisible(wrapProps.Q101_CasingJambsTrim_ReinforcedSill))
            If conditionMet Then
                ' Unlike the table rules, the amount comes from a named custom value computed for
                ' this window's container and price book.
                cost_PB8 = CustomValue("ReturnReinforcedSillPrice", New CustomPricingValueParam(container, m_iPriceBookID))
                priceExponent_PB8 = cost_PB8
                cost_PB8 += container.GetPriceModValue("Sill")
                container.SetPriceModValue("Sill", cost_PB8)
                ' History id 86957 with "+". The recorded cost is the running Sill total, and the
                ' raw custom amount goes in the last argument.
                AddPricingHistory("Sill", cost_PB8, wIndx, , , , "+", 86957, priceExponent_PB8)
            End If
            ' Low-profile one-wide group: four OR alternatives, each needing an Outswing operation
            ' and an "Aluminum Low Profile" sill. They are: exterior door, one wide and sub-unit
            ' included frame; exterior door, sub-unit included frame and three wide; component
            ' parts, exterior door and one wide; component parts, exterior door and three wide.
            ' Three-wide units match here as well, so they first receive the one-wide price.
            conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
            If conditionMet Then
                conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionMet = winInfo.CF_IsExteriorDoor
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                conditionMet = winInfo.CF_IsOneWide
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                conditionMet = winInfo.CF_IsSubUnitIncludedFrame
            End If
            ' Second alternative: the same operation, sill and exterior-door tests, with sub-unit
            ' included frame and three wide.
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    conditionMet = winInfo.CF_IsSubUnitIncludedFrame
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            ' The third and fourth alternatives replace the sub-unit included frame test with
            ' component parts sill only, first with one wide and then with three wide.
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsOneWide Then
                        winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsOneWide = False
                    End If
                    conditionMet = winInfo.CF_IsOneWide
                End If
            End If
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            ' The window's pricing lookup answer picks the row of the one-wide low-profile table.
            ' exceptionRow is empty and the price book id is passed along, as in the oak rule.
            If conditionMet Then
                chart = winInfo.QV16_Unit_PricingLookupAnswer
                exceptionRow = String.Empty
                table = "XD Low Profile Sill Outswing 1Wide 2017"
                cost_PB8 = DataAccess.LookupPricingAttr(table, "0", chart, exceptionRow, m_iPriceBookID)  'lookup the cost in the pricing tables
                priceExponent_PB8 = cost_PB8
                ' Sets Sill with "=", replacing anything held before, including any
                ' reinforced-sill addition from above. The oak group and this group need different
                ' door sill answers, so an oak charge and this price never apply to the same
                ' window.
                container.SetPriceModValue("Sill", cost_PB8)
                AddPricingHistory("Sill", cost_PB8, wIndx, , , , "=", 86960, priceExponent_PB8)
            End If
            ' Low-profile two-wide group: Outswing with "Aluminum Low Profile", plus either
            ' exterior door, sub-unit included frame and two wide, or component parts, exterior
            ' door and two wide.
            conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
            If conditionMet Then
                conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionMet = winInfo.CF_IsExteriorDoor
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                conditionMet = winInfo.CF_IsSubUnitIncludedFrame
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                conditionMet = winInfo.CF_IsTwoWide
            End If
            ' The second alternative uses component parts sill only instead of sub-unit included
            ' frame.
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    conditionMet = winInfo.CF_IsTwoWide
                End If
            End If
            If conditionMet Then
                chart = winInfo.QV16_Unit_PricingLookupAnswer
                exceptionRow = String.Empty
                table = "XD Low Profile Sill Outswing 2Wide 2017"
                cost_PB8 = DataAccess.LookupPricingAttr(table, "0", chart, exceptionRow, m_iPriceBookID)  'lookup the cost in the pricing tables
                priceExponent_PB8 = cost_PB8
                ' Replaces Sill with the two-wide table amount, recorded with "=" under id 86961.
                container.SetPriceModValue("Sill", cost_PB8)
                AddPricingHistory("Sill", cost_PB8, wIndx, , , , "=", 86961, priceExponent_PB8)
            End If
            ' Low-profile three-wide group, with tests identical to the three-wide alternatives of
            ' the one-wide group. Whenever it matches, Sill was already set to the one-wide
            ' amount, and this rule then adds the two-wide amount. With table amounts of 40 and
            ' 70, and the two-wide group not matching in between, Sill becomes 110.
            conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
            If conditionMet Then
                conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionMet = winInfo.CF_IsExteriorDoor
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                conditionMet = winInfo.CF_IsSubUnitIncludedFrame
            End If
            If conditionMet Then
                If winInfo.CFNotSet_IsThreeWide Then
                    winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsThreeWide = False
                End If
                conditionMet = winInfo.CF_IsThreeWide
            End If
            ' The second alternative uses component parts sill only instead of sub-unit included
            ' frame, as in the other low-profile groups.
            If Not conditionMet Then
                conditionMet = (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation))
                If conditionMet Then
                    conditionMet = (wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionMet = winInfo.CF_IsExteriorDoor
                End If
                If conditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            If conditionMet Then
                chart = winInfo.QV16_Unit_PricingLookupAnswer
                exceptionRow = String.Empty
                ' Same two-wide table and row key as the rule above, looked up again here.
                table = "XD Low Profile Sill Outswing 2Wide 2017"
                cost_PB8 = DataAccess.LookupPricingAttr(table, "0", chart, exceptionRow, m_iPriceBookID)  'lookup the cost in the pricing tables
                priceExponent_PB8 = cost_PB8
                ' Whenever this line runs, Sill was last written by an "=" low-profile rule above,
                ' so the sum never includes the oak or reinforced-sill amounts.
                cost_PB8 += container.GetPriceModValue("Sill")
                container.SetPriceModValue("Sill", cost_PB8)
                AddPricingHistory("Sill", cost_PB8, wIndx, , , , "+", 86962, priceExponent_PB8)
            End If
            ' Fire-rated steel sash overrides every earlier Sill rule for this window. The custom
            ' value replaces Sill, and nothing after this point in the loop writes Sill.
            conditionMet = (winInfo.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(winInfo.Q28_Unit_SashMaterial))
            If conditionMet Then
                cost_PB8 = CustomValue("ReturnSteelDoorSillPrice", New CustomPricingValueParam(container, m_iPriceBookID))
                priceExponent_PB8 = cost_PB8
                container.SetPriceModValue("Sill", cost_PB8)
                ' Recorded with "=" under id 86963; the cost and the raw amount are the same value
                ' here.
                AddPricingHistory("Sill", cost_PB8, wIndx, , , , "=", 86963, priceExponent_PB8)
            End If
            ' Sill PF group. IsComponentPartsSillOnly is evaluated here unconditionally, so after
            ' this line its cache flag is cleared, and the re-checks in the next two alternatives
            ' only read the stored result. The group amounts to component parts sill only together
            ' with exterior door, sliding door or folding door/window, tested in that order.
            If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                winInfo.CFNotSet_IsComponentPartsSillOnly = false
            End If
            conditionMet = winInfo.CF_IsComponentPartsSillOnly
            If conditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionMet = winInfo.CF_IsExteriorDoor
            End If
            ' Sliding-door alternative, tried only when the exterior-door alternative failed.
            If Not conditionMet Then
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = false
                End If
                conditionMet = winInfo.CF_IsComponentPartsSillOnly
                If conditionMet Then
                    If winInfo.CFNotSet_IsSlidingDoor Then
                        winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    conditionMet = winInfo.CF_IsSlidingDoor
                End If
            End If
            ' Folding alternative, the last of the three; its named check is evaluated only if
            ' component parts holds and both earlier alternatives failed.
            If Not conditionMet Then
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = false
                End If
                conditionMet = winInfo.CF_IsComponentPartsSillOnly
                If conditionMet Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    conditionMet = winInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            If conditionMet Then
                ' The per-foot amount comes from a named custom value rather than a table; the
                ' unrounded value is kept as the raw amount for the history.
                cost_PB8 = CustomValue("CalculateBoxSizeWidthPerFt", New CustomPricingValueParam(container, m_iPriceBookID))
                priceExponent_PB8 = cost_PB8
                ' Only this rule rounds. The value passes through Round with a 0.05 step and
                ' RoundingDirections.UpOrDown before it is stored, while priceExponent_PB8 keeps
                ' the unrounded amount.
                cost_PB8 = Round(cost_PB8, 0.05, RoundingDirections.UpOrDown)
                ' Written under "Sill PF", a key separate from "Sill", and replaced rather than
                ' added to.
                container.SetPriceModValue("Sill PF", cost_PB8)
                ' Id 86964 with "=". The history records the rounded cost and the unrounded raw
                ' amount, and this is the only history call in the method that passes the extra
                ' True argument.
                AddPricingHistory("Sill PF", cost_PB8, wIndx, , , , "=", 86964, priceExponent_PB8, True)
            End If
        Next
    End Sub

#End Region

End Class
