' Adds door-sill price modifiers to each unit by testing six pricing rules, in a fixed order,
' against every window index below iWindowCount. Each rule is a chain of fallback alternatives. An
' alternative first checks answer values and question visibility on the window and on the wrap
' properties, then checks named custom conditions in sequence. Custom condition results are stored
' on the WindowInfo in paired CFNotSet_/CF_ fields, so within this method each named condition is
' evaluated at most once per window and later rules reuse the stored result. A matching rule looks
' up a part price by part name, operation answer and price book. It then adds that price to, or
' writes it over, the unit's "Sill" modifier and records a pricing history entry. Because all six
' rules work on the same "Sill" entry in sequence, their order affects the final value.
Option Strict Off

Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.VSAPKLibrary.Utility
Imports ZALDETIA.DataAccess

Imports System

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' 1/14/2016
    ''' 
    ''' Supplement sheet posted 2017/04/28
    ''' 
    ''' CB24335
    ''' 14) New run ID/pricing information given.
    ''' This update requests removing prices if existing for these Parts within QuoteTool application for this Cat/Sub combination, and uploading the new Parts into QuoteTool.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()>
    Private Sub GeneratePriceMods_PB7_S82(ByVal iWindowCount As Integer, _
                                            ByVal iMullCount As Integer, _
                                            ByVal iWindowsetCount As Integer, _
                                            ByVal oWrap As WeltaRia.AVSAWrapping, _
                                            ByVal wrapProps As WrapInfo_PB7, _
                                            ByVal lWsInfos() As WindowSetInfo_PB7, _
                                            ByVal lMullInfos() As MullInfo_PB7, _
                                            ByVal lWinInfos() As WindowInfo_PB7, _
                                            ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                            ByVal lGlassInfos()() As GlassInfo_PB7, _
                                            ByVal lSlabInfos()() As SlabInfo_PB7, _
                                            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Holds the looked-up part price, and for additive rules the new running Sill total that
        ' gets written back. As a Single it keeps only about seven significant digits, so very
        ' large totals lose their cents.
        Dim dPart As Single
        ' Keeps the looked-up amount before any accumulation, so the history entry can carry both
        ' the increment and the resulting total. For example, a lookup of 25 on an existing Sill
        ' value of 40 leaves 25 here and 65 in dPart.
        Dim dPartAfterWD As Single
        ' Only reassigned when a containing window set is found. For a window that belongs to no
        ' set it keeps the previous window's set, or Nothing on the first pass.
        Dim wsinfo As WindowSetInfo_PB7 = Nothing
        Dim windowInfo As WindowInfo_PB7
        Dim winGrilleApp As GrilleAppInfo_PB7
        ' These three are reassigned right before every lookup, so no rule depends on what an
        ' earlier rule left in them.
        Dim operation As String
        Dim jambDepth As String
        Dim partField As String
        ' Shared by every rule and every alternative. Each rule starts by overwriting it with its
        ' first alternative's answer checks, and the fallback alternatives run only while it is
        ' still False.
        Dim conditionFlag As Boolean
        ' The per-unit container whose "Sill" entry is read and written by the matching rules. The
        ' same object is also handed to every CustomCondition call for this unit.
        Dim priceMod As NonCS_Pricing.PriceModContainer

        ' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed directly by iWin, so each must have
        ' an entry for every index below iWindowCount. With a count of zero the loop body never
        ' runs and nothing is priced.
        For iWin As Integer = 0 To iWindowCount - 1
            ' CType performs a checked conversion, so an item that is not a PriceModContainer
            ' makes this line throw InvalidCastException instead of yielding Nothing.
            priceMod = CType(m_lUnitPriceMods.Item(iWin), NonCS_Pricing.PriceModContainer)
            windowInfo = lWinInfos(iWin)
            winGrilleApp = lGaInfos(iWin)
            'get the wsInfo
            For iWs As Integer = 0 To iWindowsetCount - 1
                ' A linear scan that stops at the first window set whose Windows collection
                ' contains this window object. If the window appears in several sets, the earliest
                ' one in lWsInfos wins.
                If lWsInfos(iWs).windowSet.Windows.Contains(windowInfo.oWindow) = True Then
                    wsinfo = lWsInfos(iWs)
                    Exit For
                End If
            Next
            ' First alternative of the outswing rule. The width test is strict, so 75.375 fails
            ' and 75.5 passes. AndAlso short-circuits, so the IsVisible calls are skipped once a
            ' value test fails, and the custom conditions below are reached only when all six
            ' answer checks pass.
            conditionFlag = windowInfo.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                AndAlso windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

            If (conditionFlag) Then
                ' Memoization pattern used throughout. A True CFNotSet_ flag means the condition
                ' has not been evaluated for this window yet. The condition is then evaluated with
                ' this unit's container and the price book, the result is stored in the CF_ field,
                ' and the flag is cleared. Later rules read the stored value without calling
                ' CustomCondition again.
                If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                    windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
            End If

            ' Each link in the chain runs only if every earlier link was True, so a False from
            ' IsComponentPartsSillOnly means IsExteriorDoor is never evaluated for this
            ' alternative.
            If (conditionFlag)
                If (windowInfo.CFNotSet_IsExteriorDoor)
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor= False
                End If
                conditionFlag = windowInfo.CF_IsExteriorDoor
            End If

            ' IsFrenchHinged is evaluated only for windows that already passed the sill-only and
            ' exterior-door checks. Windows that fail earlier keep it unset, and the caching
            ' inside later alternatives still handles it.
            If (conditionFlag)
                If (windowInfo.CFNotSet_IsFrenchHinged)
                    windowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsFrenchHinged= False
                End If
                conditionFlag = windowInfo.CF_IsFrenchHinged
            End If

            ' IsTwoWide is the last link of the first alternative. A window that reaches it but is
            ' not two wide falls through to the alternatives below, where the sill-only and
            ' exterior-door results are reused from the cache.
            If (conditionFlag)
                If (windowInfo.CFNotSet_IsTwoWide)
                    windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsTwoWide= False
                End If
                conditionFlag = windowInfo.CF_IsTwoWide
            End If


            ' Second alternative, entered only if the first failed. It is identical except that it
            ' requires the sill answer without thermal break. The two sill answers are different
            ' strings, so at most one of the first two alternatives can pass its answer checks for
            ' a given window.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                             AndAlso windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                             AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If (conditionFlag) Then
                    ' When this alternative is reached through its answer checks, the first
                    ' alternative's answer checks must have failed. Any stored value here
                    ' therefore comes from evaluation done outside this rule's first alternative.
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsExteriorDoor)
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor= False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsFrenchHinged)
                        windowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchHinged= False
                    End If
                    conditionFlag = windowInfo.CF_IsFrenchHinged
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsTwoWide)
                        windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsTwoWide= False
                    End If
                    conditionFlag = windowInfo.CF_IsTwoWide
                End If
            End If

            ' Third alternative, repeating the first alternative's answer checks with the
            ' thermal-break sill. It replaces the last two links with IsThreeWide and TurnedOff.
            ' If the first alternative reached IsFrenchHinged, the sill-only and exterior-door
            ' results are already cached and are reused here.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                            AndAlso windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                            AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsExteriorDoor)
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor= False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                ' IsThreeWide replaces the French-hinged and two-wide pair, so three-wide units
                ' qualify regardless of hinging.
                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsThreeWide)
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide= False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

                ' TurnedOff is evaluated only for three-wide exterior doors that passed every
                ' earlier check. Its stored result is the final gate of this alternative.
                If (conditionFlag)
                    If (windowInfo.CFNotSet_TurnedOff)
                        windowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_TurnedOff= False
                    End If
                    conditionFlag = windowInfo.CF_TurnedOff
                End If
            End If

            ' Fourth alternative, mirroring the third with the sill answer without thermal break.
            ' Like the second alternative, it can pass its answer checks only when the
            ' thermal-break alternatives could not.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                             AndAlso windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                             AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsExteriorDoor)
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor= False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsThreeWide)
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide= False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

                ' The result of TurnedOff decides this alternative. A False here leaves
                ' conditionFlag False for the two remaining two-wide alternatives.
                If (conditionFlag)
                    If (windowInfo.CFNotSet_TurnedOff)
                        windowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_TurnedOff= False
                    End If
                    conditionFlag = windowInfo.CF_TurnedOff
                End If
            End If

            ' Fifth alternative, with the first alternative's answer checks. It differs in
            ' requiring IsFrenchHinged to be False before IsTwoWide is checked.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                             AndAlso windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                             AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsExteriorDoor)
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor= False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsFrenchHinged)
                        windowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchHinged= False
                    End If
                    ' In an assignment statement only the first = assigns. The second = is a
                    ' comparison, so conditionFlag becomes True exactly when the stored
                    ' IsFrenchHinged result is False. Together with the first alternative, a
                    ' two-wide exterior door with the thermal-break sill matches whether or not it
                    ' is French hinged.
                    conditionFlag = windowInfo.CF_IsFrenchHinged = False
                End If

                ' Reached only for units that are not French hinged. The IsTwoWide result is
                ' usually already cached from the first alternative when that alternative got past
                ' IsFrenchHinged.
                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsTwoWide)
                        windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsTwoWide= False
                    End If
                    conditionFlag = windowInfo.CF_IsTwoWide
                End If
            End If

            ' Sixth and last alternative of the outswing rule, mirroring the fifth with the sill
            ' answer without thermal break.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                            AndAlso windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                            AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsExteriorDoor)
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor= False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsFrenchHinged)
                        windowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchHinged= False
                    End If
                    ' Negated the same way as in the fifth alternative: the flag is True only when
                    ' the stored IsFrenchHinged result is False.
                    conditionFlag = windowInfo.CF_IsFrenchHinged = False
                End If

                If (conditionFlag)
                    If (windowInfo.CFNotSet_IsTwoWide)
                        windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsTwoWide= False
                    End If
                    conditionFlag = windowInfo.CF_IsTwoWide
                End If
            End If

            ' Applies the outswing rule additively. With an existing Sill value of 40 and a
            ' looked-up price of 25, the container ends at 65, and history records 65 with 25 as
            ' the increment.
            If (conditionFlag) Then
                operation = windowInfo.QV24_Unit_OperationAnswer
                jambDepth = String.Empty
                partField = "XD Handicap Sill Outswing 2Wide Over60 2017"
                ' The lookup is keyed by the part name, the literal "0", the operation answer, the
                ' emptied jamb depth argument and this object's price book ID.
                dPart = DataAccess.LookupPricingAttr(partField, "0", operation, jambDepth, Me.m_iPriceBookID)
                dPartAfterWD = dPart
                ' Reading the current "Sill" value before writing makes this rule add to whatever
                ' earlier rules, or the caller, already stored.
                dPart += priceMod.GetPriceModValue("Sill")
                priceMod.SetPriceModValue("Sill", dPart)
                'add pricing history 
                AddPricingHistory("Sill", dPart, iWin, -1, SubUnitTypes.CHILD, -1, "+", 85204, dPartAfterWD, False)
            End If

            ' Second rule, for inswing doors with the thermal-break sill. It overwrites the
            ' previous rule's result before testing. The jamb depth test is inclusive, so 5.1875
            ' qualifies and 5.25 is left to the rules further down that require more than 5.1875.
            conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            If (conditionFlag) Then
                ' The chain for this alternative is IsExteriorDoor, then IsOneWide, then
                ' IsSubUnitIncludedFrame. Any of them already stored by the outswing rule is
                ' reused rather than evaluated again.
                If (windowInfo.CFNotSet_IsExteriorDoor) Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionFlag = windowInfo.CF_IsExteriorDoor
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsOneWide) Then
                    windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsOneWide = False
                End If
                conditionFlag = windowInfo.CF_IsOneWide
            End If

            ' IsSubUnitIncludedFrame is first evaluated in this rule, and only for one-wide
            ' exterior doors or, in the fallback below, three-wide ones.
            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                    windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                conditionFlag = windowInfo.CF_IsSubUnitIncludedFrame
            End If

            ' Fallback with the same answer checks that swaps IsOneWide for IsThreeWide.
            ' IsExteriorDoor comes from the cache if the first alternative got that far.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                        AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                        AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsExteriorDoor) Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsThreeWide) Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    conditionFlag = windowInfo.CF_IsSubUnitIncludedFrame
                End If

            End If

            ' Applies the second rule additively on top of the Sill value left by the outswing
            ' rule or the caller. Only the two alternatives above lead here.
            If (conditionFlag) Then
                operation = windowInfo.QV24_Unit_OperationAnswer
                jambDepth = String.Empty
                partField = "XD Handicap Sill Inswing 1WideA 2017"
                dPart = DataAccess.LookupPricingAttr(partField, "0", operation, jambDepth, Me.m_iPriceBookID)
                dPartAfterWD = dPart
                dPart += priceMod.GetPriceModValue("Sill")
                priceMod.SetPriceModValue("Sill", dPart)
                'add pricing history 
                AddPricingHistory("Sill", dPart, iWin, -1, SubUnitTypes.CHILD, -1, "+", 85205, dPartAfterWD, False)
            End If

            ' Third rule. It uses the same answer checks as the second but starts with
            ' IsComponentPartsSillOnly, and it drops IsSubUnitIncludedFrame from the chain.
            conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                               AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                               AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
            ' For an inswing unit this is often the first time IsComponentPartsSillOnly is needed,
            ' because the outswing rule never reaches its custom conditions for a unit whose
            ' operation answer is "Inswing".
            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                    windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsExteriorDoor) Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionFlag = windowInfo.CF_IsExteriorDoor
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsOneWide) Then
                    windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsOneWide = False
                End If
                conditionFlag = windowInfo.CF_IsOneWide
            End If

            ' Fallback that accepts three-wide units in place of one-wide ones. The sill-only and
            ' exterior-door results are reused from the first alternative's evaluation.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                        AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                        AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875 AndAlso IsVisible(wrapProps.Q100_CasingJambsTrim_JambDepthFreeNumeric)
                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsExteriorDoor) Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsThreeWide) Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

            End If

            ' Applies the third rule additively. It looks up the same part name as the second
            ' rule, and its history entry differs from that rule's only in the numeric argument
            ' passed.
            If (conditionFlag) Then
                operation = windowInfo.QV24_Unit_OperationAnswer
                jambDepth = String.Empty
                partField = "XD Handicap Sill Inswing 1WideA 2017"
                dPart = DataAccess.LookupPricingAttr(partField, "0", operation, jambDepth, Me.m_iPriceBookID)
                dPartAfterWD = dPart
                dPart += priceMod.GetPriceModValue("Sill")
                priceMod.SetPriceModValue("Sill", dPart)
                'add pricing history 
                AddPricingHistory("Sill", dPart, iWin, -1, SubUnitTypes.CHILD, -1, "+", 85206, dPartAfterWD, False)
            End If

            ' Fourth rule, for inswing doors with the thermal-break sill and a jamb depth strictly
            ' above 5.1875. For example, 5.25 matches here while 5.1875 does not.
            conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                               AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                               AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875
            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsExteriorDoor) Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionFlag = windowInfo.CF_IsExteriorDoor
            End If

            ' The chain mirrors the second rule's: exterior door, then width, then sub-unit
            ' included frame. These are mostly stored results by now, so little fresh evaluation
            ' happens.
            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsOneWide) Then
                    windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsOneWide = False
                End If
                conditionFlag = windowInfo.CF_IsOneWide
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                    windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                conditionFlag = windowInfo.CF_IsSubUnitIncludedFrame
            End If

            ' Fallback accepting three-wide units, with the same jamb-depth threshold and custom
            ' condition order as the first alternative.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                        AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                        AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875
                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsExteriorDoor) Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsThreeWide) Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    conditionFlag = windowInfo.CF_IsSubUnitIncludedFrame
                End If

            End If

            ' Replaces the Sill value instead of adding to it. This rule requires an inswing
            ' operation and a jamb depth above 5.1875. The rules that add before it need either an
            ' outswing operation or a depth of at most 5.1875, so none of them can have matched
            ' this unit, and the value replaced is the one present on entry. Sill 40 on entry with
            ' a lookup of 30 ends at 30.
            If (conditionFlag) Then
                operation = windowInfo.QV24_Unit_OperationAnswer
                jambDepth = String.Empty
                partField = "XD Handicap Sill Inswing 1WideB 2017"
                dPart = DataAccess.LookupPricingAttr(partField, "0", operation, jambDepth, Me.m_iPriceBookID)
                dPartAfterWD = dPart
                ' No GetPriceModValue call, so dPart and dPartAfterWD are equal, and history
                ' records the "=" operator.
                priceMod.SetPriceModValue("Sill", dPart)
                'add pricing history 
                AddPricingHistory("Sill", dPart, iWin, -1, SubUnitTypes.CHILD, -1, "=", 85207, dPartAfterWD, False)
            End If

            ' Fifth rule, with the same answer checks as the fourth. It leads with
            ' IsComponentPartsSillOnly and has no sub-unit frame link.
            conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                               AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                               AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875
            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                    windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsExteriorDoor) Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionFlag = windowInfo.CF_IsExteriorDoor
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsOneWide) Then
                    windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsOneWide = False
                End If
                conditionFlag = windowInfo.CF_IsOneWide
            End If

            ' Fallback accepting three-wide units, again built from stored results where earlier
            ' rules already evaluated them.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                        AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                        AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue > 5.1875
                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsComponentPartsSillOnly) Then
                        windowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    conditionFlag = windowInfo.CF_IsComponentPartsSillOnly
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsExteriorDoor) Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsThreeWide) Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

            End If

            ' Also sets rather than adds. If the fourth rule matched too, the Sill value stays at
            ' the single looked-up amount for this part, while a second history entry is still
            ' recorded.
            If (conditionFlag) Then
                operation = windowInfo.QV24_Unit_OperationAnswer
                jambDepth = String.Empty
                partField = "XD Handicap Sill Inswing 1WideB 2017"
                dPart = DataAccess.LookupPricingAttr(partField, "0", operation, jambDepth, Me.m_iPriceBookID)
                dPartAfterWD = dPart
                priceMod.SetPriceModValue("Sill", dPart)
                'add pricing history 
                AddPricingHistory("Sill", dPart, iWin, -1, SubUnitTypes.CHILD, -1, "=", 85208, dPartAfterWD, False)
            End If

            ' Sixth rule, for inswing thermal-break sills with a jamb depth of at most 5.1875. Its
            ' first alternative requires a frame width of at most 74.1875 and a two-wide unit. A
            ' width of 74.1875 passes; 74.25 fails and falls to the alternative below.
            conditionFlag = windowInfo.DV19_FrameWidthValue <= 74.1875 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                        AndAlso windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                        AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                        AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875

            ' The chain is IsExteriorDoor, IsTwoWide, then IsSubUnitIncludedFrame. It is reached
            ' only when all four answer checks pass.
            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsExteriorDoor) Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                conditionFlag = windowInfo.CF_IsExteriorDoor
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsTwoWide) Then
                    windowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsTwoWide = False
                End If
                conditionFlag = windowInfo.CF_IsTwoWide
            End If

            If (conditionFlag) Then
                If (windowInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                    windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                    windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                conditionFlag = windowInfo.CF_IsSubUnitIncludedFrame
            End If

            ' Fallback with a wider limit of 110.75 that requires a three-wide unit. A unit 80
            ' wide skips the first alternative's custom conditions on the width test, so
            ' IsExteriorDoor may be evaluated for the first time here if no earlier rule needed
            ' it.
            If Not (conditionFlag) Then
                conditionFlag = windowInfo.DV19_FrameWidthValue <= 110.75 AndAlso IsVisible(windowInfo.D19_FrameWidthFree) _
                                                       AndAlso windowInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation) _
                                                       AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) _
                                                       AndAlso wrapProps.QV100_CasingJambsTrim_JambDepthFloatValue <= 5.1875
                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsExteriorDoor) Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    conditionFlag = windowInfo.CF_IsExteriorDoor
                End If

                ' A two-wide unit wider than 74.1875 fails here unless IsThreeWide is also True,
                ' so width and unit count are checked together.
                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsThreeWide) Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    conditionFlag = windowInfo.CF_IsThreeWide
                End If

                If (conditionFlag) Then
                    If (windowInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(priceMod, Me.m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    conditionFlag = windowInfo.CF_IsSubUnitIncludedFrame
                End If

            End If

            ' Applies the sixth rule additively. Its jamb-depth limit matches the second and third
            ' rules, so it can stack on their additions. For example, a Sill of 65 after the
            ' second rule plus a lookup of 20 stores 85.
            If (conditionFlag) Then
                operation = windowInfo.QV24_Unit_OperationAnswer
                jambDepth = String.Empty
                partField = "XD Handicap Sill Inswing 2WideA 2017"
                dPart = DataAccess.LookupPricingAttr(partField, "0", operation, jambDepth, Me.m_iPriceBookID)
                dPartAfterWD = dPart
                dPart += priceMod.GetPriceModValue("Sill")
                priceMod.SetPriceModValue("Sill", dPart)
                'add pricing history 
                AddPricingHistory("Sill", dPart, iWin, -1, SubUnitTypes.CHILD, -1, "+", 85209, dPartAfterWD, False)
            End If
        Next
    End Sub


End Class
