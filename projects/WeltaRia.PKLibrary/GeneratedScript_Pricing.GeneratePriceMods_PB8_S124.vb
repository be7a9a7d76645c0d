' Applies glass-related price adjustments to each unit of a configuration in a single pass. For
' every window index, the unit's info record is paired with its price-mod container, and seven
' rules run in a fixed order. Four rules set the "Insulated Glass Deduct" mod outright from a
' dimensional lookup, and three add a lookup result to the unit's "Base Price". Each rule is a
' chain of answer checks and named custom conditions. Condition results are cached on the unit's
' info record, so within this method a condition is evaluated at most once per unit, however many
' rules ask for it. Every applied change is also recorded through AddPricingHistory.
Option Strict Off
Option Explicit On

Imports BrariBex.StrategyPattern.CS
Imports WeltaRia
Imports WeltaRia.Pricing
Imports WeltaRia.Data

Imports WeltaRia.Scripting.PricingProxy
Imports WeltaRia.DAS

Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing
  ''' <summary>
  ''' Processes the first iWindowCount units. lWinInfos, lGaInfos and m_lUnitPriceMods are all
  ''' indexed by the same window index, so each must hold at least iWindowCount entries, and
  ''' lWsInfos at least iWindowsetCount. A window count of zero makes the method do nothing. Price
  ''' changes land in the containers from m_lUnitPriceMods and cached condition results land on the
  ''' WindowInfo_PB8 records, so both remain after the call returns.
  ''' </summary>
  <JitInPKCaching()> _
  Private Sub GeneratePriceMods_PB8_S124(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

    ' fValue carries the lookup result and, for the additive rules, the new running total. fRate
    ' keeps the raw lookup result so the history entry can show both the amount applied and the
    ' resulting value.
    Dim fRate, fValue As Single
    Dim oGrillAppInfo As GrilleAppInfo_PB8
    Dim bCond As Boolean
    ' The current unit's price-mod container is both the target of every change and the context
    ' handed to each CustomCondition call, together with m_iPriceBookID.
    Dim oPMC As NonCS_Pricing.PriceModContainer
    Dim oUnitInfo As WindowInfo_PB8

    Dim oWinSetInfo As WindowSetInfo_PB8 = Nothing
    ' Each rule reads only the unit at index iWindow and writes only that unit's container. Units
    ' are therefore priced independently, apart from the cached flags each record carries into
    ' later calls.
    For iWindow As Integer = 0 To iWindowCount - 1
      oPMC = m_lUnitPriceMods(iWindow)
      oUnitInfo = lWinInfos(iWindow)
      oGrillAppInfo = lGaInfos(iWindow)

      ' Picks the first window set whose Windows collection contains this unit's window, and Exit
      ' For stops at that match. The variable is assigned only on a match and is declared outside
      ' the loop, so with no match it keeps whatever it held before.
      For iWindowSet As Integer = 0 To iWindowsetCount - 1
        If lWsInfos(iWindowSet).windowSet.Windows.Contains(oUnitInfo.oWindow) Then
          oWinSetInfo = lWsInfos(iWindowSet)
          Exit For
        End If
      Next

      ' Rule 1, first alternative. bCond is built as a short-circuit AND chain: each later step
      ' runs only while bCond is still True. A custom condition is therefore never evaluated once
      ' an earlier requirement has failed, and its cache flag stays set for a later rule. Any
      ' nominal size answer other than exactly "Oversized" passes.
      bCond = oUnitInfo.iShape = WeltaRia.WindowTypes.Sliding_Door AndAlso oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      ' IsVisible is consulted only after the series, size and glass answer have matched, because
      ' AndAlso stops at the first False.
      bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
      If bCond Then
        ' Lazy cache: while CFNotSet_IsLooseGlass is True, the condition has not yet been computed
        ' for this unit. The result is stored in CF_IsLooseGlass and the flag is cleared, so later
        ' rules reuse it instead of calling CustomCondition again. The same pattern repeats for
        ' every CF_ field in this method.
        If oUnitInfo.CFNotSet_IsLooseGlass Then
          oUnitInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseGlass = False
        End If
        ' Negated, so this deduct applies only when the unit is not loose glass.
        bCond = Not oUnitInfo.CF_IsLooseGlass
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSlidingDoorTransom Then
          oUnitInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSlidingDoorTransom = False
        End If
        bCond = oUnitInfo.CF_IsSlidingDoorTransom
      End If
      ' KVWPocketReplacement is the last check in every chain of every rule here and is always
      ' negated. A unit for which it holds never receives any of these adjustments.
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      ' Second alternative, tried only when the first failed, which makes the rule an OR of the
      ' two chains. It drops the Sliding_Door shape test but adds IsStandardRoundTop. Cached
      ' results from the first chain are reused: a unit that failed there on IsSlidingDoorTransom
      ' fails here on the same stored value without a new call.
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsLooseGlass Then
            oUnitInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsLooseGlass = False
          End If
          bCond = Not oUnitInfo.CF_IsLooseGlass
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsSlidingDoorTransom Then
            oUnitInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSlidingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSlidingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsStandardRoundTop Then
            oUnitInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsStandardRoundTop = False
          End If
          bCond = oUnitInfo.CF_IsStandardRoundTop
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' Sets rather than adds: "Insulated Glass Deduct" is replaced by the "LatitudeSPTInsDeduct"
      ' lookup on the owning unit's overall dimensions, using the Width_Wins rounding option.
      ' Every rule uses the same call shape; only the table name changes.
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "LatitudeSPTInsDeduct", 0)
        fRate = fValue
        oPMC.SetPriceModValue("Insulated Glass Deduct", fValue)
        ' The history entry records the operator "=", the window index that ties it to this unit,
        ' and the raw lookup value as the rate. Every rule in this method passes the same -1
        ' arguments.
        AddPricingHistory("Insulated Glass Deduct", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "=", 87535, fRate, False)
      End If

      ' Rule 2 adds the same LatitudeSPTInsDeduct lookup to Base Price, as an OR of four chains,
      ' each tried only if all earlier ones failed. This first chain needs the Sliding_Door shape,
      ' series 32, a size other than "Oversized", IsLooseFrame, IsSlidingDoorTransom and not
      ' KVWPocketReplacement. It has no glass answer check.
      bCond = oUnitInfo.iShape = WeltaRia.WindowTypes.Sliding_Door AndAlso oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseFrame Then
          oUnitInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseFrame = False
        End If
        bCond = oUnitInfo.CF_IsLooseFrame
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSlidingDoorTransom Then
          oUnitInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSlidingDoorTransom = False
        End If
        bCond = oUnitInfo.CF_IsSlidingDoorTransom
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      ' Second chain: the same as the first without the shape test, but it also requires
      ' IsStandardRoundTop.
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        If bCond Then
          If oUnitInfo.CFNotSet_IsLooseFrame Then
            oUnitInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsLooseFrame = False
          End If
          bCond = oUnitInfo.CF_IsLooseFrame
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsSlidingDoorTransom Then
            oUnitInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSlidingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSlidingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsStandardRoundTop Then
            oUnitInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsStandardRoundTop = False
          End If
          bCond = oUnitInfo.CF_IsStandardRoundTop
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' Third chain: requires the Sliding_Door shape with a visible "No Glass" answer in place of
      ' the loose frame, then IsSlidingDoorTransom and not KVWPocketReplacement.
      If Not bCond Then
        bCond = oUnitInfo.iShape = WeltaRia.WindowTypes.Sliding_Door AndAlso oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsSlidingDoorTransom Then
            oUnitInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSlidingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSlidingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' Fourth chain: the same as the third without the shape test, adding IsStandardRoundTop
      ' after the transom check.
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsSlidingDoorTransom Then
            oUnitInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSlidingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSlidingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsStandardRoundTop Then
            oUnitInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsStandardRoundTop = False
          End If
          bCond = oUnitInfo.CF_IsStandardRoundTop
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' Additive update. If the lookup returns -40 and Base Price is 500, Base Price becomes 460,
      ' and the history gets 460 as the value, -40 as the rate and the operator "+". Nothing here
      ' resets Base Price first, so each run on the same container adds the amount again.
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "LatitudeSPTInsDeduct", 0)
        fRate = fValue
        fValue += oPMC.GetPriceModValue("Base Price")
        oPMC.SetPriceModValue("Base Price", fValue)
        AddPricingHistory("Base Price", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "+", 87536, fRate, False)
      End If

      ' Rule 3 covers series 37 and has a single chain. It requires visible insulated glass,
      ' IsImpact, not IsLooseFrameOrSash, not IsLooseGlass, IsSlidingDoor and not
      ' KVWPocketReplacement, and sets the deduct from the "WindquestSPInsDeduct-Impact" table.
      bCond = oUnitInfo.iSeriesID = 37 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
      If bCond Then
        If oUnitInfo.CFNotSet_IsImpact Then
          oUnitInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsImpact = False
        End If
        bCond = oUnitInfo.CF_IsImpact
      End If
      ' A loose frame or sash excludes the unit from this deduct. Rule 4, by contrast, requires a
      ' loose frame or a loose sash before applying its additive adjustment.
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseFrameOrSash Then
          oUnitInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bCond = Not oUnitInfo.CF_IsLooseFrameOrSash
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseGlass Then
          oUnitInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseGlass = False
        End If
        bCond = Not oUnitInfo.CF_IsLooseGlass
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSlidingDoor Then
          oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSlidingDoor = False
        End If
        bCond = oUnitInfo.CF_IsSlidingDoor
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "WindquestSPInsDeduct-Impact", 0)
        fRate = fValue
        ' Sets the deduct outright, as rule 1 does. Rule 7 also writes this mod for series 37, but
        ' only when the cached IsImpact is False, so rules 3 and 7 never both apply to one unit.
        oPMC.SetPriceModValue("Insulated Glass Deduct", fValue)
        AddPricingHistory("Insulated Glass Deduct", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "=", 87537, fRate, False)
      End If

      ' Rule 4 adds the "WindquestSPInsDeduct-Impact" lookup to Base Price. Its first chain needs
      ' series 37, a size other than "Oversized", IsImpact, IsLooseFrame, IsSlidingDoor and not
      ' KVWPocketReplacement, with no glass check.
      bCond = oUnitInfo.iSeriesID = 37 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      If bCond Then
        If oUnitInfo.CFNotSet_IsImpact Then
          oUnitInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsImpact = False
        End If
        bCond = oUnitInfo.CF_IsImpact
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseFrame Then
          oUnitInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseFrame = False
        End If
        bCond = oUnitInfo.CF_IsLooseFrame
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSlidingDoor Then
          oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSlidingDoor = False
        End If
        bCond = oUnitInfo.CF_IsSlidingDoor
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      ' Second chain: requires visible insulated glass and IsLooseSash in place of IsLooseFrame.
      ' It reuses any IsImpact and IsSlidingDoor results already cached by the first chain.
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 37 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsImpact Then
            oUnitInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsImpact = False
          End If
          bCond = oUnitInfo.CF_IsImpact
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsLooseSash Then
            oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsLooseSash = False
          End If
          bCond = oUnitInfo.CF_IsLooseSash
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsSlidingDoor Then
            oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSlidingDoor = False
          End If
          bCond = oUnitInfo.CF_IsSlidingDoor
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' Adds the Impact table lookup to Base Price with "+" history, in the same way as rule 2.
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "WindquestSPInsDeduct-Impact", 0)
        fRate = fValue
        fValue += oPMC.GetPriceModValue("Base Price")
        oPMC.SetPriceModValue("Base Price", fValue)
        AddPricingHistory("Base Price", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "+", 87538, fRate, False)
      End If

      ' Rule 5 mirrors rule 1, using IsSwingingDoorTransom in place of IsSlidingDoorTransom and
      ' the "LatitudeXDTInsDeduct" table. Its first chain still tests the Sliding_Door shape.
      bCond = oUnitInfo.iShape = WeltaRia.WindowTypes.Sliding_Door AndAlso oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseGlass Then
          oUnitInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseGlass = False
        End If
        bCond = Not oUnitInfo.CF_IsLooseGlass
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSwingingDoorTransom Then
          oUnitInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSwingingDoorTransom = False
        End If
        bCond = oUnitInfo.CF_IsSwingingDoorTransom
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      ' Second chain: no shape test, with IsStandardRoundTop checked before IsSwingingDoorTransom.
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsLooseGlass Then
            oUnitInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsLooseGlass = False
          End If
          bCond = Not oUnitInfo.CF_IsLooseGlass
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsStandardRoundTop Then
            oUnitInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsStandardRoundTop = False
          End If
          bCond = oUnitInfo.CF_IsStandardRoundTop
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsSwingingDoorTransom Then
            oUnitInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSwingingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSwingingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "LatitudeXDTInsDeduct", 0)
        fRate = fValue
        ' Overwrites any value rule 1 set in this pass. A series 32 unit for which both transom
        ' conditions hold ends up with the LatitudeXDTInsDeduct value, so rule order decides which
        ' table wins.
        oPMC.SetPriceModValue("Insulated Glass Deduct", fValue)
        AddPricingHistory("Insulated Glass Deduct", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "=", 87539, fRate, False)
      End If

      ' Rule 6 mirrors rule 2, using IsSwingingDoorTransom and the LatitudeXDTInsDeduct table. It
      ' has four alternative chains: shape with loose frame, loose frame with round top, shape
      ' with "No Glass", and "No Glass" with round top.
      bCond = oUnitInfo.iShape = WeltaRia.WindowTypes.Sliding_Door AndAlso oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseFrame Then
          oUnitInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseFrame = False
        End If
        bCond = oUnitInfo.CF_IsLooseFrame
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSwingingDoorTransom Then
          oUnitInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSwingingDoorTransom = False
        End If
        bCond = oUnitInfo.CF_IsSwingingDoorTransom
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        If bCond Then
          If oUnitInfo.CFNotSet_IsLooseFrame Then
            oUnitInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsLooseFrame = False
          End If
          bCond = oUnitInfo.CF_IsLooseFrame
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsStandardRoundTop Then
            oUnitInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsStandardRoundTop = False
          End If
          bCond = oUnitInfo.CF_IsStandardRoundTop
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsSwingingDoorTransom Then
            oUnitInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSwingingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSwingingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      If Not bCond Then
        bCond = oUnitInfo.iShape = WeltaRia.WindowTypes.Sliding_Door AndAlso oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsSwingingDoorTransom Then
            oUnitInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSwingingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSwingingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' In this last alternative, IsStandardRoundTop is evaluated before the transom condition,
      ' whereas rule 2's fourth chain checks the transom first. Because results are cached, the
      ' outcome is the same, but the order decides which conditions get computed when an early one
      ' fails.
      If Not bCond Then
        bCond = oUnitInfo.iSeriesID = 32 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
        If bCond Then
          If oUnitInfo.CFNotSet_IsStandardRoundTop Then
            oUnitInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsStandardRoundTop = False
          End If
          bCond = oUnitInfo.CF_IsStandardRoundTop
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_IsSwingingDoorTransom Then
            oUnitInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_IsSwingingDoorTransom = False
          End If
          bCond = oUnitInfo.CF_IsSwingingDoorTransom
        End If
        If bCond Then
          If oUnitInfo.CFNotSet_KVWPocketReplacement Then
            oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
            oUnitInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bCond = Not oUnitInfo.CF_KVWPocketReplacement
        End If
      End If
      ' If rule 2 also matched this unit, both the LatitudeSPT and LatitudeXDT lookups are added
      ' to Base Price, each with its own history entry.
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "LatitudeXDTInsDeduct", 0)
        fRate = fValue
        fValue += oPMC.GetPriceModValue("Base Price")
        oPMC.SetPriceModValue("Base Price", fValue)
        AddPricingHistory("Base Price", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "+", 87540, fRate, False)
      End If

      ' Rule 7 is rule 3 with IsImpact negated and the "WindquestSPInsDeduct-NonImpact" table.
      ' IsImpact comes from the cache whenever rule 3 or rule 4 has already computed it for this
      ' unit.
      bCond = oUnitInfo.iSeriesID = 37 AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
      bCond = bCond AndAlso oUnitInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oUnitInfo.Q23_Glass_Glass)
      If bCond Then
        If oUnitInfo.CFNotSet_IsImpact Then
          oUnitInfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsImpact = False
        End If
        bCond = Not oUnitInfo.CF_IsImpact
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseFrameOrSash Then
          oUnitInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bCond = Not oUnitInfo.CF_IsLooseFrameOrSash
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsLooseGlass Then
          oUnitInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsLooseGlass = False
        End If
        bCond = Not oUnitInfo.CF_IsLooseGlass
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_IsSlidingDoor Then
          oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_IsSlidingDoor = False
        End If
        bCond = oUnitInfo.CF_IsSlidingDoor
      End If
      If bCond Then
        If oUnitInfo.CFNotSet_KVWPocketReplacement Then
          oUnitInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
          oUnitInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bCond = Not oUnitInfo.CF_KVWPocketReplacement
      End If
      ' This is the last rule for the unit. The loop then moves to the next window index, which
      ' has its own container and info record.
      If bCond Then
        fValue = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Overall_Dimensions, False, RoundFirst.Width_Wins, "WindquestSPInsDeduct-NonImpact", 0)
        fRate = fValue
        oPMC.SetPriceModValue("Insulated Glass Deduct", fValue)
        AddPricingHistory("Insulated Glass Deduct", fValue, iWindow, -1, CType(-1, SubUnitTypes), -1, "=", 87541, fRate, False)
      End If
    Next
  End Sub
End Class
