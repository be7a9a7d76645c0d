' Computes per-window add-on price modifiers for screens, radius shapes, radius frames and panels,
' insulated-glass base price adjustments and beige exterior add-ons. Each window's answers and
' cached custom conditions are tested in short-circuit chains. A passing chain gets its amount
' from a named CustomValue, a DimensionalLookup table or a DataAccess.LookupPricingAttr attribute.
' The amount is either stored directly ("=") or added to the modifier's current value ("+"), and
' every stored amount is also passed to AddPricingHistory. The method reads and writes the lazily
' cached condition flags on the window and slab info objects, so a condition is evaluated at most
' once per object.
Imports WeltaRia.PKLibrary.CalcLibrary
Imports WeltaRia.Data
Imports System.Runtime.InteropServices

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' Callers must supply m_lUnitPriceMods, lWinInfos and lGaInfos with at least iWindowCount
    ''' entries and lWsInfos with at least iWindowsetCount entries. lSlabInfos(i) must hold one
    ''' entry per slab sub-unit of window i, or the index lookups throw. The other parameters are
    ''' not read here.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S53(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
                        ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), _
                        ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), _
                        ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' Container for the slab sub-unit currently being priced; slab-level conditions and the
        ' "Radius Panel" modifier apply to it rather than to the whole window.
        Dim oSubUnit As WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer
        ' Gate for each rule: every test runs only while it is still True, so a chain works like a
        ' short-circuit AND. A cached condition is left unevaluated once an earlier test has
        ' failed.
        Dim bContinue As Boolean
        ' Total written to the modifier; for "+" rules it is the rule's amount plus the modifier's
        ' prior value.
        Dim dVal As Single
        ' Amount produced by the rule alone, captured before any accumulation, so the history
        ' keeps the increment as well as the new total.
        Dim dFMVal As Single
        Dim oPMC As NonCS_Pricing.PriceModContainer

        Dim oWinInfo As WindowInfo_PB7
        ' Initialised only once, outside the window loop, so if no set contains a window this
        ' keeps the set found for the previous window.
        Dim oWinSetInfo As WindowSetInfo_PB7 = Nothing
        Dim oGrilleAppInfo As GrilleAppInfo_PB7
        Dim oSlabInfo As SlabInfo_PB7

        ' The next three strings are the value, category and first argument passed to
        ' DataAccess.LookupPricingAttr; they are reassigned just before each lookup.
        Dim sDimensionLookupValue As String
        Dim sDimensionLookupCategory As String
        Dim sDimensionLookupIgnoredValues As String

        ' Windows are priced independently, one full pass of every rule per index i; nothing is
        ' carried between windows apart from oWinSetInfo.
        For i = 0 To iWindowCount - 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are parallel arrays: entry i in each
            ' describes the same window.
            oPMC = m_lUnitPriceMods(i)
            oWinInfo = lWinInfos(i)
            oGrilleAppInfo = lGaInfos(i)
            ' Linear scan for the first window set whose Windows collection contains this window;
            ' Exit For keeps the earliest match if sets overlap.
            For j = 0 To iWindowsetCount - 1
                If (lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow)) = True Then
                    oWinSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next j

            ' First of five alternative conditions for "Radius Screen": Double Hung component
            ' product with a Full Screen, each answer counting only while its question is visible.
            ' A hidden question's leftover answer therefore cannot trigger the charge.
            bContinue = (oWinInfo.QV72_ComponentParts_ComponentProductAnswer = "Double Hung") AndAlso Me.IsVisible(oWinInfo.Q72_ComponentParts_ComponentProduct)
            bContinue = bContinue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen") AndAlso Me.IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            If bContinue Then
                ' Lazy cache: the CFNotSet flag starts True, the first evaluation calls
                ' CustomCondition for this window and clears the flag. Later tests of the same
                ' condition anywhere in this method reuse CF_IsRadiusHead without another call.
                If oWinInfo.CFNotSet_IsRadiusHead Then
                    oWinInfo.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRadiusHead = False
                End If
                bContinue = oWinInfo.CF_IsRadiusHead
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                    oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                End If
                bContinue = oWinInfo.CF_IsStandAloneComponentPartsScreen
            End If
            ' Each later alternative runs only if all earlier ones failed, so the chain is an OR
            ' of the five cases. Conditions already cached by an earlier branch cost nothing to
            ' test again.
            If Not bContinue Then
                bContinue = (oWinInfo.QV72_ComponentParts_ComponentProductAnswer = "Single Hung") AndAlso Me.IsVisible(oWinInfo.Q72_ComponentParts_ComponentProduct)
                bContinue = bContinue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen") AndAlso Me.IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bContinue Then
                    If oWinInfo.CFNotSet_IsRadiusHead Then
                        oWinInfo.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsRadiusHead = False
                    End If
                    bContinue = oWinInfo.CF_IsRadiusHead
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bContinue = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' Third alternative: radius head and stand-alone component parts screen with no answer
            ' checks at all. Any window meeting the Double Hung or Single Hung branches also meets
            ' this one.
            If Not bContinue Then
                If oWinInfo.CFNotSet_IsRadiusHead Then
                    oWinInfo.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRadiusHead = False
                End If
                bContinue = oWinInfo.CF_IsRadiusHead
                If bContinue Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bContinue = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' Fourth alternative: a plain "Screen" answer on a quarter-round shape that is a
            ' stand-alone component parts screen.
            If Not bContinue Then
                bContinue = (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen") AndAlso Me.IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bContinue Then
                    If oWinInfo.CFNotSet_IsQuarterRound Then
                        oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsQuarterRound = False
                    End If
                    bContinue = oWinInfo.CF_IsQuarterRound
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bContinue = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' Fifth alternative: same as the quarter-round case but for a gothic shape; IsGothic
            ' is only evaluated when the quarter-round branch failed.
            If Not bContinue Then
                bContinue = (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen") AndAlso Me.IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bContinue Then
                    If oWinInfo.CFNotSet_IsGothic Then
                        oWinInfo.CF_IsGothic = CustomCondition("IsGothic", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsGothic = False
                    End If
                    bContinue = oWinInfo.CF_IsGothic
                End If
                If bContinue Then
                    If oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen Then
                        oWinInfo.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsStandAloneComponentPartsScreen = False
                    End If
                    bContinue = oWinInfo.CF_IsStandAloneComponentPartsScreen
                End If
            End If
            ' "=" rule: the CustomValue result replaces any existing "Radius Screen" modifier
            ' rather than adding to it, so dVal and dFMVal are equal in the history entry.
            If bContinue Then
            dVal = CustomValue("ReturnRadiusScreenPrice", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            oPMC.SetPriceModValue("Radius Screen", dVal)
            AddPricingHistory("Radius Screen", dVal, i, -1, -1, -1, "=", 85113, dFMVal, False)
            End If
            ' Any of the five custom screen colour answers qualifies, and each comparison is
            ' paired with the visibility of the screen colour question. For example, "3rd Custom
            ' Color" on a visible question passes, while the same answer on a hidden question does
            ' not.
            If ((((oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "1st Custom Color") AndAlso (Me.IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor))) OrElse ((oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "2nd Custom Color") AndAlso (Me.IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor)))) OrElse (((oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "3rd Custom Color") AndAlso (Me.IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor))) OrElse (((oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "4th Custom Color") AndAlso (Me.IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor))) OrElse ((oWinInfo.QV73_SpeciesFinishColor_ScreenColorAnswer = "5th Custom Color") AndAlso (Me.IsVisible(oWinInfo.Q73_SpeciesFinishColor_ScreenColor)))))) Then
            dVal = CustomValue("ReturnCustomScreenColorAddonPrice", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            oPMC.SetPriceModValue("Custom Screen Color", dVal)
            AddPricingHistory("Custom Screen Color", dVal, i, -1, -1, -1, "=", 85114, dFMVal, False)
            End If
            ' Custom mesh is priced independently of the screen rules above, so a window can
            ' receive a radius screen, custom colour and custom mesh charge together.
            If (oWinInfo.QV69_HardwareAccessories_MeshTypeAnswer = "Custom") AndAlso (Me.IsVisible(oWinInfo.Q69_HardwareAccessories_MeshType)) Then
            dVal = CustomValue("ReturnCustomScreenMeshAddonPrice", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            oPMC.SetPriceModValue("Custom Screen Mesh", dVal)
            AddPricingHistory("Custom Screen Mesh", dVal, i, -1, -1, -1, "=", 85115, dFMVal, False)
            End If
            ' Radius frame chain: exterior door, needs the standard radius add, and the frame is
            ' an included sub-unit. All three are evaluated against the whole window container.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            bContinue = oWinInfo.CF_IsExteriorDoor
            If bContinue Then
                If oWinInfo.CFNotSet_NeedStdRadiusAdd Then
                    oWinInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_NeedStdRadiusAdd = False
                End If
                bContinue = oWinInfo.CF_NeedStdRadiusAdd
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bContinue = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            ' "=" rule, so the frame amount overwrites "Radius Frame" instead of accumulating.
            If bContinue Then
            dVal = CustomValue("ReturnRadiusFrameAdd", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            oPMC.SetPriceModValue("Radius Frame", dVal)
            AddPricingHistory("Radius Frame", dVal, i, -1, -1, -1, "=", 85116, dFMVal, False)
            End If
            ' Re-reads the slab list count on each pass; a window with no slab sub-units skips
            ' this loop entirely.
            For k = 0 To oPMC.lSubUnits(SubUnitTypes.SLAB).Count - 1
                oSubUnit = oPMC.lSubUnits(SubUnitTypes.SLAB)(k)
                ' lSlabInfos(i)(k) must describe the same slab as lSubUnits(SLAB)(k); the two
                ' lists are matched purely by position.
                oSlabInfo = lSlabInfos(i)(k)
                If oSlabInfo.CFNotSet_IsExteriorDoor Then
                    ' Slab conditions have their own cache on the slab info object and are
                    ' evaluated with the sub-unit container, so they may differ from the window's
                    ' own IsExteriorDoor and NeedStdRadiusAdd results.
                    oSlabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oSubUnit, m_iPriceBookID))
                    oSlabInfo.CFNotSet_IsExteriorDoor = False
                End If
                bContinue = oSlabInfo.CF_IsExteriorDoor
                If bContinue Then
                    If oSlabInfo.CFNotSet_NeedStdRadiusAdd Then
                        oSlabInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(oSubUnit, m_iPriceBookID))
                        oSlabInfo.CFNotSet_NeedStdRadiusAdd = False
                    End If
                    bContinue = oSlabInfo.CF_NeedStdRadiusAdd
                End If
                If bContinue Then
                    If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New NonCS_Pricing.CustomPricingConditionParam(oSubUnit, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bContinue = oSlabInfo.CF_IsSubUnitIncludedSash
                End If
                If bContinue Then
    ' The panel amount is computed for and written to the sub-unit, not the window container, so
    ' it never touches the window-level "Radius" modifiers.
    dVal = CustomValue("ReturnRadiusPanelAdd", New NonCS_Pricing.CustomPricingValueParam( oSubUnit, m_iPriceBookID ))
                    dFMVal = dVal
    oSubUnit.SetPriceModValue("Radius Panel", dVal)
    ' The history entry carries the slab position k and SubUnitTypes.SLAB, where window-level
    ' entries pass -1 for both.
    AddPricingHistory("Radius Panel", dVal, i, k, SubUnitTypes.SLAB, -1, "=", 85117, dFMVal, False)
                End If
            Next
            ' Standard radius unit add: applies only to windows that are not tilt-turn, not
            ' exterior doors, not standard round tops, and that need the standard radius add.
            If oWinInfo.CFNotSet_IsTiltTurn Then
                oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsTiltTurn = False
            End If
            ' Negated test: the cached value is True for tilt-turn windows, which this rule
            ' excludes; the same cached flag is reused un-negated by the tilt-turn shape rule
            ' further down.
            bContinue = Not oWinInfo.CF_IsTiltTurn
            If bContinue Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bContinue = Not oWinInfo.CF_IsExteriorDoor
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bContinue = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_NeedStdRadiusAdd Then
                    oWinInfo.CF_NeedStdRadiusAdd = CustomCondition("NeedStdRadiusAdd", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_NeedStdRadiusAdd = False
                End If
                bContinue = oWinInfo.CF_NeedStdRadiusAdd
            End If
            ' "+" rule: the CustomValue amount is added to the current "Radius" modifier. For
            ' example, with an existing Radius of 40 and a returned add of 25, the modifier
            ' becomes 65, history records total 65 and increment 25.
            If bContinue Then
            dVal = CustomValue("ReturnRadiusUnitAdd", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            dVal += oPMC.GetPriceModValue("Radius")
            oPMC.SetPriceModValue("Radius", dVal)
            AddPricingHistory("Radius", dVal, i, -1, -1, -1, "+", 85118, dFMVal, False)
            End If
            ' Radius-in-square-out add: not a loose frame, radius-in-square-out shape, and not the
            ' bottom sub-unit. It also accumulates into "Radius", so a window can receive both
            ' this and the standard radius add.
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            bContinue = Not oWinInfo.CF_IsLooseFrame
            If bContinue Then
                If oWinInfo.CFNotSet_IsRadiusInSquareOut Then
                    oWinInfo.CF_IsRadiusInSquareOut = CustomCondition("IsRadiusInSquareOut", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRadiusInSquareOut = False
                End If
                bContinue = oWinInfo.CF_IsRadiusInSquareOut
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsSUBottom Then
                    oWinInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSUBottom = False
                End If
                bContinue = Not oWinInfo.CF_IsSUBottom
            End If
            ' The radius-in-square-out amount accumulates onto whatever "Radius" already holds,
            ' including any standard radius add applied just above for this window.
            If bContinue Then
            dVal = CustomValue("ReturnRadiusInSquareOutUnitAdd", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            dVal += oPMC.GetPriceModValue("Radius")
            oPMC.SetPriceModValue("Radius", dVal)
            AddPricingHistory("Radius", dVal, i, -1, -1, -1, "+", 85119, dFMVal, False)
            End If
            ' Tilt-turn windows that are not rectangles get a shape charge; by now IsTiltTurn is
            ' already cached from the standard radius rule, so no new CustomCondition call is made
            ' here.
            If oWinInfo.CFNotSet_IsTiltTurn Then
                oWinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsTiltTurn = False
            End If
            bContinue = oWinInfo.CF_IsTiltTurn
            If bContinue Then
                If oWinInfo.CFNotSet_IsRectangle Then
                    oWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsRectangle = False
                End If
                bContinue = Not oWinInfo.CF_IsRectangle
            End If
            If bContinue Then
            dVal = CustomValue("ReturnUltraTiltTurnShapePrice", New NonCS_Pricing.CustomPricingValueParam( oPMC, m_iPriceBookID ))
            dFMVal = dVal
            ' The modifier key is "Radius\Geometric " with a trailing space, spelled identically
            ' in the get, set and history calls here; any change must keep all three identical.
            dVal += oPMC.GetPriceModValue("Radius\Geometric ")
            oPMC.SetPriceModValue("Radius\Geometric ", dVal)
            AddPricingHistory("Radius\Geometric ", dVal, i, -1, -1, -1, "+", 85120, dFMVal, False)
            End If
            ' Quarter-round special radius: hinging answer other than "S" on a visible question,
            ' not a component parts PDL kit, not an exterior door, quarter round, special radius.
            bContinue = (oWinInfo.QV20_Unit_HingingAnswer <> "S") AndAlso Me.IsVisible(oWinInfo.Q20_Unit_Hinging)
            If bContinue Then
                If oWinInfo.CFNotSet_IsComponentPartsPDLKit Then
                    oWinInfo.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsPDLKit = False
                End If
                bContinue = Not oWinInfo.CF_IsComponentPartsPDLKit
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bContinue = Not oWinInfo.CF_IsExteriorDoor
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsQuarterRound Then
                    oWinInfo.CF_IsQuarterRound = CustomCondition("IsQuarterRound", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsQuarterRound = False
                End If
                bContinue = oWinInfo.CF_IsQuarterRound
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bContinue = oWinInfo.CF_IsSpecialRadius
            End If
            ' The amount comes from a pricing attribute keyed by the window's pricing lookup
            ' answer with an empty category, rather than from a CustomValue.
            If bContinue Then
            sDimensionLookupValue = oWinInfo.QV16_Unit_PricingLookupAnswer
            sDimensionLookupCategory = String.Empty
            sDimensionLookupIgnoredValues = "Radius Venting Quarter Round 2017"
            ' The attribute name goes in the first argument and the lookup answer in the third.
            ' The result is added onto "Radius" like the other radius adds.
            dVal = DataAccess.LookupPricingAttr(sDimensionLookupIgnoredValues, "0", sDimensionLookupValue, sDimensionLookupCategory, Me.m_iPriceBookID)
            dFMVal = dVal
            dVal += oPMC.GetPriceModValue("Radius")
            oPMC.SetPriceModValue("Radius", dVal)
            AddPricingHistory("Radius", dVal, i, -1, -1, -1, "+", 85121, dFMVal, False)
            End If
            ' Insulated glass on a vinyl casement product that is not casement/awning/picture, has
            ' a standard vinyl segment head and is not a standard round top. It reads table
            ' "LatitudeCSInsDeduct".
            bContinue = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(oWinInfo.Q23_Glass_Glass)
            If bContinue Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bContinue = oWinInfo.CF_IsVinyl
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bContinue = Not oWinInfo.CF_IsCasementAwningPicture
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bContinue = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsCasementProduct Then
                    oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementProduct = False
                End If
                bContinue = oWinInfo.CF_IsCasementProduct
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bContinue = oWinInfo.CF_IsStandardVinylSegHead
            End If
            If bContinue Then
            ' Size-based lookup on the containing unit using the closest dimension set with
            ' nearest rounding; whatever it returns, of either sign, is added into "Base Price".
            dVal = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Closest, False, WeltaRia.Data.RoundFirst.Nearest, _
                    "LatitudeCSInsDeduct", 0)
            dFMVal = dVal
            dVal += oPMC.GetPriceModValue("Base Price")
            oPMC.SetPriceModValue("Base Price", dVal)
            AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 85122, dFMVal, False)
            End If
            ' Companion to the previous rule for casement/awning/picture units. The two differ
            ' only in the IsCasementAwningPicture test and the IsCasementProduct check, so at most
            ' one of them applies to a window.
            bContinue = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(oWinInfo.Q23_Glass_Glass)
            If bContinue Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bContinue = oWinInfo.CF_IsVinyl
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bContinue = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bContinue = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bContinue = oWinInfo.CF_IsStandardVinylSegHead
            End If
            If bContinue Then
            ' Same lookup settings as the previous rule but against the casement/awning/picture
            ' table, still accumulated into "Base Price".
            dVal = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Closest, False, WeltaRia.Data.RoundFirst.Nearest, _
                    "LatitudeCS-AWPictureInsDeduct", 0)
            dFMVal = dVal
            dVal += oPMC.GetPriceModValue("Base Price")
            oPMC.SetPriceModValue("Base Price", dVal)
            AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 85123, dFMVal, False)
            End If
            ' Beige vinyl add for new-construction windows of any nominal size except "Oversized",
            ' with a visible beige exterior colour. It further requires a complete casement unit
            ' that is not casement/awning/picture, with a standard vinyl segment head and no
            ' standard round top.
            bContinue = (oWinInfo.iPType = ProductTypes.Window) AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "New Construction") AndAlso Me.IsVisible(oWinInfo.Q35_Unit_Model)
            bContinue = bContinue AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bContinue = bContinue AndAlso (oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso Me.IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bContinue Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bContinue = Not oWinInfo.CF_IsCasementAwningPicture
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsCasementProduct Then
                    oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementProduct = False
                End If
                bContinue = oWinInfo.CF_IsCasementProduct
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bContinue = oWinInfo.CF_IsCompleteUnit
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bContinue = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bContinue = oWinInfo.CF_IsStandardVinylSegHead
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bContinue = oWinInfo.CF_IsVinyl
            End If
            If bContinue Then
            sDimensionLookupValue = oWinInfo.QV17_Unit_NominalSizeAnswer
            ' The category is the product type's integer value converted to text, so this lookup
            ' is scoped by product type, unlike the other attribute lookups here, which pass an
            ' empty category.
            sDimensionLookupCategory = CType(oWinInfo.iPType, System.Int32)
            sDimensionLookupIgnoredValues = "Beige Vinyl Add - Latitude CS-AW"
            dVal = DataAccess.LookupPricingAttr(sDimensionLookupIgnoredValues, "0", sDimensionLookupValue, sDimensionLookupCategory, Me.m_iPriceBookID)
            dFMVal = dVal
            ' Accumulates into "Base Price", after any insulated-glass amount added above for the
            ' same window.
            dVal += oPMC.GetPriceModValue("Base Price")
            oPMC.SetPriceModValue("Base Price", dVal)
            AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 85124, dFMVal, False)
            End If
            ' Beige add for series 32 casement/awning/picture complete units. This chain does not
            ' test IsVinyl, IsCasementProduct or the window product type, which the previous beige
            ' rule does.
            bContinue = (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV35_Unit_ModelAnswer = "New Construction") AndAlso Me.IsVisible(oWinInfo.Q35_Unit_Model)
            bContinue = bContinue AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bContinue = bContinue AndAlso (oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso Me.IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor)
            ' Because this chain requires IsCasementAwningPicture and the previous beige chain
            ' requires its negation, a window gets at most one of the two beige adds.
            If bContinue Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bContinue = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bContinue = oWinInfo.CF_IsCompleteUnit
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardRoundTop Then
                    oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bContinue = Not oWinInfo.CF_IsStandardRoundTop
            End If
            If bContinue Then
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then
                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bContinue = oWinInfo.CF_IsStandardVinylSegHead
            End If
            ' Looked up by nominal size with an empty category, then added into "Base Price" on
            ' top of any earlier base price adjustments for this window.
            If bContinue Then
            sDimensionLookupValue = oWinInfo.QV17_Unit_NominalSizeAnswer
            sDimensionLookupCategory = String.Empty
            sDimensionLookupIgnoredValues = "Beige Vinyl Add - Latitude CSP"
            dVal = DataAccess.LookupPricingAttr(sDimensionLookupIgnoredValues, "0", sDimensionLookupValue, sDimensionLookupCategory, Me.m_iPriceBookID)
            dFMVal = dVal
            dVal += oPMC.GetPriceModValue("Base Price")
            oPMC.SetPriceModValue("Base Price", dVal)
            AddPricingHistory("Base Price", dVal, i, -1, -1, -1, "+", 85125, dFMVal, False)
            End If
        Next
    End Sub
End Class
