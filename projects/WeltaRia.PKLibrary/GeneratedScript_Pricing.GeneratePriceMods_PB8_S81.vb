' Adds to or replaces the "Sill" price modification for each window unit, based on outswing
' operation, the door-sill answer on the wrap, frame width and several custom conditions. For each
' window index it takes the matching price-mod container, window info and grille info, finds the
' window set holding the window, then runs four rule blocks in order against that same container.
' Each block ORs several AND-chains of tests. The first and last blocks add a looked-up amount to
' the current Sill value, and the middle two overwrite it. Custom condition results are cached on
' the window info through CFNotSet_ flags, so each named condition is evaluated at most once per
' window and reused by later groups and blocks.
Option Strict Off

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Preconditions: m_lUnitPriceMods, lWinInfos and lGaInfos need at least iWindowCount entries,
    ''' and lWsInfos needs at least iWindowsetCount, since each is indexed directly from zero. With
    ''' iWindowCount of zero the loop never runs and no container or history entry changes.
    ''' </summary>
    <WeltaRia.JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S81(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, 
ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())

        ' dBasePrice keeps the raw looked-up amount for the history entry, while dCurrentCFPrice
        ' becomes the value written to the Sill mod; the two differ only in the additive blocks.
        Dim dCurrentCFPrice, dBasePrice As Single
        Dim gaInfo As GrilleAppInfo_PB8
        Dim sOperationAnswer, sFrameColorAnswer, sSillTypeAnswer As String

        ' Shared by every condition group in every block. Each block's first test assigns it
        ' unconditionally, so no result carries from one block into the next, while within a block
        ' a later group runs only while it is still False.
        Dim bConditionMet As Boolean

        Dim pmContainer As PriceModContainer
        Dim winInfo As WindowInfo_PB8
        ' Filled by the search below with the first window set whose Windows collection contains
        ' the current window.
        Dim wsInfo As WindowSetInfo_PB8 = CType(Nothing, WindowSetInfo_PB8)
        Dim i, j As Integer


        ' Index i ties together the price-mod container, window info and grille info for one unit,
        ' and it is also the unit index passed to AddPricingHistory.
        For i = 0 To iWindowCount - 1

            ' All Sill changes for this unit go through this one container, so the four blocks
            ' below build on each other's results in the order written.
            pmContainer = m_lUnitPriceMods(i)
            winInfo = lWinInfos(i)
            gaInfo = lGaInfos(i)

            ' Linear search over the sets. Exit For keeps the first match when a window belongs to
            ' more than one set.
            For j = 0 To iWindowsetCount - 1

                If lWsInfos(j).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(j)
                    Exit For
                End If
            Next j

            '--------------------------------------------------------------------------------------------------------------------
            '  Price Mod:  Sill
            ' Calculation Name on CF1:  IsComponentPartsSillOnly
            ' Calculation Name on CF2:  IsExteriorDoor
            ' Calculation Name on CF3:  IsOneWide
            ' Calculation Name on CF4:  IsTeutonicEntranceDoor
            '  Keep the following code whether or not the script uses it.  Set bConditionMet to False
            '  to keep the price mod from being applied in a calculation sequence.
            '--------------------------------------------------------------------------------------------------------------------
            If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                ' First step of the first AND-chain: the unit must answer Outswing on a visible
                ' operation question. Once this is False, every later test in the chain is
                ' skipped, custom conditions included.
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            ' The sill answer is matched as an exact string. This group takes the thermal-break
            ' answer and the next group takes the non-thermal-break answer; the other tests in the
            ' two groups are the same.
            If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            If bConditionMet Then
                ' Lazy cache: CustomCondition runs only while this flag is still set for the
                ' window, and clearing the flag makes every later group and block reuse
                ' CF_IsComponentPartsSillOnly instead of calling again. The enclosing If skips the
                ' call entirely when an earlier test has already failed.
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' The cached value becomes the chain result directly, so False here stops the
                ' remaining tests in this group.
                bConditionMet = winInfo.CF_IsComponentPartsSillOnly
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bConditionMet = winInfo.CF_IsOneWide
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsTeutonicEntranceDoor Then
                    winInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                ' Negated: this chain needs the unit not to be a Teutonic entrance door. Every
                ' group of this block has the same negation, and the next two blocks require the
                ' opposite value from the same cached field, so for one window this block and
                ' those two never both apply.
                bConditionMet = Not winInfo.CF_IsTeutonicEntranceDoor
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Fallback group, tried only when the first chain failed. It repeats the same
                ' tests with the non-thermal-break sill answer.
                If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bConditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsOneWide Then
                        winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsOneWide = False
                    End If
                    bConditionMet = winInfo.CF_IsOneWide
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        winInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bConditionMet = Not winInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Third alternative: it drops the one-wide requirement and adds a three-wide test
                ' as the last link. The component-parts, exterior-door and not-Teutonic tests stay
                ' in place.
                If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bConditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        winInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bConditionMet = Not winInfo.CF_IsTeutonicEntranceDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bConditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Fourth alternative: the three-wide chain with the non-thermal-break sill answer.
                If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bConditionMet = winInfo.CF_IsComponentPartsSillOnly
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        winInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bConditionMet = Not winInfo.CF_IsTeutonicEntranceDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bConditionMet = winInfo.CF_IsThreeWide
                End If
            End If
            ' Reached when any of the four groups held.
            If (bConditionMet) Then
                ' Every group required Outswing, so the operation answer passed to the lookup is
                ' always "Outswing" here.
                sOperationAnswer = winInfo.QV24_Unit_OperationAnswer
                ' No frame color is passed, so the lookup is keyed without one.
                sFrameColorAnswer = String.Empty
                ' The same fixed sill type name is used whichever group passed, including the two
                ' three-wide groups.
                sSillTypeAnswer = "XD Handicap Sill Outswing 1Wide 2017"
                ' The lookup is keyed by the sill type string, a fixed "0", the operation answer,
                ' the blank frame color and the current price book.
                dCurrentCFPrice = DataAccess.LookupPricingAttr(sSillTypeAnswer, "0", sOperationAnswer, sFrameColorAnswer, m_iPriceBookID)
                ' Captured before the addition, so the history can show the lookup amount apart
                ' from the new total.
                dBasePrice = dCurrentCFPrice
                ' Additive: the looked-up amount is stacked on whatever Sill already holds.
                ' Example: a lookup of 40 with Sill at 10 stores 50, and the history records 50
                ' with a base of 40.
                dCurrentCFPrice += pmContainer.GetPriceModValue("Sill")
                pmContainer.SetPriceModValue("Sill", dCurrentCFPrice)
                ' History entry for unit i with sub-unit -1 and SubUnitTypes.None, using the
                ' operator "+" for an addition. 86927 is passed through as given, and dBasePrice
                ' carries the raw lookup amount.
                AddPricingHistory("Sill",
                    dCurrentCFPrice,
                    i,
                    -1,
                    SubUnitTypes.None,
                    -1,
                    "+",
                    86927,
                    dBasePrice, False)
            End If

            '--------------------------------------------------------------------------------------------------------------------
            '  Price Mod:  Sill
            ' Calculation Name on CF3:  IsOneWide
            ' Calculation Name on CF4:  IsSubUnitIncludedFrame
            ' Calculation Name on CF5:  IsTeutonicEntranceDoor
            '  Keep the following code whether or not the script uses it.  Set bConditionMet to False
            '  to keep the price mod from being applied in a calculation sequence.
            '--------------------------------------------------------------------------------------------------------------------
            If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                ' Replacement rule made of a single AND-chain with no fallback groups, so only the
                ' thermal-break sill answer can trigger it.
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bConditionMet = winInfo.CF_IsOneWide
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsTeutonicEntranceDoor Then
                    winInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                ' Not negated here: this block needs a Teutonic entrance door, which is the
                ' opposite of the first block.
                bConditionMet = winInfo.CF_IsTeutonicEntranceDoor
            End If
            If (bConditionMet) Then
                ' Here the door-sill answer, not the operation answer, goes into the lookup's
                ' third argument. In every passing case it equals "ADA-compliant w/ Thermal
                ' Break".
                sOperationAnswer = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
                sFrameColorAnswer = String.Empty
                sSillTypeAnswer = "XD Handicap Sill Outswing 1Wide Teutonic 2014"
                dCurrentCFPrice = DataAccess.LookupPricingAttr(sSillTypeAnswer, "0", sOperationAnswer, sFrameColorAnswer, m_iPriceBookID)
                dBasePrice = dCurrentCFPrice
                ' Overwrite rather than add, so any earlier Sill value for this unit is discarded.
                ' Example: with Sill at 10 and a lookup of 55, Sill becomes 55, and the history
                ' logs "=" with 55 as both result and base.
                pmContainer.SetPriceModValue("Sill", dCurrentCFPrice)
                AddPricingHistory("Sill",
                    dCurrentCFPrice,
                    i,
                    -1,
                    SubUnitTypes.None,
                    -1,
                    "=",
                    86928,
                    dBasePrice, False)
            End If

            '--------------------------------------------------------------------------------------------------------------------
            '  Price Mod:  Sill
            ' Calculation Name on CF2:  IsComponentPartsSillOnly
            ' Calculation Name on CF4:  IsOneWide
            ' Calculation Name on CF6:  IsTeutonicEntranceDoor
            '  Keep the following code whether or not the script uses it.  Set bConditionMet to False
            '  to keep the price mod from being applied in a calculation sequence.
            '--------------------------------------------------------------------------------------------------------------------
            If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                ' Second replacement rule, again a single thermal-break chain. It differs from the
                ' previous block only in requiring component-parts-sill-only instead of
                ' sub-unit-included-frame. A window that meets both runs both blocks, writes two
                ' history entries, and keeps this block's value in Sill.
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bConditionMet = winInfo.CF_IsComponentPartsSillOnly
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsOneWide Then
                    winInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsOneWide = False
                End If
                bConditionMet = winInfo.CF_IsOneWide
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsTeutonicEntranceDoor Then
                    winInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                ' Positive Teutonic test again, which excludes any window the first block priced.
                bConditionMet = winInfo.CF_IsTeutonicEntranceDoor
            End If
            If (bConditionMet) Then
                sOperationAnswer = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
                sFrameColorAnswer = String.Empty
                ' Same sill type and lookup arguments as the previous block.
                sSillTypeAnswer = "XD Handicap Sill Outswing 1Wide Teutonic 2014"
                dCurrentCFPrice = DataAccess.LookupPricingAttr(sSillTypeAnswer, "0", sOperationAnswer, sFrameColorAnswer, m_iPriceBookID)
                dBasePrice = dCurrentCFPrice
                ' Overwrites Sill again. The last replacement to run for a unit stands as the base
                ' for the additive block below.
                pmContainer.SetPriceModValue("Sill", dCurrentCFPrice)
                AddPricingHistory("Sill",
                    dCurrentCFPrice,
                    i,
                    -1,
                    SubUnitTypes.None,
                    -1,
                    "=",
                    86929,
                    dBasePrice, False)
            End If

            '--------------------------------------------------------------------------------------------------------------------
            '  Price Mod:  Sill
            ' Calculation Name on CF4:  IsExteriorDoor
            ' Calculation Name on CF5:  IsFrenchHinged
            ' Calculation Name on CF6:  IsTwoWide
            ' Calculation Name on CF7:  IsSubUnitIncludedFrame
            '  Keep the following code whether or not the script uses it.  Set bConditionMet to False
            '  to keep the price mod from being applied in a calculation sequence.
            '--------------------------------------------------------------------------------------------------------------------
            If ((winInfo.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winInfo.D19_FrameWidthFree)) AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation) AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                ' Two-wide path: the frame width must be at most 75.375 on a visible width field.
                ' For example, 75.375 passes and 75.5 fails. After a failed width test the
                ' remaining groups either repeat the width test or require IsThreeWide.
                bConditionMet = True
            Else
                bConditionMet = False
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsFrenchHinged Then
                    winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' French-hinged must be True in this group. Groups five and six repeat this chain
                ' with the test negated, so together they accept a two-wide exterior door within
                ' the width limit whatever its French-hinged result.
                bConditionMet = winInfo.CF_IsFrenchHinged
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                bConditionMet = winInfo.CF_IsTwoWide
            End If
            If bConditionMet Then
                If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' The same two-wide, French-hinged chain for the non-thermal-break sill answer.
                If ((winInfo.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winInfo.D19_FrameWidthFree)) AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation) AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bConditionMet = winInfo.CF_IsFrenchHinged
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    bConditionMet = winInfo.CF_IsTwoWide
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Three-wide alternatives carry no width limit and no French-hinged test. They
                ' still need an exterior door and sub-unit-included-frame.
                If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                ' IsThreeWide takes the place of the French-hinged and two-wide links of the
                ' earlier groups.
                If bConditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bConditionMet = winInfo.CF_IsThreeWide
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Three-wide alternative with the non-thermal-break sill answer.
                If (winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If (bConditionMet AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bConditionMet = winInfo.CF_IsThreeWide
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Two-wide alternative for units that are not French hinged, with the
                ' thermal-break answer.
                If ((winInfo.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winInfo.D19_FrameWidthFree)) AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation) AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    ' Negated read of the same cached value the first two groups used, so no
                    ' second CustomCondition call is made when they already evaluated it.
                    bConditionMet = Not winInfo.CF_IsFrenchHinged
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    bConditionMet = winInfo.CF_IsTwoWide
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            '[PriceMod Condition Group]
            If Not bConditionMet Then
                ' Two-wide, not French hinged, non-thermal-break answer: the last alternative of
                ' this block.
                If ((winInfo.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winInfo.D19_FrameWidthFree)) AndAlso winInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winInfo.Q24_Unit_Operation) AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)) Then
                    bConditionMet = True
                Else
                    bConditionMet = False
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bConditionMet = Not winInfo.CF_IsFrenchHinged
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsTwoWide Then
                        winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsTwoWide = False
                    End If
                    bConditionMet = winInfo.CF_IsTwoWide
                End If
                If bConditionMet Then
                    If winInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bConditionMet = winInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            If (bConditionMet) Then
                ' As in the first block, every group required it, so the operation answer is
                ' always "Outswing" at this point.
                sOperationAnswer = winInfo.QV24_Unit_OperationAnswer
                sFrameColorAnswer = String.Empty
                ' One fixed sill type name serves all six groups, including the three-wide ones.
                sSillTypeAnswer = "XD Handicap Sill Outswing 2Wide 2017"
                dCurrentCFPrice = DataAccess.LookupPricingAttr(sSillTypeAnswer, "0", sOperationAnswer, sFrameColorAnswer, m_iPriceBookID)
                dBasePrice = dCurrentCFPrice
                ' Stacks on the current Sill, which may already hold the first block's addition or
                ' a replacement from the middle blocks. Example: a three-wide unit that passes the
                ' first block's three-wide group with a lookup of 40 and this block with a lookup
                ' of 25, starting from 0, ends with Sill at 65 and two "+" history entries.
                dCurrentCFPrice += pmContainer.GetPriceModValue("Sill")
                pmContainer.SetPriceModValue("Sill", dCurrentCFPrice)
                ' History entry "+" with its own identifier 86930. dBasePrice holds only this
                ' block's lookup amount, not the earlier Sill value.
                AddPricingHistory("Sill",
                    dCurrentCFPrice,
                    i,
                    -1,
                    SubUnitTypes.None,
                    -1,
                    "+",
                    86930,
                    dBasePrice, False)
            End If


        Next i

    End Sub

End Class
