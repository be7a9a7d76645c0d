' Computes sill-related price modifications for every unit in one pricing pass. Results are
' written into each unit's PriceModContainer under the keys "Sill" and "Sill PF", and every change
' is logged through AddPricingHistory. For each unit the method walks a fixed sequence of rules.
' Each rule combines question answers with named custom conditions. The answers are the operation,
' door sill type, jamb depth, reinforced sill and sash material, and each counts only while its
' question is visible. The custom condition results are cached on the WindowInfo, so later rules
' reuse them. A matching rule either adds to the current Sill amount or replaces it, so the order
' of the rules decides the final price. Amounts come from pricing-attribute tables, keyed by the
' unit's pricing lookup answer, or from named custom value routines.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data.SqlClient
Imports WeltaRia.Extensions
Imports WeltaRia.PKLibrary.Extensions
Imports WeltaRia.DataObjects
Imports WeltaRia.SortExt

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing
    ''' <summary>
    ''' Runs Pricing Set 86 over the first iWindowCount units. Index i of m_lUnitPriceMods,
    ''' lWinInfos and lGaInfos must describe the same unit. Each of these must hold at least
    ''' iWindowCount entries, and lWsInfos at least iWindowsetCount, or the indexing throws. With
    ''' iWindowCount of zero the loop body never runs and nothing changes. The state written
    ''' directly here is the price mod containers, the cached condition fields on each WindowInfo
    ''' and the pricing history.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S86(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
        ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
        ByVal lWsInfos As WindowSetInfo_PB7(), _
        ByVal lMullInfos As MullInfo_PB7(), _
        ByVal lWinInfos As WindowInfo_PB7(), _
        ByVal lGaInfos As GrilleAppInfo_PB7(), _
        ByVal lGlassInfos As GlassInfo_PB7()(), _
        ByVal lSlabInfos As SlabInfo_PB7()(), _
        ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        '1: Calculate Common Windows
        'Pricing Set 86: 
        Dim iPriceLoop As Integer
        ' Holds the value written back to the container. For "+" steps it is the step's amount
        ' plus whatever the key already held; for "=" steps it equals the step's amount. Declared
        ' Single, so every amount here is single precision.
        Dim dbPriceModValue As Single
        ' Keeps the amount produced by the current step on its own, apart from any total, so the
        ' history entry can show both the step's amount and the resulting container value.
        Dim dbActualValue As Single
        ' Set by the window-set search below. It starts as Nothing and is declared outside the
        ' unit loop, so it is not reset between units.
        Dim WindowSetInfo As WindowSetInfo_PB7 = Nothing
        Dim iIndex2 As Integer
        ' Row key for the pricing-table lookups, taken from the unit's pricing lookup answer just
        ' before each lookup.
        Dim q16answer As String
        Dim lookupUnit As String
        ' Name of the pricing-attribute table passed to the next DataAccess.LookupPricingAttr
        ' call. It is assigned afresh before every lookup.
        Dim lookupTable As String

        Dim GrilleAppInfo As GrilleAppInfo_PB7
        ' Match flag shared by every rule. Each rule first overwrites it from scratch, narrows it
        ' with AndAlso terms and cached conditions, and applies its price only while it is still
        ' True at the end.
        Dim bDoProcessing As Boolean
        ' The current unit's container. Every GetPriceModValue and SetPriceModValue call below
        ' goes to it, so amounts left by one rule are seen by the rules after it.
        Dim oPriceMod As PriceModContainer
        Dim WindowInfo As WindowInfo_PB7
        ' One pass per unit. Every rule below is evaluated independently for each unit, and the
        ' only state carried between units is the variables declared above.
        For iPriceLoop = 0 To iWindowCount - 1
            ' The container is read from the class-level list by the same index as the window
            ' info, which is what ties prices and history to the right unit.
            oPriceMod = m_lUnitPriceMods(iPriceLoop)
            WindowInfo = lWinInfos(iPriceLoop)
            ' Fetched for the unit but not read by any rule in this set.
            GrilleAppInfo = lGaInfos(iPriceLoop)
            'region Code Pricing Set 86
            For iIndex2 = 0 To iWindowsetCount - 1
                ' Linear search over the window sets. The first set whose Windows collection
                ' contains this unit's window is taken, and Exit For stops the search there.
                If lWsInfos(iIndex2).windowSet.Windows.Contains(WindowInfo.oWindow) Then
                    WindowSetInfo = lWsInfos(iIndex2)
                    Exit For
                End If
            Next iIndex2
            ' First alternative of the oak-sill rule. Each answer test is paired with IsVisible,
            ' so a stored answer on a hidden question never matches. AndAlso stops at the first
            ' False term, so IsVisible is not called after a mismatch.
            bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
            bDoProcessing = bDoProcessing _
              AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            ' The jamb depth must be strictly greater than 4.5625. A depth of exactly 4.5625
            ' fails, while 4.6875 passes.
            bDoProcessing = bDoProcessing _
              AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            If bDoProcessing Then
                ' Lazy cache. While the CFNotSet_ flag is True, CustomCondition is called once
                ' with this unit's container and the price book, the result is stored in the CF_
                ' field and the flag is cleared. Both statements after Then belong to the
                ' single-line If, so the flag is cleared only when the value was actually
                ' computed. Later checks of the same condition for this unit read the stored field
                ' instead of calling again.
                If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                ' Custom conditions run only after all answer checks have passed, because this
                ' block is skipped once the flag is False. Costly conditions are therefore not
                ' evaluated for units that already fail on their answers.
                bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                bDoProcessing = WindowInfo.CF_IsExteriorDoor
            End If
            ' The two-wide test comes after the exterior-door test, so IsTwoWide is computed only
            ' for units that already passed every earlier term of this alternative.
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsTwoWide Then WindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsTwoWide = False
                bDoProcessing = WindowInfo.CF_IsTwoWide
            End If
            ' TurnedOff is the last term of this first alternative. If it is False, the next Not
            ' (bDoProcessing) block tries the other alternatives.
            If bDoProcessing Then
                If WindowInfo.CFNotSet_TurnedOff Then WindowInfo.CF_TurnedOff = CustomCondition("TurnedOff", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_TurnedOff = False
                bDoProcessing = WindowInfo.CF_TurnedOff
            End If
            ' Each Not (bDoProcessing) block acts as an OR branch. It is tried only when every
            ' earlier alternative failed, and once one succeeds the flag stays True and the
            ' remaining blocks are skipped. This branch needs Inswing, an "Oak - Edge Glue" sill,
            ' a depth over 4.5625, component-parts sill only, exterior door and two wide, with no
            ' TurnedOff term.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)

                ' Cached results from the failed first alternative are reused here. If
                ' IsComponentPartsSillOnly was already computed for this unit, no new
                ' CustomCondition call is made.
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsTwoWide Then WindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsTwoWide = False
                    bDoProcessing = WindowInfo.CF_IsTwoWide
                End If
            End If
            ' Same as the previous alternative, except the sill answer must be "Mahogany - Edge
            ' Glue".
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)

                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsTwoWide Then WindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsTwoWide = False
                    bDoProcessing = WindowInfo.CF_IsTwoWide
                End If
            End If
            ' Same two-wide Inswing alternative, this time for a "Mahogany - No Edge Glue" sill.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)

                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsTwoWide Then WindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsTwoWide = False
                    bDoProcessing = WindowInfo.CF_IsTwoWide
                End If
            End If
            ' Three-wide counterpart of the first alternative. It again needs Outswing with an Oak
            ' sill, but uses IsThreeWide in place of IsTwoWide and still requires TurnedOff.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                ' Once IsThreeWide is cached here, the later three-wide alternatives and the
                ' low-profile rules read it without calling CustomCondition again.
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_TurnedOff Then WindowInfo.CF_TurnedOff = CustomCondition("TurnedOff", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_TurnedOff = False
                    bDoProcessing = WindowInfo.CF_TurnedOff
                End If
            End If
            ' The Inswing three-wide alternatives mirror the three two-wide ones, using the same
            ' three sill answers, and none of them has a TurnedOff term.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Oak - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)

                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
            End If
            ' Inswing three-wide alternative for the "Mahogany - Edge Glue" sill.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)

                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
            End If
            ' Last alternative of the oak-sill rule: Inswing, three-wide, with a "Mahogany - No
            ' Edge Glue" sill.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Mahogany - No Edge Glue" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 4.5625 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)

                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
            End If
            ' Any one of the eight alternatives lets the oak sill price through. Example: an
            ' Inswing, two-wide exterior door with a "Mahogany - No Edge Glue" sill, depth 5 and
            ' component-parts sill only. It fails the first alternative on Outswing, the second
            ' and third on the sill answer, and matches the fourth.
            If bDoProcessing Then
                'Product Specifications
                q16answer = WindowInfo.QV16_Unit_PricingLookupAnswer
                lookupUnit = String.Empty
                lookupTable = "XD Oak Sill 2Wide 2017"
                ' Reads the amount from the named table using key "0", the unit's pricing lookup
                ' answer, lookupUnit and the price book. The same table is used whether the
                ' matching alternative was two-wide or three-wide.
                dbActualValue = DataAccess.LookupPricingAttr(lookupTable, _
                                                             "0", q16answer, lookupUnit, _
                                                             m_iPriceBookID)
                dbPriceModValue = dbActualValue
                ' Adds onto whatever Sill holds when this runs instead of replacing it. Example:
                ' with 30 already stored and 45 looked up, Sill becomes 75 and the history logs 75
                ' beside the step amount 45.
                dbPriceModValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dbPriceModValue)
                ' The history entry records the new total, the unit index, the operation "+", the
                ' identifier 85227 and the step amount. The final False differs from the Sill PF
                ' entry at the end of the method.
                AddPricingHistory("Sill", dbPriceModValue, _
                                  iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                                  "+", 85227, dbActualValue, False)
            End If

            ' Reinforced sill rule, independent of the oak rule. It starts from a fresh flag, so a
            ' unit can receive both the oak amount and this one, and the two amounts accumulate in
            ' Sill.
            bDoProcessing = wrapProps.QV101_CasingJambsTrim_ReinforcedSillAnswer = "Yes" AndAlso IsVisible(wrapProps.Q101_CasingJambsTrim_ReinforcedSill)
            If bDoProcessing Then
                ' The amount comes from the ReturnReinforcedSillPrice custom value routine, which
                ' is called with this unit's container and the price book rather than from a
                ' table.
                dbPriceModValue = CustomValue("ReturnReinforcedSillPrice", _
                                              New NonCS_Pricing.CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                dbActualValue = dbPriceModValue
                ' Added to the existing Sill value, in the same way as the oak rule.
                dbPriceModValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dbPriceModValue)
                AddPricingHistory("Sill", dbPriceModValue, _
                                  iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                                  "+", 85228, dbActualValue, False)
            End If
            ' Low-profile one-wide rule, identifier 85231. Every alternative needs Outswing and an
            ' "Aluminum Low Profile" sill. This first alternative then needs exterior door,
            ' sub-unit included frame and one wide.
            bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
            bDoProcessing = bDoProcessing _
              AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                bDoProcessing = WindowInfo.CF_IsExteriorDoor
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsOneWide Then WindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsOneWide = False
                bDoProcessing = WindowInfo.CF_IsOneWide
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsSubUnitIncludedFrame Then WindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                bDoProcessing = WindowInfo.CF_IsSubUnitIncludedFrame
            End If
            ' Second alternative: exterior door with sub-unit included frame, but three wide
            ' instead of one wide.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsSubUnitIncludedFrame Then WindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    bDoProcessing = WindowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
            End If
            ' Third alternative: component-parts sill only, exterior door and one wide, with no
            ' sub-unit frame test.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsOneWide Then WindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsOneWide = False
                    bDoProcessing = WindowInfo.CF_IsOneWide
                End If
            End If
            ' Fourth alternative: component-parts sill only, exterior door and three wide.
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
            End If
            ' This rule uses "=", so Sill is replaced rather than added to, and an amount already
            ' there, such as the reinforced-sill price, is overwritten. The oak rule cannot have
            ' matched this unit, because it needs a different answer to the same sill question.
            If bDoProcessing Then
                'Product Specifications
                q16answer = WindowInfo.QV16_Unit_PricingLookupAnswer
                lookupUnit = String.Empty
                ' The one-wide table is used for every alternative above, including the three-wide
                ' ones.
                lookupTable = "XD Low Profile Sill Outswing 1Wide 2017"
                dbActualValue = DataAccess.LookupPricingAttr(lookupTable, _
                                                             "0", q16answer, lookupUnit, _
                                                             m_iPriceBookID)
                dbPriceModValue = dbActualValue
                oPriceMod.SetPriceModValue("Sill", dbPriceModValue)
                AddPricingHistory("Sill", dbPriceModValue, _
                                  iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                                  "=", 85231, dbActualValue, False)
            End If

            ' Low-profile two-wide rule, identifier 85232, with "=". It matches exterior door with
            ' sub-unit included frame and two wide, or component-parts sill only with exterior
            ' door and two wide.
            bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
            bDoProcessing = bDoProcessing _
              AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                bDoProcessing = WindowInfo.CF_IsExteriorDoor
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsSubUnitIncludedFrame Then WindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                bDoProcessing = WindowInfo.CF_IsSubUnitIncludedFrame
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsTwoWide Then WindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsTwoWide = False
                bDoProcessing = WindowInfo.CF_IsTwoWide
            End If
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsTwoWide Then WindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsTwoWide = False
                    bDoProcessing = WindowInfo.CF_IsTwoWide
                End If
            End If
            ' Replaces Sill, like the one-wide rule. For a two-wide unit the result is the 2Wide
            ' amount alone, and any reinforced-sill addition is lost.
            If bDoProcessing Then
                'Product Specifications
                q16answer = WindowInfo.QV16_Unit_PricingLookupAnswer
                lookupUnit = String.Empty
                lookupTable = "XD Low Profile Sill Outswing 2Wide 2017"
                dbActualValue = DataAccess.LookupPricingAttr(lookupTable, _
                                                             "0", q16answer, lookupUnit, _
                                                             m_iPriceBookID)
                dbPriceModValue = dbActualValue
                oPriceMod.SetPriceModValue("Sill", dbPriceModValue)
                AddPricingHistory("Sill", dbPriceModValue, _
                                  iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                                  "=", 85232, dbActualValue, False)
            End If

            ' Low-profile three-wide rule, identifier 85233. It uses the same conditions as the
            ' two-wide rule, with IsThreeWide in place of IsTwoWide.
            bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
            bDoProcessing = bDoProcessing _
              AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                bDoProcessing = WindowInfo.CF_IsExteriorDoor
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsSubUnitIncludedFrame Then WindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                bDoProcessing = WindowInfo.CF_IsSubUnitIncludedFrame
            End If
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                bDoProcessing = WindowInfo.CF_IsThreeWide
            End If
            If Not (bDoProcessing) Then
                bDoProcessing = WindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(WindowInfo.Q24_Unit_Operation)
                bDoProcessing = bDoProcessing _
                  AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Aluminum Low Profile" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                    bDoProcessing = WindowInfo.CF_IsExteriorDoor
                End If
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsThreeWide Then WindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsThreeWide = False
                    bDoProcessing = WindowInfo.CF_IsThreeWide
                End If
            End If
            ' This rule reads the 2Wide table but adds to Sill. Example: a three-wide unit that
            ' fails the two-wide rule first gets Sill set to its 1Wide amount, say 40, by the
            ' one-wide rule. If the 2Wide lookup returns 70, Sill ends at 110.
            If bDoProcessing Then
                'Product Specifications
                q16answer = WindowInfo.QV16_Unit_PricingLookupAnswer
                lookupUnit = String.Empty
                lookupTable = "XD Low Profile Sill Outswing 2Wide 2017"
                dbActualValue = DataAccess.LookupPricingAttr(lookupTable, _
                                                             "0", q16answer, lookupUnit, _
                                                             m_iPriceBookID)
                dbPriceModValue = dbActualValue
                ' The addition relies on the one-wide rule having run first in this pass. Moving
                ' this block above it would change the result for three-wide units.
                dbPriceModValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dbPriceModValue)
                AddPricingHistory("Sill", dbPriceModValue, _
                                  iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                                  "+", 85233, dbActualValue, False)
            End If

            ' Steel (Fire Rated) sash material replaces Sill with the ReturnSteelDoorSillPrice
            ' custom value. As the last Sill step, it overrides every amount set or added earlier
            ' in this method for this unit.
            bDoProcessing = WindowInfo.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(WindowInfo.Q28_Unit_SashMaterial)
            If bDoProcessing Then
                dbPriceModValue = CustomValue("ReturnSteelDoorSillPrice", _
                                              New NonCS_Pricing.CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                dbActualValue = dbPriceModValue
                ' "=" is used here, so the oak, reinforced and low-profile amounts do not survive
                ' for a steel unit.
                oPriceMod.SetPriceModValue("Sill", dbPriceModValue)
                AddPricingHistory("Sill", dbPriceModValue, _
                                  iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                                  "=", 85234, dbActualValue, False)
            End If

            ' Sill PF rule. It needs component-parts sill only together with exterior door,
            ' sliding door, or folding door or window. There is no answer precheck here, so the
            ' IsComponentPartsSillOnly cache is filled for every unit by this point.
            If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
             New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
            bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
            If bDoProcessing Then
                If WindowInfo.CFNotSet_IsExteriorDoor Then WindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsExteriorDoor = False
                bDoProcessing = WindowInfo.CF_IsExteriorDoor
            End If
            ' Second branch, tried only when the first failed. IsComponentPartsSillOnly is already
            ' cached, so only IsSlidingDoor may need a CustomCondition call.
            If Not (bDoProcessing) Then
                If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsSlidingDoor Then WindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsSlidingDoor = False
                    bDoProcessing = WindowInfo.CF_IsSlidingDoor
                End If
            End If
            ' Third branch, for folding doors or windows, again reusing the cached sill-only
            ' result.
            If Not (bDoProcessing) Then
                If WindowInfo.CFNotSet_IsComponentPartsSillOnly Then WindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                 New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                bDoProcessing = WindowInfo.CF_IsComponentPartsSillOnly
                If bDoProcessing Then
                    If WindowInfo.CFNotSet_IsFoldingDoorOrWindow Then WindowInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", _
                     New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID)) : WindowInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    bDoProcessing = WindowInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            ' When any branch matches, the amount comes from the CalculateBoxSizeWidthPerFt custom
            ' value routine for this unit.
            If bDoProcessing Then
                dbPriceModValue = CustomValue("CalculateBoxSizeWidthPerFt", _
                 New NonCS_Pricing.CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                dbActualValue = dbPriceModValue
                ' The value is rounded to a 0.05 step with RoundingDirections.Round, while
                ' dbActualValue keeps the unrounded figure for the history entry.
                dbPriceModValue = Round(dbPriceModValue, 0.05F, RoundingDirections.Round)
                ' Stored under its own key "Sill PF" with "=", so the Sill amount computed above
                ' is left unchanged.
                oPriceMod.SetPriceModValue("Sill PF", dbPriceModValue)
                ' Unlike every Sill history entry in this method, this call passes True as its
                ' last argument.
                AddPricingHistory("Sill PF", dbPriceModValue, _
                    iPriceLoop, -1, SubUnitTypes.Undefined, -1, _
                    "=", 85235, dbActualValue, True)
            End If
            'end region
        Next

    End Sub
End Class
