' Prices door-sill options for each unit in a quote. For every window index it runs a fixed series
' of rules; each rule tests the unit's frame width, operation, sash material and nominal size
' answers, the wrap's sill answer and jamb depth, and cached custom conditions. When a rule
' matches, it looks up an amount in a named pricing table, then adds it to or replaces the "Sill"
' entry of that unit's price-mod container and writes a pricing-history record. The unit's
' price-mod container, window info and grille info are read at the same index, so
' m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least iWindowCount entries.
' Custom-condition results are cached on the WindowInfo_PB8 object in CF_/CFNotSet_ pairs, so only
' the first rule that needs a condition calls CustomCondition and later rules read the stored
' Boolean.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Runs nine sill rules per window in a fixed order. The first seven (86939 to 86945) require
    ''' the "ADA-compliant w/ Thermal Break" sill answer and add onto "Sill" with "+". The last two
    ''' (86946, 86947) require the "No Sill" answer and overwrite "Sill" with "=". One property
    ''' cannot equal both answers, so for a given window the two groups never both fire in one pass.
    ''' A zero iWindowCount makes the outer loop do nothing, and a zero iWindowsetCount skips the
    ''' window-set search.
    ''' </summary>
    <JitInPKCaching()> _
    Private Overloads Sub GeneratePriceMods_PB8_S84(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' As a Single, dValue first receives the table amount and is then reused for the running
        ' Sill total that is stored and logged.
        Dim dValue As Single

        ' Holds the unit's container, which every rule in this pass reads and writes, so amounts
        ' from matching rules stack in its "Sill" entry.
        Dim oPriceMod As PriceModContainer
        Dim oWindow As WindowInfo_PB8
        ' Initialised to Nothing and reassigned only when the window-set search below finds a
        ' match.
        Dim oOpening As WindowSetInfo_PB8 = Nothing
        Dim oGrilleApp As GrilleAppInfo_PB8

        ' Reset by the first assignment of every rule, so one rule's outcome never carries into
        ' the next rule's test.
        Dim bShow As Boolean
        ' Keeps the bare lookup result so the history record can show it beside the new Sill
        ' total.
        Dim dBasePrice As Single

        ' Window positions are 0-based; index i selects the unit in every parallel collection and
        ' is also passed to AddPricingHistory.
        For i As Integer = 0 To iWindowCount - 1
            ' CType needs m_lUnitPriceMods to actually be a List(Of PriceModContainer), or an
            ' InvalidCastException is thrown. An index at or past its Count throws
            ' ArgumentOutOfRangeException.
            oPriceMod = CType(m_lUnitPriceMods, List(Of PriceModContainer))(i)
            oWindow = lWinInfos(i)
            oGrilleApp = lGaInfos(i)

            ' Scans window sets in order and keeps the first whose Windows collection holds this
            ' unit's window object, so a window listed in two sets is matched to the
            ' lower-numbered one.
            For j As Integer = 0 To iWindowsetCount - 1
                ' Windows is cast to ArrayList, and Contains matches by Equals against
                ' oWindow.oWindow; a collection of a different type fails the cast.
                If CType(lWsInfos(j).windowSet.Windows, ArrayList).Contains(oWindow.oWindow) Then
                    oOpening = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Rule 86939, primary branch: width at most 74.1875, Inswing operation, thermal-break
            ' ADA sill and jamb depth at most 5.1875. Each AndAlso stops at the first false test,
            ' so IsVisible is called only after its value comparison passes. A width of exactly
            ' 74.1875 falls in this group, not in the "> 74.1875" rules below.
            bShow = oWindow.DV19_FrameWidthValue <= 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            ' This condition, together with the test below, means any rule in the handicap group
            ' only looks up a price for a unit whose operation answer has just compared equal to
            ' "Inswing".
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            ' The jamb depth is compared with 5.1875 without a visibility check. Rules up to 86941
            ' use <= and price from the 2WideA tables; rules from 86942 use > and the 2WideB
            ' tables.
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
            ' The custom conditions are chained after the cheap field tests, so CustomCondition
            ' runs only for units that already passed them, and each one runs only while bShow is
            ' still True.
            If bShow Then
                ' This is the lazy-cache pattern used for every custom condition: while CFNotSet_
                ' is True, the condition is computed from the current price-mod container and
                ' price book, then the flag is cleared. After that, every rule reads CF_ and does
                ' not call CustomCondition again for this window object.
                If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                    ' The container passed in is the live one, so the condition sees whatever
                    ' "Sill" and other values earlier rules in this pass have already set. The
                    ' cached answer is kept even if those values change later.
                    oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bShow = oWindow.CF_IsComponentPartsSillOnly
            End If
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            ' Two-wide is the last test of the primary branch; a unit failing it, or any earlier
            ' test, falls through to the three-wide alternative below.
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            ' This fallback runs only when the primary branch failed. It rebuilds bShow with a
            ' looser width limit of 110.75 and requires three-wide instead of two-wide. For
            ' example, a three-wide unit 90 wide fails the primary branch at IsTwoWide, then
            ' passes here (90 <= 110.75) and is charged. A two-wide unit 90 wide fails the primary
            ' width test and then fails IsThreeWide here.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue <= 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
                If bShow Then
                    ' Conditions already evaluated in the primary branch are read from the cache
                    ' here. Only IsThreeWide can trigger a fresh CustomCondition call in this
                    ' fallback, and only if it was never computed for this window.
                    If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                        oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bShow = oWindow.CF_IsComponentPartsSillOnly
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
            End If
            ' Applies rule 86939 by adding to the running Sill value. For example, if "Sill" holds
            ' 12.5 and the table returns 40, "Sill" becomes 52.5, and the history records 52.5 as
            ' the value and 40 as the base price.
            If bShow Then
                ' The arguments are the table name, "0", the operation answer as key, an empty
                ' string and the price book. The result is stored in the Single dValue.
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideA 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                ' Reading the current "Sill" before writing makes this rule accumulate onto the
                ' amounts of any earlier matching rule, instead of replacing them.
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                ' The "+" marker and the rule's own integer label this entry, and dValue carries
                ' the total after the addition, not just this rule's share.
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86939, dBasePrice, False)
            End If

            ' Rule 86940: wider than 74.1875, jamb depth at most 5.1875. It needs exterior door,
            ' two-wide and IsSubUnitIncludedFrame, but not IsComponentPartsSillOnly, and it prices
            ' from the 2WideA Over60 table.
            bShow = oWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            If bShow Then
                If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                    oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bShow = oWindow.CF_IsSubUnitIncludedFrame
            End If
            ' The fallback for wide units moves the width limit up to "> 110.75" with three-wide.
            ' A three-wide unit between 74.1875 and 110.75 therefore passes neither branch of this
            ' rule, while rule 86939's fallback can still charge it.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bShow = oWindow.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Same accumulate-and-log steps as rule 86939, using the Over60 table amount.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideA Over60 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86940, dBasePrice, False)
            End If

            ' Rule 86941 has the same width and jamb tests and the same table as 86940, but it
            ' requires IsComponentPartsSillOnly instead of IsSubUnitIncludedFrame. A two-wide unit
            ' for which both conditions are True matches both rules, and the table amount is added
            ' to "Sill" twice, once per history entry.
            bShow = oWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
            If bShow Then
                If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                    oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bShow = oWindow.CF_IsComponentPartsSillOnly
            End If
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            ' The fallback mirrors 86940's: more than 110.75 wide and three-wide, and it keeps the
            ' sill-only requirement.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875F
                If bShow Then
                    If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                        oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bShow = oWindow.CF_IsComponentPartsSillOnly
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
            End If
            ' The lookup repeats the 2WideA Over60 table and key used by rule 86940, so a second
            ' match adds the same amount again.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideA Over60 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86941, dBasePrice, False)
            End If

            ' Rule 86942: width at most 74.1875 and jamb depth greater than 5.1875, so it and rule
            ' 86939 never both match one unit. It requires exterior door, two-wide and
            ' IsSubUnitIncludedFrame.
            bShow = oWindow.DV19_FrameWidthValue <= 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            ' The "> 5.1875" jamb test is the only difference in field tests from rule 86939's
            ' group; conditions from this rule onward use the deeper-jamb 2WideB tables.
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            If bShow Then
                If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                    oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bShow = oWindow.CF_IsSubUnitIncludedFrame
            End If
            ' The three-wide fallback keeps the subunit-frame requirement and widens the width
            ' limit to 110.75, as in the other narrow-width rules.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue <= 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bShow = oWindow.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Accumulates the 2WideB amount onto "Sill" under rule 86942.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideB 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86942, dBasePrice, False)
            End If

            ' Rule 86943 is the sill-only counterpart of 86942, with the same field tests and
            ' table. A unit with both custom conditions True is charged by both rules.
            bShow = oWindow.DV19_FrameWidthValue <= 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
            If bShow Then
                If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                    oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bShow = oWindow.CF_IsComponentPartsSillOnly
            End If
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            ' The fallback is three-wide up to 110.75 wide, with the sill-only requirement kept.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue <= 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
                If bShow Then
                    If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                        oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bShow = oWindow.CF_IsComponentPartsSillOnly
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
            End If
            ' Adds the same 2WideB amount as rule 86942, logged under 86943.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideB 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86943, dBasePrice, False)
            End If

            ' Rule 86944: wider than 74.1875 with jamb depth over 5.1875, subunit-frame variant,
            ' priced from the 2WideB Over60 table.
            bShow = oWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            If bShow Then
                If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                    oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bShow = oWindow.CF_IsSubUnitIncludedFrame
            End If
            ' The fallback requires more than 110.75 wide and three-wide, so mid-width three-wide
            ' units are again left to the narrow-width rule.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bShow = oWindow.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Accumulates the 2WideB Over60 amount under 86944.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideB Over60 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86944, dBasePrice, False)
            End If

            ' Rule 86945 is the sill-only counterpart of 86944, with identical width, jamb and
            ' table choices.
            bShow = oWindow.DV19_FrameWidthValue > 74.1875F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
            bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
            If bShow Then
                If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                    oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bShow = oWindow.CF_IsComponentPartsSillOnly
            End If
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsTwoWide Then
                    oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsTwoWide = False
                End If
                bShow = oWindow.CF_IsTwoWide
            End If
            ' The fallback is more than 110.75 wide and three-wide, keeping
            ' IsComponentPartsSillOnly.
            If Not bShow Then
                bShow = oWindow.DV19_FrameWidthValue > 110.75F AndAlso IsVisible(oWindow.D19_FrameWidthFree)
                bShow = bShow AndAlso oWindow.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWindow.Q24_Unit_Operation)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                bShow = bShow AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875F
                If bShow Then
                    If oWindow.CFNotSet_IsComponentPartsSillOnly Then
                        oWindow.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bShow = oWindow.CF_IsComponentPartsSillOnly
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
            End If
            ' Last of the accumulating rules; after it, "Sill" holds its value on entry plus every
            ' matching handicap amount.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD Handicap Sill Inswing 2WideB Over60 2017", "0", oWindow.QV24_Unit_OperationAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                dValue += oPriceMod.GetPriceModValue("Sill")
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "+", 86945, dBasePrice, False)
            End If

            ' Rule 86946: any sash material other than "Fiberglass", with a visible sash question,
            ' and the "No Sill" answer. Width and jamb depth are not tested. It needs exterior
            ' door and subunit frame, and tries one-wide first.
            bShow = oWindow.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWindow.Q28_Unit_SashMaterial)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            ' Exterior door is tested before width class, so a non-door unit stops here and no
            ' width-class condition is computed for it by this rule.
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            If bShow Then
                If oWindow.CFNotSet_IsOneWide Then
                    oWindow.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsOneWide = False
                End If
                bShow = oWindow.CF_IsOneWide
            End If
            If bShow Then
                If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                    oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bShow = oWindow.CF_IsSubUnitIncludedFrame
            End If
            ' First fallback, used when the one-wide branch failed: the same field tests with
            ' IsThreeWide in place of IsOneWide.
            If Not bShow Then
                bShow = oWindow.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWindow.Q28_Unit_SashMaterial)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsThreeWide Then
                        oWindow.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsThreeWide = False
                    End If
                    bShow = oWindow.CF_IsThreeWide
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bShow = oWindow.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Second fallback, reached only if both the one-wide and three-wide branches failed:
            ' the same tests with IsTwoWide. Together the three branches accept one-, two- or
            ' three-wide exterior doors with an included subunit frame.
            If Not bShow Then
                bShow = oWindow.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWindow.Q28_Unit_SashMaterial)
                bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bShow Then
                    If oWindow.CFNotSet_IsExteriorDoor Then
                        oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsExteriorDoor = False
                    End If
                    bShow = oWindow.CF_IsExteriorDoor
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsTwoWide Then
                        oWindow.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsTwoWide = False
                    End If
                    bShow = oWindow.CF_IsTwoWide
                End If
                If bShow Then
                    If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bShow = oWindow.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Even when the unit matched through the three- or two-wide branch, it prices from the
            ' "1Wide" deduct table, keyed by the nominal size answer rather than the operation
            ' answer.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD No Sill Deduct 1Wide 2017", "0", oWindow.QV17_Unit_NominalSizeAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                ' Replaces "Sill" instead of adding, so whatever it held on entry is discarded.
                ' For example, if "Sill" was 52.5 and the lookup returns 15, it becomes 15.
                oPriceMod.SetPriceModValue("Sill", dValue)
                ' The "=" marker records that this entry set the value, and the value and base
                ' price are the same number.
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "=", 86946, dBasePrice, False)
            End If

            ' Rule 86947 is the "Fiberglass" counterpart of 86946. Because one compares with = and
            ' the other with <>, at most one of them matches a unit, and neither matches when the
            ' sash question is not visible.
            bShow = oWindow.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWindow.Q28_Unit_SashMaterial)
            bShow = bShow AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "No Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bShow Then
                If oWindow.CFNotSet_IsExteriorDoor Then
                    oWindow.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsExteriorDoor = False
                End If
                bShow = oWindow.CF_IsExteriorDoor
            End If
            ' Only the one-wide branch exists for fiberglass, so two- and three-wide fiberglass
            ' units with "No Sill" get no deduct from this rule.
            If bShow Then
                If oWindow.CFNotSet_IsOneWide Then
                    oWindow.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsOneWide = False
                End If
                bShow = oWindow.CF_IsOneWide
            End If
            If bShow Then
                If oWindow.CFNotSet_IsSubUnitIncludedFrame Then
                    oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bShow = oWindow.CF_IsSubUnitIncludedFrame
            End If
            ' Uses the same table and nominal-size key as rule 86946, overwriting "Sill" and
            ' logging under 86947.
            If bShow Then
                dValue = DataAccess.LookupPricingAttr("XD No Sill Deduct 1Wide 2017", "0", oWindow.QV17_Unit_NominalSizeAnswer, String.Empty, m_iPriceBookID)
                dBasePrice = dValue
                oPriceMod.SetPriceModValue("Sill", dValue)
                AddPricingHistory("Sill", dValue, i, -1, -1, -1, "=", 86947, dBasePrice, False)
            End If

        Next

    End Sub


End Class
