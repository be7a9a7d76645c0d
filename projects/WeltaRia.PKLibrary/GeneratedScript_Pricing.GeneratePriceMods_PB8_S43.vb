' Computes price modifications for every window unit in a pricing pass and writes them into the
' unit's PriceModContainer from m_lUnitPriceMods and into the containers of its slab sub-units.
' For each unit a fixed sequence of rule blocks runs. Each block builds a gate from question
' answers, visibility checks and custom conditions, and when the gate holds it sets or adjusts a
' named price mod and records a pricing history entry. Custom condition results are cached on the
' WindowInfo_PB8 or SlabInfo_PB8 objects through CF_ and CFNotSet_ field pairs, so later blocks
' reuse earlier results. Several blocks read values that earlier blocks wrote, so the order of the
' blocks decides the final "Base Price" and "Magnum Jambliner" values.
Option Strict Off
Option Explicit On

Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.Data
Imports System.Exception
Imports System.Math
Imports System.Convert

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing



    ''' <summary>
    ''' Arrays lWinInfos, lGaInfos and m_lUnitPriceMods are indexed by unit position and need at
    ''' least iWindowCount entries. lSlabInfos is jagged as (unit)(slab), and lSlabInfos(i) needs an
    ''' entry for each slab sub-unit of container i. iWindowsetCount bounds the search through
    ''' lWsInfos.
    ''' </summary>
    <JitInPKCachingAttribute()> Private Sub GeneratePriceMods_PB8_S43(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        Dim iIndex As Integer
        Dim iIndex2 As Integer
        Dim iIndex3 As Integer
        Dim fltUnitPrice As Single
        Dim fltAddonPrice As Single
        Dim fltTotalPrice As Single
        Dim fltManualPrice As Single
        ' Initialised to Nothing only once, not per unit, so when no window set contains the
        ' current window it still holds the match from the previous unit.
        Dim oMyWindowSetInfo As WindowSetInfo_PB8 = Nothing
        Dim oMyWinInfo As WindowInfo_PB8
        Dim oMyGrille As GrilleAppInfo_PB8
        Dim strMatAns As String
        Dim strTypeAns As String
        Dim strSheet As String
        Dim oQuoteItem As PriceModContainer
        Dim oSlabInfo As SlabInfo_PB8
        Dim oSlabItem As PriceModContainer
        Dim bDoIt As Boolean
        Dim oWoodPanelInfo As WoodPanelInfo_PB8
        Dim oWoodPanelItem As PriceModContainer


        ' Each pass handles one unit end to end. When iWindowCount is 0 the loop body never runs
        ' and nothing is priced.
        For iIndex = 0 To (iWindowCount - 1)
            oQuoteItem = m_lUnitPriceMods(iIndex)
            oMyWinInfo = lWinInfos(iIndex)
            oMyGrille = lGaInfos(iIndex)
            ' Linear search of the window sets; the first set whose Windows collection contains
            ' this unit's window wins, and Exit For stops the scan there.
            For iIndex2 = 0 To (iWindowsetCount - 1)
                If lWsInfos(iIndex2).windowSet.Windows.Contains(oMyWinInfo.oWindow) Then
                    oMyWindowSetInfo = lWsInfos(iIndex2)
                    Exit For
                End If
            Next iIndex2
            'Corner Section FG Base Price
            bDoIt = (oMyWinInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass") AndAlso (IsVisible(oMyWinInfo.Q28_Unit_SashMaterial))
            bDoIt = (bDoIt AndAlso (oMyWinInfo.QV32_Unit_WhichPanelStylesAnswer = "714FG") AndAlso (IsVisible(oMyWinInfo.Q32_Unit_WhichPanelStyles)))
            If (bDoIt) Then
                ' Caching pattern used throughout: the condition is evaluated only while its
                ' CFNotSet_ flag is True, then the flag is cleared. Any later block on the same
                ' info object reads the stored CF_ value instead of calling CustomCondition again.
                If oMyWinInfo.CFNotSet_IsCornerSection Then
                    oMyWinInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsCornerSection = False
                End If
                bDoIt = oMyWinInfo.CF_IsCornerSection
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsExteriorDoor Then
                    oMyWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bDoIt = oMyWinInfo.CF_IsExteriorDoor
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsLooseSash Then
                    oMyWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsLooseSash = False
                End If
                bDoIt = oMyWinInfo.CF_IsLooseSash
            End If
            If (bDoIt) Then
                strMatAns = oMyWinInfo.QV28_Unit_SashMaterialAnswer
                strTypeAns = oMyWinInfo.QV33_Unit_PanelTypeAnswer
                strSheet = "XD Corner Section FG Pricing - Sash 2017"
                ' Looks up the corner-section price on the named sheet, keyed by the sash material
                ' and panel type answers for the current price book, and assigns it as the unit's
                ' "Base Price".
                fltManualPrice = DataAccess.LookupPricingAttr(strSheet, "0", strMatAns, strTypeAns, m_iPriceBookID)
                fltUnitPrice = fltManualPrice
                oQuoteItem.SetPriceModValue("Base Price", fltManualPrice)
                ' Unit-level history entries pass -1 for the sub-unit index and type. The slab
                ' entries further down pass iIndex2 and SubUnitTypes.Slab in those positions
                ' instead. "=" marks a value that replaced the mod.
                AddPricingHistory("Base Price", fltManualPrice, iIndex, -1, -1, -1, "=", 87195, fltUnitPrice, False)
            End If
            'Return Lift Slide Frame Price Entry
            If (oMyWinInfo.CFNotSet_IsLiftandSlide) Then
                oMyWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                oMyWinInfo.CFNotSet_IsLiftandSlide = False
            End If
            bDoIt = oMyWinInfo.CF_IsLiftandSlide
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    oMyWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bDoIt = oMyWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If (Not bDoIt) Then
                If oMyWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oMyWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bDoIt = oMyWinInfo.CF_IsComponentPartsSillOnly
                If (bDoIt) Then
                    ' IsLiftandSlide was already evaluated and cached a few lines above, so this
                    ' check only rereads the stored result.
                    If oMyWinInfo.CFNotSet_IsLiftandSlide Then
                        oMyWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                        oMyWinInfo.CFNotSet_IsLiftandSlide = False
                    End If
                    bDoIt = oMyWinInfo.CF_IsLiftandSlide
                End If
            End If
            If (bDoIt) Then
                ' The unrounded custom value is kept in fltUnitPrice for the history entry. Only
                ' the copy written to "Base Price" is rounded with the 0.05 increment in the Up
                ' direction.
                fltManualPrice = CustomValue("ReturnLiftSlideFramePrice", New CustomPricingValueParam(oQuoteItem, m_iPriceBookID))
                fltUnitPrice = fltManualPrice
                fltManualPrice = Round(fltManualPrice, 0.05, RoundingDirections.Up)
                oQuoteItem.SetPriceModValue("Base Price", fltManualPrice)
                AddPricingHistory("Base Price", fltManualPrice, iIndex, -1, -1, -1, "=", 87196, fltUnitPrice, False)
            End If
            'Lift Slide Panel Price Entry
            If (oMyWinInfo.CFNotSet_IsLiftandSlide) Then
                oMyWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                oMyWinInfo.CFNotSet_IsLiftandSlide = False
            End If
            bDoIt = oMyWinInfo.CF_IsLiftandSlide
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oMyWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bDoIt = oMyWinInfo.CF_IsSubUnitIncludedSash
            End If
            If (bDoIt) Then
                fltManualPrice = CustomValue("ReturnLiftSlidePanelPrice", New CustomPricingValueParam(oQuoteItem, m_iPriceBookID))
                fltUnitPrice = fltManualPrice
                ' Adds the panel price to whatever "Base Price" already holds, which may be the
                ' corner-section or return-frame value set above. For example, a panel price of
                ' 400 on a base of 1200 gives 1600 before rounding. The "+" in the history marks
                ' the addition.
                fltManualPrice += oQuoteItem.GetPriceModValue("Base Price")
                fltManualPrice = Round(fltManualPrice, 0.05, RoundingDirections.Up)
                oQuoteItem.SetPriceModValue("Base Price", fltManualPrice)
                AddPricingHistory("Base Price", fltManualPrice, iIndex, -1, -1, -1, "+", 87197, fltUnitPrice, False)
            End If
            'SubQuote Slab Item Glass Entry
            For iIndex2 = 0 To (oQuoteItem.lSubUnits(SubUnitTypes.Slab).Count - 1)
                oSlabItem = oQuoteItem.lSubUnits(SubUnitTypes.Slab)(iIndex2)
                oSlabInfo = lSlabInfos(iIndex)(iIndex2)
                If (oSlabInfo.CFNotSet_IsLiftandSlide) Then
                    oSlabInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oSlabItem, m_iPriceBookID))
                    oSlabInfo.CFNotSet_IsLiftandSlide = False
                End If
                bDoIt = oSlabInfo.CF_IsLiftandSlide
                If (bDoIt) Then
                    If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oSlabItem, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bDoIt = oSlabInfo.CF_IsSubUnitIncludedSash
                End If
                If (bDoIt) Then
                    ' First step of a two-step charge: the nominal-dimension area of the slab's
                    ' glass is scaled by the constant 0.006944 and stored as an interim "Lift
                    ' Slide Panel Glass" value. For example, an area of 2880 gives 19.99872.
                    fltManualPrice = CalculateArea(oSlabItem.ContainingUnit, oSlabItem.ContainingGlass, DimensionSets.NominalDimensions)
                    fltManualPrice *= 0.006944
                    fltUnitPrice = fltManualPrice
                    ' The interim value is written so that the second step can read it back with
                    ' GetPriceModValue. Both steps get their own history entry, the first with "="
                    ' and the second with "x".
                    oSlabItem.SetPriceModValue("Lift Slide Panel Glass", fltManualPrice)
                    AddPricingHistory("Lift Slide Panel Glass", fltManualPrice, iIndex, iIndex2, SubUnitTypes.Slab, -1, "=", 87198, fltUnitPrice, True)
                    strMatAns = oSlabInfo.QV34_Unit_PricingLookupAnswer
                    strTypeAns = String.Empty
                    strSheet = "Lift\Slide Panel Glass Charge 2017"
                    ' The rate comes from the glass charge sheet keyed by the slab's pricing
                    ' lookup answer and multiplies the interim value. For example, a rate of 10
                    ' times 19.99872 gives 199.9872, and that product is then rounded in the 0.05
                    ' increment, Up direction.
                    fltManualPrice = DataAccess.LookupPricingAttr(strSheet, "0", strMatAns, strTypeAns, m_iPriceBookID)
                    fltUnitPrice = fltManualPrice
                    fltManualPrice *= oSlabItem.GetPriceModValue("Lift Slide Panel Glass")
                    fltManualPrice = Round(fltManualPrice, 0.05, RoundingDirections.Up)
                    oSlabItem.SetPriceModValue("Lift Slide Panel Glass", fltManualPrice)
                    AddPricingHistory("Lift Slide Panel Glass", fltManualPrice, iIndex, iIndex2, SubUnitTypes.Slab, -1, "x", 87199, fltUnitPrice, True)
                End If
            Next iIndex2
            ' Unit-level roll-up gate: the unit's pricing lookup answer must not be "Yes", its
            ' question must be visible, and the unit must satisfy IsLiftandSlide.
            bDoIt = (oMyWinInfo.QV16_Unit_PricingLookupAnswer <> "Yes") AndAlso (IsVisible(oMyWinInfo.Q16_Unit_PricingLookup))
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsLiftandSlide Then
                    oMyWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsLiftandSlide = False
                End If
                bDoIt = oMyWinInfo.CF_IsLiftandSlide
            End If
            If (bDoIt) Then
                ' Reads "Lift Slide Panel Glass" through the SubUnitTypes.Slab overload, where the
                ' slab loop above stored it. That loop must therefore run first. The result is
                ' added onto the current "Base Price".
                fltManualPrice = oQuoteItem.GetPriceModValue("Lift Slide Panel Glass", SubUnitTypes.Slab)
                fltUnitPrice = fltManualPrice
                fltManualPrice += oQuoteItem.GetPriceModValue("Base Price")
                fltManualPrice = Round(fltManualPrice, 0.05, RoundingDirections.Up)
                oQuoteItem.SetPriceModValue("Base Price", fltManualPrice)
                AddPricingHistory("Base Price", fltManualPrice, iIndex, -1, -1, -1, "+", 87200, fltUnitPrice, False)
            End If
            'SubQuote Slab Item Panel Price Entry
            For iIndex2 = 0 To (oQuoteItem.lSubUnits(SubUnitTypes.Slab).Count - 1)
                oSlabItem = oQuoteItem.lSubUnits(SubUnitTypes.Slab)(iIndex2)
                oSlabInfo = lSlabInfos(iIndex)(iIndex2)
                bDoIt = (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/ Glass") AndAlso (IsVisible(oSlabInfo.Q7_Unit_PanelStyle))
                bDoIt = (bDoIt AndAlso (oSlabInfo.QV7_Unit_PanelStyleAnswer <> "Custom Panel Style w/o Glass") AndAlso (IsVisible(oSlabInfo.Q7_Unit_PanelStyle)))
                If (bDoIt) Then
                    If oSlabInfo.CFNotSet_IsFoldingWindow Then
                        oSlabInfo.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(oSlabItem, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsFoldingWindow = False
                    End If
                    bDoIt = oSlabInfo.CF_IsFoldingWindow
                End If
                If (bDoIt) Then
                    If oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor Then
                        oSlabInfo.CF_IsFoldingWindowPricedAsDoor = CustomCondition("IsFoldingWindowPricedAsDoor", New CustomPricingConditionParam(oSlabItem, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor = False
                    End If
                    ' The negated condition lets only folding windows that are not priced as doors
                    ' through.
                    bDoIt = Not (oSlabInfo.CF_IsFoldingWindowPricedAsDoor)
                End If
                If (bDoIt) Then
                    If oSlabInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oSlabInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oSlabItem, m_iPriceBookID))
                        oSlabInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bDoIt = oSlabInfo.CF_IsSubUnitIncludedSash
                End If
                If (bDoIt) Then
                    fltManualPrice = CustomValue("ReturnFoldingWindowPanelPrice", New CustomPricingValueParam(oSlabItem, m_iPriceBookID))
                    fltUnitPrice = fltManualPrice
                    ' Assigns the slab's "Panel" mod directly with no rounding, unlike the
                    ' lift-slide values above.
                    oSlabItem.SetPriceModValue("Panel", fltManualPrice)
                    AddPricingHistory("Panel", fltManualPrice, iIndex, iIndex2, SubUnitTypes.Slab, -1, "=", 87201, fltUnitPrice, False)
                End If
            Next iIndex2
            ' Magnum jambliner gate: the series ID is 28 with model "Magnum" and its question
            ' visible, the nominal size is not "Oversized", and there is a visible jambliner
            ' answer other than "No Jambliner". The unit must also not be a loose jambliner and
            ' must be a sash kit.
            bDoIt = (oMyWinInfo.iSeriesID = 28) AndAlso (oMyWinInfo.QV35_Unit_ModelAnswer = "Magnum") AndAlso (IsVisible(oMyWinInfo.Q35_Unit_Model))
            bDoIt = (bDoIt AndAlso (oMyWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
            bDoIt = (bDoIt AndAlso (oMyWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso (IsVisible(oMyWinInfo.Q37_HardwareAccessories_Jambliner)))
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsLooseJambliner Then
                    oMyWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsLooseJambliner = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsLooseJambliner)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsSashKit Then
                    oMyWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsSashKit = False
                End If
                bDoIt = oMyWinInfo.CF_IsSashKit
            End If
            ' Alternative branch with the same checks but series ID 27. Cached IsLooseJambliner
            ' and IsSashKit results from the first branch are reused when that branch got far
            ' enough to evaluate them.
            If (Not bDoIt) Then
                bDoIt = (oMyWinInfo.iSeriesID = 27) AndAlso (oMyWinInfo.QV35_Unit_ModelAnswer = "Magnum") AndAlso (IsVisible(oMyWinInfo.Q35_Unit_Model))
                bDoIt = (bDoIt AndAlso (oMyWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
                bDoIt = (bDoIt AndAlso (oMyWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso (IsVisible(oMyWinInfo.Q37_HardwareAccessories_Jambliner)))
                If (bDoIt) Then
                    If oMyWinInfo.CFNotSet_IsLooseJambliner Then
                        oMyWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                        oMyWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bDoIt = Not (oMyWinInfo.CF_IsLooseJambliner)
                End If
                If (bDoIt) Then
                    If oMyWinInfo.CFNotSet_IsSashKit Then
                        oMyWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                        oMyWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bDoIt = oMyWinInfo.CF_IsSashKit
                End If
            End If
            If (bDoIt) Then
                ' Assigns "Magnum Jambliner" from the custom value without rounding.
                fltManualPrice = CustomValue("ReturnJamblinerOnlyPrice", New CustomPricingValueParam(oQuoteItem, m_iPriceBookID))
                fltUnitPrice = fltManualPrice
                oQuoteItem.SetPriceModValue("Magnum Jambliner", fltManualPrice)
                AddPricingHistory("Magnum Jambliner", fltManualPrice, iIndex, -1, -1, -1, "=", 87203, fltUnitPrice, False)
            End If
            'Jambliner Lookup By Height
            bDoIt = (oMyWinInfo.QV35_Unit_ModelAnswer = "Magnum") AndAlso (IsVisible(oMyWinInfo.Q35_Unit_Model))
            bDoIt = (bDoIt AndAlso (oMyWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
            bDoIt = (bDoIt AndAlso (oMyWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso (IsVisible(oMyWinInfo.Q37_HardwareAccessories_Jambliner)))
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsLooseFrame Then
                    oMyWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bDoIt = oMyWinInfo.CF_IsLooseFrame
            End If
            If (Not bDoIt) Then
                bDoIt = (oMyWinInfo.QV35_Unit_ModelAnswer = "Magnum") AndAlso (IsVisible(oMyWinInfo.Q35_Unit_Model))
                bDoIt = (bDoIt AndAlso (oMyWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"))
                bDoIt = (bDoIt AndAlso (oMyWinInfo.QV37_HardwareAccessories_JamblinerAnswer <> "No Jambliner") AndAlso (IsVisible(oMyWinInfo.Q37_HardwareAccessories_Jambliner)))
                If (bDoIt) Then
                    If oMyWinInfo.CFNotSet_IsLooseSash Then
                        oMyWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                        oMyWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = oMyWinInfo.CF_IsLooseSash
                End If
            End If
            If (bDoIt) Then
                ' The unit height from the containing unit is the key for the dimension lookup on
                ' the jambliner sheet. The looked-up value is stored unrounded.
                fltManualPrice = oQuoteItem.ContainingUnit.Height
                fltManualPrice = DataAccess.LookupPricingDim("Magnum Jambliner 2017", "0", fltManualPrice, 0, Nothing, m_iPriceBookID)
                fltUnitPrice = fltManualPrice
                ' Because this is an assignment, a unit that passes this gate ends with the
                ' height-based value even if the custom jambliner price was set above.
                oQuoteItem.SetPriceModValue("Magnum Jambliner", fltManualPrice)
                AddPricingHistory("Magnum Jambliner", fltManualPrice, iIndex, -1, -1, -1, "=", 87204, fltUnitPrice, False)
            End If
            'Pricing Method: Sash Only
            If (oMyWinInfo.CFNotSet_IsExteriorDoor) Then
                oMyWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                oMyWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            ' IsExteriorDoor may still be unevaluated here, because the corner-section block only
            ' reaches it when its fiberglass and style checks pass.
            bDoIt = Not (oMyWinInfo.CF_IsExteriorDoor)
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oMyWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsFoldingDoorOrWindow)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsInteriorDoor Then
                    oMyWinInfo.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsInteriorDoor = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsInteriorDoor)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsLiftandSlide Then
                    oMyWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsLiftandSlide = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsLiftandSlide)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsLooseSash Then
                    oMyWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsLooseSash = False
                End If
                bDoIt = oMyWinInfo.CF_IsLooseSash
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsMultiSlide Then
                    oMyWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsMultiSlide = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsMultiSlide)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsPivotDoor Then
                    oMyWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsPivotDoor = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsPivotDoor)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsSlidingDoor Then
                    oMyWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsSlidingDoor)
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oMyWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bDoIt = oMyWinInfo.CF_IsSubUnitIncludedSash
            End If
            If (bDoIt) Then
                If oMyWinInfo.CFNotSet_IsVinyl Then
                    oMyWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oQuoteItem, m_iPriceBookID))
                    oMyWinInfo.CFNotSet_IsVinyl = False
                End If
                bDoIt = Not (oMyWinInfo.CF_IsVinyl)
            End If
            If (bDoIt) Then
                ' Runs last among the "Base Price" blocks and assigns rather than adds, so a unit
                ' passing this gate ends with the rounded sash-only price in place of any earlier
                ' base value.
                fltManualPrice = CustomValue("ReturnSashOnlyPrice", New CustomPricingValueParam(oQuoteItem, m_iPriceBookID))
                fltUnitPrice = fltManualPrice
                fltManualPrice = Round(fltManualPrice, 0.05, RoundingDirections.Up)
                oQuoteItem.SetPriceModValue("Base Price", fltManualPrice)
                AddPricingHistory("Base Price", fltManualPrice, iIndex, -1, -1, -1, "=", 87205, fltUnitPrice, False)
            End If
        Next iIndex

    End Sub


End Class
