' Adds door-sill charges to the price-modifier containers of a unit during pricing, building on
' the members that this partial class inherits from NonCS_Pricing. GeneratePriceMods_PB7_S81 walks
' the windows by index and pairs each one with the container, the WindowInfo_PB7 and the
' GrilleAppInfo_PB7 at the same position. For each window it tests two rule groups: block 85202,
' whose two-wide chains need a frame width of at most 75.375, and block 85203, which needs a wider
' frame. Each group is an OR of several AND-chains over the unit operation, the wrap's door-sill
' answer and custom conditions that are computed once and cached on the window. When a group
' matches, it looks up a table price, adds it onto the running "Sill" modifier and records the
' step with AddPricingHistory under its block ID, so both blocks can add to the same Sill total.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Preconditions: m_lUnitPriceMods, lWinInfos and lGaInfos each need at least iWindowCount
    ''' entries, and lWsInfos needs at least iWindowsetCount entries, or the indexing below throws.
    ''' A window count of zero or less skips the loop and leaves every container untouched. Each
    ''' CustomCondition call receives the window's container and m_iPriceBookID, and so does each
    ''' table lookup, so prices come from the price book that the instance already holds.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S81(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping, wrapProps As WrapInfo_PB7, _
                lWsInfos As WindowSetInfo_PB7(), lMullInfos As MullInfo_PB7(), lWinInfos As WindowInfo_PB7(), _
                lGaInfos As GrilleAppInfo_PB7(), lGlassInfos As GlassInfo_PB7()(), lSlabInfos As SlabInfo_PB7()(), lWoodPanelInfos As WoodPanelInfo_PB7()())

        ' fLookupValue keeps the raw table price, so the history entry can show it apart from the
        ' accumulated Sill total, which ends up in fPrice.
        Dim fLookupValue As Single
        Dim fPrice As Single
        Dim sLookupAnswer As String
        Dim sLookupAnswer2 As String
        Dim sTableName As String
        ' bCondition carries a rule group's result. Each AND-chain overwrites it, and the next
        ' chain runs only while it is still False, so a group behaves as an OR of its chains and
        ' stops at the first chain that passes.
        Dim bCondition As Boolean
        ' Declared outside the window loop, so it is not reset between windows. A window that is
        ' found in no window set keeps the previous window's match, and on the first window it
        ' stays Nothing.
        Dim wsPropsItem As WindowSetInfo_PB7 = Nothing

        '*********************************************************
        '***************** CodeBlock_1 Start *********************
        '*********************************************************
        For nWinIndex As Integer = 0 To iWindowCount - 1
            ' Containers are matched to windows by position. CType throws if the item at this
            ' index cannot be converted to a PriceModContainer.
            Dim container As PriceModContainer = CType(m_lUnitPriceMods.Item(nWinIndex), PriceModContainer)
            Dim winProps As WindowInfo_PB7 = lWinInfos(nWinIndex)
            Dim GrilleProps As GrilleAppInfo_PB7 = lGaInfos(nWinIndex)
            ' Linear search for the first window set whose Windows collection contains this
            ' window. Exit For keeps that first match if the window appears in more than one set.
            For nWsIndex As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(nWsIndex).windowSet.Windows.Contains(winProps.oWindow) Then
                    wsPropsItem = lWsInfos(nWsIndex)
                    Exit For
                End If
            Next nWsIndex

            'CodeBlock ID = 85202
            bCondition = (winProps.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
            ' Chain 1 of block 85202, together with the width test just above, needs a frame width
            ' of at most 75.375 (75.375 itself qualifies, 75.376 does not), an Outswing operation
            ' and the sill answer with thermal break. Because these tests use AndAlso, IsVisible
            ' is called only once the value already matches.
            bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
            bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bCondition Then
                ' Each custom condition is computed at most once per window. A True CFNotSet flag
                ' means the CF value has not been evaluated yet, and clearing the flag makes every
                ' later chain and block reuse the stored result instead of calling CustomCondition
                ' again.
                If winProps.CFNotSet_IsComponentPartsSillOnly Then
                    winProps.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bCondition = winProps.CF_IsComponentPartsSillOnly
            End If
            ' Each further custom test runs only while the chain still holds, so CustomCondition
            ' is not called for a condition once an earlier step of the same chain has failed.
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winProps.CFNotSet_IsFrenchHinged Then
                    winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = winProps.CF_IsFrenchHinged
            End If
            If bCondition Then
                If winProps.CFNotSet_IsTwoWide Then
                    winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsTwoWide = False
                End If
                bCondition = winProps.CF_IsTwoWide
            End If
            ' Chain 2 is chain 1 for the sill answer without thermal break. The two sill answer
            ' strings differ only in "w/" versus "w/o", and each must equal the wrap's answer
            ' exactly as written for its chain to pass.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsComponentPartsSillOnly Then
                        winProps.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winProps.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsFrenchHinged Then
                        winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = winProps.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsTwoWide Then
                        winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winProps.CF_IsTwoWide
                End If
            End If
            ' Chains 3 and 4 drop the frame-width test and ask for three-wide instead of
            ' French-hinged and two-wide. A three-wide unit that passes them therefore gets the
            ' block 85202 price at any width, including widths over 75.375.
            If Not bCondition Then
                bCondition = (winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    ' The sill-only result may already be cached from chain 1 or 2 of this window;
                    ' in that case the stored value is read and no new call is made.
                    If winProps.CFNotSet_IsComponentPartsSillOnly Then
                        winProps.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winProps.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsThreeWide Then
                        winProps.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winProps.CF_IsThreeWide
                End If
            End If
            ' Chain 4 is the without-thermal-break counterpart of chain 3, with the same
            ' width-free, three-wide tests.
            If Not bCondition Then
                bCondition = (winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsComponentPartsSillOnly Then
                        winProps.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winProps.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsThreeWide Then
                        winProps.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winProps.CF_IsThreeWide
                End If
            End If
            ' Chains 5 and 6 repeat chains 1 and 2 but require the window not to be French-hinged.
            ' Taken together, a two-wide, sill-only exterior door with a frame of at most 75.375
            ' qualifies whether or not it is French-hinged.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsComponentPartsSillOnly Then
                        winProps.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winProps.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsFrenchHinged Then
                        winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsFrenchHinged = False
                    End If
                    ' Only the chain result is negated. The cached CF_IsFrenchHinged keeps the raw
                    ' answer, so other chains and block 85203 still read the unnegated value.
                    bCondition = Not winProps.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsTwoWide Then
                        winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winProps.CF_IsTwoWide
                End If
            End If
            ' Chain 6 is chain 5 for the sill answer without thermal break, so a non-French-hinged
            ' two-wide unit of either sill variant is covered.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsComponentPartsSillOnly Then
                        winProps.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCondition = winProps.CF_IsComponentPartsSillOnly
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsFrenchHinged Then
                        winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not winProps.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsTwoWide Then
                        winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winProps.CF_IsTwoWide
                End If
            End If
            ' Worked example: if Sill already holds 40 and the table returns 125, Sill becomes
            ' 165, and the history records 165 as the total and 125 as the lookup value.
            If bCondition Then
                ' The table is keyed by the operation answer, which every chain has already
                ' required to be "Outswing", together with an empty second answer and the fixed
                ' "0" argument.
                sLookupAnswer = winProps.QV24_Unit_OperationAnswer
                sLookupAnswer2 = String.Empty
                sTableName = "XD Handicap Sill Outswing 2Wide 2017"
                fPrice = DataAccess.LookupPricingAttr(sTableName, "0", sLookupAnswer, sLookupAnswer2, m_iPriceBookID)
                fLookupValue = fPrice
                ' The new price is added to the existing Sill value rather than replacing it, so
                ' charges already on Sill are kept and later blocks add on top.
                fPrice += container.GetPriceModValue("Sill")
                container.SetPriceModValue("Sill", fPrice)
                ' The history entry passes -1 for the remaining index arguments, converts -1 into
                ' a SubUnitTypes, and marks the step with "+" and block ID 85202 so it can be
                ' traced to this rule.
                AddPricingHistory("Sill", fPrice, nWinIndex, -1, CType(-1, SubUnitTypes), -1, "+", 85202, fLookupValue, False)
            End If

            'CodeBlock ID = 85203
            bCondition = (winProps.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
            ' Block 85203 covers frames strictly wider than 75.375 and, unlike block 85202, does
            ' not test sill-only component parts. Its two-wide chains instead add a
            ' sub-unit-included-frame check after the French-hinged test.
            bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
            bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bCondition Then
                If winProps.CFNotSet_IsExteriorDoor Then
                    winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = winProps.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winProps.CFNotSet_IsFrenchHinged Then
                    winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = winProps.CF_IsFrenchHinged
            End If
            If bCondition Then
                ' Block 85202 never evaluates IsSubUnitIncludedFrame, so the first CustomCondition
                ' call for it on a window happens somewhere in this block, and the result is
                ' cached like the other conditions.
                If winProps.CFNotSet_IsSubUnitIncludedFrame Then
                    winProps.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = winProps.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If winProps.CFNotSet_IsTwoWide Then
                    winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                    winProps.CFNotSet_IsTwoWide = False
                End If
                bCondition = winProps.CF_IsTwoWide
            End If
            ' Chain 2 of block 85203 is chain 1 for the sill answer without thermal break.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsFrenchHinged Then
                        winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = winProps.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSubUnitIncludedFrame Then
                        winProps.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winProps.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsTwoWide Then
                        winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winProps.CF_IsTwoWide
                End If
            End If
            ' Chains 3 and 4 take three-wide units wider than 75.375. They do not test
            ' French-hinged, but they do require the sub-unit frame and TurnedOff conditions to be
            ' true.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSubUnitIncludedFrame Then
                        winProps.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winProps.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsThreeWide Then
                        winProps.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winProps.CF_IsThreeWide
                End If
                If bCondition Then
                    ' TurnedOff is evaluated only in this block and only for three-wide chains.
                    ' Its first result is cached on winProps like the other custom conditions.
                    If winProps.CFNotSet_TurnedOff Then
                        winProps.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_TurnedOff = False
                    End If
                    bCondition = winProps.CF_TurnedOff
                End If
            End If
            ' Chain 4 repeats chain 3 for the sill answer without thermal break.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSubUnitIncludedFrame Then
                        winProps.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winProps.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsThreeWide Then
                        winProps.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = winProps.CF_IsThreeWide
                End If
                If bCondition Then
                    If winProps.CFNotSet_TurnedOff Then
                        winProps.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_TurnedOff = False
                    End If
                    bCondition = winProps.CF_TurnedOff
                End If
            End If
            ' Chains 5 and 6 repeat chains 1 and 2 with French-hinged negated. Once the sub-unit
            ' frame and two-wide checks pass, a wide two-wide exterior door qualifies whatever its
            ' French-hinged state.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsFrenchHinged Then
                        winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not winProps.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSubUnitIncludedFrame Then
                        winProps.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winProps.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsTwoWide Then
                        winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winProps.CF_IsTwoWide
                End If
            End If
            ' Chain 6 is chain 5 for the sill answer without thermal break, and it is the last
            ' alternative before the charge is decided.
            If Not bCondition Then
                bCondition = (winProps.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(winProps.D19_FrameWidthFree))
                bCondition = (bCondition AndAlso winProps.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(winProps.Q24_Unit_Operation))
                bCondition = (bCondition AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bCondition Then
                    If winProps.CFNotSet_IsExteriorDoor Then
                        winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winProps.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsFrenchHinged Then
                        winProps.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not winProps.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsSubUnitIncludedFrame Then
                        winProps.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = winProps.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If winProps.CFNotSet_IsTwoWide Then
                        winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(container, m_iPriceBookID))
                        winProps.CFNotSet_IsTwoWide = False
                    End If
                    bCondition = winProps.CF_IsTwoWide
                End If
            End If
            ' Example: a two-wide outswing exterior door with an 80 frame can match only here,
            ' because every two-wide chain of block 85202 requires a width of at most 75.375. It
            ' is charged from the Over60 table with the same lookup, accumulate and log steps,
            ' logged under ID 85203.
            If bCondition Then
                sLookupAnswer = winProps.QV24_Unit_OperationAnswer
                sLookupAnswer2 = String.Empty
                sTableName = "XD Handicap Sill Outswing 2Wide Over60 2017"
                fPrice = DataAccess.LookupPricingAttr(sTableName, "0", sLookupAnswer, sLookupAnswer2, m_iPriceBookID)
                fLookupValue = fPrice
                ' This reads Sill after block 85202 may already have written to it for this
                ' window. When both blocks match, for example a wide three-wide unit, the two
                ' amounts are added together.
                fPrice += container.GetPriceModValue("Sill")
                container.SetPriceModValue("Sill", fPrice)
                ' fPrice holds the new Sill total and fLookupValue the raw Over60 table price,
                ' both freshly overwritten in this branch, so the entry does not carry values left
                ' over from block 85202.
                AddPricingHistory("Sill", fPrice, nWinIndex, -1, CType(-1, SubUnitTypes), -1, "+", 85203, fLookupValue, False)
            End If
        Next nWinIndex
        '*********************************************************
        '*****************  CodeBlock_1 End  *********************
        '*********************************************************
    End Sub

End Class
