' Applies a block of price-book rules to each window unit. Results go into the unit's price-mod
' container and its slab sub-unit containers, and each change is logged through AddPricingHistory.
' Per window the rules run in fixed order: corner-section and lift-and-slide base prices, per-slab
' lift-and-slide glass, a glass add-on to the base price, folding-window panel prices, Magnum
' jambliner charges, then a sash-only base price. Conditions mix answer strings, IsVisible checks
' and named CustomCondition results cached on the info objects. Later rules read, add to or
' replace values that earlier rules wrote.
Imports WeltaRia.Data
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S43(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, _
                                          ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
                                          ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, _
                                          ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                          ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, _
                                          ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' dDefault is the value written into a container, while dResult keeps the raw figure from
        ' the lookup or custom value, before rounding or combining, for the history record.
        Dim dDefault As Single, dResult As Single
        Dim oCurWindowSet As WindowSetInfo_PB7 = Nothing
        Dim oSlabInfo As SlabInfo_PB7
        Dim oWinGrid As GrilleAppInfo_PB7
        Dim sSeries As String, sModel As String, sOption As String
        Dim pmWO As PriceModContainer
        Dim bTriggerAction As Boolean
        Dim pmWin As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        ' Each window is priced on its own, but within one window every block below reads the same
        ' container, so moving blocks changes the totals.
        For iWin As Integer = 0 To iWindowCount - 1
            pmWin = m_lUnitPriceMods(iWin)
            oWinInfo = lWinInfos(iWin)
            oWinGrid = lGaInfos(iWin)
            For iWS As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWS).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oCurWindowSet = lWsInfos(iWS)
                    Exit For
                End If
            Next
            ' The corner-section rule needs a visible Fiberglass sash-material answer and a
            ' visible 714FG panel-style answer before any custom condition is evaluated.
            bTriggerAction = oWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" _
                                   AndAlso IsVisible(oWinInfo.Q28_Unit_SashMaterial)
            bTriggerAction = bTriggerAction AndAlso oWinInfo.QV32_Unit_WhichPanelStylesAnswer = "714FG" _
                                   AndAlso IsVisible(oWinInfo.Q32_Unit_WhichPanelStyles)
            If bTriggerAction Then
                ' Each CustomCondition result is cached on the info object: while CFNotSet_ is
                ' True the condition is computed, stored in CF_ and the flag cleared. A condition
                ' is therefore evaluated at most once per info object here, and not at all if the
                ' flag was cleared before this call.
                If oWinInfo.CFNotSet_IsCornerSection Then
                    oWinInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCornerSection = False
                End If
                ' Conditions are chained so that a False result skips the evaluation of later
                ' conditions, which then stay uncached until a later block needs them.
                bTriggerAction = oWinInfo.CF_IsCornerSection
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bTriggerAction = oWinInfo.CF_IsExteriorDoor
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bTriggerAction = oWinInfo.CF_IsLooseSash
            End If
            If (bTriggerAction) Then
                sSeries = oWinInfo.QV28_Unit_SashMaterialAnswer
                sModel = oWinInfo.QV33_Unit_PanelTypeAnswer
                sOption = "XD Corner Section FG Pricing - Sash 2017"
                ' The price comes from a table lookup keyed by the option name, the sash material
                ' as series and the panel type as model, within the current price book.
                dDefault = DataAccess.LookupPricingAttr(sOption, "0", sSeries, sModel, m_iPriceBookID)
                dResult = dDefault
                ' The "=" rule replaces whatever Base Price the container held, without rounding,
                ' and history records the same figure as both value and raw result.
                pmWin.SetPriceModValue("Base Price", dDefault)
                AddPricingHistory("Base Price", dDefault, iWin, -1, -1, -1, "=", 85465, dResult, False)
            End If
            ' IsLiftandSlide is evaluated here no matter what, so every later IsLiftandSlide check
            ' on this window reads the cached value and never calls CustomCondition again.
            If oWinInfo.CFNotSet_IsLiftandSlide Then
                oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLiftandSlide = False
            End If
            bTriggerAction = oWinInfo.CF_IsLiftandSlide
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bTriggerAction = oWinInfo.CF_IsSubUnitIncludedFrame
            End If
            ' The frame price applies when the unit is lift-and-slide with the frame included, or
            ' else when it is sill-only and lift-and-slide. For example, lift-and-slide True with
            ' frame False falls through to the sill-only test, and a True there triggers the
            ' price.
            If Not bTriggerAction Then
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bTriggerAction = oWinInfo.CF_IsComponentPartsSillOnly
                If bTriggerAction Then
                    If oWinInfo.CFNotSet_IsLiftandSlide Then
                        oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLiftandSlide = False
                    End If
                    bTriggerAction = oWinInfo.CF_IsLiftandSlide
                End If
            End If
            If bTriggerAction Then
                'Set Base Price to Lift&Slide Frame Price
                dDefault = CustomValue("ReturnLiftSlideFramePrice", New CustomPricingValueParam(pmWin, m_iPriceBookID))
                dResult = dDefault
                ' The rounded figure is stored, while dResult passes the unrounded custom value to
                ' the history entry.
                dDefault = Round(dDefault, 0.05, 2)
                pmWin.SetPriceModValue("Base Price", dDefault)
                AddPricingHistory("Base Price", dDefault, iWin, -1, -1, -1, "=", 85466, dResult, False)
            End If
            ' The flag was already cleared in the earlier block, so this check only keeps the
            ' block self-contained and reads the cached result.
            If oWinInfo.CFNotSet_IsLiftandSlide Then
                oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLiftandSlide = False
            End If
            bTriggerAction = oWinInfo.CF_IsLiftandSlide
            If bTriggerAction Then
                'Set Base Price to Lift&Slide Panel Price + Base Price 
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bTriggerAction = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            If (bTriggerAction) Then
                dDefault = CustomValue("ReturnLiftSlidePanelPrice", New CustomPricingValueParam(pmWin, m_iPriceBookID))
                dResult = dDefault
                ' The panel price is added to the current Base Price, which already holds the
                ' frame price if the block above ran. Frame 500 plus panel 300 stores 800 after
                ' rounding, and history logs 300 with "+".
                dDefault += pmWin.GetPriceModValue("Base Price")
                dDefault = Round(dDefault, 0.05, 2)
                pmWin.SetPriceModValue("Base Price", dDefault)
                AddPricingHistory("Base Price", dDefault, iWin, -1, -1, -1, "+", 85467, dResult, False)
            End If
            'Set Lift&Slide Panel Glass
            For iSlab As Integer = 0 To pmWin.lSubUnits(WeltaRia.SubUnitTypes.BldgSlab).Count - 1
                ' Slab containers and slab info rows are matched by position, so
                ' lSlabInfos(iWin)(iSlab) must describe the same slab as the iSlab-th BldgSlab
                ' sub-unit.
                pmWO = pmWin.lSubUnits(WeltaRia.SubUnitTypes.BldgSlab)(iSlab)
                oSlabInfo = lSlabInfos(iWin)(iSlab)
                ' Slab info objects keep their own condition cache, separate from the window's, so
                ' the same named condition can be evaluated once per slab and once for the window.
                If oSlabInfo.CFNotSet_IsLiftandSlide Then
                    oSlabInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmWO, m_iPriceBookID))
                    oSlabInfo.CFNotSet_IsLiftandSlide = False
                End If
                bTriggerAction = oSlabInfo.CF_IsLiftandSlide
                If bTriggerAction Then
                    If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(pmWO, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bTriggerAction = oSlabInfo.CF_IsSubUnitIncludedSash
                End If
                If bTriggerAction Then
                    ' The glass area uses net dimensions with zero adjustments and is scaled by a
                    ' fixed factor before being stored as a quantity. For example, 2880 × 0.006944
                    ' stores 19.99872.
                    dDefault = CalculateArea(pmWO.ContainingUnit, pmWO.ContainingGlass, DimensionSets.Net, 0, 0, 0, 0)
                    dDefault = dDefault * 0.006944F
                    dResult = dDefault
                    pmWO.SetPriceModValue("Lift Slide Panel Glass", dDefault)
                    ' Slab-level history entries pass the slab index and 3 in place of the -1 used
                    ' for window-level entries, and True as the last flag.
                    AddPricingHistory("Lift Slide Panel Glass", dDefault, iWin, iSlab, 3, -1, "=", 85468, dResult, True)
                    sSeries = oSlabInfo.QV34_Unit_PricingLookupAnswer
                    sModel = String.Empty
                    sOption = "Lift\Slide Panel Glass Charge 2017"
                    ' The per-unit charge is looked up by the slab's pricing answer, with an empty
                    ' model, under the option named above.
                    dDefault = DataAccess.LookupPricingAttr(sOption, "0", sSeries, sModel, m_iPriceBookID)
                    dResult = dDefault
                    ' The charge multiplies the quantity stored just before. A rate of 12 on
                    ' 19.99872 gives 239.98464 before rounding, and the product replaces the
                    ' quantity in the same price mod.
                    dDefault *= pmWO.GetPriceModValue("Lift Slide Panel Glass")
                    dDefault = Round(dDefault, 0.05, 2)
                    pmWO.SetPriceModValue("Lift Slide Panel Glass", dDefault)
                    AddPricingHistory("Lift Slide Panel Glass", dDefault, iWin, iSlab, 3, -1, "x", 85469, dResult, True)
                End If
            Next
            ' Any answer other than "Yes", including an empty one, passes this test as long as the
            ' question is visible.
            bTriggerAction = oWinInfo.QV16_Unit_PricingLookupAnswer <> "Yes" _
                                   AndAlso IsVisible(oWinInfo.Q16_Unit_PricingLookup)
            If (bTriggerAction) Then
                If oWinInfo.CFNotSet_IsLiftandSlide Then
                    oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLiftandSlide = False
                End If
                bTriggerAction = oWinInfo.CF_IsLiftandSlide
            End If
            If (bTriggerAction) Then
                '// number of panel x Panel Styles of Lift&Slide 
                dDefault = pmWin.GetPriceModValue("Lift Slide Panel Glass", 3)
                dResult = dDefault
                dDefault += pmWin.GetPriceModValue("Base Price")
                dDefault = Round(dDefault, 0.05, 2)
                pmWin.SetPriceModValue("Base Price", dDefault)
                AddPricingHistory("Base Price", dDefault, iWin, -1, -1, -1, "+", 85470, dResult, False)
            End If
            'Folding Window
            For iSlab As Integer = 0 To pmWin.lSubUnits(WeltaRia.SubUnitTypes.BldgSlab).Count - 1
                pmWO = pmWin.lSubUnits(WeltaRia.SubUnitTypes.BldgSlab)(iSlab)
                oSlabInfo = lSlabInfos(iWin)(iSlab)
                'Folding window
                bTriggerAction = oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass" _
                                       AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle)
                bTriggerAction = bTriggerAction AndAlso oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass" _
                                       AndAlso IsVisible(oSlabInfo.Q7_Unit_PanelStyle)
                If (bTriggerAction) Then
                    If oSlabInfo.CFNotSet_IsFoldingWindow Then
                        oSlabInfo.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(pmWO, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsFoldingWindow = False
                    End If
                    bTriggerAction = oSlabInfo.CF_IsFoldingWindow
                End If
                If (bTriggerAction) Then
                    If oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor Then
                        oSlabInfo.CF_IsFoldingWindowPricedAsDoor = CustomCondition("IsFoldingWindowPricedAsDoor", New CustomPricingConditionParam(pmWO, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor = False
                    End If
                    ' The result is negated, so folding windows that are priced as doors are
                    ' skipped here.
                    bTriggerAction = Not oSlabInfo.CF_IsFoldingWindowPricedAsDoor
                End If
                If (bTriggerAction) Then
                    If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(pmWO, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bTriggerAction = oSlabInfo.CF_IsSubUnitIncludedSash
                End If
                If (bTriggerAction) Then
                    'Return FoldingWindow  Panel Price, With General Labor Multiplier value if has
                    dDefault = CustomValue("ReturnFoldingWindowPanelPrice", New CustomPricingValueParam(pmWO, m_iPriceBookID))
                    dResult = dDefault
                    ' The folding-window panel price is stored unrounded and replaces the slab's
                    ' Panel value.
                    pmWO.SetPriceModValue("Panel", dDefault)
                    AddPricingHistory("Panel", dDefault, iWin, iSlab, 3, -1, "=", 85471, dResult, False)
                End If
            Next
            ' The first jambliner path needs series ID 28, a visible Magnum model, a size other
            ' than Oversized and a visible jambliner answer other than "No Jambliner". It also
            ' needs the unit not to be a loose jambliner and to be a sash kit.
            bTriggerAction = oWinInfo.iSeriesID = 28 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "Magnum" _
                                   AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bTriggerAction = bTriggerAction AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" _
                                   AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" _
                                   AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsLooseJambliner Then
                    oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseJambliner = False
                End If
                ' The result is negated: a loose jambliner blocks this price.
                bTriggerAction = Not oWinInfo.CF_IsLooseJambliner
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsSashKit Then
                    oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSashKit = False
                End If
                bTriggerAction = oWinInfo.CF_IsSashKit
            End If
            ' The fallback repeats the same tests for series ID 27. If series 28 passed the answer
            ' tests but failed a condition, the series-27 check is False here and the cached
            ' conditions are not recomputed.
            If Not bTriggerAction Then
                bTriggerAction = oWinInfo.iSeriesID = 27 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "Magnum" _
                                        AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bTriggerAction = bTriggerAction AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" _
                                        AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" _
                                        AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
                If bTriggerAction Then
                    If oWinInfo.CFNotSet_IsLooseJambliner Then
                        oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bTriggerAction = Not oWinInfo.CF_IsLooseJambliner
                End If
                If bTriggerAction Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bTriggerAction = oWinInfo.CF_IsSashKit
                End If
            End If
            If (bTriggerAction) Then
                'Return The JamblinerOnly Price, With General Labor Multiplier value if has
                dDefault = CustomValue("ReturnJamblinerOnlyPrice", New CustomPricingValueParam(pmWin, m_iPriceBookID))
                dResult = dDefault
                ' The jambliner-only custom value is stored unrounded under Magnum Jambliner.
                pmWin.SetPriceModValue("Magnum Jambliner", dDefault)
                AddPricingHistory("Magnum Jambliner", dDefault, iWin, -1, -1, -1, "=", 85473, dResult, False)
            End If
            ' This rule needs no series ID, only the Magnum model and the same size and
            ' jambliner-answer filters, together with a loose frame.
            bTriggerAction = oWinInfo.QV35_Unit_ModelAnswer = "Magnum" _
                                   AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bTriggerAction = bTriggerAction AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" _
                                   AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" _
                                   AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bTriggerAction = oWinInfo.CF_IsLooseFrame
            End If
            ' When the loose-frame path fails, the same filters are retried with a loose sash
            ' instead. IsLooseSash may already be cached from the corner-section block.
            If Not bTriggerAction Then
                bTriggerAction = oWinInfo.QV35_Unit_ModelAnswer = "Magnum" _
                                        AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bTriggerAction = bTriggerAction AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" _
                                        AndAlso oWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner" _
                                        AndAlso IsVisible(oWinInfo.Q37_HardwareAccessories_Jambliner)
                If bTriggerAction Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bTriggerAction = oWinInfo.CF_IsLooseSash
                End If
            End If
            If (bTriggerAction) Then
                dDefault = pmWin.ContainingUnit.Height
                ' The jambliner charge is looked up by unit height. When both jambliner rules
                ' fire, as for a series-27 Magnum sash kit that is also a loose frame, this value
                ' replaces the one set above.
                dDefault = DataAccess.LookupPricingDim("Magnum Jambliner 2017", "0", dDefault, 0, 0, m_iPriceBookID)
                dResult = dDefault
                pmWin.SetPriceModValue("Magnum Jambliner", dDefault)
                AddPricingHistory("Magnum Jambliner", dDefault, iWin, -1, -1, -1, "=", 85474, dResult, False)
            End If
            ' IsExteriorDoor is always resolved here, reusing the cached value if the
            ' corner-section block already computed it.
            If oWinInfo.CFNotSet_IsExteriorDoor Then
                oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                oWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            ' The sash-only price applies only to a loose sash with the sash included that is not
            ' an exterior door, folding unit, interior door, lift-and-slide, multi-slide, pivot
            ' door, sliding door or vinyl unit.
            bTriggerAction = Not oWinInfo.CF_IsExteriorDoor
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsFoldingDoorOrWindow
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsInteriorDoor Then
                    oWinInfo.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsInteriorDoor = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsInteriorDoor
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsLiftandSlide Then
                    oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLiftandSlide = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsLiftandSlide
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                ' Loose sash is the one condition in this chain that must be True, not negated.
                bTriggerAction = oWinInfo.CF_IsLooseSash
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsMultiSlide Then
                    oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsMultiSlide = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsMultiSlide
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsPivotDoor Then
                    oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsPivotDoor = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsPivotDoor
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsSlidingDoor
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bTriggerAction = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            If bTriggerAction Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bTriggerAction = Not oWinInfo.CF_IsVinyl
            End If
            ' Because this rule needs IsExteriorDoor and IsLiftandSlide to be False, it cannot
            ' overwrite a Base Price set by the corner-section or lift-and-slide rules on the same
            ' window. The cached values do not change within the pass.
            If (bTriggerAction) Then
                dDefault = CustomValue("ReturnSashOnlyPrice", New CustomPricingValueParam(pmWin, m_iPriceBookID))
                dResult = dDefault
                dDefault = Round(dDefault, 0.05, 2)
                pmWin.SetPriceModValue("Base Price", dDefault)
                AddPricingHistory("Base Price", dDefault, iWin, -1, -1, -1, "=", 85475, dResult, False)
            End If
        Next
    End Sub
End Class
