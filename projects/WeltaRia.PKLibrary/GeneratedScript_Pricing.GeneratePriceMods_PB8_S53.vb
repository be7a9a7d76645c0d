' Applies add-on price modifiers to every window of an order for one price book. For each window
' it runs a fixed series of rules, each built from question answers, visibility checks and custom
' conditions. When a rule passes, it gets an amount from CustomValue, DimensionalLookup or the
' DataAccess pricing table, writes it into the window's price-mod container (or a slab sub-unit's
' container) and records a pricing history entry. Custom condition results are cached on the
' window and slab info objects in CF_ and CFNotSet_ field pairs, so later rules in the same pass
' reuse them. Some rules overwrite their key and others add to its current value, so the order of
' the blocks decides how Radius and Base Price accumulate.
Option Strict Off
Option Explicit On

Imports WeltaRia.Interface.PricingEvents
Imports WeltaRia.Interface
Imports System.Linq
Imports ZALDETIA.DataAccessHolder
Imports WeltaRia.Interface.Standard
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Add-On Price Generation"

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1 and uses index i across m_lUnitPriceMods, lWinInfos,
    ''' lGaInfos and lSlabInfos, so each of these must hold at least iWindowCount entries in the
    ''' same order. A count of zero leaves every container untouched. The method changes only the
    ''' unit containers, their slab sub-unit containers and the condition cache fields on the info
    ''' objects it reads.
    ''' </summary>
    <Global.WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S53(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
        ' dNominalBase holds the raw amount returned by the pricing source and dVal the value
        ' written back. For overwriting rules the two are equal; for additive rules dVal also
        ' includes the value the key already held. Both are Single, so stored amounts keep single
        ' precision.
        Dim dVal, dNominalBase As Single
        ' pmUnit is the current window's container; pmSubUnit is set only inside the slab loop and
        ' is the context for slab conditions and the target of the slab charge.
        Dim pmUnit, pmSubUnit As NonCS_Pricing.PriceModContainer
        ' Reused by every rule. Each rule first sets it from its opening test, and each later step
        ' runs only while it is still True, so the first failed test ends that rule's chain.
        Dim bConditionHolder As Boolean
        Dim oWinInfo As WindowInfo_PB8
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
        Dim oGrilleInfo As GrilleAppInfo_PB8
        ' Arguments for LookupPricingAttr, filled just before each table lookup: the member is a
        ' question answer, the row may be empty, and the column names the price table column.
        Dim sHolder_MemberField As String
        Dim sHolder_RowField As String
        Dim sHolder_ColumnField As String

        ' i indexes windows. j is reused twice in each window: first for the window set search,
        ' then for the slab sub-units.
        Dim i, j, k As Integer

        For i = 0 To iWindowCount - 1
            'Set unit pricemodcontainer reference.
            pmUnit = m_lUnitPriceMods(i)
            'Set window info reference.
            oWinInfo = lWinInfos(i)

            'Set grille info reference.
            oGrilleInfo = lGaInfos(i)

            'Get WindowSetInfo for this window
            For j = 0 To iWindowsetCount - 1
                ' The first window set whose Windows collection contains this window is taken, and
                ' Exit For stops the search there.
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            ' First alternative for the Radius Screen charge: a visible Double Hung component
            ' product, a visible Full Screen answer, a radius head and a stand-alone
            ' component-parts screen. Each answer is paired with IsVisible, so an answer left on a
            ' hidden question does not count.
            If oWinInfo.QV72_ComponentParts_ComponentProductAnswer = "Double Hung" AndAlso IsVisible(oWinInfo.Q72_ComponentParts_ComponentProduct) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            ' AndAlso skips the screen test once the product test has failed, so the False result
            ' stands and no custom condition is evaluated.
            If bConditionHolder AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder Then
                ' Cache pattern used throughout: CustomCondition runs only while CFNotSet_ is
                ' True, its result is stored in CF_ and the flag is cleared. The same condition on
                ' the same info object is therefore evaluated at most once, even though several
                ' rules test it. The call sits inside the chain, so a condition is not evaluated
                ' for a window whose earlier tests failed.
                If oWinInfo.CFNotSet_IsRadiusHead Then
                    ' The condition is evaluated with the unit's container and the current price
                    ' book as its context.
                    oWinInfo.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRadiusHead = False
                End If
                bConditionHolder = oWinInfo.CF_IsRadiusHead
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                    oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                End If
                bConditionHolder = oWinInfo.CF_IsStandAloneComponentPartsScreen
            End If

            ' Second alternative, tried only when the first one failed: the same tests with Single
            ' Hung in place of Double Hung.
            If Not bConditionHolder Then
                If oWinInfo.QV72_ComponentParts_ComponentProductAnswer = "Single Hung" AndAlso IsVisible(oWinInfo.Q72_ComponentParts_ComponentProduct) Then
                    bConditionHolder = True
                Else
                    bConditionHolder = False
                End If
                If bConditionHolder AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    bConditionHolder = True
                Else
                    bConditionHolder = False
                End If
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsRadiusHead Then
                        oWinInfo.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRadiusHead = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsRadiusHead
                End If
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' Third alternative tests only the radius head and stand-alone screen conditions, with
            ' no product or screen answer, so any window meeting both qualifies whatever its
            ' answers are. If an earlier alternative got far enough to evaluate them, the cached
            ' results are reused here.
            If Not bConditionHolder Then
                If oWinInfo.CFNotSet_IsRadiusHead Then
                    oWinInfo.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRadiusHead = False
                End If
                bConditionHolder = oWinInfo.CF_IsRadiusHead
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' Fourth alternative: a visible Screen answer on a quarter-round window that has a
            ' stand-alone screen.
            If Not bConditionHolder Then
                If oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    bConditionHolder = True
                Else
                    bConditionHolder = False
                End If
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsQuarterRound Then
                        oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsQuarterRound = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsQuarterRound
                End If
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' Fifth alternative: a visible Screen answer on a Gothic window with a stand-alone
            ' screen. For example, a window with a Screen answer and IsQuarterRound False fails
            ' the fourth alternative but still passes here if IsGothic is True.
            If Not bConditionHolder Then
                If oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    bConditionHolder = True
                Else
                    bConditionHolder = False
                End If
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsGothic Then
                        oWinInfo.CF_IsGothic = CustomCondition("IsGothic", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsGothic = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsGothic
                End If
                If bConditionHolder Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bConditionHolder = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If

            ' Any passing alternative leaves the flag True. Radius Screen is then overwritten with
            ' the custom value (operator "="), so an earlier amount on that key is replaced, not
            ' added to.
            If bConditionHolder Then
                dNominalBase = CustomValue("ReturnRadiusScreenPrice", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase

                pmUnit.SetPriceModValue("Radius Screen", dVal)
                ' History arguments: the window index, then -1 for the sub-unit index, the
                ' sub-unit type and the next slot because this is a unit-level charge, followed by
                ' the operator, a fixed number that differs per rule, and the nominal amount.
                AddPricingHistory("Radius Screen", dVal, i, -1, -1, -1, "=", 86842, dNominalBase, False)
            End If


            ' Any of the five custom screen color answers on a visible question triggers the
            ' charge. Any other answer, or a hidden question, sets the flag False.
            If oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "1st Custom Color" AndAlso IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor) Then
                bConditionHolder = True
            ElseIf oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "2nd Custom Color" AndAlso IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor) Then
                bConditionHolder = True
            ElseIf oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "3rd Custom Color" AndAlso IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor) Then
                bConditionHolder = True
            ElseIf oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "4th Custom Color" AndAlso IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor) Then
                bConditionHolder = True
            ElseIf oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "5th Custom Color" AndAlso IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If

            If bConditionHolder Then
                ' The amount comes from a custom value routine evaluated against the unit's
                ' container and the current price book.
                dNominalBase = CustomValue("ReturnCustomScreenColorAddonPrice", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase

                ' Overwrites, like Radius Screen, so repeated runs over the same container store
                ' the same amount each time.
                pmUnit.SetPriceModValue("Custom Screen Color", dVal)
                AddPricingHistory("Custom Screen Color", dVal, i, -1, -1, -1, "=", 86843, dNominalBase, False)
            End If


            ' Custom Screen Mesh applies only to a visible Custom mesh answer. Like the two rules
            ' above, it overwrites its key.
            If oWinInfo.QV69_HardwareAccessories_MeshTypeAnswer = "Custom" AndAlso IsVisible(oWinInfo.Q69_HardwareAccessories_MeshType) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If

            If bConditionHolder Then
                dNominalBase = CustomValue("ReturnCustomScreenMeshAddonPrice", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase

                pmUnit.SetPriceModValue("Custom Screen Mesh", dVal)
                AddPricingHistory("Custom Screen Mesh", dVal, i, -1, -1, -1, "=", 86844, dNominalBase, False)
            End If


            ' Radius Frame needs an exterior door that needs the standard radius add and whose
            ' sub-unit includes the frame. IsExteriorDoor is evaluated here before any other test,
            ' so from this point it is cached for the window and later rules only read it.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bConditionHolder = oWinInfo.CF_IsExteriorDoor
            If bConditionHolder Then
                If oWinInfo.CFNotSet_NeedStdRadiusAdd Then
                    oWinInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_NeedStdRadiusAdd = False
                End If
                bConditionHolder = oWinInfo.CF_NeedStdRadiusAdd
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bConditionHolder = oWinInfo.CF_IsSubUnitIncludedFrame
            End If

            If bConditionHolder Then
                ' The frame amount replaces any earlier Radius Frame value on the unit.
                dNominalBase = CustomValue("ReturnRadiusFrameAdd", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase

                pmUnit.SetPriceModValue("Radius Frame", dVal)
                AddPricingHistory("Radius Frame", dVal, i, -1, -1, -1, "=", 86845, dNominalBase, False)
            End If


            ' Slab sub-units of this unit are priced one by one. j indexes both
            ' pmUnit.lSubUnits(SLT_SLAB) and lSlabInfos(i), so lSlabInfos(i) must have at least as
            ' many entries as the unit has slab sub-units. If there are no slabs, the body never
            ' runs.
            For j = 0 To pmUnit.lSubUnits(SubUnitTypes.SLT_SLAB).Count - 1
                'Set slab info.
                pmSubUnit = pmUnit.lSubUnits(SubUnitTypes.SLT_SLAB)(j)
                Dim slabInfo As SlabInfo_PB8 = lSlabInfos(i)(j)

                ' Same three-step test as Radius Frame, but on the slab's own info, with the
                ' sub-unit container as the condition context, and requiring the sash rather than
                ' the frame to be included. The slab cache is separate from the window cache, so
                ' the window's IsExteriorDoor result is not reused here.
                If slabInfo.CFNotSet_IsExteriorDoor Then
                    slabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmSubUnit, m_iPriceBookID))
                    slabInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionHolder = slabInfo.CF_IsExteriorDoor
                If bConditionHolder Then
                    If slabInfo.CFNotSet_NeedStdRadiusAdd Then
                        slabInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(pmSubUnit, m_iPriceBookID))
                        slabInfo.CFNotSet_NeedStdRadiusAdd = False
                    End If
                    bConditionHolder = slabInfo.CF_NeedStdRadiusAdd
                End If
                If bConditionHolder Then
                    If slabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        slabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(pmSubUnit, m_iPriceBookID))
                        slabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bConditionHolder = slabInfo.CF_IsSubUnitIncludedSash
                End If
                If bConditionHolder Then
                    dNominalBase = CustomValue("ReturnRadiusPanelAdd", New NonCS_Pricing.CustomPricingValueParam(pmSubUnit, m_iPriceBookID))
                    dVal = dNominalBase
                    ' Written to the sub-unit container, not the unit. The history entry carries j
                    ' and SLT_SLAB so it can be tied to this slab.
                    pmSubUnit.SetPriceModValue("Radius Panel", dVal)
                    AddPricingHistory("Radius Panel", dVal, i, j, SubUnitTypes.SLT_SLAB, -1, "=", 86846, dNominalBase, False)
                End If
            Next


            ' First Radius add: not tilt-turn, not an exterior door, not a standard round top, and
            ' needing the standard radius add. The Not before each of the first three cached
            ' results means those conditions must be False. IsTiltTurn is evaluated
            ' unconditionally here, so it is cached for the rest of this window.
            If oWinInfo.CFNotSet_IsTiltTurn Then
                oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                oWinInfo.CFNotSet_IsTiltTurn = False
            End If
            bConditionHolder = Not oWinInfo.CF_IsTiltTurn
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsExteriorDoor
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_NeedStdRadiusAdd Then
                    oWinInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_NeedStdRadiusAdd = False
                End If
                bConditionHolder = oWinInfo.CF_NeedStdRadiusAdd
            End If

            If bConditionHolder Then
                ' Additive: the custom amount is added to whatever Radius already holds. For
                ' example, Radius at 40 and ReturnRadiusUnitAdd returning 25 stores 65, and the
                ' history records 65 as the value and 25 as the nominal amount with operator "+".
                dNominalBase = CustomValue("ReturnRadiusUnitAdd", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase
                dVal = dVal + pmUnit.GetPriceModValue("Radius")

                pmUnit.SetPriceModValue("Radius", dVal)
                AddPricingHistory("Radius", dVal, i, -1, -1, -1, "+", 86847, dNominalBase, False)
            End If


            ' Second Radius add: not a loose frame, radius-in-square-out, and not a sub-unit
            ' bottom. It stacks on the block above, so a window passing both rules carries both
            ' amounts in Radius.
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            bConditionHolder = Not oWinInfo.CF_IsLooseFrame
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsRadiusInSquareOut Then
                    oWinInfo.CF_IsRadiusInSquareOut = CustomCondition("IsRadiusInSquareOut", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRadiusInSquareOut = False
                End If
                bConditionHolder = oWinInfo.CF_IsRadiusInSquareOut
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsSUBottom Then
                    oWinInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSUBottom = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsSUBottom
            End If

            If bConditionHolder Then
                ' Read and written after the previous Radius rule, so the sum includes that rule's
                ' amount when it applied.
                dNominalBase = CustomValue("ReturnRadiusInSquareOutUnitAdd", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase
                dVal = dVal + pmUnit.GetPriceModValue("Radius")

                pmUnit.SetPriceModValue("Radius", dVal)
                AddPricingHistory("Radius", dVal, i, -1, -1, -1, "+", 86848, dNominalBase, False)
            End If


            ' Tilt-turn windows that are not rectangles get a shape price. IsTiltTurn was already
            ' cached by the first Radius rule, so this check reads the stored result and makes no
            ' new call.
            If oWinInfo.CFNotSet_IsTiltTurn Then
                oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                oWinInfo.CFNotSet_IsTiltTurn = False
            End If
            bConditionHolder = oWinInfo.CF_IsTiltTurn
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsRectangle Then
                    oWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRectangle = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsRectangle
            End If

            If bConditionHolder Then
                dNominalBase = CustomValue("ReturnUltraTiltTurnShapePrice", New NonCS_Pricing.CustomPricingValueParam(pmUnit, m_iPriceBookID))
                dVal = dNominalBase
                ' The key "Radius\Geometric " includes a backslash and a trailing space. The read,
                ' the write and the history entry use the same string, so all three address one
                ' modifier; changing one of them alone would split it.
                dVal = dVal + pmUnit.GetPriceModValue("Radius\Geometric ")

                pmUnit.SetPriceModValue("Radius\Geometric ", dVal)
                AddPricingHistory("Radius\Geometric ", dVal, i, -1, -1, -1, "+", 86849, dNominalBase, False)
            End If


            ' Quarter-round venting add: a visible hinging answer other than S, not a PDL kit, not
            ' an exterior door, quarter round and special radius. The <> test passes for any
            ' visible answer except exactly S, including an empty one.
            If oWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsComponentPartsPDLKit Then
                    oWinInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsPDLKit = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsComponentPartsPDLKit
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsExteriorDoor
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsQuarterRound Then
                    oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsQuarterRound = False
                End If
                bConditionHolder = oWinInfo.CF_IsQuarterRound
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bConditionHolder = oWinInfo.CF_IsSpecialRadius
            End If

            ' The price comes from the pricing table column named below. It is looked up by the
            ' unit's pricing lookup answer as member, with an empty row field and the current
            ' price book.
            If bConditionHolder Then
                sHolder_MemberField = oWinInfo.QV16_Unit_PricingLookupAnswer
                sHolder_RowField = String.Empty
                sHolder_ColumnField = "Radius Venting Quarter Round 2017"
                dNominalBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sHolder_ColumnField, "0", sHolder_MemberField, sHolder_RowField, m_iPriceBookID)
                dVal = dNominalBase
                ' Added after any Radius amounts from the two earlier Radius rules, so all three
                ' can accumulate on the same key.
                dVal = dVal + pmUnit.GetPriceModValue("Radius")

                pmUnit.SetPriceModValue("Radius", dVal)
                AddPricingHistory("Radius", dVal, i, -1, -1, -1, "+", 86850, dNominalBase, False)
            End If


            ' Insulated-glass rule for vinyl casement products that are not
            ' casement-awning-picture and not a standard round top, but are a standard vinyl
            ' segment head. This rule needs IsCasementAwningPicture False and the next one needs
            ' it True, so at most one of the two applies to a window.
            If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bConditionHolder = oWinInfo.CF_IsVinyl
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsCasementAwningPicture
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCasementProduct Then
                    oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementProduct = False
                End If
                bConditionHolder = oWinInfo.CF_IsCasementProduct
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bConditionHolder = oWinInfo.CF_IsStandardVinylSegHead
            End If

            If bConditionHolder Then
                ' DimensionalLookup reads the named table for the unit's containing unit using the
                ' DS_THK_HGT_WDE dimension set. The result is added to Base Price, so the sign of
                ' the table value decides whether Base Price rises or falls.
                dNominalBase = DimensionalLookup(pmUnit.ContainingUnit, Nothing, DimensionSets.DS_THK_HGT_WDE, False, RoundFirst.RF_NOT_SET, "LatitudeCSInsDeduct", 0)
                dVal = dNominalBase
                dVal = dVal + pmUnit.GetPriceModValue("Base Price")

                pmUnit.SetPriceModValue("Base Price", dVal)
                AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 86851, dNominalBase, False)
            End If


            ' Casement-awning-picture counterpart of the rule above, with its own table.
            ' IsCasementProduct is not part of this chain.
            If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bConditionHolder = oWinInfo.CF_IsVinyl
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bConditionHolder = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bConditionHolder = oWinInfo.CF_IsStandardVinylSegHead
            End If

            If bConditionHolder Then
                ' Same lookup call as the rule above, differing only in the table name.
                dNominalBase = DimensionalLookup(pmUnit.ContainingUnit, Nothing, DimensionSets.DS_THK_HGT_WDE, False, RoundFirst.RF_NOT_SET, "LatitudeCS-AWPictureInsDeduct", 0)
                dVal = dNominalBase
                dVal = dVal + pmUnit.GetPriceModValue("Base Price")

                pmUnit.SetPriceModValue("Base Price", dVal)
                AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 86852, dNominalBase, False)
            End If


            ' Beige vinyl add for the Latitude product type. It needs a visible New Construction
            ' model, a nominal size other than Oversized, a visible Beige exterior, not
            ' casement-awning-picture, a casement product, a complete unit, not a standard round
            ' top, a standard vinyl segment head, and vinyl.
            If oWinInfo.iPType = ProductTypes.PT_LATITUDE AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            ' This test has no IsVisible check, so it passes whenever the stored answer differs
            ' from Oversized, whether or not the question is shown.
            If bConditionHolder AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsCasementAwningPicture
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCasementProduct Then
                    oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementProduct = False
                End If
                bConditionHolder = oWinInfo.CF_IsCasementProduct
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bConditionHolder = oWinInfo.CF_IsCompleteUnit
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bConditionHolder = oWinInfo.CF_IsStandardVinylSegHead
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bConditionHolder = oWinInfo.CF_IsVinyl
            End If

            If bConditionHolder Then
                ' Looked up with nominal size as the member and the product type, converted with
                ' CStr, as the row.
                sHolder_MemberField = oWinInfo.QV17_Unit_NominalSizeAnswer
                sHolder_RowField = CStr(oWinInfo.iPType)
                sHolder_ColumnField = "Beige Vinyl Add - Latitude CS-AW"
                dNominalBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sHolder_ColumnField, "0", sHolder_MemberField, sHolder_RowField, m_iPriceBookID)
                dVal = dNominalBase
                ' Adds onto Base Price after any insulated-glass amount added above for this
                ' window.
                dVal = dVal + pmUnit.GetPriceModValue("Base Price")

                pmUnit.SetPriceModValue("Base Price", dVal)
                AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 86853, dNominalBase, False)
            End If


            ' Series-based counterpart: series 32 in place of the Latitude product type, and
            ' IsCasementAwningPicture must be True, the opposite of the rule above. Since both
            ' read the same cached condition, at most one of the two beige rules can pass for a
            ' window.
            If oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor) Then
                bConditionHolder = True
            Else
                bConditionHolder = False
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bConditionHolder = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bConditionHolder = oWinInfo.CF_IsCompleteUnit
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bConditionHolder = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bConditionHolder Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(pmUnit, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bConditionHolder = oWinInfo.CF_IsStandardVinylSegHead
            End If

            If bConditionHolder Then
                ' Uses the CSP column with an empty row. Like the other Base Price rules, it adds
                ' to the current Base Price, so amounts from the insulated-glass and beige rules
                ' accumulate in the order they appear.
                sHolder_MemberField = oWinInfo.QV17_Unit_NominalSizeAnswer
                sHolder_RowField = String.Empty
                sHolder_ColumnField = "Beige Vinyl Add - Latitude CSP"
                dNominalBase = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sHolder_ColumnField, "0", sHolder_MemberField, sHolder_RowField, m_iPriceBookID)
                dVal = dNominalBase
                dVal = dVal + pmUnit.GetPriceModValue("Base Price")

                pmUnit.SetPriceModValue("Base Price", dVal)
                AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 86854, dNominalBase, False)
            End If

        Next

    End Sub

#End Region


End Class
