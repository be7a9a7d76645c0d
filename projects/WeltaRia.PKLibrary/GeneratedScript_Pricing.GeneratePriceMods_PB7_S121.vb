' Applies one section of pricing rules to each window of an order, changing that window's unit
' price modifier container. For a window index, the same position is read from m_lUnitPriceMods,
' lWinInfos and lGaInfos, so these collections must line up and each must hold at least
' iWindowCount entries. Ten rules then run in a fixed order. Each rule builds bMatch from series,
' product type and answer checks plus named custom conditions, and on a match reads an amount from
' a named dimensional table. Five rules overwrite Insulated Glass Deduct and five add into Base
' Price, and every applied change is logged through AddPricingHistory.
Option Explicit On
Option Strict Off
Imports WeltaRia.ProgrammingInterface
Imports WeltaRia.BusinessEntities
Imports WeltaRia.BusinessEntities.Structures
Imports System.Math
Imports WeltaRia.Data
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

''' <summary>
''' Custom conditions are cached on oWinInfo in pairs of fields. While CFNotSet_X is True the
''' condition has not been asked yet, so the first rule that needs it calls CustomCondition with
''' this window's price mod and m_iPriceBookID, stores the answer in CF_X and clears the flag. Later
''' rules reuse CF_X, so within one window each named condition is evaluated at most once, however
''' many rules test it.
''' </summary>
<JitInPKCaching()>
Private Sub GeneratePriceMods_PB7_S121(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    '  Price PB7. Section 121.

    Dim dValue As Single
    ' dValue keeps the raw lookup amount for the history log. dDimValue starts as the same amount
    ' and, in additive rules, becomes the new field total that is written back.
    Dim dDimValue As Single
    ' Shared by every rule. Each rule begins by assigning it afresh from plain field checks, so
    ' one rule's outcome never carries into the next rule.
    Dim bMatch As Boolean
    Dim oPriceMod As PriceModContainer
    Dim oWinInfo As WindowInfo_PB7
    Dim oWsInfo As WindowSetInfo_PB7 = Nothing



    ' Index b links the price mod, window info and grille info for one window, and is also passed
    ' to AddPricingHistory as the window position. With an iWindowCount of zero the body never
    ' runs and nothing is priced.
    For b = 0 To iWindowCount - 1
      ' The container at position b is the one every rule for this window reads and writes. It is
      ' also the one handed to each CustomCondition call, so conditions are judged against this
      ' window's unit.
      oPriceMod = m_lUnitPriceMods(CType(b, Integer))
      oWinInfo = lWinInfos(b)
      Dim oGrilleInfo As GrilleAppInfo_PB7 = lGaInfos(b)
      ' Scans the window sets in order and keeps the first one whose Windows collection contains
      ' this window. Exit For stops at that set, so a window listed in two sets maps to the
      ' earlier one.
      For j = 0 To iWindowsetCount - 1
        If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
          oWsInfo = lWsInfos(j)
          Exit For
        End If
      Next


      ' Rule one applies to series 37 windows not answered Oversized that are awning, impact and
      ' loose frame, and are not a KVWPocketReplacement. Field tests come first, and each
      ' condition block runs only while bMatch is still True, so a window that fails a field test
      ' never triggers a CustomCondition call.
      bMatch = oWinInfo.iSeriesID = 37 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      If bMatch Then
        If oWinInfo.CFNotSet_IsAwning Then
          oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsImpact Then
          oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsImpact = False
        End If
        bMatch = oWinInfo.CF_IsImpact
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrame Then
          oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrame = False
        End If
        bMatch = oWinInfo.CF_IsLooseFrame
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        ' The test is negated here, so a window that is a KVWPocketReplacement fails the rule even
        ' when every earlier condition held.
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      ' This alternative clause is tried only when the first clause failed, which makes the two
      ' clauses an OR. It adds a visible Insulated glass answer and swaps IsLooseFrame for
      ' IsLooseSash. For example, a series 37 impact awning that is loose sash but not loose frame
      ' fails the first clause at IsLooseFrame. It then matches here, reusing the cached awning
      ' and impact answers, if its glass answer is Insulated.
      If Not bMatch Then
        bMatch = oWinInfo.iSeriesID = 37 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
        ' Because AndAlso short-circuits, IsVisible is called only when the answer text already
        ' equals Insulated. A hidden question does not count even if its stored text matches.
        bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
        If bMatch Then
          If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
          End If
          bMatch = oWinInfo.CF_IsAwning
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_IsImpact Then
            oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsImpact = False
          End If
          bMatch = oWinInfo.CF_IsImpact
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_IsLooseSash Then
            oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseSash = False
          End If
          bMatch = oWinInfo.CF_IsLooseSash
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_KVWPocketReplacement Then
            oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bMatch = Not oWinInfo.CF_KVWPocketReplacement
        End If
      End If
      If bMatch Then
        ' This is an additive step: the table amount is added to the current Base Price and
        ' written back. For example, a current Base Price of 500 and a lookup of 35 give 535. That
        ' total is stored, then logged with 35 as the step amount and "+" as the operation.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "WindquestAWNInsDeduct-Impact", 0)
        dValue = dDimValue
        dDimValue += oPriceMod.GetPriceModValue("Base Price")
        oPriceMod.SetPriceModValue("Base Price", dDimValue)
        ' The history entry receives the resulting field value, the window index, the operator, a
        ' number distinct to this rule, and dValue, so the log shows both the total and this
        ' rule's own contribution.
        AddPricingHistory("Base Price", dDimValue, b, -1, -1, -1, "+", 86263, dValue, False)
      End If

      ' Rule two covers series 32 windows with a visible Insulated answer that are awnings, are
      ' not loose frame or sash, are not loose glass and are not a KVWPocketReplacement.
      ' IsLooseFrameOrSash is its own cached condition, separate from the IsLooseFrame and
      ' IsLooseSash conditions that the next rule tests.
      bMatch = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
      If bMatch Then
        If oWinInfo.CFNotSet_IsAwning Then
          oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
          oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseFrameOrSash
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
          oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If bMatch Then
        ' The amount replaces whatever Insulated Glass Deduct already held rather than adding to
        ' it. If a later assigning rule in this section also matches the same window, that later
        ' value is the one left in place.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "LatitudeAWNInsDeduct", 0)
        dValue = dDimValue
        oPriceMod.SetPriceModValue("Insulated Glass Deduct", dDimValue)

        ' The new value and the step amount are the same number, so both positions get dDimValue's
        ' value and the operation is "=".
        AddPricingHistory("Insulated Glass Deduct", dDimValue, b, -1, -1, -1, "=", 86264, dValue, False)
      End If

      ' Rule three has the same two-clause shape as rule one, but for series 32 and with no impact
      ' test. On a match, the LatitudeAWNInsDeduct amount is added into Base Price.
      bMatch = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      If bMatch Then
        If oWinInfo.CFNotSet_IsAwning Then
          oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrame Then
          oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrame = False
        End If
        bMatch = oWinInfo.CF_IsLooseFrame
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If Not bMatch Then
        ' Second clause: insulated glass with loose sash, tried only when the loose frame clause
        ' above did not match.
        bMatch = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
        bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
        If bMatch Then
          If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
          End If
          bMatch = oWinInfo.CF_IsAwning
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_IsLooseSash Then
            oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseSash = False
          End If
          bMatch = oWinInfo.CF_IsLooseSash
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_KVWPocketReplacement Then
            oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bMatch = Not oWinInfo.CF_KVWPocketReplacement
        End If
      End If
      If bMatch Then
        ' This is the same table as the assigning rule above, but here the amount is added into
        ' Base Price instead of setting the deduct field.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "LatitudeAWNInsDeduct", 0)
        dValue = dDimValue
        dDimValue += oPriceMod.GetPriceModValue("Base Price")
        oPriceMod.SetPriceModValue("Base Price", dDimValue)
        AddPricingHistory("Base Price", dDimValue, b, -1, -1, -1, "+", 86265, dValue, False)
      End If

      ' Rule four is limited to series 37 windows with a visible Performance answer of Non-Impact.
      ' The field checks are split across three lines but chain through AndAlso, so the first
      ' False skips the rest. As in the series 32 deduct, loose frame or sash, loose glass and
      ' KVWPocketReplacement must all be False.
      bMatch = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
      bMatch = bMatch AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
      If bMatch Then
        If oWinInfo.CFNotSet_IsAwning Then
          oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
          oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseFrameOrSash
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
          oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If bMatch Then
        ' This rule uses the non-impact awning table and, like the other deduct rules, overwrites
        ' the field.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "WindquestAWNInsDeduct-NonImpact", 0)
        dValue = dDimValue
        oPriceMod.SetPriceModValue("Insulated Glass Deduct", dDimValue)

        AddPricingHistory("Insulated Glass Deduct", dDimValue, b, -1, -1, -1, "=", 86266, dValue, False)
      End If

      ' Rule five is the additive counterpart of rule four. Impact is decided by the Performance
      ' answer, not by IsImpact, so CF_IsImpact is neither read nor filled by this rule.
      bMatch = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
      bMatch = bMatch AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      If bMatch Then
        If oWinInfo.CFNotSet_IsAwning Then
          oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrame Then
          oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrame = False
        End If
        bMatch = oWinInfo.CF_IsLooseFrame
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If Not bMatch Then
        ' The alternative clause repeats the Performance and size checks and then requires
        ' Insulated glass and loose sash.
        bMatch = oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)
        bMatch = bMatch AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
        bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
        If bMatch Then
          If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
          End If
          bMatch = oWinInfo.CF_IsAwning
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_IsLooseSash Then
            oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseSash = False
          End If
          bMatch = oWinInfo.CF_IsLooseSash
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_KVWPocketReplacement Then
            oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bMatch = Not oWinInfo.CF_KVWPocketReplacement
        End If
      End If
      If bMatch Then
        ' The non-impact awning amount is added to Base Price, using the same read, add and write
        ' order as the other additive rules.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "WindquestAWNInsDeduct-NonImpact", 0)
        dValue = dDimValue
        dDimValue += oPriceMod.GetPriceModValue("Base Price")
        oPriceMod.SetPriceModValue("Base Price", dDimValue)

        AddPricingHistory("Base Price", dDimValue, b, -1, -1, -1, "+", 86267, dValue, False)
      End If

      ' Rule six swaps IsAwning for IsCasementAwningPicture and requires IsImpact. It excludes
      ' loose frame or sash, loose glass and KVWPocketReplacement, and sets the deduct from the
      ' casement awning picture impact table.
      bMatch = oWinInfo.iSeriesID = 37 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
      If bMatch Then
        If oWinInfo.CFNotSet_IsCasementAwningPicture Then
          oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsCasementAwningPicture = False
        End If
        bMatch = oWinInfo.CF_IsCasementAwningPicture
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsImpact Then
          oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsImpact = False
        End If
        bMatch = oWinInfo.CF_IsImpact
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
          oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseFrameOrSash
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
          oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If bMatch Then
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "WindquestCS-AWPictureInsDeduct-Impact", 0)
        dValue = dDimValue
        oPriceMod.SetPriceModValue("Insulated Glass Deduct", dDimValue)

        AddPricingHistory("Insulated Glass Deduct", dDimValue, b, -1, -1, -1, "=", 86268, dValue, False)
      End If

      ' Rule seven's first clause has no glass test at all, only casement awning picture, impact,
      ' loose frame and not KVWPocketReplacement.
      bMatch = oWinInfo.iSeriesID = 37 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      If bMatch Then
        If oWinInfo.CFNotSet_IsCasementAwningPicture Then
          oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsCasementAwningPicture = False
        End If
        bMatch = oWinInfo.CF_IsCasementAwningPicture
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsImpact Then
          oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsImpact = False
        End If
        bMatch = oWinInfo.CF_IsImpact
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrame Then
          oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrame = False
        End If
        bMatch = oWinInfo.CF_IsLooseFrame
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      ' Unlike the earlier additive rules, this alternative accepts a visible No Glass answer and
      ' drops the loose check. An impact casement awning picture window with No Glass therefore
      ' gets the amount even when it is neither loose frame nor loose sash.
      If Not bMatch Then
        bMatch = oWinInfo.iSeriesID = 37 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
        bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
        If bMatch Then
          If oWinInfo.CFNotSet_IsCasementAwningPicture Then
            oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasementAwningPicture = False
          End If
          bMatch = oWinInfo.CF_IsCasementAwningPicture
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_IsImpact Then
            oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsImpact = False
          End If
          bMatch = oWinInfo.CF_IsImpact
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_KVWPocketReplacement Then
            oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bMatch = Not oWinInfo.CF_KVWPocketReplacement
        End If
      End If
      If bMatch Then
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "WindquestCS-AWPictureInsDeduct-Impact", 0)
        dValue = dDimValue
        dDimValue += oPriceMod.GetPriceModValue("Base Price")
        oPriceMod.SetPriceModValue("Base Price", dDimValue)

        AddPricingHistory("Base Price", dDimValue, b, -1, -1, -1, "+", 86269, dValue, False)
      End If

      ' Rule eight checks product type first: the window must be a Unit whose base product type is
      ' CurtainWallMullion, in series 32, and not Oversized. Instead of an awning or casement
      ' condition, the window must not be Geometric and not SpecialRadius, alongside the usual
      ' loose and KVWPocketReplacement exclusions.
      bMatch = oWinInfo.iPType = ProductTypes.Unit AndAlso oWinInfo.iBasePType = ProductTypes.CurtainWallMullion AndAlso oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
      If bMatch Then
        If oWinInfo.CFNotSet_IsGeometric Then
          oWinInfo.CF_IsGeometric = CustomCondition("IsGeometric", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsGeometric = False
        End If
        bMatch = Not oWinInfo.CF_IsGeometric
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
          oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseFrameOrSash
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
          oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsSpecialRadius Then
          oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSpecialRadius = False
        End If
        bMatch = Not oWinInfo.CF_IsSpecialRadius
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If bMatch Then
        ' This table is shared with the additive rule that follows.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "LatitudeCS-AWPictureInsDeduct", 0)
        dValue = dDimValue
        oPriceMod.SetPriceModValue("Insulated Glass Deduct", dDimValue)

        AddPricingHistory("Insulated Glass Deduct", dDimValue, b, -1, -1, -1, "=", 86270, dValue, False)
      End If

      ' Rule nine is a two-clause OR, like rule seven. The first clause needs loose frame with any
      ' glass answer. The second needs a visible No Glass answer with no loose check. Both clauses
      ' exclude Geometric, SpecialRadius and KVWPocketReplacement.
      bMatch = oWinInfo.iPType = ProductTypes.Unit AndAlso oWinInfo.iBasePType = ProductTypes.CurtainWallMullion AndAlso oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      If bMatch Then
        If oWinInfo.CFNotSet_IsGeometric Then
          oWinInfo.CF_IsGeometric = CustomCondition("IsGeometric", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsGeometric = False
        End If
        bMatch = Not oWinInfo.CF_IsGeometric
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrame Then
          oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrame = False
        End If
        bMatch = oWinInfo.CF_IsLooseFrame
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsSpecialRadius Then
          oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSpecialRadius = False
        End If
        bMatch = Not oWinInfo.CF_IsSpecialRadius
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If Not bMatch Then
        bMatch = oWinInfo.iPType = ProductTypes.Unit AndAlso oWinInfo.iBasePType = ProductTypes.CurtainWallMullion AndAlso oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
        bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
        If bMatch Then
          If oWinInfo.CFNotSet_IsGeometric Then
            oWinInfo.CF_IsGeometric = CustomCondition("IsGeometric", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsGeometric = False
          End If
          bMatch = Not oWinInfo.CF_IsGeometric
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_IsSpecialRadius Then
            oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsSpecialRadius = False
          End If
          bMatch = Not oWinInfo.CF_IsSpecialRadius
        End If
        If bMatch Then
          If oWinInfo.CFNotSet_KVWPocketReplacement Then
            oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          bMatch = Not oWinInfo.CF_KVWPocketReplacement
        End If
      End If
      If bMatch Then
        ' The curtain wall amount is added to Base Price, and the history entry records both the
        ' new total and the amount.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Width, "LatitudeCS-AWPictureInsDeduct", 0)
        dValue = dDimValue
        dDimValue += oPriceMod.GetPriceModValue("Base Price")
        oPriceMod.SetPriceModValue("Base Price", dDimValue)

        AddPricingHistory("Base Price", dDimValue, b, -1, -1, -1, "+", 86271, dValue, False)
      End If

      ' Rule ten mirrors rule six but negates IsImpact. Both read the same cached CF_IsImpact, so
      ' for one window at most one of these two casement deduct rules can match.
      bMatch = oWinInfo.iSeriesID = 37 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
      bMatch = bMatch AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass)
      If bMatch Then
        If oWinInfo.CFNotSet_IsCasementAwningPicture Then
          oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsCasementAwningPicture = False
        End If
        bMatch = oWinInfo.CF_IsCasementAwningPicture
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsImpact Then
          oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsImpact = False
        End If
        bMatch = Not oWinInfo.CF_IsImpact
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
          oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseFrameOrSash = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseFrameOrSash
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
          oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
      End If
      If bMatch Then
        If oWinInfo.CFNotSet_KVWPocketReplacement Then
          oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfo.CFNotSet_KVWPocketReplacement = False
        End If
        bMatch = Not oWinInfo.CF_KVWPocketReplacement
      End If
      If bMatch Then
        ' Unlike every other lookup in this section, this one passes RoundFirst.Area instead of
        ' RoundFirst.Width. The remaining arguments follow the same pattern.
        dDimValue = DimensionalLookup(CType(oPriceMod.ContainingUnit, BaseUnit), Nothing, DimensionSets.WidthAndHeight, False, RoundFirst.Area, "WindquestCS-AWPictureInsDeduct-NonImpact", 0)
        dValue = dDimValue
        oPriceMod.SetPriceModValue("Insulated Glass Deduct", dDimValue)

        ' This is the last rule for the window. The loop then moves to the next index, whose rules
        ' start with fresh bMatch checks and read cached conditions from that window's own info.
        AddPricingHistory("Insulated Glass Deduct", dDimValue, b, -1, -1, -1, "=", 86272, dValue, False)
      End If

    Next


  End Sub

End Class
